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
            s = Rsid.Replace(s, "")
            Dim avant As String
            Do
                avant = s
                s = GroupeVide.Replace(s, "")
            Loop While s <> avant
            Return s
        End Function

    End Module

End Namespace
