Namespace Authentic.Rao.Arbor

    ''' <summary>
    ''' Une question de la trame : son nom (unique dans la trame), son libellé ("question~aide"), ses réponses,
    ''' et les clauses qu'il insère quelle que soit la réponse.
    ''' </summary>
    Public Class Menu
        Inherits PartieElement

        Public Sub New(ByVal pNom As String, ByVal pLibelle As String)
            Nom = pNom
            Libelle = pLibelle
        End Sub

        Public ReadOnly Property Nom As String

        Public ReadOnly Property Libelle As String

        Public ReadOnly Property Reponses As New List(Of ReponseMenu)

        Public ReadOnly Property Clauses As New List(Of Global.Authentic.Rao.Bible.Clause)

    End Class

End Namespace
