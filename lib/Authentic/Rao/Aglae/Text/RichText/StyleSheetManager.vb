Namespace Authentic.Rao.Aglae.Text.RichText

    ''' <summary>
    ''' Le gestionnaire des feuilles de styles que RaoAglaeProvider expose. RaoVB ne fait que le
    ''' créer : les feuilles elles-mêmes sont <see cref="PelvimexStyleSheet"/> et
    ''' <see cref="FichorgaStyleSheet"/>.
    ''' </summary>
    Public Class StyleSheetManager
    End Class

End Namespace
