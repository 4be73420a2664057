Imports System.Drawing

Namespace Authentic.Rao.Aglae.Text.RichText

    ''' <summary>
    ''' Un style AGLAE nommé, de paragraphe ou de caractère. Une propriété laissée à Nothing est
    ''' celle du style adapté (<see cref="Adapte"/>) : une feuille de styles adapte ainsi un style
    ''' d'une autre feuille en ne changeant que ce qu'elle redéfinit.
    ''' </summary>
    Public Class Style

        Public Enum AlignmentKind
            Left
            Center
            Right
            Justify
        End Enum

        Public Sub New(ByVal name As String, ByVal isCharacterStyle As Boolean)
            Me.Name = name
            Me.IsCharacterStyle = isCharacterStyle
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property IsCharacterStyle As Boolean

        ''' <summary>Le style que celui-ci adapte, Nothing pour un style de base.</summary>
        Public Property Adapte As Style

        Public ReadOnly Property Font As New FontProperties
        Public ReadOnly Property Paragraph As New ParagraphProperties

        ''' <summary>Police, taille (points) et attributs ; Nothing = valeur du style adapté.</summary>
        Public Class FontProperties
            Public Property Name As String
            Public Property Size As Single?
            Public Property Bold As Boolean?
            Public Property Italic As Boolean?
            Public Property Underline As Boolean?
            Public Property Color As Color?
        End Class

        ''' <summary>Retraits en centimètres et alignement ; Nothing = valeur du style adapté.</summary>
        Public Class ParagraphProperties
            Public Property FirstLineIndentation As Double?
            Public Property LeftIndentation As Double?
            Public Property Alignment As AlignmentKind?
        End Class

        ''' <summary>Les propriétés de police effectives, complétées par la chaîne des styles adaptés.</summary>
        Public Function EffectiveFont() As FontProperties
            Dim f As New FontProperties
            Dim s As Style = Me
            While s IsNot Nothing
                If f.Name Is Nothing Then f.Name = s.Font.Name
                If Not f.Size.HasValue Then f.Size = s.Font.Size
                If Not f.Bold.HasValue Then f.Bold = s.Font.Bold
                If Not f.Italic.HasValue Then f.Italic = s.Font.Italic
                If Not f.Underline.HasValue Then f.Underline = s.Font.Underline
                If Not f.Color.HasValue Then f.Color = s.Font.Color
                s = s.Adapte
            End While
            Return f
        End Function

        ''' <summary>Les propriétés de paragraphe effectives, complétées par la chaîne des styles adaptés.</summary>
        Public Function EffectiveParagraph() As ParagraphProperties
            Dim p As New ParagraphProperties
            Dim s As Style = Me
            While s IsNot Nothing
                If Not p.FirstLineIndentation.HasValue Then p.FirstLineIndentation = s.Paragraph.FirstLineIndentation
                If Not p.LeftIndentation.HasValue Then p.LeftIndentation = s.Paragraph.LeftIndentation
                If Not p.Alignment.HasValue Then p.Alignment = s.Paragraph.Alignment
                s = s.Adapte
            End While
            Return p
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

End Namespace
