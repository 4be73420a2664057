Imports Common.Logging
Imports System.IO
Imports Authentic.Windows

Public Class ExplorerManager

    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ExplorerManager))

    ''' <summary>
    ''' Opens an existing folder through ModEvt.RunProcess; a missing folder raises an exception
    ''' that is logged and rethrown to the caller.
    ''' </summary>
    Sub OuvreRepertoire(pChemin As String)
        Try
            If Not Directory.Exists(pChemin) Then
                Throw New Exception("Le chemin spécifié n'est pas valide.")
            End If
            ModEvt.RunProcess(pChemin, "")
        Catch ex As Exception
            log.Error("Erreur OuvreRepertoire : ", ex)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The dialog result is not checked, so a cancel returns whatever SelectedPath holds, empty for
    ''' a new dialog.
    ''' </summary>
    Function SelectionneRepertoire() As String
        Try
            SelectionneRepertoire = ""
            Dim oFolderPicker As New System.Windows.Forms.FolderBrowserDialog
            oFolderPicker.ShowDialog()
            SelectionneRepertoire = oFolderPicker.SelectedPath
        Catch ex As Exception
            log.Error("Erreur SelectionneRepertoire : ", ex)
            Throw ex
        End Try
    End Function

End Class
