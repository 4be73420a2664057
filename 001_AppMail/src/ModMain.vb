Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports Authentic.Portail
Imports Authentic.Portail.Services.Rest
Imports Word = Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop
Imports System.Reflection

''' <summary>
''' Serves as the command-line entry point that links Outlook to the Authentic server. It joins the
''' arguments, splits them on "|", connects to the server, and then takes one of two paths: it
''' passes the whole argument line to SynchroMail.exe, or it runs the routine named by the first
''' field. Send, receive, save and import commands each go to their own routine. The longer send
''' commands run between starting and killing a MICENWait window. Main sets gAsp and gIdAsp from the
''' server connection before the IMPORT upload uses them.
''' </summary>
Module ModMain

    ''' <summary>
    ''' Main creates this folder on every run that has arguments; CreateDirectory does nothing if it
    ''' already exists.
    ''' </summary>
    Public Const DIR_TEMPORAIRE As String = "C:\Pelvimex\Authentic\tmp\"

    Public gCmdNbArgs As Integer                ' nombre d'arguments passés en entrée du logiciel
    Public gCmdArgs As String()                      ' tableau contenant les arguments d'appel
    Public gCmdArgsLigne As String              ' ligne d'arguments en entrée
    Public GOutLookObj As Microsoft.Office.Interop.Outlook.Application
    Public gAsp As Asp.AccesAsp
    Public gIdAsp As String

    ''' <summary>
    ''' Main builds this from the server token and uses it only to ask whether the new interface is
    ''' active.
    ''' </summary>
    Dim mailService As MailService


    ''' <summary>
    ''' Main returns the default 0 on every path because it never assigns a value.
    ''' </summary>
    Function Main(ByVal CmdArgs() As String) As Integer
        Dim j As Integer        ' compteur de boucles
        ModTrace.WriteTrace("-------------------------")
        ModTrace.WriteTrace("Démarrage AppMail")
        ' The presence of this file only triggers a message box; nothing else changes.
        If File.Exists("C:\Pelvimex\Authentic\exe\Debug.txt") Then
            MsgBox("Mode Debug activé.")
        End If

        If CmdArgs.Length > 0 Then
            gCmdArgsLigne = " "
            For j = 0 To CmdArgs.Length - 1
                ' Je concatene la liste des arguments en entree de chaine dans une variable seule
                gCmdArgsLigne = gCmdArgsLigne + CmdArgs(j) + " "
            Next
            ' je retire les blanc de debut et de fin
            gCmdArgsLigne = gCmdArgsLigne.Substring(1, gCmdArgsLigne.Length - 2)
            ' Fields are joined with spaces and then split on "|", so a field that the shell broke
            ' at spaces is rebuilt. For example, the arguments ENVOI|a and b|c give the line
            ' "ENVOI|a b|c" and the fields ENVOI, "a b" and c.
            gCmdArgs = gCmdArgsLigne.Split("|")
            gCmdNbArgs = gCmdArgs.Length
            ModTrace.WriteTrace("Args : " & gCmdArgsLigne)


            IO.Directory.CreateDirectory(DIR_TEMPORAIRE)
            Try
                gAsp = New Asp.AccesAsp(Asp.AccesAsp.GetServeurAuthenticV2 & "/fichiers/", "RaoVBTrace.txt")
                gIdAsp = Asp.AccesAsp.GetIdSessionAuthV2()
            Catch ex As Exception
                ModTrace.WriteTrace("Erreur accès serveur")
                ModTrace.WriteTraceException(ex)
                ' Without a server connection nothing else can run, so Main logs the error and
                ' returns.
                Exit Function
            End Try

            Dim token As New AuthenticToken(gAsp.BaseServerUrl, "YOUR_APP_KEY")
            mailService = New MailService(token)

            ' When the new interface is active, every command goes to SynchroMail.exe unchanged
            ' and none of the branches below run.
            If mailService.GetEtatActivationNouvelleInterface() Then

                Dim p As New System.Diagnostics.Process()
                p.StartInfo.FileName = "c:\Pelvimex\authentic\exe\SynchroMail.exe"
                p.StartInfo.Arguments = gCmdArgsLigne
                p.Start()


            ElseIf gCmdArgs(0) = "SAUVEGARDEENVOI" Then
                ' on a besoin de sauvegarde un email, donc on l'envoie à la nouvelle appli
                Dim p As New System.Diagnostics.Process()
                p.StartInfo.FileName = "c:\Pelvimex\authentic\exe\SynchroMail.exe"
                p.StartInfo.Arguments = gCmdArgsLigne
                p.Start()

            Else

                If gCmdArgs(0) = "ENVOI" Then
                    activeBouboule()

                    ' A failed send is logged and retried exactly once; a second failure is only
                    ' logged.
                    Try
                        EnvoiMail(gCmdArgs)
                    Catch ex As Exception
                        ModTrace.WriteTrace("Erreur ENVOIMAIL")
                        ModTrace.WriteTraceException(ex)
                        Try
                            EnvoiMail(gCmdArgs)
                        Catch ex2 As Exception
                            ModTrace.WriteTrace("Erreur ENVOIMAIL")
                            ModTrace.WriteTraceException(ex2)
                        End Try
                    End Try

                    ' The wait window is closed even when both attempts fail, because the
                    ' exceptions are caught above.
                    desactiveBouboule()

                ElseIf gCmdArgs(0) = "ENVOIMICEN" Then
                    activeAttenteMicen()
                    SendDirectMailSansPopupConfidentOutlook(gCmdArgs)
                    desactiveBouboule()

                ElseIf gCmdArgs(0) = "ENVOICOMPTA" Then
                    EnvoiMailCompta(gCmdArgs)

                ElseIf gCmdArgs(0) = "SAUVEGARDEENVOI" Then
                    SauvegardeMailEnvoi(gCmdArgs)

                ElseIf gCmdArgs(0) = "RECEPTION" Then
                    ' ToUpper makes the SPDC prefix test case-insensitive; only these mails offer
                    ' the manual model 1 choice.
                    If gCmdArgs(1).ToString.ToUpper.StartsWith("SPDC") Then
                        ' integration des mails manuelle
                        Dim a As MsgBoxResult = MsgBox("souhaitez vous intégrer ce mail en tant que modèle 1 ?", MsgBoxStyle.YesNo)
                        If a = MsgBoxResult.Yes Then
                            integrerModele1(gCmdArgs)
                        Else
                            ReceptionMail(gCmdArgs)
                        End If

                    Else
                        ReceptionMail(gCmdArgs)
                    End If


                ElseIf gCmdArgs(0) = "RECEPTIONAUTOMOD1" Then
                    integrerModele1Auto(gCmdArgs)

                ElseIf gCmdArgs(0) = "PDFENVOI" Then
                    activeBouboule()
                    EnvoiMailPDF(gCmdArgs)
                    desactiveBouboule()
                End If

                ' This is a separate test rather than part of the ElseIf chain, but it can match
                ' only when no earlier command did, because the first field equals at most one
                ' name.
                If gCmdArgs(0) = "IMPORT" Then
                    ' The count check comes before gCmdArgs(1) is read, so IMPORT without a file
                    ' argument is logged instead of throwing.
                    If gCmdNbArgs < 2 OrElse gCmdArgs(1) Is Nothing OrElse gCmdArgs(1) = "" Then
                        ModTrace.WriteTrace("Pas d'argument dans l'entrée IMPORT")
                    Else
                        ' The position is found on the slash-normalised copy and then applied to
                        ' the original string, which has the same length. For example,
                        ' C:\data\f.csv gives f.csv.
                        Dim fichName As String = gCmdArgs(1).Substring(gCmdArgs(1).Replace("\", "/").LastIndexOf("/") + 1)
                        ' The file is uploaded under ./Client/Import/ in the import zone with the
                        ' session id obtained at startup; a False result is only logged.
                        If Not gAsp.PutFile("./Client/Import/" & fichName, gCmdArgs(1), Asp.ModAsp.E_ASP_ZONE.ZONE_IMPORT, gIdAsp, False) Then
                            ModTrace.WriteTrace("Problème de copie du fichier import " & gCmdArgs(1))
                        End If
                    End If
                End If

            End If

        Else
            MsgBox("Ce programme est utilisé afin de gérer tout ce qui concerne l'interfacage de l'outil OUTLOOK avec AUTHENTIC" & vbCrLf &
                   "appel avec ENVOI liste des destinataires liste des pièces jointes" & vbCrLf &
                   "ou" & vbCrLf &
                   "appel avec RECEPTION qui appelle une interface d'aide à l'integration de mails")
        End If

    End Function

    Sub activeAttenteMicen()
        ' Starts the same wait program as activeBouboule but passes ATTENTE; desactiveBouboule
        ' closes either one.
        Process.Start("C:\Pelvimex\Authentic\exe\MICENWait.exe", "ATTENTE")
    End Sub


    Sub activeBouboule()
        Process.Start("C:\Pelvimex\Authentic\exe\MICENWait.exe")
    End Sub

    Sub desactiveBouboule()
        ' Waits briefly first, then kills every process named MICENWait, including any this
        ' program did not start.
        Sleep(100)
        For Each p As Process In Process.GetProcessesByName("MICENWait")
            p.Kill()
        Next
    End Sub


End Module
