Imports System.Drawing

Namespace Authentic.Rao.Aglae.Text.RichText

    ''' <summary>
    ''' La feuille de styles de base du logiciel. Ses styles reprennent la présentation des
    ''' clauses RTF de la bible : Normal en Times New Roman 12, justifié, retrait de première ligne
    ''' de 1,27 cm (\fi720) ; les variables en bleu (\cf2), les variables télé@ctes en rouge (\cf6).
    ''' </summary>
    Public NotInheritable Class PelvimexStyleSheet

        Private Sub New()
        End Sub

        Public Shared ReadOnly StyleSheet As New StyleSheet("Pelvimex", Nothing)

        Public Shared ReadOnly Normal As Style = StyleSheet.AddStyle(NewNormal())

        ''' <summary>Style de caractère du texte d'une variable.</summary>
        Public Shared ReadOnly Variable As Style = StyleSheet.AddStyle(NewCharacterStyle("Variable", Color.Blue))

        ''' <summary>Style de caractère d'une variable transmise au télé@cte.</summary>
        Public Shared ReadOnly VariableTeleacte As Style = StyleSheet.AddStyle(NewCharacterStyle("Variable teleacte", Color.Red))

        Private Shared Function NewNormal() As Style
            Dim s As New Style("Normal", False)
            s.Font.Name = "Times New Roman"
            s.Font.Size = 12
            s.Font.Bold = False
            s.Font.Italic = False
            s.Font.Underline = False
            s.Paragraph.FirstLineIndentation = 1.27
            s.Paragraph.LeftIndentation = 0
            s.Paragraph.Alignment = Style.AlignmentKind.Justify
            Return s
        End Function

        Private Shared Function NewCharacterStyle(ByVal name As String, ByVal couleur As Color) As Style
            Dim s As New Style(name, True)
            s.Font.Color = couleur
            Return s
        End Function

    End Class

End Namespace
