Namespace Authentic.Rao.Arbor

    ''' <summary>Une réponse d'un menu, numérotée à partir de 1 dans son menu, et les clauses qu'elle insère.</summary>
    Public Class ReponseMenu

        Public Sub New(ByVal pNumero As Integer, ByVal pLibelle As String)
            Numero = pNumero
            Libelle = pLibelle
        End Sub

        Public ReadOnly Property Numero As Integer

        Public ReadOnly Property Libelle As String

        Public ReadOnly Property Clauses As New List(Of Global.Authentic.Rao.Bible.Clause)

    End Class

End Namespace
