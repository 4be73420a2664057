Imports System.Drawing
Imports System.Text
Imports DocumentGroup = Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup
Imports ParagraphGroup = Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup
Imports FontInfo = Authentic.Rao.IO.Text.RichText.RichTextFormat.HeaderGroup.FontInfo
Imports AlignmentKind = Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind

Namespace Authentic.Rao.IO.Text.RichText

    ''' <summary>
    ''' Lit un texte RTF dans un <see cref="RichTextFormat"/> : jeu de caractères, polices,
    ''' couleurs, styles, paragraphes, tableaux, sections, et la mise en forme courante (gras,
    ''' italique, souligné, masqué, police, taille, couleur, alignement, retraits). Le résultat des
    ''' champs est gardé comme texte ; les destinations que le modèle ne représente pas (images,
    ''' en-têtes, notes, informations...) sont sautées.
    ''' </summary>
    Friend Class RtfParser

        ''' <summary>
        ''' Where plain text and some control words go in the current group. Corps builds document
        ''' paragraphs. Polices and Couleurs fill the font and color tables. Styles marks the
        ''' stylesheet group, whose subgroups become EntreeStyle. Ignoree drops everything until its
        ''' group closes.
        ''' </summary>
        Private Enum Destination
            Corps
            Ignoree
            Polices
            Couleurs
            Styles
            EntreeStyle
        End Enum

        ''' <summary>
        ''' Collects one stylesheet entry while its group is open: the number from \s or \cs,
        ''' whether \cs made it a character style, and the name text. FinGroupe turns it into a
        ''' style when the entry's outermost group closes.
        ''' </summary>
        Private Class EntreeStyle
            Public Numero As Integer
            Public Caractere As Boolean
            Public ReadOnly Nom As New StringBuilder()
        End Class

        ''' <summary>
        ''' State for one brace group. Each '{' pushes it on _pile and works on a copy, and each '}'
        ''' pops it back, so formatting set inside a group ends with that group.
        ''' </summary>
        Private Class Etat
            Public Dest As Destination
            Public Car As New DocumentGroup.CharacterFormattingGroup
            Public Para As New ParagraphGroup.ParagraphFormattingGroup
            Public NumeroStyle As Integer
            Public DansTableau As Boolean
            Public Uc As Integer = 1
            Public Entree As EntreeStyle

            ''' <summary>
            ''' MemberwiseClone would share the formatting objects, so Car and Para are copied
            ''' explicitly; otherwise a \b in a nested group would also change the parent. Entree
            ''' stays shared, so nested groups of one style entry add to the same name.
            ''' </summary>
            Public Function Copy() As Etat
                Dim e = DirectCast(MemberwiseClone(), Etat)
                e.Car = Car.Copy()
                e.Para = Para.Copy()
                Return e
            End Function
        End Class

        Private ReadOnly _rtf As RichTextFormat
        Private ReadOnly _texte As String
        Private _pos As Integer
        Private _etat As New Etat
        Private ReadOnly _pile As New Stack(Of Etat)
        ''' <summary>
        ''' Set by \* and consumed by the very next control word only.
        ''' </summary>
        Private _asterisque As Boolean
        Private _aSauter As Integer
        ''' <summary>
        ''' Decodes \'hh bytes. It starts from the header's character set and is replaced when
        ''' \ansicpg is read.
        ''' </summary>
        Private _encodage As Encoding

        ''' <summary>
        ''' Font number to font, filled as each font table entry ends with ';'.
        ''' </summary>
        Private ReadOnly _polices As New Dictionary(Of Integer, FontInfo)
        Private _policeCourante As Integer
        Private ReadOnly _nomPolice As New StringBuilder()
        ''' <summary>
        ''' Color table in order of appearance, so its index is the \cf number; a typical table's
        ''' first entry has no components and is stored as Nothing.
        ''' </summary>
        Private ReadOnly _couleurs As New List(Of Color?)
        ''' <summary>
        ''' Components of the color entry being read. Each stays Nothing until its control word
        ''' appears, and all three are reset after each ';'.
        ''' </summary>
        Private _rouge, _vert, _bleu As Integer?

        Private _section As DocumentGroup.SectionGroup
        Private _para As ParagraphGroup.TextParagraph
        Private _table As ParagraphGroup.TableParagraph
        ''' <summary>
        ''' Paragraphs closed inside the current cell (marked \intbl) until \cell moves them into
        ''' _cellules.
        ''' </summary>
        Private _parasCellule As New List(Of ParagraphGroup.TextParagraph)
        ''' <summary>
        ''' Cells of the current row, each a list of paragraphs, until \row turns them into a table
        ''' row and clears the list.
        ''' </summary>
        Private ReadOnly _cellules As New List(Of List(Of ParagraphGroup.TextParagraph))
        ''' <summary>
        ''' Cell definitions from \cellx since the last \trowd; FinLigne matches them to cells by
        ''' position.
        ''' </summary>
        Private ReadOnly _defsCellules As New List(Of ParagraphGroup.TableParagraph.CellFormattingGroup)
        ''' <summary>
        ''' Definition being filled by border and shading words before its \cellx.
        ''' </summary>
        Private _defCellule As New ParagraphGroup.TableParagraph.CellFormattingGroup
        ''' <summary>
        ''' Last \clbrdrX word; it tells PoserBordure which side the next border style or width
        ''' applies to.
        ''' </summary>
        Private _bordure As String
        Private _largeurBordure As Integer?
        ''' <summary>
        ''' Right edge of the previous \cellx. Widths are differences between these absolute
        ''' positions.
        ''' </summary>
        Private _xPrecedent As Integer
        Private _alignementLigne As ParagraphGroup.TableParagraph.TableFormattingGroup.AlignmentKind?

        Private Sub New(ByVal texte As String, ByVal rtf As RichTextFormat)
            _texte = texte
            _rtf = rtf
            _encodage = rtf.Header.CharacterSet.Encoding
        End Sub

        ''' <summary>
        ''' Fills rtf in place from the RTF text; the parser object lives only for this call.
        ''' </summary>
        Public Shared Sub Parse(ByVal texte As String, ByVal rtf As RichTextFormat)
            Dim p As New RtfParser(texte, rtf)
            p.Lire()
        End Sub

        ''' <summary>
        ''' Single pass over the text. Braces push and pop Etat, backslashes go to LireControle, and
        ''' bare CR and LF are skipped. Any other character is text for the current destination.
        ''' </summary>
        Private Sub Lire()
            While _pos < _texte.Length
                Dim c As Char = _texte(_pos)
                Select Case c
                    Case "{"c
                        _pos += 1
                        _pile.Push(_etat)
                        _etat = _etat.Copy()
                        ' A group opened directly inside the stylesheet is one style entry. It
                        ' gets a fresh EntreeStyle and empty formatting, so the entry's \b, \fs
                        ' and other words describe the style instead of inheriting the body's
                        ' formatting.
                        If _etat.Dest = Destination.Styles Then
                            _etat.Dest = Destination.EntreeStyle
                            _etat.Entree = New EntreeStyle()
                            _etat.Car = New DocumentGroup.CharacterFormattingGroup
                            _etat.Para = New ParagraphGroup.ParagraphFormattingGroup
                        End If
                    Case "}"c
                        _pos += 1
                        FinGroupe()
                    Case "\"c
                        LireControle()
                    Case ChrW(13), ChrW(10)
                        _pos += 1
                    Case Else
                        _pos += 1
                        Texte(c.ToString())
                End Select
            End While
            ' Text after the last \par still becomes a paragraph; an open paragraph with no
            ' elements is dropped.
            If _para IsNot Nothing AndAlso _para.Elements.Count > 0 Then FinParagraphe()
            ' The document always has at least one section, even for empty input.
            If _rtf.Document.Sections.Count = 0 Then _rtf.Document.AppendSection()
        End Sub

        Private Sub FinGroupe()
            ' An unmatched '}' is ignored. Only the outermost group of a style entry (whose parent
            ' is not an entry) adds the style, with the formatting collected in that group; inner
            ' groups of the entry just pop.
            If _pile.Count = 0 Then Return
            Dim parent As Etat = _pile.Pop()
            If _etat.Dest = Destination.EntreeStyle AndAlso parent.Dest <> Destination.EntreeStyle Then
                Dim e = _etat.Entree
                ' The name is the trimmed text before the trailing ';': ' Heading 1;' gives
                ' 'Heading 1'.
                Dim st = _rtf.Header.StyleSheet.AddStyle(e.Nom.ToString().Trim().TrimEnd(";"c), e.Caractere, e.Numero)
                st.CharacterFormatting = _etat.Car
                st.ParagraphFormatting = _etat.Para
            End If
            _etat = parent
        End Sub

        Private Sub LireControle()
            _pos += 1
            If _pos >= _texte.Length Then Return
            Dim c As Char = _texte(_pos)
            ' A non-letter after '\' is a control symbol: a \'hh byte, the \* marker, an escaped
            ' brace or backslash, \~ non-breaking space, \_ non-breaking hyphen, or a backslash
            ' before a line break, which counts as \par. Other symbols are consumed without
            ' effect.
            If Not Char.IsLetter(c) Then
                _pos += 1
                Select Case c
                    Case "'"c
                        ' Takes up to two hex digits and decodes that single byte through
                        ' _encodage, so the resulting character depends on the current code page.
                        Dim h As String = _texte.Substring(_pos, Math.Min(2, _texte.Length - _pos))
                        _pos += h.Length
                        Texte(_encodage.GetString({Convert.ToByte(h, 16)}))
                    Case "*"c
                        _asterisque = True
                    Case "\"c, "{"c, "}"c
                        Texte(c.ToString())
                    Case "~"c
                        Texte(ChrW(160))
                    Case "_"c
                        Texte(ChrW(8209))
                    Case ChrW(13), ChrW(10)
                        Mot("par", False, 0)
                End Select
                Return
            End If
            Dim debut As Integer = _pos
            While _pos < _texte.Length AndAlso Char.IsLetter(_texte(_pos))
                _pos += 1
            End While
            ' Control word letters, then an optional signed decimal parameter: \fs24 gives word fs
            ' and parameter 24, and \li-360 gives -360.
            Dim motCle As String = _texte.Substring(debut, _pos - debut)
            Dim debutParam As Integer = _pos
            If _pos < _texte.Length AndAlso _texte(_pos) = "-"c Then _pos += 1
            While _pos < _texte.Length AndAlso Char.IsDigit(_texte(_pos))
                _pos += 1
            End While
            ' A '-' with no digits after it is consumed but is not a parameter, so aParam is False
            ' and param is 0.
            Dim aParam As Boolean = _pos > debutParam AndAlso _texte(_pos - 1) <> "-"c
            Dim param As Integer = If(aParam, Integer.Parse(_texte.Substring(debutParam, _pos - debutParam)), 0)
            ' One space after a control word is its delimiter, not text.
            If _pos < _texte.Length AndAlso _texte(_pos) = " "c Then _pos += 1
            Mot(motCle, aParam, param)
        End Sub

        ''' <summary>
        ''' Groups whose whole content is skipped, including field instructions. Field results are
        ''' not in this set, so they stay in the body as plain text.
        ''' </summary>
        Private Shared ReadOnly DestinationsIgnorees As New HashSet(Of String) From {
            "info", "pict", "object", "header", "headerl", "headerr", "headerf", "footer", "footerl", "footerr", "footerf",
            "fldinst", "footnote", "annotation", "listtable", "listoverridetable", "revtbl", "rsidtbl", "xmlnstbl",
            "themedata", "colorschememapping", "latentstyles", "datastore", "generator", "pgdsctbl", "userprops",
            "docvar", "nonshppict", "shp", "shpinst", "bkmkstart", "bkmkend", "atnid", "atnauthor", "filetbl"}

        Private Sub Mot(ByVal mot As String, ByVal aParam As Boolean, ByVal param As Integer)
            ' \* is read and cleared before anything else, so it affects this word only. Inside an
            ' ignored group every word is dropped. \* before any word but \cs ignores the rest of
            ' the group; \*\cs is kept because the stylesheet marks character styles that way.
            Dim asterisque As Boolean = _asterisque
            _asterisque = False
            If _etat.Dest = Destination.Ignoree Then Return
            If asterisque AndAlso mot <> "cs" Then
                _etat.Dest = Destination.Ignoree
                Return
            End If
            If DestinationsIgnorees.Contains(mot) Then
                _etat.Dest = Destination.Ignoree
                Return
            End If
            Dim car = _etat.Car
            Dim para = _etat.Para
            Select Case mot
                Case "fonttbl" : _etat.Dest = Destination.Polices
                Case "colortbl" : _etat.Dest = Destination.Couleurs
                Case "stylesheet" : _etat.Dest = Destination.Styles
                Case "ansicpg"
                    _rtf.Header.CharacterSet.CodePage = param
                    _encodage = _rtf.Header.CharacterSet.Encoding
                Case "uc" : _etat.Uc = param
                Case "u"
                    Texte(ChrW(If(param < 0, param + 65536, param)))
                    _aSauter = _etat.Uc
                Case "f"
                    ' Inside the font table, \f starts an entry whose name is the text up to ';'.
                    ' Elsewhere it selects a font already read, and an unknown number leaves the
                    ' font unchanged.
                    If _etat.Dest = Destination.Polices Then
                        _policeCourante = param
                        _nomPolice.Clear()
                    Else
                        Dim fi As FontInfo = Nothing
                        If _polices.TryGetValue(param, fi) Then car.FontInfo = fi
                    End If
                Case "red" : _rouge = param
                Case "green" : _vert = param
                Case "blue" : _bleu = param
                Case "s"
                    ' In a style entry \s numbers the style; in the body it chooses the paragraph
                    ' style used when the paragraph is created and closed.
                    If _etat.Dest = Destination.EntreeStyle Then _etat.Entree.Numero = param Else _etat.NumeroStyle = param
                Case "cs"
                    If _etat.Dest = Destination.EntreeStyle Then
                        _etat.Entree.Numero = param
                        _etat.Entree.Caractere = True
                    End If
                ' Replaces the object instead of clearing it, so copies already given to
                ' paragraphs and the parent group's formatting are unaffected.
                Case "plain" : _etat.Car = New DocumentGroup.CharacterFormattingGroup
                Case "b" : car.Bold = Not aParam OrElse param <> 0
                Case "i" : car.Italic = Not aParam OrElse param <> 0
                Case "ul" : car.Underline = Not aParam OrElse param <> 0
                Case "ulnone" : car.Underline = False
                ' \v alone hides text (Visible False); only \v0 makes it visible.
                Case "v" : car.Visible = aParam AndAlso param = 0
                ' Size is in half-points: \fs24 gives 12.
                Case "fs" : car.Size = param / 2.0F
                ' \cf0 and numbers past the table give no color; otherwise the table entry is
                ' used, which may itself be Nothing.
                Case "cf" : car.Color = If(param > 0 AndAlso param < _couleurs.Count, _couleurs(param), Nothing)
                ' Resets paragraph formatting, the style number and the in-table flag, so a table
                ' paragraph must repeat \intbl after \pard.
                Case "pard"
                    _etat.Para = New ParagraphGroup.ParagraphFormattingGroup
                    _etat.NumeroStyle = 0
                    _etat.DansTableau = False
                Case "ql" : para.Alignment = AlignmentKind.Left
                Case "qc" : para.Alignment = AlignmentKind.Center
                Case "qr" : para.Alignment = AlignmentKind.Right
                Case "qj" : para.Alignment = AlignmentKind.Justify
                Case "fi" : para.FirstLineIndentation = param
                Case "li" : para.LeftIndentation = param
                Case "intbl" : _etat.DansTableau = True
                ' \par only closes a paragraph in the body; elsewhere it is ignored.
                Case "par" : If _etat.Dest = Destination.Corps Then FinParagraphe()
                Case "sect"
                    ' A section break closes any open paragraph, starts a new section and ends the
                    ' current table.
                    If _para IsNot Nothing Then FinParagraphe()
                    _section = _rtf.Document.AppendSection()
                    _table = Nothing
                Case "tab" : Texte(vbTab)
                Case "line" : Texte(vbLf)
                Case "emdash" : Texte(ChrW(8212))
                Case "endash" : Texte(ChrW(8211))
                Case "bullet" : Texte(ChrW(8226))
                Case "lquote" : Texte(ChrW(8216))
                Case "rquote" : Texte(ChrW(8217))
                Case "ldblquote" : Texte(ChrW(8220))
                Case "rdblquote" : Texte(ChrW(8221))
                Case "trowd"
                    ' Starts a new row definition. The cell definitions, x position and row
                    ' alignment are reset, but cells already read in _cellules are kept.
                    _defsCellules.Clear()
                    _defCellule = New ParagraphGroup.TableParagraph.CellFormattingGroup
                    _xPrecedent = 0
                    _alignementLigne = Nothing
                Case "trqc" : _alignementLigne = ParagraphGroup.TableParagraph.TableFormattingGroup.AlignmentKind.Center
                Case "trqr" : _alignementLigne = ParagraphGroup.TableParagraph.TableFormattingGroup.AlignmentKind.Right
                Case "clbrdrt", "clbrdrl", "clbrdrb", "clbrdrr" : _bordure = mot
                ' \brdrw and each border style word rebuild the border for the side in _bordure,
                ' so the width is applied whichever of them comes last.
                Case "brdrw"
                    _largeurBordure = param
                    PoserBordure()
                Case "brdrs", "brdrth", "brdrdb", "brdrdot", "brdrdash", "brdrhair" : PoserBordure()
                Case "clcbpat" : _defCellule.BackgroundPattern = param
                Case "clshdng" : _defCellule.ShadingHundrethPercent = param
                Case "cellx"
                    ' \cellx gives the right edge of the cell: \cellx2000\cellx5000 gives widths
                    ' 2000 and 3000.
                    _defCellule.Width = param - _xPrecedent
                    _xPrecedent = param
                    _defsCellules.Add(_defCellule)
                    _defCellule = New ParagraphGroup.TableParagraph.CellFormattingGroup
                Case "cell" : FinCellule()
                Case "row" : FinLigne()
            End Select
        End Sub

        ''' <summary>
        ''' Every border is stored as a single line whatever style word was read; until a side word
        ''' has been seen, nothing is set.
        ''' </summary>
        Private Sub PoserBordure()
            Dim b As New DocumentGroup.Border(DocumentGroup.Border.LineKind.SingleLine, _largeurBordure)
            Select Case _bordure
                Case "clbrdrt" : _defCellule.TopBorder = b
                Case "clbrdrl" : _defCellule.LeftBorder = b
                Case "clbrdrb" : _defCellule.BottomBorder = b
                Case "clbrdrr" : _defCellule.RightBorder = b
            End Select
        End Sub

        Private Sub Texte(ByVal s As String)
            If _aSauter > 0 Then
                _aSauter -= 1
                Return
            End If
            Select Case _etat.Dest
                Case Destination.Polices
                    If s = ";" Then
                        _polices(_policeCourante) = New FontInfo(_nomPolice.ToString().Trim())
                        _nomPolice.Clear()
                    Else
                        _nomPolice.Append(s)
                    End If
                Case Destination.Couleurs
                    If s = ";" Then
                        ' A ';' with no components gives Nothing, so '{\colortbl;' starts the
                        ' table with an empty entry.
                        _couleurs.Add(If(_rouge.HasValue OrElse _vert.HasValue OrElse _bleu.HasValue,
                                         Color.FromArgb(If(_rouge, 0), If(_vert, 0), If(_bleu, 0)), CType(Nothing, Color?)))
                        _rouge = Nothing : _vert = Nothing : _bleu = Nothing
                    End If
                Case Destination.EntreeStyle
                    _etat.Entree.Nom.Append(s)
                Case Destination.Corps
                    AjouterTexte(s)
            End Select
        End Sub

        Private Function StyleNumero(ByVal numero As Integer) As RichTextFormat.HeaderGroup.StyleSheetGroup.StyleGroup
            ' Paragraph style with that number, skipping character styles that may share it; an
            ' unknown number falls back to the built-in Normal.
            Dim st = _rtf.Header.StyleSheet.Styles.FirstOrDefault(Function(s) s.Number = numero AndAlso Not s.IsCharacterStyle)
            Return If(st, _rtf.Header.StyleSheet.BuiltInStyles.Normal)
        End Function

        ''' <summary>
        ''' Creates the paragraph on its first text with copies of the current formatting. Text is
        ''' then merged into the last run while its character formatting matches the current one, so
        ''' consecutive characters form one TextElement and not one per character.
        ''' </summary>
        Private Sub AjouterTexte(ByVal s As String)
            If _para Is Nothing Then
                _para = New ParagraphGroup.TextParagraph(New DocumentGroup.FormattingGroup(StyleNumero(_etat.NumeroStyle)) With {
                    .CharacterFormatting = _etat.Car.Copy(), .ParagraphFormatting = _etat.Para.Copy()})
            End If
            Dim dernier = TryCast(_para.Elements.LastOrDefault(), DocumentGroup.TextElement)
            If dernier IsNot Nothing AndAlso dernier.Format.CharacterFormatting.SameAs(_etat.Car) Then
                dernier.Value &= s
            Else
                _para.Elements.Add(New DocumentGroup.TextElement(s, New DocumentGroup.FormattingGroup(StyleNumero(_etat.NumeroStyle)) With {
                    .CharacterFormatting = _etat.Car.Copy()}))
            End If
        End Sub

        ''' <summary>Ferme le paragraphe courant (\par) : dans la cellule en cours ou dans la section.</summary>
        Private Sub FinParagraphe()
            ' An empty \par still produces a paragraph: an empty run creates it and is then
            ' removed, leaving formatting with no elements.
            If _para Is Nothing Then AjouterTexte("")
            If _para.Elements.Count = 1 AndAlso DirectCast(_para.Elements(0), DocumentGroup.TextElement).Value = "" Then _para.Elements.Clear()
            ' Style and formatting are taken when the paragraph closes, not at its first
            ' character, because RTF paragraph properties apply to the paragraph that \par ends.
            _para.LeadingFormat.Style = StyleNumero(_etat.NumeroStyle)
            _para.LeadingFormat.ParagraphFormatting = _etat.Para.Copy()
            _para.LeadingFormat.CharacterFormatting = _etat.Car.Copy()
            ' A paragraph marked \intbl waits in the current cell. Otherwise it goes to the
            ' section, and a following row starts a new table.
            If _etat.DansTableau Then
                _parasCellule.Add(_para)
            Else
                If _section Is Nothing Then _section = _rtf.Document.AppendSection()
                _section.Paragraphs.Add(_para)
                _table = Nothing
            End If
            _para = Nothing
        End Sub

        Private Sub FinCellule()
            ' Closes the cell's last paragraph, and an empty cell still gets one empty paragraph.
            ' DansTableau is forced so that paragraph goes to the cell even without \intbl.
            If _para IsNot Nothing OrElse _parasCellule.Count = 0 Then
                _etat.DansTableau = True
                FinParagraphe()
            End If
            _cellules.Add(_parasCellule)
            _parasCellule = New List(Of ParagraphGroup.TextParagraph)
        End Sub

        Private Sub FinLigne()
            ' Appends a row to the current table, creating the table (and a section if needed)
            ' when the previous paragraph was not part of a table. Cells get definitions by
            ' position, and cells beyond the definitions keep their default format.
            If _section Is Nothing Then _section = _rtf.Document.AppendSection()
            If _table Is Nothing Then
                _table = _section.AppendTableParagraph()
            End If
            Dim r = _table.AppendRow()
            r.Format.TableFormatting.Alignment = _alignementLigne
            For i = 0 To _cellules.Count - 1
                Dim c = r.AppendCell()
                c.Paragraphs.AddRange(_cellules(i))
                If i < _defsCellules.Count Then c.CellFormat = _defsCellules(i).Copy()
            Next
            _cellules.Clear()
        End Sub

    End Class

End Namespace
