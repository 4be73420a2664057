Namespace Authentic.Portail.Services

    ''' <summary>Réponse du service d'historisation (JSON).</summary>
    Public Class GetVersionReponse

        ''' <summary>La version ("190601").</summary>
        Public Property version As String

        ''' <summary>Vrai quand cette version est la version courante de la matière juridique.</summary>
        Public Property aJour As Boolean

    End Class

End Namespace
