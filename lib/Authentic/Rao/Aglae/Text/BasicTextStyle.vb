Imports Authentic.Rao.Aglae.Text.RichText

Namespace Authentic.Rao.Aglae.Text

    ''' <summary>
    ''' La mise en forme d'un paragraphe ou d'un texte d'une clause AGLAE : un style de la feuille
    ''' (de paragraphe pour un paragraphe, de caractère ou Nothing pour un texte) et les attributs
    ''' posés directement.
    ''' </summary>
    Public Class BasicTextStyle

        Public Property Style As Style
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Underline As Boolean
        Public Property Visible As Boolean = True

        Public Overridable Function Copy() As BasicTextStyle
            Return DirectCast(MemberwiseClone(), BasicTextStyle)
        End Function

    End Class

End Namespace
