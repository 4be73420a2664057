Imports System.Drawing

Namespace Authentic.Windows.Forms

    ''' <summary>
    ''' Un bouton qui garde, avec sa position, la référence (panneau de commandes, fenêtre) à laquelle
    ''' le concepteur l'a ancré ; c'est son Anchor qui le place quand son parent change de taille.
    ''' </summary>
    Public Class Button
        Inherits System.Windows.Forms.Button

        Public Enum AnchorReferenceType
            None
            CommandsPanel_BottomCenter
        End Enum

        Public Property AnchorReference As AnchorReferenceType
        Public Property AnchorReferencePoint As Point
        Public Property AnchorHorizontalRelativeReference As Single
        Public Property AnchorVerticalRelativeReference As Single
        ''' <summary>Le libellé qui accompagne le bouton, s'il y en a un.</summary>
        Public Property Label As System.Windows.Forms.Label

    End Class

End Namespace
