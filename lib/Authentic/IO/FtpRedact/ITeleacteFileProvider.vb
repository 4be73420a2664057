Namespace Authentic.IO.FtpRedact

    ''' <summary>Les fichiers de l'envoi d'un acte en télé@ctes ; RaoVB ne fait que le garder.</summary>
    Public Interface ITeleacteFileProvider
    End Interface

End Namespace
