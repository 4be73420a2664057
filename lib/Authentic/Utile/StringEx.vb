Namespace Authentic.Utile

    ''' <summary>
    ''' Découpage de chaînes sur un séparateur de plusieurs caractères (vbCrLf, ";", "|"...).
    ''' </summary>
    Public NotInheritable Class StringEx

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Les morceaux de pTexte entre les occurrences de pSeparateur ; Nothing se découpe comme "".
        ''' Par exemple Split("a|b||c", "|") donne {"a", "b", "", "c"}.
        ''' </summary>
        Public Shared Function Split(ByVal pTexte As String, ByVal pSeparateur As String, Optional ByVal pOptions As StringSplitOptions = StringSplitOptions.None) As String()
            Return If(pTexte, "").Split(New String() {pSeparateur}, pOptions)
        End Function

    End Class

End Namespace
