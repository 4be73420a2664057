Namespace Authentic.Rao.IO.Text.RichText

    Partial Public Class RichTextFormat

        Partial Public Class DocumentGroup

            ''' <summary>Un paragraphe d'une section : de texte ou un tableau.</summary>
            Public MustInherit Class ParagraphGroup

                ''' <summary>Mise en forme d'un paragraphe, retraits en twips ; Nothing = celle du style.</summary>
                Public Class ParagraphFormattingGroup

                    ''' <summary>
                    ''' Keep the members in this order: the converter sets this enum by casting an
                    ''' alignment's integer value, so the order decides which alignment each number
                    ''' gives.
                    ''' </summary>
                    Public Enum AlignmentKind
                        Left
                        Center
                        Right
                        Justify
                    End Enum

                    ''' <summary>
                    ''' A property left at Nothing takes its value from the style; CompleteFrom is
                    ''' what copies those inherited values in.
                    ''' </summary>
                    Public Property Alignment As AlignmentKind?
                    Public Property FirstLineIndentation As Integer?
                    Public Property LeftIndentation As Integer?

                    ''' <summary>
                    ''' MemberwiseClone copies each field, and these are all Nullable value types,
                    ''' so changing the copy never changes the original.
                    ''' </summary>
                    Public Function Copy() As ParagraphFormattingGroup
                        Return DirectCast(MemberwiseClone(), ParagraphFormattingGroup)
                    End Function

                    ''' <summary>
                    ''' Fills only the values still at Nothing, so values set here win. For example,
                    ''' Alignment Center with LeftIndentation Nothing, completed from Left and 567,
                    ''' stays Center with LeftIndentation 567. A Nothing source changes nothing.
                    ''' </summary>
                    Friend Sub CompleteFrom(ByVal other As ParagraphFormattingGroup)
                        If other Is Nothing Then Return
                        If Not Alignment.HasValue Then Alignment = other.Alignment
                        If Not FirstLineIndentation.HasValue Then FirstLineIndentation = other.FirstLineIndentation
                        If Not LeftIndentation.HasValue Then LeftIndentation = other.LeftIndentation
                    End Sub

                End Class

                ''' <summary>
                ''' Un paragraphe de texte. <see cref="LeadingFormat"/> met en forme le paragraphe et
                ''' sa marque de fin ; chaque texte porte sa propre mise en forme.
                ''' </summary>
                Public Class TextParagraph
                    Inherits ParagraphGroup

                    ''' <summary>
                    ''' The format is stored as given, not copied, so the caller should not keep
                    ''' changing it; Cell passes in its own copy.
                    ''' </summary>
                    Public Sub New(ByVal leadingFormat As FormattingGroup)
                        Me.LeadingFormat = leadingFormat
                    End Sub

                    Public Property LeadingFormat As FormattingGroup
                    Public ReadOnly Property Elements As New List(Of InlineElement)

                    ''' <summary>
                    ''' Each text element gets its own copy of the format, so later changes to the
                    ''' caller's format, such as a cell's shared LeadingFormat, do not reach text
                    ''' already appended.
                    ''' </summary>
                    Friend Function AppendText(ByVal text As String, ByVal format As FormattingGroup) As TextElement
                        Dim e As New TextElement(text, format.Copy())
                        Elements.Add(e)
                        Return e
                    End Function

                End Class

                ''' <summary>Un tableau : ses lignes de cellules.</summary>
                Public Class TableParagraph
                    Inherits ParagraphGroup

                    ''' <summary>
                    ''' Cells read NewLine from the owner to split their text.
                    ''' </summary>
                    Private ReadOnly _owner As RichTextFormat
                    ''' <summary>
                    ''' A template that is never changed here; each row and each cell starts from
                    ''' its own copy.
                    ''' </summary>
                    Private ReadOnly _format As FormattingGroup

                    Friend Sub New(ByVal owner As RichTextFormat, ByVal format As FormattingGroup)
                        _owner = owner
                        _format = format
                    End Sub

                    Public ReadOnly Property Rows As New List(Of Row)

                    ''' <summary>
                    ''' Each row copies the table template, so one row's alignment can be changed
                    ''' without affecting the others.
                    ''' </summary>
                    Public Function AppendRow() As Row
                        Dim r As New Row(Me, _format.Copy())
                        Rows.Add(r)
                        Return r
                    End Function

                    ''' <summary>Position d'une ligne du tableau dans la page ; Nothing = à gauche.</summary>
                    Public Class TableFormattingGroup

                        Public Enum AlignmentKind
                            Left
                            Center
                            Right
                        End Enum

                        ''' <summary>
                        ''' Nothing leaves the row at the left.
                        ''' </summary>
                        Public Property Alignment As AlignmentKind?

                        ''' <summary>
                        ''' A field copy; the single Nullable enum is copied by value.
                        ''' </summary>
                        Public Function Copy() As TableFormattingGroup
                            Return DirectCast(MemberwiseClone(), TableFormattingGroup)
                        End Function

                    End Class

                    ''' <summary>Une ligne ; <see cref="Format"/> en porte l'alignement (TableFormatting).</summary>
                    Public Class Row

                        ''' <summary>
                        ''' Gives AppendCell access to the table's owner and template, since the
                        ''' nested class can read the table's private fields.
                        ''' </summary>
                        Private ReadOnly _table As TableParagraph

                        Friend Sub New(ByVal table As TableParagraph, ByVal format As FormattingGroup)
                            _table = table
                            Me.Format = format
                        End Sub

                        Public Property Format As FormattingGroup
                        Public ReadOnly Property Cells As New List(Of Cell)

                        ''' <summary>
                        ''' The new cell's LeadingFormat comes from the table template, not from
                        ''' this row's Format, so changing a row's format does not affect its new
                        ''' cells.
                        ''' </summary>
                        Public Function AppendCell() As Cell
                            Dim c As New Cell(_table._owner, _table._format.Copy())
                            Cells.Add(c)
                            Return c
                        End Function

                    End Class

                    ''' <summary>
                    ''' Une cellule : sa mise en forme de cellule, et ses paragraphes qui prennent
                    ''' <see cref="LeadingFormat"/> au moment où ils sont ouverts.
                    ''' </summary>
                    Public Class Cell

                        Private ReadOnly _owner As RichTextFormat

                        Friend Sub New(ByVal owner As RichTextFormat, ByVal leadingFormat As FormattingGroup)
                            _owner = owner
                            Me.LeadingFormat = leadingFormat
                        End Sub

                        Public Property CellFormat As New CellFormattingGroup
                        Public Property LeadingFormat As FormattingGroup
                        Public ReadOnly Property Paragraphs As New List(Of TextParagraph)

                        ''' <summary>Ajoute le texte au dernier paragraphe de la cellule ; un saut de ligne du document y commence un paragraphe.</summary>
                        Public Function AppendText(ByVal text As String) As TextInsertion
                            ' The first paragraph is created only when the first text is appended,
                            ' so a cell that never receives text has no paragraphs.
                            If Paragraphs.Count = 0 Then Paragraphs.Add(New TextParagraph(LeadingFormat.Copy()))
                            Dim p As TextParagraph = Paragraphs.Last()
                            ' Nothing counts as empty text. With vbCrLf, "a" & vbCrLf & vbCrLf &
                            ' "b" gives the parts "a", "" and "b": "a" goes to the current last
                            ' paragraph, and two new paragraphs follow, the first empty and the
                            ' second holding "b".
                            Dim parts As String() = If(text, "").Split({_owner.NewLine}, StringSplitOptions.None)
                            Dim e As TextElement = Nothing
                            For i = 0 To parts.Length - 1
                                If i > 0 Then
                                    p = New TextParagraph(LeadingFormat.Copy())
                                    Paragraphs.Add(p)
                                End If
                                ' The first part is always appended, even when empty, so e is
                                ' never Nothing after the loop. A later empty part adds a
                                ' paragraph with no element, and e keeps pointing to an element in
                                ' an earlier paragraph.
                                If parts(i).Length > 0 OrElse i = 0 Then e = p.AppendText(parts(i), LeadingFormat)
                            Next
                            ' Returns the last paragraph opened together with the last element
                            ' appended.
                            Return New TextInsertion(p, e)
                        End Function

                    End Class

                    ''' <summary>
                    ''' Mise en forme d'une cellule : largeur en twips, bordures, trame
                    ''' (<see cref="BackgroundPattern"/> = numéro de couleur de la table des couleurs,
                    ''' <see cref="ShadingHundrethPercent"/> = intensité en centièmes de pour cent).
                    ''' </summary>
                    Public Class CellFormattingGroup

                        Public Property Width As Integer?
                        Public Property BackgroundPattern As Integer?
                        Public Property ShadingHundrethPercent As Integer?
                        Public Property TopBorder As Border
                        Public Property LeftBorder As Border
                        Public Property BottomBorder As Border
                        Public Property RightBorder As Border

                        ''' <summary>
                        ''' Copies each field; the Nullable integers are copied by value, and the
                        ''' border properties are copied as they are.
                        ''' </summary>
                        Public Function Copy() As CellFormattingGroup
                            Return DirectCast(MemberwiseClone(), CellFormattingGroup)
                        End Function

                    End Class

                End Class

            End Class

        End Class

    End Class

End Namespace
