Imports System.IO
Imports System.IO.Stream
Imports Common.Logging


Module ModFile

    Private log As ILog = LogManager.GetLogger(GetType(ModFile))

    '##############################################################################
    ' Transforme un fichier en tabStr avec concanénation des lignes
    ' * passage par adresse de aptsTab --> aptsTab doit être un  dim as string ()
    '##############################################################################
    Public Sub FichierToTabStr(ByRef aptsTab() As String, ByVal aFichier As String)
        Dim lgFile As Integer
        Dim lsLine As String
        ' * le paramètre doit être initialisé à l'appel     
        ' On pourrait le faire dans la sub avec ".erase"
        ' et le paramètre doit être un  dim as string () --> pas de redim nécessaire

        lgFile = FreeFile()

        Try
            FileOpen(lgFile, Trim(aFichier), OpenMode.Input)

            While (Not EOF(lgFile))
                lsLine = LineInput(lgFile)

                If lsLine.StartsWith("[") Then
                    ' Nouvelle ligne
                    If (aptsTab Is Nothing) Then
                        ReDim aptsTab(0)
                    Else
                        ReDim Preserve aptsTab(UBound(aptsTab) + 1)
                    End If

                    aptsTab(UBound(aptsTab)) = lsLine
                Else
                    ' Concaténation de la ligne courante
                    aptsTab(UBound(aptsTab)) = aptsTab(UBound(aptsTab)) & " " & lsLine
                End If
            End While

            FileClose(lgFile)
        Catch
            FileClose(lgFile)
        End Try
    End Sub
    '-----------------------------------------------------------  FIN FichierToTabStr
    '# FichierToTabStr ------------------------------------------
    '= Concatène le contenu d'un fichier dans un tableau de string
    '0 
    '1 
    '2 Sub
    '3 #!ByVal aFichier As String : Chemin du fichier à lire    #
    '4 #ByRef aptsTab() As String : Tableau de lignes concaténées
    '5 
    '6 
    '7 @date 2010-07-30 : Création
    '= FIN
    '# FichierToTabStr ----------------------------------------

    Public Sub SelectFichier()

        Dim cpt, i As Integer
        Dim liste() As String = Nothing
        Dim FListeFic As System.IO.FileStream
        Dim FichierListe As System.IO.StreamWriter


        Dim f As Form = New Form()

        f.Visible = False
        f.StartPosition = FormStartPosition.Manual
        f.Location = New Point(0 - f.Width, 0 - f.Height)
        f.Show()

        Dim myDialog As OpenFileDialog
        myDialog = New OpenFileDialog()
        ' Display the dialog.

        cpt = 0

        Do Until cpt >= CInt(gCmdArgs(5))
            If myDialog.ShowDialog() = DialogResult.OK Then
                ' If there are multiple files, loop on them and place them


                For i = 0 To myDialog.FileNames.Length - 1

                    If liste Is Nothing Then
                        ReDim liste(0)
                    Else
                        ReDim Preserve liste(liste.Length)
                    End If

                    liste(liste.Length - 1) = myDialog.FileNames(i)

                Next
            Else
                Exit Do
            End If


            cpt = cpt + 1
        Loop

        myDialog.Dispose()
        f.Dispose()

        If Not liste Is Nothing Then


            FListeFic = System.IO.File.Open("C:\Pelvimex\Authentic\Fichiers\ListeFichiers.txt", FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
            FichierListe = New StreamWriter(FListeFic)

            For i = 0 To liste.Length - 1
                FichierListe.WriteLine(liste(i))
            Next
            FichierListe.Close()

            ' Crash dans le PutFile meme si réussit au niveau du transfert --> ajout
            If gCmdArgs(1) <> "" Then
            End If

            ' Transfert du fichier
            Dim lsRepDest As String
            lsRepDest = ModAsp.AspFormatCheminContainers("." & gCmdArgs(4))
            ModAsp.gAsp.PutFile(lsRepDest, "C:\Pelvimex\Authentic\Fichiers\ListeFichiers.txt", Asp.ModAsp.E_ASP_ZONE.CONTAINER, gIdAsp, False)

            ' Suppression du fichier local temporaire
            Try
                File.Delete("C:\Pelvimex\Authentic\Fichiers\ListeFichiers.txt")
            Catch ex As Exception
                'Nothing 
            End Try

        End If
    End Sub

    Public Sub CopyFic(ByVal SrcFile As String, ByVal DestFile As String)

        Dim Retour As Integer

        If InStr(SrcFile, """") > 0 Or InStr(DestFile, """") > 0 Then
            WriteTrace("  copy refusée : " & SrcFile & " - " & DestFile)
            Exit Sub
        End If

        Dim monProcess As Process = New Process()

        monProcess.StartInfo.FileName = "cmd.exe"


        monProcess.StartInfo.Arguments = "/C COPY """ & SrcFile & """ """ & DestFile & """"
        monProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        monProcess.StartInfo.UseShellExecute = False
        monProcess.StartInfo.CreateNoWindow = True
        monProcess.Start()
        monProcess.WaitForExit()
        Retour = monProcess.ExitCode
        monProcess.Dispose()

        WriteTrace("  copy : " & SrcFile & " - " & DestFile & " - retour : " & Retour.ToString)

        Application.DoEvents()

    End Sub


    Public Sub KillFileSecure(ByVal pFile As String)
        WriteTrace("KillFileSecure : " & pFile)

        Dim loopCount = 5
        Dim SuppReussi As Boolean = False
        While loopCount > 0
            Try
                File.Delete(pFile)
                loopCount = 0
                SuppReussi = True
            Catch ex As Exception
                loopCount = loopCount - 1
                Application.DoEvents()
            End Try
        End While

        If Not SuppReussi Then
            WriteTrace("Kill : ECHEC de Suppression du fichier " & pFile)
        End If

    End Sub

    Public Sub MoveSecure(ByVal pSource As String, ByVal pDest As String)
        WriteTrace("MoveSecure : " & pSource & "->" & pDest)

        Dim loopCount = 5
        Dim CopieReussi As Boolean = False
        While loopCount > 0
            Try
                System.IO.File.Move(pSource, pDest)
                loopCount = 0
                CopieReussi = True
            Catch ex As Exception
                loopCount = loopCount - 1
                Application.DoEvents()
                System.Threading.Thread.Sleep(500)
            End Try
        End While

        If Not CopieReussi Then
            WriteTrace("MoveSecure : ECHEC de Renommage du fichier " & pSource & "->" & pDest)
        End If

    End Sub

    Public Function GetFic(ByVal aRefAddr As String) As String
        Dim lsStrFic As String = ""
        Dim lsRefAddr As String
        Dim liFileStream As FileStream

        Try
            lsRefAddr = aRefAddr.Replace("/", "\")


            liFileStream = File.Open(lsRefAddr, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)


            Dim lReader As StreamReader = New StreamReader(liFileStream, System.Text.Encoding.GetEncoding(28591))

            lsStrFic = lReader.ReadToEnd()
            lReader.Close()

        Catch ex As Exception
            ' on laisse renvoyer une chaine vide en cas d'impossibilité de lecture
        End Try

        Return lsStrFic

    End Function

    Public Function GetFicUtf8(ByVal aRefAddr As String) As String
        Dim lsStrFic As String = ""
        Dim lsRefAddr As String
        Dim liFileStream As FileStream

        Try
            lsRefAddr = aRefAddr.Replace("/", "\")

            liFileStream = File.Open(lsRefAddr, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)


            Dim lReader As StreamReader = New StreamReader(liFileStream, System.Text.Encoding.UTF8)

            lsStrFic = lReader.ReadToEnd()
            lReader.Close()

        Catch ex As Exception
            ' on laisse renvoyer une chaine vide en cas d'impossibilité de lecture
            MsgBox("Ouverture du fichier des variables inpossible." & vbCrLf & ex.Message, , "Authen.tic")
        End Try

        Return lsStrFic

    End Function

    ' Ajout d'une chaine en fin de fichier 
    Public Function AppendFic(ByVal aRefAddr As String, ByVal aStrFic As String)
        Dim lsStrFic As String = ""
        Dim lsRefAddr As String
        Dim liFileStream As FileStream

        Try
            lsRefAddr = aRefAddr.Replace("/", "\")

            liFileStream = File.Open(lsRefAddr, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)


            Dim lWriter As StreamWriter = New StreamWriter(liFileStream, System.Text.Encoding.GetEncoding(28591))

            lWriter.Write(aStrFic)
            lWriter.Close()

        Catch ex As Exception
            ' on laisse renvoyer une chaine vide en cas d'impossibilité d'écriture
            log.Error("AppendFic : échec d'écriture du fichier " & aRefAddr, ex)
        End Try

        Return lsStrFic

    End Function

    Public Sub CreateDirectorySecure(ByVal pDir As String)

        Try
            Directory.CreateDirectory(pDir)
        Catch ex As Exception
            ' on laisse vide
        End Try
    End Sub

    Public Function SetFic(ByVal aRefAddr As String, ByVal aStrFic As String) As String
        Dim lsStrFic As String = ""
        Dim lsRefAddr As String
        Dim liFileStream As FileStream

        Try
            lsRefAddr = aRefAddr.Replace("/", "\")

            liFileStream = File.Open(lsRefAddr, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)


            Dim lWriter As StreamWriter = New StreamWriter(liFileStream, System.Text.Encoding.GetEncoding(28591))

            lWriter.Write(aStrFic)
            lWriter.Close()

        Catch ex As Exception
            ' on laisse renvoyer une chaine vide en cas d'impossibilité d'écriture
            log.Error("SetFic : échec d'écriture du fichier " & aRefAddr, ex)
        End Try

        Return lsStrFic

    End Function

    Public Function SetFicUtf8(ByVal aRefAddr As String, ByVal aStrFic As String) As String
        Dim lsStrFic As String = ""
        Dim lsRefAddr As String
        Dim liFileStream As FileStream

        Try
            lsRefAddr = aRefAddr.Replace("/", "\")

            liFileStream = File.Open(lsRefAddr, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)


            Dim lWriter As StreamWriter = New StreamWriter(liFileStream, System.Text.Encoding.UTF8)

            lWriter.Write(aStrFic)
            lWriter.Close()

        Catch ex As Exception
            ' on laisse renvoyer une chaine vide en cas d'impossibilité d'écriture
        End Try

        Return lsStrFic

    End Function


End Module
