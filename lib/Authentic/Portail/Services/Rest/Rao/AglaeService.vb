Namespace Authentic.Portail.Services.Rest.Rao

    ''' <summary>Services Aglaé du portail, en REST, avec le jeton de l'application.</summary>
    Public Class AglaeService
        Implements Authentic.Portail.Services.Rao.IAglaeService

        Private mToken As AuthenticToken

        Public Sub New(ByVal pToken As AuthenticToken)
            mToken = pToken
        End Sub

    End Class

End Namespace
