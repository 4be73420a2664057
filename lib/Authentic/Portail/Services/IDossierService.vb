Imports Authentic.Portail.Data

Namespace Authentic.Portail.Services

    ''' <summary>Service des dossiers clients du portail.</summary>
    Public Interface IDossierService
        Function GetDossier(ByVal pId As String) As DossierPortail
    End Interface

End Namespace
