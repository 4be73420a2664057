Namespace Authentic.Windows.Forms

    Public NotInheritable Class ClipboardEx

        Private Sub New()
        End Sub

        ''' <summary>Le texte RTF du presse-papiers, ou "" s'il n'en contient pas.</summary>
        Public Shared Function GetRtf() As String
            If Not System.Windows.Forms.Clipboard.ContainsText(System.Windows.Forms.TextDataFormat.Rtf) Then Return ""
            Return System.Windows.Forms.Clipboard.GetText(System.Windows.Forms.TextDataFormat.Rtf)
        End Function

    End Class

End Namespace
