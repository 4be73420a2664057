Namespace Authentic.IO.FtpRedact

    ''' <summary>Fournisseur des fichiers de rédaction : il donne celui d'une étude.</summary>
    Public Interface IFtpRedactFileProvider
        ''' <param name="pEtude">L'étude ("" : celle de la session).</param>
        Function CreateEtudeProvider(ByVal pEtude As String) As IEtudeFileProvider
    End Interface

End Namespace
