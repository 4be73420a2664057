Namespace Authentic.Rao.Arbor

    ''' <summary>
    ''' Un index de la trame : ses menus sont posés une fois par occurrence (chaque client, bien ou contact de la fiche,
    ''' ou chaque numéro demandé).
    ''' </summary>
    Public Class Index
        Inherits PartieElement

        Public Sub New(ByVal pCode As String, ByVal pLibelle As String)
            Code = pCode
            Libelle = pLibelle
        End Sub

        Public ReadOnly Property Code As String

        ''' <summary>La question qui demande les occurrences.</summary>
        Public ReadOnly Property Libelle As String

        Public ReadOnly Property Menus As New List(Of Menu)

    End Class

End Namespace
