Namespace Authentic.Portail.Services.Rao

    ''' <summary>Services Aglaé du portail (la gestion des styles des clauses) ; RaoVB ne fait que le garder.</summary>
    Public Interface IAglaeService
    End Interface

End Namespace
