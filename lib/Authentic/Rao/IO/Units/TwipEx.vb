Imports System.Runtime.CompilerServices

Namespace Authentic.Rao.IO.Units

    ''' <summary>
    ''' Conversions entre twips et centimètres (RTF d'un côté, styles AGLAE de l'autre).
    ''' </summary>
    Public Module TwipEx

        <Extension()>
        Public Function AsTwip(ByVal valeur As Integer) As Twip
            Return New Twip(valeur)
        End Function

        <Extension()>
        Public Function AsCentimeter(ByVal valeur As Twip) As Double
            Return valeur.Valeur / Twip.ParCentimetre
        End Function

        ''' <summary>Le nombre de twips le plus proche d'une longueur en centimètres.</summary>
        Public Function FromCentimeter(ByVal centimetres As Double) As Twip
            Return New Twip(CInt(Math.Round(centimetres * Twip.ParCentimetre)))
        End Function

    End Module

End Namespace
