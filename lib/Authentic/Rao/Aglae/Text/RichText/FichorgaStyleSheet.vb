Namespace Authentic.Rao.Aglae.Text.RichText

    ''' <summary>
    ''' La feuille de styles de l'étude : elle adapte <see cref="PelvimexStyleSheet"/>, dont elle
    ''' reprend tout ce qu'elle ne redéfinit pas.
    ''' </summary>
    Public NotInheritable Class FichorgaStyleSheet

        Private Sub New()
        End Sub

        Public Shared ReadOnly StyleSheet As New StyleSheet("Fichorga", PelvimexStyleSheet.StyleSheet)

        ''' <summary>Le style Normal de l'étude.</summary>
        Public Shared ReadOnly Normal As Style = StyleSheet.GetStyleAdapteOf(PelvimexStyleSheet.Normal)

    End Class

End Namespace
