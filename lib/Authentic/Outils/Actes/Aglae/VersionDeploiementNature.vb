Imports Authentic.Configuration.AppConfig

Namespace Authentic.Outils.Actes.Aglae

    ''' <summary>
    ''' La version juridique à partir de laquelle AGLAE est déployé pour une nature d'acte. Elle est
    ''' lue dans la configuration du poste, clé "VersionDeploiementNature.&lt;référence de la nature&gt;",
    ''' valeur "aa.bb.cc" (par exemple 20.19.06).
    ''' </summary>
    Public Class VersionDeploiementNature

        ''' <summary>
        ''' Vrai et la version dans pVersion quand la nature (le code de nature d'un acte, dont on lit
        ''' Reference) a une version de déploiement ; sinon faux et pVersion reste Nothing.
        ''' </summary>
        Public Shared Function TryGetVersionJuridiqueDeploiement(ByVal pCode As Object, ByRef pVersion As Version) As Boolean
            pVersion = Nothing
            If pCode Is Nothing Then Return False
            Dim lValeur As String = Nothing
            If Not ConfigurationManager.Configuration.Parametres.TryGetValue("VersionDeploiementNature." & CStr(pCode.Reference), lValeur) Then
                Return False
            End If
            Return Version.TryParse(lValeur, pVersion)
        End Function

    End Class

End Namespace
