Namespace Authentic.IO.FtpRedact

    ''' <summary>Les fichiers d'un acte, dont ceux de son envoi en télé@ctes.</summary>
    Public Interface IActeFileProvider
        ReadOnly Property TeleacteFileProvider As ITeleacteFileProvider
    End Interface

End Namespace
