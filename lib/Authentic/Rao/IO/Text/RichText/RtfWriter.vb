Imports System.Drawing
Imports System.IO
Imports System.Text
Imports StyleGroup = Authentic.Rao.IO.Text.RichText.RichTextFormat.HeaderGroup.StyleSheetGroup.StyleGroup
Imports DocumentGroup = Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup
Imports ParagraphGroup = Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup
Imports AlignmentKind = Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind

Namespace Authentic.Rao.IO.Text.RichText

    ''' <summary>
    ''' Écrit un <see cref="RichTextFormat"/> en RTF : la table des polices et celle des couleurs
    ''' sont faites de ce que le document emploie. La table des couleurs commence par les seize
    ''' couleurs de Word, pour que \cf2 (bleu) et \cf6 (rouge) gardent le sens qu'ils ont dans les
    ''' clauses RTF.
    ''' </summary>
    Friend Class RtfWriter

        ''' <summary>
        ''' ColorNumber returns the position plus one, so these are \cf1 to \cf16 in this order;
        ''' colors found in the document are appended after them.
        ''' </summary>
        Private Shared ReadOnly CouleursWord As Color() = {
            Color.FromArgb(0, 0, 0), Color.FromArgb(0, 0, 255), Color.FromArgb(0, 255, 255), Color.FromArgb(0, 255, 0),
            Color.FromArgb(255, 0, 255), Color.FromArgb(255, 0, 0), Color.FromArgb(255, 255, 0), Color.FromArgb(255, 255, 255),
            Color.FromArgb(0, 0, 128), Color.FromArgb(0, 128, 128), Color.FromArgb(0, 128, 0), Color.FromArgb(128, 0, 128),
            Color.FromArgb(128, 0, 0), Color.FromArgb(128, 128, 0), Color.FromArgb(128, 128, 128), Color.FromArgb(192, 192, 192)}

        Private ReadOnly _rtf As RichTextFormat
        Private ReadOnly _options As RichTextFormat.SaveOptions
        ''' <summary>
        ''' Font names in table order. Index 0 is the Normal style's font, and each new name found
        ''' by FontNumber is appended.
        ''' </summary>
        Private ReadOnly _polices As New List(Of String)
        ''' <summary>
        ''' Color table as RGB values with full alpha, without the leading empty entry that Write
        ''' emits.
        ''' </summary>
        Private ReadOnly _couleurs As New List(Of Integer)

        Private Sub New(ByVal rtf As RichTextFormat, ByVal options As RichTextFormat.SaveOptions)
            _rtf = rtf
            _options = options
            _couleurs.AddRange(CouleursWord.Select(Function(c) c.ToArgb()))
            Dim normal = rtf.Header.StyleSheet.GetStyle("Normal")
            ' The Normal style's font, or a fallback name, becomes \f0: the \deff0 default and the
            ' font used when formatting has no FontInfo.
            _polices.Add(If(normal?.CharacterFormatting.FontInfo?.Name, "Times New Roman"))
        End Sub

        Public Shared Sub Write(ByVal rtf As RichTextFormat, ByVal writer As TextWriter, ByVal options As RichTextFormat.SaveOptions)
            Dim w As New RtfWriter(rtf, options)
            ' The body and stylesheet are built before any output because FontNumber and
            ' ColorNumber grow the tables while they are written. Header, font table, color table,
            ' stylesheet and body are then emitted in that order.
            Dim corps As New StringBuilder()
            Dim premiere As Boolean = True
            For Each s In rtf.Document.Sections
                ' Sections are separated by \sect and each starts with \sectd, so three sections
                ' give two \sect.
                If Not premiere Then corps.Append("\sect ")
                premiere = False
                corps.Append("\sectd ")
                For Each p In s.Paragraphs
                    w.WriteParagraph(corps, p)
                Next
            Next
            Dim styles As String = w.StyleSheet()

            writer.Write("{\rtf1\ansi\ansicpg1252\deff0\deflang1036")
            writer.Write("{\fonttbl")
            For i = 0 To w._polices.Count - 1
                writer.Write("{\f" & i & "\fnil\fcharset0 " & Escape(w._polices(i)) & ";}")
            Next
            ' The ';' right after \colortbl is the empty default entry, which is why ColorNumber
            ' adds one.
            writer.Write("}" & vbCrLf & "{\colortbl;")
            For Each argb In w._couleurs
                Dim c As Color = Color.FromArgb(argb)
                writer.Write("\red" & c.R & "\green" & c.G & "\blue" & c.B & ";")
            Next
            writer.Write("}" & vbCrLf)
            writer.Write(styles)
            writer.Write(vbCrLf & "\uc1 ")
            writer.Write(corps.ToString())
            writer.Write("}")
            writer.Flush()
        End Sub

        ''' <summary>
        ''' One entry per style. Formatting words are written only when the options ask, resolved
        ''' through a FormattingGroup built on the style. Character styles get no paragraph words
        ''' and are written as \*\cs with \additive.
        ''' </summary>
        Private Function StyleSheet() As String
            Dim sb As New StringBuilder("{\stylesheet")
            For Each st In _rtf.Header.StyleSheet.Styles
                Dim props As String = ""
                If _options.StyleSheetSaveOptions.SaveFormattingProperties Then
                    Dim f As New DocumentGroup.FormattingGroup(st)
                    props = If(st.IsCharacterStyle, "", ParagraphProperties(f.ResolveParagraphFormatting())) & CharacterProperties(f.ResolveCharacterFormatting(), Nothing)
                End If
                If st.BasedOn IsNot Nothing Then props &= "\sbasedon" & st.BasedOn.Number
                If st.IsCharacterStyle Then
                    sb.Append("{\*\cs" & st.Number & " \additive" & props & " " & Escape(st.Name) & ";}")
                Else
                    sb.Append("{\s" & st.Number & props & " " & Escape(st.Name) & ";}")
                End If
            Next
            Return sb.Append("}").ToString()
        End Function

        ''' <summary>
        ''' Text paragraphs end with \par; any other paragraph is treated as a table.
        ''' </summary>
        Private Sub WriteParagraph(ByVal sb As StringBuilder, ByVal p As ParagraphGroup)
            Dim tp = TryCast(p, ParagraphGroup.TextParagraph)
            If tp IsNot Nothing Then
                WriteTextParagraph(sb, tp, False)
                sb.Append("\par" & vbCrLf)
            Else
                WriteTable(sb, DirectCast(p, ParagraphGroup.TableParagraph))
            End If
        End Sub

        ''' <summary>
        ''' Each paragraph restarts with \pard\plain, so nothing carries over from the previous one.
        ''' The resolved character formatting written here is the base that each element is compared
        ''' with.
        ''' </summary>
        Private Sub WriteTextParagraph(ByVal sb As StringBuilder, ByVal p As ParagraphGroup.TextParagraph, ByVal inTable As Boolean)
            Dim f As DocumentGroup.FormattingGroup = p.LeadingFormat
            sb.Append("\pard\plain")
            If inTable Then sb.Append("\intbl")
            ' Only paragraph styles get \s, with the number chosen by StyleNumber.
            If f.Style IsNot Nothing AndAlso Not f.Style.IsCharacterStyle Then sb.Append("\s" & StyleNumber(f.Style))
            sb.Append(ParagraphProperties(f.ResolveParagraphFormatting()))
            Dim marque = f.ResolveCharacterFormatting()
            sb.Append(CharacterProperties(marque, Nothing))
            sb.Append(" ")
            For Each e In p.Elements
                WriteElement(sb, e, marque)
            Next
        End Sub

        ''' <summary>Un élément du paragraphe ; sa mise en forme est écrite par rapport à celle du paragraphe, <paramref name="marque"/>.</summary>
        Private Sub WriteElement(ByVal sb As StringBuilder, ByVal e As DocumentGroup.InlineElement, ByVal marque As DocumentGroup.CharacterFormattingGroup)
            Dim t = TryCast(e, DocumentGroup.TextElement)
            If t IsNot Nothing Then
                ' Each run is its own group, so its formatting ends at '}' and the next run again
                ' starts from the paragraph's.
                sb.Append("{" & CharacterProperties(t.Format.ResolveCharacterFormatting(), marque) & " " & Escape(t.Value) & "}")
                Return
            End If
            Dim b = TryCast(e, DocumentGroup.BookmarkElement)
            If b IsNot Nothing Then
                sb.Append(If(b.IsStart, "{\*\bkmkstart ", "{\*\bkmkend ") & Escape(b.Name) & "}")
                Return
            End If
            Dim fe = DirectCast(e, DocumentGroup.FieldElement)
            If fe.IsStart Then
                ' L'instruction ne porte que son masquage : des lecteurs RTF ne reconnaissent pas un
                ' HYPERLINK précédé d'autres mots de contrôle.
                Dim masquee As Boolean = Not fe.Format.ResolveCharacterFormatting().Visible.GetValueOrDefault(True) AndAlso marque.Visible.GetValueOrDefault(True)
                sb.Append("{\field{\*\fldinst {" & If(masquee, "\v ", "") & Escape(fe.Instruction) & " }}{\fldrslt ")
            Else
                ' A field end closes both the \fldrslt and \field groups opened at its start, so
                ' field starts and ends must pair up.
                sb.Append("}}")
            End If
        End Sub

        ''' <summary>
        ''' Each row gets its own \trowd definition. Cell edges are cumulative: widths 2000 and 3000
        ''' give \cellx2000\cellx5000, and a cell without a width counts as 1440.
        ''' </summary>
        Private Sub WriteTable(ByVal sb As StringBuilder, ByVal t As ParagraphGroup.TableParagraph)
            For Each r In t.Rows
                sb.Append("\trowd\trgaph70\trleft0")
                Select Case r.Format.TableFormatting.Alignment
                    Case ParagraphGroup.TableParagraph.TableFormattingGroup.AlignmentKind.Center : sb.Append("\trqc")
                    Case ParagraphGroup.TableParagraph.TableFormattingGroup.AlignmentKind.Right : sb.Append("\trqr")
                    Case Else : sb.Append("\trql")
                End Select
                Dim x As Integer = 0
                For Each c In r.Cells
                    Dim cf = c.CellFormat
                    AppendBorder(sb, "\clbrdrt", cf.TopBorder)
                    AppendBorder(sb, "\clbrdrl", cf.LeftBorder)
                    AppendBorder(sb, "\clbrdrb", cf.BottomBorder)
                    AppendBorder(sb, "\clbrdrr", cf.RightBorder)
                    If cf.BackgroundPattern.HasValue Then sb.Append("\clcbpat" & cf.BackgroundPattern.Value)
                    If cf.ShadingHundrethPercent.HasValue Then sb.Append("\clshdng" & cf.ShadingHundrethPercent.Value)
                    x += If(cf.Width, 1440)
                    sb.Append("\cellx" & x)
                Next
                sb.Append(vbCrLf)
                For Each c In r.Cells
                    Dim paras As List(Of ParagraphGroup.TextParagraph) = c.Paragraphs
                    ' An empty cell is written with one empty paragraph in the cell's leading
                    ' format, so \cell always closes a paragraph.
                    If paras.Count = 0 Then paras = New List(Of ParagraphGroup.TextParagraph) From {New ParagraphGroup.TextParagraph(c.LeadingFormat)}
                    For i = 0 To paras.Count - 1
                        ' Paragraphs within a cell are separated by \par; the last one ends with
                        ' \cell instead.
                        If i > 0 Then sb.Append("\par ")
                        WriteTextParagraph(sb, paras(i), True)
                    Next
                    sb.Append("\cell" & vbCrLf)
                Next
                sb.Append("\row" & vbCrLf)
            Next
        End Sub

        Private Shared Sub AppendBorder(ByVal sb As StringBuilder, ByVal cote As String, ByVal b As DocumentGroup.Border)
            If b Is Nothing Then Return
            ' Always written as a single line; a border without a width uses 10.
            sb.Append(cote & "\brdrs\brdrw" & If(b.Width, 10))
        End Sub

        Private Function ParagraphProperties(ByVal p As ParagraphGroup.ParagraphFormattingGroup) As String
            Dim sb As New StringBuilder()
            ' Alignment is always written, left unless it is center, right or justify; indents are
            ' written only when set.
            Select Case p.Alignment
                Case AlignmentKind.Center : sb.Append("\qc")
                Case AlignmentKind.Right : sb.Append("\qr")
                Case AlignmentKind.Justify : sb.Append("\qj")
                Case Else : sb.Append("\ql")
            End Select
            If p.FirstLineIndentation.HasValue Then sb.Append("\fi" & p.FirstLineIndentation.Value)
            If p.LeftIndentation.HasValue Then sb.Append("\li" & p.LeftIndentation.Value)
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Les mots de contrôle de la mise en forme <paramref name="c"/>. Avec <paramref name="base"/>,
        ''' celle du paragraphe où le texte s'écrit, seuls les attributs qui en diffèrent sont écrits
        ''' (\b0 pour ôter un gras du paragraphe...) : un groupe de texte n'a pas à commencer par \plain.
        ''' </summary>
        Private Function CharacterProperties(ByVal c As DocumentGroup.CharacterFormattingGroup, ByVal base As DocumentGroup.CharacterFormattingGroup) As String
            Dim sb As New StringBuilder()
            sb.Append("\f" & FontNumber(c.FontInfo))
            ' Size in half-points, 12 when unset: 10.5 gives \fs21.
            sb.Append("\fs" & CInt(Math.Round(If(c.Size, 12.0F) * 2)))
            ' Writes the on word when the text has the attribute and the base does not, the off
            ' word in the reverse case, and nothing when they agree. Without a base every
            ' attribute counts as off (visible), so only on words appear.
            Dim attribut = Sub(oui As Boolean, ouiBase As Boolean, mot As String, motNon As String)
                               If oui AndAlso Not ouiBase Then sb.Append(mot)
                               If Not oui AndAlso ouiBase Then sb.Append(motNon)
                           End Sub
            attribut(c.Bold.GetValueOrDefault(), If(base?.Bold, False), "\b", "\b0")
            attribut(c.Italic.GetValueOrDefault(), If(base?.Italic, False), "\i", "\i0")
            attribut(c.Underline.GetValueOrDefault(), If(base?.Underline, False), "\ul", "\ulnone")
            ' Visibility is inverted so that hidden plays the role of on: \v hides and \v0 shows
            ' again.
            attribut(Not c.Visible.GetValueOrDefault(True), Not If(base?.Visible, True), "\v", "\v0")
            If c.Color.HasValue Then
                sb.Append("\cf" & ColorNumber(c.Color.Value))
            ElseIf base?.Color IsNot Nothing Then
                sb.Append("\cf0")
            End If
            Return sb.ToString()
        End Function

        Private Function FontNumber(ByVal font As RichTextFormat.HeaderGroup.FontInfo) As Integer
            If font Is Nothing Then Return 0
            ' Lookup by name ignoring case; a new name is appended and gets the next number. No
            ' font gives \f0.
            Dim i As Integer = _polices.FindIndex(Function(n) String.Equals(n, font.Name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then
                _polices.Add(font.Name)
                i = _polices.Count - 1
            End If
            Return i
        End Function

        Private Function ColorNumber(ByVal c As Color) As Integer
            ' Alpha is dropped, so colors differing only in alpha share one entry. Pure red
            ' matches the sixth standard color at index 5 and gives \cf6.
            Dim argb As Integer = Color.FromArgb(c.R, c.G, c.B).ToArgb()
            Dim i As Integer = _couleurs.IndexOf(argb)
            If i < 0 Then
                _couleurs.Add(argb)
                i = _couleurs.Count - 1
            End If
            Return i + 1
        End Function

        ''' <summary>Le numéro du style dans la feuille du document : le même objet, sinon le même nom, sinon Normal.</summary>
        Private Function StyleNumber(ByVal st As StyleGroup) As Integer
            Dim styles = _rtf.Header.StyleSheet.Styles
            If styles.Contains(st) Then Return st.Number
            Dim n = _rtf.Header.StyleSheet.GetStyle(st.Name)
            If n Is Nothing Then n = _rtf.Header.StyleSheet.GetStyle("Normal")
            ' 0 when the stylesheet has no Normal style either.
            Return If(n?.Number, 0)
        End Function

        ''' <summary>Le texte en RTF : \, { et } échappés, tabulation et saut de ligne en mots de contrôle, hors ASCII en \'hh ou \uN?.</summary>
        Friend Shared Function Escape(ByVal text As String) As String
            Dim sb As New StringBuilder()
            For Each ch As Char In If(text, "")
                Dim code As Integer = AscW(ch)
                Select Case ch
                    Case "\"c, "{"c, "}"c : sb.Append("\"c).Append(ch)
                    Case ChrW(9) : sb.Append("\tab ")
                    Case ChrW(10) : sb.Append("\line ")
                    Case ChrW(13)
                    Case Else
                        If code >= 32 AndAlso code < 128 Then
                            sb.Append(ch)
                        ElseIf code >= 160 AndAlso code <= 255 Then
                            sb.Append("\'").Append(code.ToString("x2"))
                        ElseIf code >= 128 Then
                            sb.Append("\u").Append(CShort(If(code > 32767, code - 65536, code))).Append("?"c)
                        End If
                End Select
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
