Namespace Authentic.IO.FtpRedact

    ''' <summary>Les fichiers d'un dossier client : il donne ceux d'un de ses sous-dossiers.</summary>
    Public Interface IDossierFileProvider
        Function CreateSousDossierProvider(ByVal pSousDossier As String) As ISousDossierFileProvider
    End Interface

End Namespace
