Imports System.Text
Imports Authentic.Rao.Text

Namespace Authentic.Rao.IO.Text.RichText

    ''' <summary>
    ''' Met un texte riche à plat : ses paragraphes séparés par son saut de ligne, chaque variable
    ''' remplacée par son texte par défaut.
    ''' </summary>
    Public Class RichTextToTextConverter

        Private Sub New(ByVal value As String)
            Me.Value = value
        End Sub

        ''' <summary>Le texte obtenu, Nothing pour un texte riche Nothing.</summary>
        Public ReadOnly Property Value As String

        Public Shared Function ToText(Of T)(ByVal text As IReadOnlyRichText(Of T)) As RichTextToTextConverter
            If text Is Nothing Then Return New RichTextToTextConverter(Nothing)
            Dim sb As New StringBuilder()
            Append(sb, text)
            Return New RichTextToTextConverter(sb.ToString())
        End Function

        Private Shared Sub Append(Of T)(ByVal sb As StringBuilder, ByVal text As IReadOnlyRichText(Of T))
            For i = 0 To text.Paragraphs.Count - 1
                If i > 0 Then sb.Append(text.NewLine)
                For Each e In text.Paragraphs(i).Elements
                    Dim run = TryCast(e, TextRun(Of T))
                    If run IsNot Nothing Then
                        sb.Append(run.Text)
                    Else
                        Dim content = DirectCast(e, IVariable(Of T)).Content
                        If content IsNot Nothing Then Append(sb, content)
                    End If
                Next
            Next
        End Sub

    End Class

End Namespace
