' Builds the 2009 inscription text from a block of text containing <$...$> markers. Each line
' break first becomes an E marker. A single pass then walks from marker to marker, updating
' alignment, bold, underline, italic, font, size and page state. The text after each marker goes
' into plain paragraphs, table cells or one of ten numbered sections. Sections switch when the
' text contains a value from the clause table loaded from ParaIns2008.xml, and each new paragraph
' is filed through AffectPartieInscrip2009. The style number built from the marker state indexes
' the 32 styles from GetTabStyle, and a separate helper reads a nature reference from a fixed
' parameter file.
Imports System.Text
Partial Module ModXml


#Region "Inscription"
    ''' <summary>
    ''' Returns the trimmed text between the first &lt;RefNat&gt; and &lt;/RefNat&gt; tags of the
    ''' parameter file, which is read whole as Latin-1 (code page 28591).
    ''' </summary>
    Private Function GetNatureFparam() As String

        Dim res As String
        Dim strReader As New IO.StreamReader("C:\Pelvimex\Authentic\Fichiers\Fparam.txt", System.Text.Encoding.GetEncoding(28591))
        res = strReader.ReadToEnd()
        strReader.Close()

        Dim d As Integer
        Dim f As Integer
        ' d points just past the opening tag and f at the start of the closing tag. If the closing
        ' tag is absent, f is -1 and Substring throws. If only the opening tag is absent, d is -1
        ' + 8 = 7.
        d = res.IndexOf("<RefNat>") + Len("<RefNat>")
        f = res.IndexOf("</RefNat>")

        res = res.Substring(d, f - d).Trim

        Return res
    End Function

