Imports System.Drawing

Namespace Authentic.Windows.Forms

    ''' <summary>
    ''' Un libellé qui garde, avec sa position, la référence (la fenêtre, ou aucune) à laquelle le
    ''' concepteur l'a ancré ; c'est son Anchor qui le place quand son parent change de taille.
    ''' </summary>
    Public Class Label
        Inherits System.Windows.Forms.Label

        Public Enum AnchorReferenceType
            None
            Form
        End Enum

        Public Property AnchorReference As AnchorReferenceType
        Public Property AnchorReferencePoint As Point
        Public Property AnchorHorizontalRelativeReference As Single
        Public Property AnchorVerticalRelativeReference As Single
        ''' <summary>Le libellé lié à celui-ci, s'il y en a un.</summary>
        Public Property Label As System.Windows.Forms.Label

    End Class

End Namespace
