Imports Authentic.IO.FtpRedact

Namespace Authentic.FtpRedact.Asp

    ''' <summary>Les fichiers d'un sous-dossier : ceux de ses actes, dans le répertoire de travail.</summary>
    Public Class AspSousDossierFileProvider
        Implements ISousDossierFileProvider

        Private mFtpRedact As AspFtpRedactFileProvider

        Public Sub New(ByVal pFtpRedact As AspFtpRedactFileProvider)
            mFtpRedact = pFtpRedact
        End Sub

        Public Function CreateActeProvider(ByVal pActe As String) As IActeFileProvider Implements ISousDossierFileProvider.CreateActeProvider
            Return New ActeFileProvider(mFtpRedact, pActe)
        End Function

    End Class

End Namespace
