' Writes timestamped trace lines to a log file, but only once an activation file whose first
' character is "1" has been found. WriteTrace checks activation, then for each line calls
' OpenTrace, writes and flushes, and calls CloseTrace, making up to ten attempts. OpenTrace
' rotates the log before reopening it: a file over the size limit is renamed with a timestamp, and
' the oldest archive is removed when too many exist. gFicTraceStream and gFicTrace hold the open
' file between OpenTrace and CloseTrace only.
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Diagnostics

Module ModTrace

    ''' <summary>
    ''' Replaced on every OpenTrace and closed after every line, so nothing stays open between
    ''' WriteTrace calls.
    ''' </summary>
    Public gFicTraceStream As System.IO.FileStream
    Public gFicTrace As System.IO.StreamWriter

    ''' <summary>
    ''' Limit in bytes, checked only when the file is reopened, so the live file can exceed it by
    ''' one line before rotating.
    ''' </summary>
    Public Const gMaxFileSize As Integer = 2000000 '2 Mo
    ''' <summary>
    ''' Deletion happens only when archives outnumber this, removing one per rotation, so five
    ''' archives remain afterwards.
    ''' </summary>
    Public Const gNbTraceFile As Integer = 5
    Public Const gNomAppliTrace As String = "AppMail"
    Public Const gRepertoireTrace As String = "C:\Pelvimex\Authentic\Journaux\" 'par défaut

    Public Const gNomFichierTrace As String = "RaoVBTrace.txt" 'par défaut
    Public Const gNomFichierActivationTrace As String = "C:\Pelvimex\Authentic\exe\RaoVBTraceActive.txt" 'par défaut
    ''' <summary>
    ''' Once True, WriteTrace never re-reads the activation file for the rest of the process.
    ''' </summary>
    Public gTracesActives As Boolean = False

    Sub OpenTrace()
        Dim vFicInfo As FileInfo
        Dim vDateFic As DateTime
        Dim vNomficDel As String
        Dim vFics() As String

        If gTracesActives Then
            If Not System.IO.Directory.Exists(Path.GetDirectoryName(ModTrace.gRepertoireTrace)) Then
                System.IO.Directory.CreateDirectory(Path.GetDirectoryName(ModTrace.gRepertoireTrace))
            End If
            vFicInfo = New FileInfo(ModTrace.gRepertoireTrace & ModTrace.gNomFichierTrace)
            If vFicInfo.Exists Then
                If vFicInfo.Length > gMaxFileSize Then
                    ' The last four characters (".txt") are cut off, so the archive becomes
                    ' RaoVBTrace_dd_MM_yyyy_HH_mm_ss.txt; the live name is then free for the
                    ' FileStream below.
                    vFicInfo.MoveTo(ModTrace.gRepertoireTrace & ModTrace.gNomFichierTrace.Substring(0, ModTrace.gNomFichierTrace.Length - 4) & "_" & Date.Now.ToString("dd_MM_yyyy_HH_mm_ss") & ".txt")
                    vDateFic = DateTime.MaxValue
                    vNomficDel = String.Empty
                    ' The "_*" pattern matches archives only, including the one just renamed,
                    ' never the live file.
                    vFics = Directory.GetFiles(ModTrace.gRepertoireTrace, ModTrace.gNomFichierTrace.Substring(0, ModTrace.gNomFichierTrace.Length - 4) & "_*.txt")
                    ' Example: after a rotation that makes six archives, the one with the earliest
                    ' LastWriteTime is deleted, leaving five.
                    If vFics.Length > gNbTraceFile Then
                        For Each vFileName As String In vFics
                            vFicInfo = New FileInfo(vFileName)
                            ' Strict comparison: on equal times the first file listed is kept as
                            ' the candidate.
                            If vFicInfo.LastWriteTime < vDateFic Then
                                vDateFic = vFicInfo.LastWriteTime
                                vNomficDel = vFileName
                            End If
                        Next
                        File.Delete(vNomficDel)
                    End If
                End If
            End If
            ' Append mode creates the file when missing, for instance right after a rotation, and
            ' writes at its end.
            ModTrace.gFicTraceStream = New System.IO.FileStream(ModTrace.gRepertoireTrace & ModTrace.gNomFichierTrace, System.IO.FileMode.Append, IO.FileAccess.Write)
            ModTrace.gFicTrace = New System.IO.StreamWriter(ModTrace.gFicTraceStream)
        End If
    End Sub

    'ECRITURE D'UNE TRACE DANS LE FICHIER DE TRACE
    Sub WriteTrace(ByVal aStr As String)
        Dim vNbTry As Integer = 1
        Dim vTraceOk As Boolean = False

        If Not gTracesActives Then
            Dim vNomFichierTraceActive As String
            gTracesActives = False
            vNomFichierTraceActive = gNomFichierActivationTrace
            Try
                If File.Exists(vNomFichierTraceActive) Then
                    Dim vFicTraceStream As System.IO.Stream
                    Dim vFicTraceLect As System.IO.StreamReader
                    vFicTraceStream = File.Open(vNomFichierTraceActive, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    vFicTraceLect = New System.IO.StreamReader(vFicTraceStream, System.Text.Encoding.GetEncoding(28591))
                    Dim vResultActiveTrace As String = vFicTraceLect.ReadToEnd

                    vFicTraceLect.Close()
                    ' Only the first character counts; any other value leaves tracing off and
                    ' re-checked on the next call, and an empty file throws here and is swallowed.
                    If vResultActiveTrace.Substring(0, 1) = "1" Then
                        gTracesActives = True
                    End If

                End If
            Catch
            End Try
        End If

        If gTracesActives Then

            ' Any failure, such as the file being locked, is swallowed and retried at once without
            ' delay; after ten failures the line is dropped.
            While vNbTry <= 10 AndAlso Not vTraceOk
                Try
                    OpenTrace()
                    ' Line format: timestamp with four fractional digits, PID space-padded to five
                    ' characters, application name, message, trailing space.
                    gFicTrace.WriteLine(String.Format("{0}-PID:{1}-{2}-{3} ", Date.Now.ToString("dd/MM/yyyy HH:mm:ss ffff"), Process.GetCurrentProcess.Id.ToString.PadLeft(5, " "), gNomAppliTrace, aStr))
                    gFicTrace.Flush()
                    ' Closing after every line releases the file, so the next OpenTrace can
                    ' measure and rename it.
                    CloseTrace()
                    vTraceOk = True
                Catch
                End Try
                vNbTry = vNbTry + 1
            End While
        End If

    End Sub

    'FERMETURE DU FICHIER DE TRACE
    Sub CloseTrace()
        ' Mirrors OpenTrace, which opens the writer only when tracing is active.
        If gTracesActives Then
            gFicTrace.Close()
        End If
    End Sub

    'WriteTraceException
    Sub WriteTraceException(ByVal pEx As Exception)
        ' Each part is a separate WriteTrace call with its own prefix and retries, so the block is
        ' not written as one unit.
        WriteTrace("----------------------")
        WriteTrace("Exception : " & pEx.Message)
        WriteTrace(pEx.StackTrace)
        WriteTrace("----------------------")
    End Sub


End Module
