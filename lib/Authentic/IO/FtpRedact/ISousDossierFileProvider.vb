Namespace Authentic.IO.FtpRedact

    ''' <summary>Les fichiers d'un sous-dossier : il donne ceux d'un de ses actes.</summary>
    Public Interface ISousDossierFileProvider
        Function CreateActeProvider(ByVal pActe As String) As IActeFileProvider
    End Interface

End Namespace
