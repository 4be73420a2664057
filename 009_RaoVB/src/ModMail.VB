Imports Microsoft.Office.Interop

Module ModMail
    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModMail))

    Sub DoMail()
        Try

            Dim RaoAp As Outlook.Application = CType(CreateObject("Outlook.Application"), Outlook.Application)
            Dim NS As Outlook.NameSpace = RaoAp.GetNamespace("MAPI")
            Dim Mon_Rec As Outlook.Recipient = NS.CreateRecipient(gCmdArgs(1))
            Dim Dossier_Sortant As Outlook.MAPIFolder = NS.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderOutbox)
            Dim Nouv_Mail As Outlook.MailItem = CType(Dossier_Sortant.Items.Add, Outlook.MailItem)
            Nouv_Mail.To = gCmdArgs(2)
            Nouv_Mail.Subject = gCmdArgs(3)
            Nouv_Mail.Display()

        Catch ex As Exception
            MsgBoxTrace("Impossible de créer un nouvel email.", MsgBoxStyle.OkOnly, "Authen.Tic")
        End Try
    End Sub

End Module
