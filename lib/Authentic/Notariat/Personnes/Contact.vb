Namespace Authentic.Notariat.Personnes

    ''' <summary>
    ''' Une personne (physique ou morale) du carnet d'adresses de l'étude.
    ''' </summary>
    Public Class Contact

        Public Sub New(ByVal pId As String)
            Id = pId
        End Sub

        Public ReadOnly Property Id As String

        Public Property Nom As String = ""

        Public Property Prenom As String = ""

    End Class

End Namespace
