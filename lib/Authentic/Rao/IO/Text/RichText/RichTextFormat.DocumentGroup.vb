Imports System.Drawing

Namespace Authentic.Rao.IO.Text.RichText

    Partial Public Class RichTextFormat

        ''' <summary>Le corps du document : ses sections.</summary>
        Partial Public Class DocumentGroup

            Friend Sub New(ByVal owner As RichTextFormat)
                Me.Owner = owner
            End Sub

            Friend ReadOnly Property Owner As RichTextFormat

            Public ReadOnly Property Sections As New List(Of SectionGroup)

            ''' <summary>Ajoute une section à la fin du document (un saut de section la sépare de la précédente).</summary>
            Public Function AppendSection() As SectionGroup
                Dim s As New SectionGroup(Owner)
                Sections.Add(s)
                Return s
            End Function

            ''' <summary>Ajoute les paragraphes de <paramref name="other"/> à la fin de la dernière section.</summary>
            Public Sub Merge(ByVal other As DocumentGroup)
                Dim cible As SectionGroup = If(Sections.LastOrDefault(), AppendSection())
                For Each s In other.Sections.ToList()
                    cible.Paragraphs.AddRange(s.Paragraphs)
                    s.Paragraphs.Clear()
                Next
            End Sub

            ''' <summary>
            ''' Une section. Ce qu'on y ajoute prend la mise en forme <see cref="TrailingFormat"/>,
            ''' celle de la fin de la section.
            ''' </summary>
            Public Class SectionGroup

                Private ReadOnly _owner As RichTextFormat

                Friend Sub New(ByVal owner As RichTextFormat)
                    _owner = owner
                    TrailingFormat = owner.Header.StyleSheet.BuiltInStyles.Normal.InstantiateFormat()
                End Sub

                Public ReadOnly Property Paragraphs As New List(Of ParagraphGroup)
                Public Property TrailingFormat As FormattingGroup

                Public Function AppendTextParagraph() As ParagraphGroup.TextParagraph
                    Dim p As New ParagraphGroup.TextParagraph(TrailingFormat.Copy())
                    Paragraphs.Add(p)
                    Return p
                End Function

                Public Function AppendTableParagraph() As ParagraphGroup.TableParagraph
                    Dim t As New ParagraphGroup.TableParagraph(_owner, TrailingFormat.Copy())
                    Paragraphs.Add(t)
                    Return t
                End Function

                ''' <summary>
                ''' Ajoute le texte au dernier paragraphe (un paragraphe est ouvert si la section
                ''' finit par un tableau ou n'a rien) ; chaque saut de ligne du document
                ''' (<see cref="RichTextFormat.NewLine"/>) y commence un nouveau paragraphe.
                ''' </summary>
                Public Function AppendText(ByVal text As String) As TextInsertion
                    Dim p = TryCast(Paragraphs.LastOrDefault(), ParagraphGroup.TextParagraph)
                    If p Is Nothing Then p = AppendTextParagraph()
                    Dim parts As String() = If(text, "").Split({_owner.NewLine}, StringSplitOptions.None)
                    Dim e As TextElement = Nothing
                    For i = 0 To parts.Length - 1
                        If i > 0 Then p = AppendTextParagraph()
                        If parts(i).Length > 0 OrElse i = 0 Then e = p.AppendText(parts(i), TrailingFormat)
                    Next
                    Return New TextInsertion(p, e)
                End Function

            End Class

            ''' <summary>Le paragraphe où un texte a été ajouté, et ce texte.</summary>
            Public Class TextInsertion

                Friend Sub New(ByVal paragraph As ParagraphGroup.TextParagraph, ByVal text As TextElement)
                    Me.Paragraph = paragraph
                    Me.Text = text
                End Sub

                Public ReadOnly Property Paragraph As ParagraphGroup.TextParagraph
                Public ReadOnly Property Text As TextElement

            End Class

            ''' <summary>Un élément du contenu d'un paragraphe.</summary>
            Public MustInherit Class InlineElement
            End Class

            ''' <summary>Un texte d'une seule mise en forme.</summary>
            Public Class TextElement
                Inherits InlineElement

                Public Sub New(ByVal value As String, ByVal format As FormattingGroup)
                    Me.Value = value
                    Me.Format = format
                End Sub

                Public Property Value As String
                Public Property Format As FormattingGroup

            End Class

            ''' <summary>Le début ou la fin d'un signet.</summary>
            Public Class BookmarkElement
                Inherits InlineElement

                Public Sub New(ByVal name As String, ByVal isStart As Boolean)
                    Me.Name = name
                    Me.IsStart = isStart
                End Sub

                Public ReadOnly Property Name As String
                Public ReadOnly Property IsStart As Boolean

            End Class

            ''' <summary>
            ''' Le début d'un champ (son instruction, HYPERLINK ou ADDIN par exemple) ou sa fin : ce
            ''' qui est entre les deux, paragraphes et tableaux compris, est le résultat du champ.
            ''' </summary>
            Public Class FieldElement
                Inherits InlineElement

                Public Sub New(ByVal instruction As String, ByVal format As FormattingGroup)
                    Me.Instruction = instruction
                    Me.Format = format
                End Sub

                ''' <summary>L'instruction du champ, Nothing pour la fin du champ.</summary>
                Public ReadOnly Property Instruction As String
                Public ReadOnly Property Format As FormattingGroup

                Public ReadOnly Property IsStart As Boolean
                    Get
                        Return Instruction IsNot Nothing
                    End Get
                End Property

            End Class

            ''' <summary>
            ''' Une mise en forme : un style et ce qui y est ajouté pour les caractères, le
            ''' paragraphe et le tableau. Une propriété laissée à Nothing est celle du style.
            ''' </summary>
            Public Class FormattingGroup

                Public Sub New(ByVal style As HeaderGroup.StyleSheetGroup.StyleGroup)
                    Me.Style = style
                End Sub

                Public Property Style As HeaderGroup.StyleSheetGroup.StyleGroup
                Public Property CharacterFormatting As New CharacterFormattingGroup
                Public Property ParagraphFormatting As New ParagraphGroup.ParagraphFormattingGroup
                Public Property TableFormatting As New ParagraphGroup.TableParagraph.TableFormattingGroup

                Public Function Copy() As FormattingGroup
                    Return New FormattingGroup(Style) With {
                        .CharacterFormatting = CharacterFormatting.Copy(),
                        .ParagraphFormatting = ParagraphFormatting.Copy(),
                        .TableFormatting = TableFormatting.Copy()}
                End Function

                ''' <summary>Complète cette mise en forme par <paramref name="completion"/> et la rend.</summary>
                Public Function Complete(ByVal completion As Action(Of FormattingGroup)) As FormattingGroup
                    completion(Me)
                    Return Me
                End Function

                ''' <summary>La mise en forme des caractères, complétée par celle du style et des styles dont il dérive.</summary>
                Friend Function ResolveCharacterFormatting() As CharacterFormattingGroup
                    Dim c As CharacterFormattingGroup = CharacterFormatting.Copy()
                    Dim s = Style
                    While s IsNot Nothing
                        c.CompleteFrom(s.CharacterFormatting)
                        s = s.BasedOn
                    End While
                    Return c
                End Function

                ''' <summary>La mise en forme du paragraphe, complétée par celle du style et des styles dont il dérive.</summary>
                Friend Function ResolveParagraphFormatting() As ParagraphGroup.ParagraphFormattingGroup
                    Dim p As ParagraphGroup.ParagraphFormattingGroup = ParagraphFormatting.Copy()
                    Dim s = Style
                    While s IsNot Nothing
                        p.CompleteFrom(s.ParagraphFormatting)
                        s = s.BasedOn
                    End While
                    Return p
                End Function

            End Class

            ''' <summary>Mise en forme des caractères ; Nothing = celle du style.</summary>
            Public Class CharacterFormattingGroup

                Public Property FontInfo As HeaderGroup.FontInfo
                ''' <summary>Taille en points.</summary>
                Public Property Size As Single?
                Public Property Bold As Boolean?
                Public Property Italic As Boolean?
                Public Property Underline As Boolean?
                Public Property Visible As Boolean?
                Public Property Color As Color?

                Public Function Copy() As CharacterFormattingGroup
                    Return DirectCast(MemberwiseClone(), CharacterFormattingGroup)
                End Function

                ''' <summary>Donne à chaque propriété non définie la valeur de <paramref name="other"/>.</summary>
                Friend Sub CompleteFrom(ByVal other As CharacterFormattingGroup)
                    If other Is Nothing Then Return
                    If FontInfo Is Nothing Then FontInfo = other.FontInfo
                    If Not Size.HasValue Then Size = other.Size
                    If Not Bold.HasValue Then Bold = other.Bold
                    If Not Italic.HasValue Then Italic = other.Italic
                    If Not Underline.HasValue Then Underline = other.Underline
                    If Not Visible.HasValue Then Visible = other.Visible
                    If Not Color.HasValue Then Color = other.Color
                End Sub

                Friend Function SameAs(ByVal other As CharacterFormattingGroup) As Boolean
                    Return other IsNot Nothing AndAlso
                        If(FontInfo?.Name, "") = If(other.FontInfo?.Name, "") AndAlso
                        Nullable.Equals(Size, other.Size) AndAlso Nullable.Equals(Bold, other.Bold) AndAlso
                        Nullable.Equals(Italic, other.Italic) AndAlso Nullable.Equals(Underline, other.Underline) AndAlso
                        Nullable.Equals(Visible, other.Visible) AndAlso Nullable.Equals(Color, other.Color)
                End Function

            End Class

            ''' <summary>Une bordure de cellule.</summary>
            Public Class Border

                Public Enum LineKind
                    SingleLine
                End Enum

                ''' <summary><paramref name="width"/> : épaisseur en twips, Nothing pour le trait fin (10 twips).</summary>
                Public Sub New(ByVal kind As LineKind, ByVal width As Integer?)
                    Me.Kind = kind
                    Me.Width = width
                End Sub

                Public ReadOnly Property Kind As LineKind
                Public ReadOnly Property Width As Integer?

            End Class

        End Class

    End Class

End Namespace
