Namespace Authentic.Rao.IO.Units

    ''' <summary>
    ''' Une longueur en twips, l'unité du RTF : 1440 twips par pouce, soit environ 567 par
    ''' centimètre.
    ''' </summary>
    Public Structure Twip

        Public Const ParCentimetre As Double = 1440.0 / 2.54

        Public Sub New(ByVal valeur As Integer)
            Me.Valeur = valeur
        End Sub

        Public ReadOnly Property Valeur As Integer

    End Structure

End Namespace
