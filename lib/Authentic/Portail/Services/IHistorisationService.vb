Namespace Authentic.Portail.Services

    ''' <summary>
    ''' Service des versions historisées de la matière juridique : la version courante d'un
    ''' référentiel, et celle dans laquelle chaque acte est rédigé.
    ''' </summary>
    Public Interface IHistorisationService
        Function GetNumVersion(ByVal pType As E_HISTO_VERSION) As GetVersionReponse
        Function GetNumVersionActe(ByVal pNumActe As String) As GetVersionReponse
        ''' <summary>Passe l'acte dans la version pVersion ("" : la version courante).</summary>
        Function SetNumVersionActe(ByVal pNumActe As String, ByVal pVersion As String) As GetVersionReponse
    End Interface

End Namespace
