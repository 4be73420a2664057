Namespace Authentic.Rao.Arbor

    ''' <summary>Un élément d'une partie de la trame : un Menu, ou un Index qui répète ses menus.</summary>
    Public MustInherit Class PartieElement

    End Class

End Namespace
