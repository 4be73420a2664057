Imports System.IO
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Envoi des mails par Outlook : VERBE|destinataires (séparés par ";")|pièce jointe|pièce jointe...
''' </summary>
Module ModEnvoiMail

    ''' <summary>ENVOI : le mail part avec ses pièces jointes.</summary>
    Public Sub EnvoiMail(ByVal pArgs() As String)
        envoyer(pArgs, False)
    End Sub

    ''' <summary>ENVOIMICEN : le mail part sans que l'alerte de sécurité d'Outlook ne s'affiche.</summary>
    Public Sub SendDirectMailSansPopupConfidentOutlook(ByVal pArgs() As String)
        desactiverPopupConfidentialiteOutlook()
        envoyer(pArgs, False)
    End Sub

    ''' <summary>ENVOICOMPTA : le mail de la comptabilité, envoyé comme ENVOI.</summary>
    Public Sub EnvoiMailCompta(ByVal pArgs() As String)
        envoyer(pArgs, False)
    End Sub

    ''' <summary>PDFENVOI : chaque pièce jointe part convertie en PDF (FORMAT2PDF, dans Fichiers).</summary>
    Public Sub EnvoiMailPDF(ByVal pArgs() As String)
        envoyer(pArgs, True)
    End Sub

    ''' <summary>SAUVEGARDEENVOI : la sauvegarde d'un mail envoyé revient à SynchroMail.exe.</summary>
    Public Sub SauvegardeMailEnvoi(ByVal pArgs() As String)
        Process.Start("c:\Pelvimex\authentic\exe\SynchroMail.exe", String.Join("|", pArgs))
    End Sub

    Private Sub envoyer(ByVal pArgs() As String, ByVal pEnPdf As Boolean)
        Dim lOutlook As Outlook.Application = CreateObject("Outlook.Application")
        Dim lMail As Outlook.MailItem = lOutlook.CreateItem(Outlook.OlItemType.olMailItem)
        lMail.To = pArgs(1)
        For i As Integer = 2 To pArgs.Length - 1
            If pArgs(i) <> "" Then
                If pEnPdf Then
                    Dim lPdf As String = Path.GetFileNameWithoutExtension(pArgs(i)) & ".pdf"
                    FORMAT2PDF(pArgs(i), lPdf, 17)
                    lMail.Attachments.Add("C:\Pelvimex\Authentic\Fichiers\" & lPdf)
                Else
                    lMail.Attachments.Add(pArgs(i))
                End If
            End If
        Next
        lMail.Send()
        ModTrace.WriteTrace("Mail envoyé à " & pArgs(1))
    End Sub

    ''' <summary>
    ''' Règle la sécurité d'Outlook (stratégies de l'utilisateur, versions 2007 à 2016 et plus)
    ''' pour qu'envoyer, lire ou enregistrer un mail depuis un programme ne demande plus de
    ''' confirmation.
    ''' </summary>
    Public Sub desactiverPopupConfidentialiteOutlook()
        For Each lVersion As String In New String() {"12.0", "14.0", "15.0", "16.0"}
            Try
                Using lCle As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Policies\Microsoft\Office\" & lVersion & "\Outlook\Security")
                    lCle.SetValue("AdminSecurityMode", 3, RegistryValueKind.DWord)
                    For Each lInvite As String In New String() {"PromptOOMSend", "PromptOOMAddressBookAccess", "PromptOOMAddressInformationAccess", "PromptOOMSaveAs"}
                        lCle.SetValue(lInvite, 2, RegistryValueKind.DWord)
                    Next
                End Using
            Catch ex As Exception
                ModTrace.WriteTrace("Sécurité Outlook " & lVersion & " : " & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>Attend pMillisecondes.</summary>
    Public Sub Sleep(ByVal pMillisecondes As Integer)
        Threading.Thread.Sleep(pMillisecondes)
    End Sub

End Module
