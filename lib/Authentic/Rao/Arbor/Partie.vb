Namespace Authentic.Rao.Arbor

    ''' <summary>Une partie de la trame, numérotée à partir de 1 dans l'ordre de la trame, et ses menus et index.</summary>
    Public Class Partie

        Public Sub New(ByVal pNumero As Integer, ByVal pLibelle As String)
            Numero = pNumero
            Libelle = pLibelle
        End Sub

        Public ReadOnly Property Numero As Integer

        Public ReadOnly Property Libelle As String

        ''' <summary>Les menus et index de la partie, dans l'ordre de la trame.</summary>
        Public ReadOnly Property PartieElements As New List(Of PartieElement)

    End Class

End Namespace
