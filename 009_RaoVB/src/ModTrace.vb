' Writes timestamped lines to a rotating trace file when a control file starts with "1". Each
' WriteTrace call opens the file through OpenTrace, writes one line, flushes and closes it through
' CloseTrace, so gFicTrace and gFicTraceStream are usable only within that call. When OpenTrace
' rotates an oversized file it sets gNewFichierTrace, and the same write adds a header with
' versions and file listings. MsgBoxTrace and the exception helpers go through WriteTrace.
Imports System.IO
Imports System.Text
Imports Common.Logging

Module ModTrace


    Private log As ILog = LogManager.GetLogger(GetType(ModTrace))


    Public gFicTraceStream As FileStream
    ' Pour la réouverture du fichier de trace si présence d'une boite de dialogue
    Public gFicTrace As StreamWriter

    ''' <summary>
    ''' Size limit in bytes, compared with the trace file's length; more than gNbTraceFile rotated
    ''' files triggers deletion of the oldest.
    ''' </summary>
    Public Const gMaxFileSize As Integer = 2000000
    Public Const gNbTraceFile As Integer = 20
    Public Const gNomAppliTrace As String = "RAOVB"

    ' Répertoire de la trace authentic
    Public Const gRepertoireTrace As String = "C:\Pelvimex\Authentic\Journaux\"

    ' Nom du fichier trace authentic
    Public Const gNomFichierTrace As String = "RaoVBTrace.txt"

    ' Fichier de contrôle pour la génération de traces
    Public Const gNomFichierActivationTrace As String = "C:\Pelvimex\Authentic\exe\RaoVBTraceActive.txt"

    ' Etat d'activation des traces
    Public gTracesActives As Boolean = False
    ' Indicateur de création de fichier de trace
    Public gNewFichierTrace As Boolean = False

    ' Ouverture du fichier de trace
    Public Sub OpenTrace()
        If gTracesActives Then

            ' Création du répertoire de (s) trace(s) si besoin
            If Not Directory.Exists(Path.GetDirectoryName(gRepertoireTrace)) Then
                ' GetDirectoryName on a path ending in "\" gives the directory itself, so this
                ' creates the trace folder.
                Directory.CreateDirectory(Path.GetDirectoryName(gRepertoireTrace))
            End If

            ' renommer si fichier trop gros
            Dim lFileInfo As New System.IO.FileInfo(gRepertoireTrace & gNomFichierTrace)
            ' An oversized file is renamed RaoVBTrace_dd_MM_yyyy_HH_mm_ss.txt, so the Append open
            ' below starts a fresh file; gNewFichierTrace starts False and only this sets it, so a
            ' first-ever file gets no header.
            If lFileInfo.Exists AndAlso lFileInfo.Length > gMaxFileSize Then
                lFileInfo.MoveTo(gRepertoireTrace & _
                                 gNomFichierTrace.Substring(0, gNomFichierTrace.Length - 4) & _
                                 "_" & Date.Now.ToString("dd_MM_yyyy_HH_mm_ss") & ".txt")
                gNewFichierTrace = True

                ' garder seulement les derniers fichiers
                Dim lMinLastWriteTime As Date = Date.MaxValue
                Dim lFileMinLastWriteTime As String = String.Empty
                Dim lFiles As String() = Directory.GetFiles(gRepertoireTrace, gNomFichierTrace.Substring(0, gNomFichierTrace.Length - 4) & "_*.txt")
                ' One file is deleted per rotation, the rotated file with the oldest last-write
                ' time, so finding 21 leaves 20.
                If lFiles.Length > gNbTraceFile Then
                    ' Recherche le fichier bon à supprimer
                    For Each lFichier As String In lFiles
                        Dim lFileInfoPartiel As New System.IO.FileInfo(lFichier)
                        If lFileInfoPartiel.LastWriteTime < lMinLastWriteTime Then
                            lMinLastWriteTime = lFileInfoPartiel.LastWriteTime
                            lFileMinLastWriteTime = lFichier
                        End If
                    Next
                    ' recherche -> supprime
                    File.Delete(lFileMinLastWriteTime)
                End If
            End If
            gFicTraceStream = New FileStream(gRepertoireTrace & gNomFichierTrace, FileMode.Append, FileAccess.Write)
            gFicTrace = New StreamWriter(gFicTraceStream)
        End If
    End Sub

    ' Ecriture dans le fichier de trace
    Public Sub WriteTrace(ByVal aStr As String, ByVal ex As Exception)
        WriteTrace(aStr & ":" & ex.Message & vbCrLf & ex.StackTrace)
    End Sub

    ''' <summary>
    ''' The control file is read again on every call until traces turn on; after that they stay on
    ''' for the process. A missing character in an empty file throws inside the Try and leaves
    ''' traces off.
    ''' </summary>
    Public Sub WriteTrace(ByVal aStr As String)
        ' Activation des traces par la présence d'un fichier de contrôle
        If Not gTracesActives Then
            gTracesActives = False
            Try
                If File.Exists(gNomFichierActivationTrace) Then
                    Dim sText As String
                    Dim lctrl As Stream
                    Dim cr As StreamReader
                    lctrl = File.Open(gNomFichierActivationTrace, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    cr = New StreamReader(lctrl, Encoding.GetEncoding(28591))
                    sText = cr.ReadToEnd
                    cr.Close()
                    If sText.Substring(0, 1) = "1" Then gTracesActives = True
                End If
            Catch
            End Try
        End If

        If gTracesActives Then
            ' Up to ten attempts: any failure closes the writer and retries, and the first success
            ' leaves the loop.
            For i As Integer = 1 To 10
                Try
                    OpenTrace()
                    If gNewFichierTrace Then
                        ' Header failures are swallowed so the trace line below is still written;
                        ' the header is not retried.
                        Try
                            gFicTrace.WriteLine("----------------------------------------------------------------------------")
                            gFicTrace.WriteLine("Situation au : " & Date.Now.ToString("dd/MM/yyyy HH:mm:ss"))
                            gFicTrace.WriteLine("version authentic : " & getAuthenticVersion())
                            Try
                                gFicTrace.WriteLine("Version office : " & gMonWord.Version)
                            Catch
                            End Try
                            gFicTrace.WriteLine("----------------------------------------------------------------------------")
                            writeFileDate("C:\Pelvimex\Authentic\exe\", "*.exe")
                            gFicTrace.WriteLine("----------------------------------------------------------------------------")
                            writeFileDate("C:\Pelvimex\authentic\startup\", "*.dot")
                            gFicTrace.WriteLine("----------------------------------------------------------------------------")
                        Catch
                        End Try
                        gNewFichierTrace = False
                    End If
                    ' Timestamp with ten-thousandths of a second, PID right-aligned to five
                    ' characters, application name, act number and message, joined by dashes.
                    gFicTrace.WriteLine(String.Format("{0}-PID:{1}-{2}-{3}-{4} ", _
                           Date.Now.ToString("dd/MM/yyyy HH:mm:ss ffff"), _
                           Process.GetCurrentProcess.Id.ToString.PadLeft(5, _
                               CChar(" ")), gNomAppliTrace, gNumActe, aStr))
                    gFicTrace.Flush()
                    CloseTrace()
                Catch
                    Try
                        If gFicTrace IsNot Nothing Then gFicTrace.Close()
                    Catch
                    End Try
                    Continue For
                End Try
                Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' Closing the StreamWriter also closes gFicTraceStream; nothing is open when traces are off.
    ''' </summary>
    Public Sub CloseTrace()
        If gTracesActives Then
            gFicTrace.Close()
        End If
    End Sub

    ' Affichage d'une MessageBox et écriture dans le fichier de trace
    Public Sub MsgBoxTrace(ByVal pMessage As String)
        ' Traces first, then shows a modal MsgRao with AsBtAnnul and AsBtNon at 0 and disposes it
        ' once closed.
        WriteTrace("MsgBox " & pMessage)

        Dim lfMsg As MsgRao = New MsgRao()
        lfMsg.TextMsg = pMessage
        lfMsg.AsBtAnnul = 0
        lfMsg.AsBtNon = 0
        lfMsg.ShowDialog()
        lfMsg.Dispose()

        'pour tous les genres de msg box
    End Sub

    ' Affichage d'une MessageBox et écriture dans le fichier de trace
    Public Sub MsgBoxTrace(ByVal pMessage As String, _
                           Optional ByVal pMsgBoxStyle As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal pTitre As String = "")
        ' Style and title are ignored; this behaves like the one-argument overload.
        MsgBoxTrace(pMessage)

    End Sub
    'Affichage de l'exception + StackTrace
    Public Sub WriteTraceException(ByVal pEx As Exception)
        ' Four separate WriteTrace calls, each opening and closing the file.
        WriteTrace("----------------------")
        WriteTrace("Exception : " & pEx.Message)
        WriteTrace(pEx.StackTrace)
        WriteTrace("----------------------")
    End Sub

    'Affichage d la StackTrace
    Public Sub WriteTraceStackTrace()
        Dim objTrace As New StackTrace()
        WriteTrace(objTrace.ToString())
    End Sub

    ''' <summary>
    ''' Returns "???" when the version file cannot be read, otherwise its whole content with line
    ''' breaks.
    ''' </summary>
    Public Function getAuthenticVersion() As String
        getAuthenticVersion = "???"
        Dim fs As FileStream
        Dim re As StreamReader = Nothing
        Dim contenu As String
        Try

            fs = New FileStream("C:\Pelvimex\Authentic\exe\version.txt", FileMode.Open)
            re = New StreamReader(fs)
            contenu = re.ReadToEnd()
            getAuthenticVersion = contenu
        Catch

        Finally
            If Not re Is Nothing Then re.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes straight to gFicTrace, so it works only while the file is open, as inside WriteTrace
    ''' after OpenTrace; each line is the name padded to 30, byte size padded to 10, and last write
    ''' time.
    ''' </summary>
    Public Sub writeFileDate(ByVal pRepertoire As String, ByVal pPattern As String)
        Dim fileEntries As String() = Directory.GetFiles(pRepertoire, pPattern)
        For Each fileName As String In fileEntries
            Dim fInfo As New FileInfo(fileName)
            gFicTrace.WriteLine(
                                                            String.Format(
                                             "{0} : {1} {2} ",
                                             Path.GetFileName(fileName).PadRight(30),
                                                     fInfo.Length.ToString.PadRight(10),
                                                     fInfo.LastWriteTime.ToString("dd/MM/yyyy HH:mm:ss")))
        Next
    End Sub


End Module
