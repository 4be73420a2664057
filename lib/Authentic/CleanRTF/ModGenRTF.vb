Imports System.Text.RegularExpressions

Namespace CleanRTF

    Public Module ModGenRTF

        ''' <summary>
        ''' Les mots de contrôle de suivi des révisions que Word ajoute à chaque enregistrement
        ''' (\insrsid, \charrsid, \pararsid...) et sa table {\*\rsidtbl ...}.
        ''' </summary>
        Private ReadOnly Rsid As New Regex("\\(?:insrsid|charrsid|pararsid|sectrsid|tblrsid|delrsid|styrsid|rsidroot|rsid)(?![a-z])-?\d* ?", RegexOptions.Compiled)
        Private ReadOnly TableRsid As New Regex("\{\\\*\\rsidtbl[^{}]*\}", RegexOptions.Compiled)
        Private ReadOnly GroupeVide As New Regex("(?<!\\)\{\}", RegexOptions.Compiled)

        ''' <summary>
        ''' Nettoie un RTF de Word : retire le suivi des révisions (identifiants de session rsid et
        ''' leur table), qui change à chaque enregistrement sans changer le texte, puis les groupes
        ''' devenus vides. Deux enregistrements d'un même texte donnent ainsi le même RTF.
        ''' </summary>
        Public Function NettoyerRtf(ByVal rtf As String) As String
            If String.IsNullOrEmpty(rtf) Then Return rtf
            Dim s As String = TableRsid.Replace(rtf, "")
            s = Rsid.Replace(s, AddressOf SansRsid)
            Dim avant As String
            Do
                avant = s
                s = GroupeVide.Replace(s, "")
            Loop While s <> avant
            Return s
        End Function

        ''' <summary>
        ''' Retire un mot de contrôle rsid. S'il suit un autre mot de contrôle et finissait par l'espace
        ''' qui le délimite, cet espace reste : "\pard\pararsid5 a" donne "\pard a".
        ''' </summary>
        Private Function SansRsid(ByVal m As Match) As String
            If Not m.Value.EndsWith(" ") Then Return ""
            Dim s As String = m.Result("$`")
            Dim i As Integer = s.Length - 1
            While i >= 0 AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "-"c)
                i -= 1
            End While
            Return If(i >= 0 AndAlso i < s.Length - 1 AndAlso s(i) = "\"c, " ", "")
        End Function

    End Module

End Namespace
