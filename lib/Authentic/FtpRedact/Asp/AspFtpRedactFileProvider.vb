Imports Authentic.IO.FtpRedact

Namespace Authentic.FtpRedact.Asp

    ''' <summary>
    ''' Les fichiers de rédaction du répertoire de travail, tenus à jour depuis le serveur de fichiers
    ''' par l'accès Asp.
    ''' </summary>
    Public Class AspFtpRedactFileProvider
        Inherits FtpRedactFileProvider
        Implements IFtpRedactFileProvider

        Public Sub New(ByVal pAsp As Global.Asp.AccesAsp, ByVal pRepertoire As System.IO.DirectoryInfo)
            MyBase.New(pRepertoire)
            Asp = pAsp
        End Sub

        Public ReadOnly Property Asp As Global.Asp.AccesAsp

        Public Function CreateEtudeProvider(ByVal pEtude As String) As IEtudeFileProvider Implements IFtpRedactFileProvider.CreateEtudeProvider
            Return New AspEtudeFileProvider(Me, pEtude)
        End Function

    End Class

End Namespace
