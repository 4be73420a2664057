Namespace Authentic.Rao.Arbor

    ''' <summary>
    ''' La trame d'un acte (son arborescence) : ses parties, leurs menus (questions) et index, les réponses des menus
    ''' et les clauses de la bible qu'ils insèrent. Lue par Authentic.Rao.Data.Arbor.FichierArbor.
    ''' </summary>
    Public Class Arbor

        Public ReadOnly Property Parties As New List(Of Partie)

    End Class

End Namespace
