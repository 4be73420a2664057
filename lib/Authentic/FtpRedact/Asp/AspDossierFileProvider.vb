Imports Authentic.IO.FtpRedact

Namespace Authentic.FtpRedact.Asp

    ''' <summary>Les fichiers d'un dossier client, rangé dans un container du serveur de fichiers.</summary>
    Public Class AspDossierFileProvider
        Implements IDossierFileProvider

        Private mFtpRedact As AspFtpRedactFileProvider

        ''' <param name="pDossier">Le répertoire du dossier ("Dossier2"), Nothing s'il n'est pas connu.</param>
        ''' <param name="pContainer">Son container ("Container1"), Nothing s'il n'est pas connu.</param>
        Public Sub New(ByVal pFtpRedact As AspFtpRedactFileProvider, ByVal pDossier As String, ByVal pContainer As String)
            mFtpRedact = pFtpRedact
            CheminDossier = String.Join("/", {pContainer, pDossier}.Where(Function(s) Not String.IsNullOrEmpty(s)))
        End Sub

        ''' <summary>Le chemin du dossier dans la zone des containers ("Container1/Dossier2").</summary>
        Public ReadOnly Property CheminDossier As String

        Public Function CreateSousDossierProvider(ByVal pSousDossier As String) As ISousDossierFileProvider Implements IDossierFileProvider.CreateSousDossierProvider
            Return New AspSousDossierFileProvider(mFtpRedact)
        End Function

    End Class

End Namespace