#Region "Version Inscription = 2009"

    ''' <summary>
    ''' Builds 32 styles whose index encodes the formatting bit by bit: bit 0 bold, bit 1 underline,
    ''' bits 2–3 alignment, bit 4 italic. This matches the number computed from the marker state in
    ''' GetProdTexteInscription2009, so a paragraph with niveau N uses style N, and index 0 is named
    ''' "corps". Example: 13 = 1 + 3×4 gives bold, no underline, justified, not italic.
    ''' </summary>
    Public Function GetTabStyle() As TAstyleType()
        ' Upper bound 31 gives 32 entries, one for each five-bit combination.
        Dim lesstyles(31) As TAstyleType
        For i As Integer = 0 To 31
            Dim MonStyle As New TAstyleType

            lesstyles(i) = MonStyle
            MonStyle.police = gPoliceXml
            MonStyle.taille = gTailleXml
            If i = 0 Then
                MonStyle.niveau = "corps"
            Else
                MonStyle.niveau = i
            End If
            MonStyle.graisseSpecified = True
            If i Mod 2 = 0 Then
                MonStyle.graisse = styleTypeGraisse.normal
            Else
                MonStyle.graisse = styleTypeGraisse.gras
            End If
            MonStyle.italiqueSpecified = True
            If i < 16 Then
                MonStyle.italique = bool.non
            Else
                MonStyle.italique = bool.oui
            End If
            MonStyle.souligneSpecified = True
            ' i Mod 4 of 2 or more means bit 1 is set, so indices 2, 3, 6, 7 and so on are
            ' underlined.
            If i Mod 4 < 2 Then
                MonStyle.souligne = bool.non
            Else
                MonStyle.souligne = bool.oui
            End If
            MonStyle.alignementSpecified = True

            ' Bits 2–3 give 0 left, 1 centre, 2 right, 3 justified, the same order as the L, C, R,
            ' J markers.
            Select Case i Mod 16
                Case 0, 1, 2, 3
                    MonStyle.alignement = styleTypeAlignement.gauche
                Case 4, 5, 6, 7
                    MonStyle.alignement = styleTypeAlignement.centre
                Case 8, 9, 10, 11
                    MonStyle.alignement = styleTypeAlignement.droite
                Case 12, 13, 14, 15
                    MonStyle.alignement = styleTypeAlignement.justifie
            End Select


        Next

        Return lesstyles

    End Function

    ''' <summary>
    ''' Turns the marked block into a TexteInscription2009 in three steps: margins, the style table,
    ''' then one pass over the markers. The margin arguments are only read. Text starts in section 1
    ''' and moves to another section when it contains a clause value. Missing mandatory sections are
    ''' reported through MsgBoxTrace, but the object is still returned.
    ''' </summary>
    Public Function GetProdTexteInscription2009(ByVal BlocRtf As String, ByVal DocName As String, ByRef Margl As String, ByRef Margr As String, ByRef Margt As String, ByRef Margb As String) As TexteInscription2009
        Dim MonTexteInscription2009 As New TexteInscription2009
        Dim ParaActuel As Integer = -1
        MonTexteInscription2009.presentation = New Presentation
        MonTexteInscription2009.presentation.marge = New TAmargeType
        ' Margins arrive as numeric strings and are divided by 70 with rounding. For example,
        ' "1400" gives 20, and "1435" (20.5) also gives 20, because CInt rounds halves to even.
        MonTexteInscription2009.presentation.marge.gauche = CInt(CInt(Margl) / 70)
        MonTexteInscription2009.presentation.marge.haut = CInt(CInt(Margt) / 70)
        MonTexteInscription2009.presentation.marge.droite = CInt(CInt(Margr) / 70)
        MonTexteInscription2009.presentation.marge.bas = CInt(CInt(Margb) / 70)
        MonTexteInscription2009.presentation.style = GetTabStyle()
        gRaoTermo.ProgressBar1.Increment(10)
        Dim TabQuoteIns As Authentic.Data.Rao.Parametrage.ClausesPartie
        Dim RaoFileinfo As Authentic.Utile.IO.AutoRefreshFileInfo = Nothing

        ' The clause table maps text fragments (Value) to section numbers (NumSectionTeleActe) and
        ' is loaded on each call.
        RaoFileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaIns2008.xml", True)
        TabQuoteIns = DeSerializeObject(RaoFileinfo.FullName, GetType(Authentic.Data.Rao.Parametrage.ClausesPartie))


        Dim MonParagraphe As Paragraphe
        Dim maTable As Table
        Dim TermQuote As String = ""

        Dim Nom As String
        Dim Nature As String
        Dim NumTable As Integer = 0
        Dim CleantsTitre As Integer = 0
        ' MemNumTable holds the previous row's column count. NumR is the current row and NumC the
        ' 1-based current cell. TableCleared is 1 inside a table row, which stops line breaks and
        ' font or size changes from creating paragraphs. NewTable 1 means the next DEBTAB starts a
        ' new table.
        Dim MemNumTable As Integer = 0
        Dim NumR As Integer = -1
        Dim NumT As Integer = -1
        Dim NumC As Integer = 0
        Dim InTabDef As Integer = 0
        Dim TableCleared As Integer = 0
        Dim NewTable As Integer = 1

        Dim NbPage As Integer
        Dim NbPara As Integer
        Dim NbPar As Integer
        Dim FinPar As Integer
        Dim NbCol As Integer
        Dim modepage As Integer
        Dim modepara As Integer
        Dim modeFont As Integer
        Dim modeTaille As Integer
        Dim indexfin As Integer
        Dim ParaFinAnnexe As Integer
        Dim T As Integer
        Dim MemSizeFirstPass As Integer
        Dim MemFontFirstPass As String
        Dim MemStyle As String

        Dim PartieEnCours As Integer
        Dim MemPartie As Integer

        MonTexteInscription2009.partienormalisee = New PartieNormaliseeInscription2009
        PartieEnCours = 1
        ' The starting paragraph is placed in objetinscription to match PartieEnCours = 1, so text
        ' before any clause match lands in section 1.
        MonParagraphe = New Paragraphe
        MonParagraphe.niveau = "corps"
        MonParagraphe.page = "1"
        MonParagraphe.text = ""

        MonTexteInscription2009.partienormalisee.objetinscription = New Paragraphe() {MonParagraphe}

        NbPara = 1
        NbPage = 0
        modepara = 0
        modepage = 0
        modeFont = 0
        modeTaille = 0
        MemStyle = ""
        FinPar = 0

        Dim Gtl As Integer = -1
        Dim MemGtl As Integer
        Dim GtlFont As String = ""

        ' Line breaks become <$E$> markers so the loop handles them like any other marker. CRLF is
        ' folded to LF first so a Windows line break yields one marker, not two.
        BlocRtf = BlocRtf.Replace(vbFormFeed, "")
        BlocRtf = BlocRtf.Replace(vbCrLf, vbLf)
        BlocRtf = BlocRtf.Replace(vbLf, "<$E$>")


        ' T is the start of the current marker, indexfin its closing "$>", and ParaFinAnnexe the
        ' start of the next marker. The block is expected to hold at least one marker, since a
        ' start index of -1 makes IndexOf throw.
        T = BlocRtf.IndexOf("<$")
        indexfin = BlocRtf.IndexOf("$>", T)
        ParaFinAnnexe = BlocRtf.IndexOf("<$", T + 1)

        Dim MemGFont As String
        Dim style As String
        Dim NbreCol As Integer
        ' Each iteration handles one marker: the text after it (Nom), its letter at T + 2, and any
        ' argument between T + 3 and indexfin.
        While T >= 0

            If ParaFinAnnexe >= 0 Then
                Nom = BlocRtf.Substring(indexfin + 2, ParaFinAnnexe - indexfin - 2)
            Else
                Nom = BlocRtf.Substring(indexfin + 2)
            End If
            If Nom.ToUpper.IndexOf("FIN") >= 0 And Nom.ToUpper.IndexOf("PARTIE") >= 0 And Nom.ToUpper.IndexOf("NORMALISEE") >= 0 Then
                CleantsTitre = NbPage
            End If
            If Nom <> "" Then
                NumTable = PartieEnCours
                ' The first clause whose non-null Value occurs in the upper-cased text wins.
                ' Values are compared as stored, so they only match if written in capitals. With
                ' no match, the current section is kept.
                For i = 0 To TabQuoteIns.ClauseSection.Count - 1
                    If Not TabQuoteIns.ClauseSection(i).Value Is Nothing Then
                        If Nom.ToUpper.IndexOf(TabQuoteIns.ClauseSection(i).Value) >= 0 Then
                            NumTable = TabQuoteIns.ClauseSection(i).NumSectionTeleActe
                            Exit For
                        End If
                    End If
                Next
                ' A new section opens with an empty paragraph so that the following text is not
                ' appended to the previous section's last paragraph.
                If NumTable <> PartieEnCours Then
                    PartieEnCours = NumTable
                    MonParagraphe = New Paragraphe
                    MonParagraphe.niveau = style
                    MonParagraphe.page = NbPage
                    MonParagraphe.text = ""
                    AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)

                End If

            End If
            ' Marker letters: P counts pages; L, C, R, J set alignment 0–3; T/U set underline; A/B
            ' set bold; H/I set italic. All of these feed the style number computed further down.
            If BlocRtf.Chars(T + 2) = "P" Then NbPage += 1
            If BlocRtf.Chars(T + 2) = "L" Then modepara = 0
            If BlocRtf.Chars(T + 2) = "R" Then modepara = 2
            If BlocRtf.Chars(T + 2) = "C" Then modepara = 1
            If BlocRtf.Chars(T + 2) = "J" Then modepara = 3
            If BlocRtf.Chars(T + 2) = "T" Then modepage = 0
            If BlocRtf.Chars(T + 2) = "U" Then modepage = 1
            If BlocRtf.Chars(T + 2) = "A" Then modeFont = 0
            If BlocRtf.Chars(T + 2) = "B" Then modeFont = 1
            If BlocRtf.Chars(T + 2) = "H" Then modeTaille = 0
            If BlocRtf.Chars(T + 2) = "I" Then modeTaille = 1
            ' S carries a size between T + 3 and indexfin. Outside a table row, a change opens a
            ' new paragraph so the new size applies only to later text. W resets the size to -1,
            ' meaning no override.
            If BlocRtf.Chars(T + 2) = "S" Then
                MemGtl = Gtl
                Gtl = CInt(BlocRtf.Substring(T + 3, indexfin - T - 3))
                If TableCleared = 0 And MemGtl <> Gtl Then
                    MonParagraphe = New Paragraphe
                    MonParagraphe.niveau = style
                    MonParagraphe.page = NbPage
                    MonParagraphe.text = ""
                    AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                End If

            End If
            If BlocRtf.Chars(T + 2) = "W" Then
                MemGtl = Gtl
                Gtl = -1
                If TableCleared = 0 And MemGtl <> Gtl Then
                    MonParagraphe = New Paragraphe
                    MonParagraphe.niveau = style
                    MonParagraphe.page = NbPage
                    MonParagraphe.text = ""
                    AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                End If
            End If
            ' K and G do the same for the font name, with G clearing it.
            If BlocRtf.Chars(T + 2) = "K" Then
                MemGFont = GtlFont
                GtlFont = BlocRtf.Substring(T + 3, indexfin - T - 3)
                If TableCleared = 0 And MemGFont <> GtlFont Then
                    MonParagraphe = New Paragraphe
                    MonParagraphe.niveau = style
                    MonParagraphe.page = NbPage
                    MonParagraphe.text = ""
                    AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                End If
            End If
            If BlocRtf.Chars(T + 2) = "G" Then
                MemGFont = GtlFont
                GtlFont = ""
                If TableCleared = 0 And MemGFont <> GtlFont Then
                    MonParagraphe = New Paragraphe
                    MonParagraphe.niveau = style
                    MonParagraphe.page = NbPage
                    MonParagraphe.text = ""
                    AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                End If
            End If
            ' Z carries two digits. The first chooses "L'échéance" (1) or "La dernière échéance";
            ' the second chooses "est" (3) or "n'est pas". The sentence gets its own paragraph,
            ' then comes a paragraph with two breaks and an empty one for the following text. For
            ' example, <$Z13$> yields "L'échéance est déterminée et future."
            If BlocRtf.Chars(T + 2) = "Z" Then
                Dim strScratch As String = ""

                If BlocRtf.Chars(T + 3) = "1" Then strScratch = "L'échéance " Else strScratch = "La dernière échéance "
                If BlocRtf.Chars(T + 4) = "3" Then strScratch = strScratch & "est déterminée et future." Else strScratch = strScratch & "n'est pas déterminée et future."
                MonParagraphe = New Paragraphe
                MonParagraphe.niveau = style
                MonParagraphe.page = NbPage
                MonParagraphe.text = strScratch
                AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                MonParagraphe = New Paragraphe
                MonParagraphe.Items = New Object() {New br, New br}
                MonParagraphe.niveau = style
                MonParagraphe.page = NbPage
                MonParagraphe.text = ""
                AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                MonParagraphe = New Paragraphe
                MonParagraphe.niveau = style
                MonParagraphe.page = NbPage
                MonParagraphe.text = ""
                AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
            End If
            ' F markers drive tables. DEBTAB opens a row: the digits between DEBTAB and the first
            ' ';' give the column count, and the remaining ';'-separated values are cumulative
            ' column edges.
            If BlocRtf.Chars(T + 2) = "F" Then
                Nom = Nom.Trim(vbTab)
                Dim Scratch As String = BlocRtf.Substring(T + 3, indexfin - T - 3)

                If Scratch.IndexOf("DEBTAB") >= 0 Then
                    InTabDef = 1
                    TableCleared = 1
                    Dim ttcol() As String
                    Dim s As Integer
                    s = Scratch.IndexOf(";")
                    ' Substring(6, ...) relies on Scratch starting with the six letters DEBTAB.
                    NbreCol = CInt(Scratch.Substring(6, s - 6))
                    ttcol = Authentic.Utile.StringEx.Split(Scratch.Substring(s + 1), ";", StringSplitOptions.None)
                    ' A new table is built only when NewTable is 1, which is true at the start and
                    ' after a row ending with LAST. Otherwise the row joins the current table.
                    If NbreCol <> MemNumTable And NewTable = 1 Then
                        If NewTable = 1 Then NewTable = 0
                        maTable = New Table
                        NumT += 1
                        Dim ParaTable As New Paragraphe
                        ParaTable.niveau = style
                        ParaTable.page = NbPage
                        ' The holder paragraph is filed first and receives the table in Items
                        ' afterwards. The first cell's paragraph copies the normalise flag that
                        ' AffectPartieInscrip2009 set on the holder.
                        AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, ParaTable, NbPage)
                        ParaTable.Items = New Object() {maTable}
                        ReDim maTable.tablecolumn(NbreCol - 1)

                        'on commence par la dernière colonne
                        For i = NbreCol - 1 To 1 Step -1
                            ' Running backwards means each subtraction still reads the previous
                            ' cumulative edge. Example: DEBTAB3;1000;2500;4000 gives widths 1000,
                            ' 1500 and 1500, which divided by 25 become 40, 60 and 60, each passed
                            ' to ColumnMiniWidth with 750 \ 3 = 250.
                            ttcol(i) = CInt(ttcol(i)) - CInt(ttcol(i - 1))
                        Next
                        For i = 0 To NbreCol - 1
                            maTable.tablecolumn(i) = New TableColumn
                            maTable.tablecolumn(i).columnwidth = ColumnMiniWidth(CInt(CInt(ttcol(i)) / 25), 750 \ NbreCol)
                        Next i
                        ' The cell array is sized to this row's column count. Only the first cell
                        ' is created now; the others are added as CELL markers arrive.
                        NumR = 0
                        ReDim Preserve maTable.tablebody(NumR)
                        maTable.tablebody(NumR) = New TableRow
                        maTable.tablebody(NumR).tablecell = New TableCell(NbreCol - 1) {}
                        NumC = 1
                        maTable.tablebody(NumR).tablecell(NumC - 1) = New TableCell

                        MonParagraphe = New Paragraphe
                        maTable.tablebody(NumR).tablecell(NumC - 1).par = New Paragraphe() {MonParagraphe}
                        MonParagraphe.niveau = style
                        MonParagraphe.page = NbPage
                        MonParagraphe.normalise = ParaTable.normalise
                    Else
                        ' Later rows inherit the normalise flag from the current paragraph rather
                        ' than from a holder.
                        Dim TMemNorm As Integer
                        TMemNorm = MonParagraphe.normalise
                        NumR = NumR + 1
                        ReDim Preserve maTable.tablebody(NumR)
                        maTable.tablebody(NumR) = New TableRow
                        maTable.tablebody(NumR).tablecell = New TableCell(NbreCol - 1) {}
                        NumC = 1
                        maTable.tablebody(NumR).tablecell(NumC - 1) = New TableCell
                        ' A row with fewer columns than the previous one widens its first cell to
                        ' cover the gap. For example, 4 columns then 3 makes it span 2.
                        If NbreCol < MemNumTable Then maTable.tablebody(NumR).tablecell(NumC - 1).numbercolumnsspanned = CStr(MemNumTable - NbreCol + 1)
                        MonParagraphe = New Paragraphe
                        maTable.tablebody(NumR).tablecell(NumC - 1).par = New Paragraphe() {MonParagraphe}
                        MonParagraphe.niveau = style
                        MonParagraphe.page = NbPage
                        MonParagraphe.normalise = TMemNorm
                    End If
                End If

                ' CELL moves to the next cell. Past the last column, InTabDef drops to 0, so style
                ' changes no longer restyle the cell paragraph.
                If Scratch.IndexOf("CELL") >= 0 Then
                    NumC = NumC + 1
                    If NumC <= NbreCol Then
                        Dim TMemNorm As Integer
                        TMemNorm = MonParagraphe.normalise
                        maTable.tablebody(NumR).tablecell(NumC - 1) = New TableCell
                        MonParagraphe = New Paragraphe
                        maTable.tablebody(NumR).tablecell(NumC - 1).par = New Paragraphe() {MonParagraphe}
                        MonParagraphe.niveau = style
                        MonParagraphe.page = NbPage
                        MonParagraphe.normalise = TMemNorm
                    Else
                        InTabDef = 0
                    End If
                End If
                ' Scratch starting with TAB ends the row; DEBTAB has TAB at position 3, so it does
                ' not match here. Text resumes in a new paragraph after the table, and the column
                ' count is kept for comparison with the next row.
                If Scratch.IndexOf("TAB") = 0 Then
                    InTabDef = 0
                    TableCleared = 0
                    MonParagraphe = New Paragraphe
                    MonParagraphe.niveau = style
                    MonParagraphe.page = NbPage
                    MonParagraphe.text = ""
                    AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                    MemNumTable = NbreCol
                    ' LAST also clears the font and size overrides and lets the next DEBTAB begin
                    ' a fresh table.
                    If Scratch.IndexOf("LAST") >= 0 Then
                        GtlFont = ""
                        Gtl = -1
                        NewTable = 1
                        MemNumTable = 0
                    End If


                End If
            End If
            ' E marks a former line break. Outside a table row it appends a one-break paragraph,
            ' then an empty paragraph for the following text; inside a row it is ignored.
            If BlocRtf.Chars(T + 2) = "E" Then
                If TableCleared = 0 Then
                    MonParagraphe = New Paragraphe
                    MonParagraphe.Items = New Object() {New br}
                    If NbPage = 0 Then NbPage = 1
                    MonParagraphe.niveau = style
                    MonParagraphe.page = NbPage
                    MonParagraphe.text = ""
                    AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                    MonParagraphe = New Paragraphe
                    MonParagraphe.niveau = style
                    MonParagraphe.page = NbPage
                    MonParagraphe.text = ""
                    AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                End If
            End If

            ' The string conversion gives the GetTabStyle index. For example, B with J gives 1 +
            ' 3×4 = "13", and 0 becomes "corps" as in that table.
            style = modeFont + modepage * 2 + modepara * 4 + modeTaille * 16
            If style = "0" Then style = "corps"

            ' MemStyle keys the last applied style, page and section. Inside a row, the cell
            ' paragraph is restyled in place. Elsewhere, and only when the marker has text after
            ' it, an empty paragraph is restyled while one holding text is followed by a new
            ' paragraph.
            If style & NbPage & PartieEnCours <> MemStyle Then
                If InTabDef = 1 Then
                    MonParagraphe.niveau = style
                    MonParagraphe.page = NbPage
                    MemStyle = style & NbPage & PartieEnCours
                Else
                    If Nom <> "" Then
                        If MonParagraphe.text = "" Then
                            MonParagraphe.niveau = style
                            MonParagraphe.page = NbPage
                            If CInt(MonParagraphe.page) = 0 Then MonParagraphe.page = "1"
                        Else
                            MonParagraphe = New Paragraphe
                            MonParagraphe.niveau = style
                            MonParagraphe.page = NbPage
                            MonParagraphe.text = ""
                            AffectPartieInscrip2009(PartieEnCours, MonTexteInscription2009, MonParagraphe, NbPage)
                        End If
                        MemStyle = style & NbPage & PartieEnCours
                    End If
                End If
            End If


            ' Text is appended to the current paragraph with the font and size overrides applied
            ' and the "DISPOSITIONS PARTICULIERES - RENVOIS" heading removed. Page 0 is lifted to
            ' 1.
            If Nom <> "" Then
                If Nom.IndexOf("DISPOSITIONS PARTICULIERES - RENVOIS") >= 0 Then
                    Nom = Nom.Replace("DISPOSITIONS PARTICULIERES - RENVOIS", "")
                End If
                If GtlFont <> "" Then MonParagraphe.police = GtlFont
                If Gtl <> -1 Then MonParagraphe.taille = Gtl
                If NbPage = 0 Then NbPage = 1
                If MonParagraphe.text = "" Then MonParagraphe.text = Nom Else MonParagraphe.text = MonParagraphe.text & Nom

            End If

            ' Moves to the next marker. If the next "$>" lies beyond the following "<$", this "<$"
            ' has no closing of its own and is skipped; only one such skip is made per iteration.
            T = ParaFinAnnexe
            If T >= 0 Then
                indexfin = BlocRtf.IndexOf("$>", T)
                ParaFinAnnexe = BlocRtf.IndexOf("<$", T + 1)
                If ParaFinAnnexe > 0 Then
                    If indexfin > ParaFinAnnexe Then
                        T = ParaFinAnnexe
                        indexfin = BlocRtf.IndexOf("$>", T)
                        ParaFinAnnexe = BlocRtf.IndexOf("<$", T + 1)
                    End If
                End If
            End If
        End While
        Dim mStrErr As String = ""
        ' These five sections are mandatory. Missing ones are collected into one message, but the
        ' result is still built and returned.
        If MonTexteInscription2009.partienormalisee.objetinscription Is Nothing Then mStrErr &= """Objet de l'inscription"" non trouvée." & vbCrLf
        If MonTexteInscription2009.partienormalisee.creancier Is Nothing Then mStrErr &= """Créancier"" non trouvée." & vbCrLf
        If MonTexteInscription2009.partienormalisee.proprietairegreve Is Nothing Then mStrErr &= """Propriétaire grévé"" non trouvée." & vbCrLf
        If MonTexteInscription2009.partienormalisee.immeublegreve Is Nothing Then mStrErr &= """Immeuble grévé"" non trouvée." & vbCrLf
        If MonTexteInscription2009.partienormalisee.creancegarantie Is Nothing Then mStrErr &= """Créance garantie"" non trouvée." & vbCrLf
        If mStrErr <> "" Then MsgBoxTrace(mStrErr)

        ' When certifications is assigned, assumes it holds at least one paragraph. A trailing
        ' paragraph with neither text nor items is dropped.
        If MonTexteInscription2009.partienormalisee.certifications IsNot Nothing AndAlso (MonTexteInscription2009.partienormalisee.certifications(MonTexteInscription2009.partienormalisee.certifications.Length - 1).Text Is Nothing OrElse _
             MonTexteInscription2009.partienormalisee.certifications(MonTexteInscription2009.partienormalisee.certifications.Length - 1).Text = "") _
            AndAlso MonTexteInscription2009.partienormalisee.certifications(MonTexteInscription2009.partienormalisee.certifications.Length - 1).Items Is Nothing Then
            ' When the only paragraph is empty, ReDim Preserve to -1 leaves an empty array rather
            ' than Nothing.
            ReDim Preserve MonTexteInscription2009.partienormalisee.certifications(MonTexteInscription2009.partienormalisee.certifications.Length - 2)
        End If
        Return MonTexteInscription2009

    End Function


#End Region

#End Region


    ''' <summary>
    ''' Puts the paragraph in the inscription's section of that number, in their order: 1 object,
    ''' 2 elected domicile, 3 creditor's title, 4 creditor, 5 owner, 6 property charged, 7 effet
    ''' relatif, 8 secured debt, 9 special provisions, 10 certifications.
    ''' </summary>
    Sub AffectPartieInscrip2009(ByVal pSection As Integer, ByRef pTexte As TexteInscription2009, ByRef pPar As Paragraphe, ByVal pPage As Integer)
        ' Every paragraph filed here is marked normalised, and table cells copy this flag from
        ' their holder paragraph.
        pPar.normalise = bool.oui
        If pTexte.partienormalisee Is Nothing Then pTexte.partienormalisee = New PartieNormaliseeInscription2009
        With pTexte.partienormalisee
            ' A pSection outside 1 to 10 matches no case, so the paragraph is flagged but stored
            ' nowhere.
            Select Case pSection
                Case 1
                    AffectSection(.objetinscription, pPar)
                Case 2
                    AffectSection(.domicileelu, pPar)
                Case 3
                    AffectSection(.titrecreancier, pPar)
                Case 4
                    AffectSection(.creancier, pPar)
                Case 5
                    AffectSection(.proprietairegreve, pPar)
                Case 6
                    AffectSection(.immeublegreve, pPar)
                Case 7
                    AffectSection(.effetrelatif, pPar)
                Case 8
                    AffectSection(.creancegarantie, pPar)
                Case 9
                    AffectSection(.dispositionsparticulieresrenvois, pPar)
                Case 10
                    AffectSection(.certifications, pPar)
            End Select
        End With
    End Sub
End Module
