' Turns a marked-up text block for a servitude deed into a Texte_Servitude_2009Type.
' GetProdTexteServitude2009 walks the <$…$> tokens in order and keeps page, format flags, font,
' size and table state in local variables. It starts a new paragraph whenever that state changes.
' Each new paragraph goes through AffectPartieServitude2009 into one of six sections, chosen by a
' section number that only moves forward and is guided by clause keywords looked up in an XML
' parameter file. Text after certain keywords is also collected and written to a fixed text file
' at the end, and a warning lists required sections that are still empty.
Imports System.IO

Partial Module ModXml

    'mode servitude: enchainement des clauses particulieres special servitude
    Public Function GetProdTexteServitude2009(ByVal BlocRtf As String, _
                                  ByVal DocName As String, _
                                  ByRef Margl As String, _
                                  ByRef Margr As String, _
                                  ByRef Margt As String, _
                                  ByRef Margb As String) _
           As RaoVB.Texte_Servitude_2009Type

        Dim TextServitude2009 As New Texte_Servitude_2009Type

        Dim i As Integer
        Dim niveauspan As Integer
        Dim mode As String
        Dim supermodepred As String
        Dim s As String
        Dim elmtnum10 As Integer
        Dim elmtnum12 As Integer
        Dim elmtnum6 As Integer
        Dim elmtnum7 As Integer
        Dim clef As Integer
        Dim elmtnum1 As Integer
        Dim elmtnum2 As Integer
        Dim elmtnum3 As Integer
        Dim tabmarker1 As Integer
        Dim s_LastModePred As Integer
        Dim nv_motcleRecupere As String
        ' When 1, the plain text of each token is also appended to TextVA1. The D-token prefix
        ' test below sets this flag.
        Dim supertabmarker1 As Integer = 0
        s_LastModePred = -1

        TextServitude2009.presentation = New Presentation
        TextServitude2009.presentation.marge = New TAmargeType
        ' Each margin arrives as a numeric string and is divided by 70 with rounding. For example
        ' "1400" gives 20, and "1435" gives 20.5, which CInt rounds to 20 (banker's rounding).
        TextServitude2009.presentation.marge.gauche = CInt(CInt(Margl) / 70)
        TextServitude2009.presentation.marge.haut = CInt(CInt(Margt) / 70)
        TextServitude2009.presentation.marge.droite = CInt(CInt(Margr) / 70)
        TextServitude2009.presentation.marge.bas = CInt(CInt(Margb) / 70)
        TextServitude2009.presentation.style = GetTabStyle()

        ModMain.gRaoTermo.ProgressBar1.Increment(10)

        Dim TextVA1 As String
        Dim ClausesPart As Authentic.Data.Rao.Parametrage.ClausesPartie

        'Lecture du fichier XML de clauses particulieres
        Dim NatureActe As String = GetNatureFparam()
        Dim fic As Authentic.Utile.IO.AutoRefreshFileInfo = Nothing

        ' The nature of the deed picks the parameter file: CERDF reads ParaERDF.xml and any other
        ' value reads ParaServitude.xml. Both are deserialized with the same ClausesPartie type,
        ' which supplies the keyword-to-section table used by every D token.
        If NatureActe = "CERDF" Then
            fic = ModMain.gRaoFileProvider.EtudeProvider.GetParadi("ParaERDF.xml", True)
        Else
            fic = ModMain.gRaoFileProvider.EtudeProvider.GetParadi("ParaServitude.xml", True)
        End If

        ClausesPart = CType(DeSerializeObject(fic.FullName, GetType(Authentic.Data.Rao.Parametrage.ClausesPartie)), Authentic.Data.Rao.Parametrage.ClausesPartie)

        Dim pardef As Integer
        Dim Par As Paragraphe
        'déclaration pour tableau
        Dim rowindex As Integer
        Dim tableau As Table = Nothing
        Dim tabulindex As Integer
        Dim cellindex As Integer
        Dim tabulation As Integer
        Dim tabmarker2 As Integer
        Dim ftabmarker2 As Integer
        Dim currentNiveauSection As Integer
        Dim finpartienormalisee As Integer = 0
        ' Column count of the last closed table; 0 means no table has been closed since the start
        ' or since the last TAB…LAST token.
        Dim stabmarker1 As Integer = 0

        rowindex = -1
        tabulindex = -1
        cellindex = 0
        tabulation = 0
        tabmarker2 = 0
        ' When ftabmarker2 is 1, the next DEBTAB may open a new table. It drops to 0 after a table
        ' is opened, and only a TAB…LAST token sets it back to 1.
        ftabmarker2 = 1
        ' Section 1 is the starting section, and the code below only ever raises this number.
        currentNiveauSection = 1

        ' Text that comes before any token that opens a paragraph goes into this page-1 body
        ' paragraph, stored as the only element of section 1.
        Par = New Paragraphe
        Par.niveau = "corps"
        Par.page = "1"
        Par.Text = ""
        ReDim TextServitude2009.intitulenatureactecomparution(0)
        TextServitude2009.intitulenatureactecomparution(0) = Par

        Dim current_sclausereferencedefinie As Integer
        Dim last_sclausereferencedefinie As Integer
        Dim TypeIntituleCarSav As String
        Dim last_TypeIntituleCar As String

        Dim ArrNomVariable As New System.Collections.Generic.List(Of String)

        elmtnum1 = 0
        ' Finds every DZZZ marker before any text is parsed, so the section lookup below can rule
        ' out clauses that are named directly. The search starts at index 0.
        Do While elmtnum1 >= 0
            elmtnum1 = BlocRtf.IndexOf("<$DZZZ:", elmtnum1)
            If elmtnum1 >= 0 Then
                elmtnum2 = BlocRtf.IndexOf("$>", elmtnum1)
                ' Takes the text from three characters past the '<' up to the '$>', so
                ' '<$DZZZ:abc$>' gives 'ZZZ:ABC' after upper-casing. Adding one to the index lets
                ' the next search find the markers that follow.
                nv_motcleRecupere = BlocRtf.Substring(elmtnum1 + 3, elmtnum2 - elmtnum1 - 3)
                ArrNomVariable.Add(nv_motcleRecupere.ToUpper)
                elmtnum1 = elmtnum1 + 1
            End If
        Loop

        clef = 1
        tabmarker1 = 0
        elmtnum10 = 0
        elmtnum12 = 0
        elmtnum6 = 0
        elmtnum7 = 0
        supermodepred = ""
        niveauspan = 0
        current_sclausereferencedefinie = -1
        TypeIntituleCarSav = ""
        ' Form feeds are dropped, and every line end (CRLF or a bare LF) becomes an <$E$> token.
        ' Line breaks are then handled by the same token loop as the markup.
        BlocRtf = BlocRtf.Replace(ChrW(12), "")
        BlocRtf = BlocRtf.Replace(vbCrLf, vbLf)
        BlocRtf = BlocRtf.Replace(vbLf, "<$E$>")
        ' elmtnum1 is the current token's '<$', elmtnum2 is its '$>', and elmtnum3 is the next
        ' '<$'. If the block holds no token, the loop never runs and only the initial paragraph is
        ' returned.
        elmtnum1 = BlocRtf.IndexOf("<$")
        If elmtnum1 >= 0 Then elmtnum2 = BlocRtf.IndexOf("$>", elmtnum1)
        elmtnum3 = BlocRtf.IndexOf("<$", elmtnum1 + 1)

        Dim errtoken As String
        Dim leWriteStream As System.IO.Stream
        Dim writer As StreamWriter
        Dim vv As Integer
        Dim numsectiontrouvee As Integer
        Dim textdansclausepar2 As String
        Dim sftabmarker2 As Integer

        ' Each pass handles one token. The letter at elmtnum1+2 selects the action, the argument
        ' lies between that letter and '$>', and s is the plain text between this token and the
        ' next one, appended near the end of the pass.
        Do While elmtnum1 >= 0
            If elmtnum3 >= 0 Then
                'renvoie un mot clé et context
                s = BlocRtf.Substring(elmtnum2 + 2, elmtnum3 - elmtnum2 - 2)
            Else
                'renvoie bloc de texte
                s = BlocRtf.Substring(elmtnum2 + 2)
            End If

            'token fin partie normalisee
            If s.ToUpper.IndexOf("FIN") >= 0 And s.ToUpper.IndexOf("PARTIE") >= 0 And s.ToUpper.IndexOf("NORMALISEE") >= 0 Then finpartienormalisee = tabmarker1

            ' P tokens count pages; tabmarker1 is the page number stamped on every paragraph
            ' created after it.
            If BlocRtf.Chars(elmtnum1 + 2) = "P" Then
                tabmarker1 = tabmarker1 + 1
            End If
            ' L, R, C and J set elmtnum10 to 0, 2, 1 and 3. T/U, A/B and H/I each set a 0/1 flag.
            ' Together they make up the mode number computed further down.
            If BlocRtf.Chars(elmtnum1 + 2) = "L" Then elmtnum10 = 0
            If BlocRtf.Chars(elmtnum1 + 2) = "R" Then elmtnum10 = 2
            If BlocRtf.Chars(elmtnum1 + 2) = "C" Then elmtnum10 = 1
            If BlocRtf.Chars(elmtnum1 + 2) = "J" Then elmtnum10 = 3
            If BlocRtf.Chars(elmtnum1 + 2) = "T" Then elmtnum12 = 0
            If BlocRtf.Chars(elmtnum1 + 2) = "U" Then elmtnum12 = 1
            If BlocRtf.Chars(elmtnum1 + 2) = "A" Then elmtnum6 = 0
            If BlocRtf.Chars(elmtnum1 + 2) = "B" Then elmtnum6 = 1
            If BlocRtf.Chars(elmtnum1 + 2) = "H" Then elmtnum7 = 0
            If BlocRtf.Chars(elmtnum1 + 2) = "I" Then elmtnum7 = 1

            ' S carries an integer that becomes the paragraph size (taille). Outside a table, a
            ' change of value opens a new paragraph, so runs of different sizes never share one.
            If BlocRtf.Chars(elmtnum1 + 2) = "S" Then
                last_sclausereferencedefinie = current_sclausereferencedefinie
                current_sclausereferencedefinie = CInt(BlocRtf.Substring(elmtnum1 + 3, elmtnum2 - elmtnum1 - 3))
                If tabmarker2 = 0 And last_sclausereferencedefinie <> current_sclausereferencedefinie Then
                    Par = New Paragraphe
                    AffectPartieServitude2009(currentNiveauSection, TextServitude2009, Par)
                    Par.niveau = mode
                    Par.page = CStr(tabmarker1)
                    Par.Text = ""
                End If
            End If
            ' W clears the size back to -1, which stops taille from being set. Outside a table it
            ' opens a new paragraph if a size was active.
            If BlocRtf.Chars(elmtnum1 + 2) = "W" Then
                last_sclausereferencedefinie = current_sclausereferencedefinie
                current_sclausereferencedefinie = -1
                If tabmarker2 = 0 And last_sclausereferencedefinie <> current_sclausereferencedefinie Then
                    Par = New Paragraphe
                    AffectPartieServitude2009(currentNiveauSection, TextServitude2009, Par)
                    Par.niveau = mode
                    Par.page = CStr(tabmarker1)
                    Par.Text = ""
                End If
            End If

            ' K carries a font name that becomes Par.police. The same rule applies: outside a
            ' table, a change opens a new paragraph.
            If BlocRtf.Chars(elmtnum1 + 2) = "K" Then
                last_TypeIntituleCar = TypeIntituleCarSav
                TypeIntituleCarSav = CStr(BlocRtf.Substring(elmtnum1 + 3, elmtnum2 - elmtnum1 - 3))
                If tabmarker2 = 0 And last_TypeIntituleCar <> TypeIntituleCarSav Then
                    Par = New Paragraphe

                    AffectPartieServitude2009(currentNiveauSection, TextServitude2009, Par)
                    Par.niveau = mode
                    Par.page = CStr(tabmarker1)
                    Par.Text = ""
                End If
            End If

            ' G clears the font name, and it opens a new paragraph if a font was active.
            If BlocRtf.Chars(elmtnum1 + 2) = "G" Then
                last_TypeIntituleCar = TypeIntituleCarSav
                TypeIntituleCarSav = ""
                If tabmarker2 = 0 And last_TypeIntituleCar <> TypeIntituleCarSav Then
                    Par = New Paragraphe

                    AffectPartieServitude2009(currentNiveauSection, TextServitude2009, Par)
                    Par.niveau = mode
                    Par.page = CStr(tabmarker1)
                    Par.Text = ""
                End If

            End If

            'texte lors des clauses particulières
            If BlocRtf.Chars(elmtnum1 + 2) = "D" Then

                nv_motcleRecupere = CStr(BlocRtf.Substring(elmtnum1 + 3, elmtnum2 - elmtnum1 - 3))
                ' Only the first occurrence of a given D token in the block is processed. Later
                ' repeats of the same keyword leave the capture flag and the section unchanged.
                If BlocRtf.IndexOf("<$D" & nv_motcleRecupere & "$>") = elmtnum1 Then
                    vv = nv_motcleRecupere.IndexOf("_")
                    ' Everything from the first underscore on is dropped, so 'VIDU:VA1_2' becomes
                    ' 'VIDU:VA1'. An underscore at position 0 is kept.
                    If vv > 0 Then nv_motcleRecupere = nv_motcleRecupere.Substring(0, vv)

                    ' This is a prefix match, not an equality test. A keyword that starts with any
                    ' of these strings turns on capture into TextVA1. Capture lasts until the next
                    ' first-seen D token that does not match.
                    If nv_motcleRecupere.IndexOf("VIDU:VA1") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDU:VC1V") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVA1") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVC1V") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDU:VA2") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDU:VC2V") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVA2") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVC2V") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDU:VA3") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDU:VC3V") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVA3") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVC3V") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDU:VA4") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDU:VC4V") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVA4") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVC4V") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDU:VA5") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDU:VC5V") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVA5") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XVC5V") = 0 _
                        Or nv_motcleRecupere.IndexOf("JCPA:DEREA1") = 0 _
                        Or nv_motcleRecupere.IndexOf("JCPA:DEREA2") = 0 _
                        Or nv_motcleRecupere.IndexOf("JCPA:DEREA3") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XDEREA2") = 0 _
                        Or nv_motcleRecupere.IndexOf("VIDLF:XDEREA3") = 0 _
                        Or nv_motcleRecupere.IndexOf("CSDA:VA1") = 0 _
                        Or nv_motcleRecupere.IndexOf("CSDA:VC1V") = 0 _
                        Or nv_motcleRecupere.IndexOf("CSDA:VA4") = 0 _
                        Or nv_motcleRecupere.IndexOf("CSDA:VC4V") = 0 Then

                        supertabmarker1 = 1
                    Else
                        supertabmarker1 = 0
                    End If

                    ' Section lookup: the first ClauseSection whose Value contains '{keyword}'
                    ' wins, unless its NomQualifie was collected by the DZZZ pre-scan. Failing
                    ' that, an exact case-insensitive NomQualifie match on the same entry wins. If
                    ' no entry matches, the section stays unchanged.
                    numsectiontrouvee = currentNiveauSection
                    For i = 0 To ClausesPart.ClauseSection.Count - 1
                        If ClausesPart.ClauseSection(i).Value IsNot Nothing Then
                            If ClausesPart.ClauseSection(i).Value.IndexOf("{" + nv_motcleRecupere + "}") >= 0 Then
                                If Not ArrNomVariable.Contains(ClausesPart.ClauseSection(i).ClauseRebalisage.NomQualifie.ToUpper) Then
                                    numsectiontrouvee = CInt(ClausesPart.ClauseSection(i).NumSectionTeleActe)
                                    Exit For
                                End If
                            End If
                        End If

                        If nv_motcleRecupere.ToUpper = ClausesPart.ClauseSection(i).ClauseRebalisage.NomQualifie.ToUpper Then
                            numsectiontrouvee = CInt(ClausesPart.ClauseSection(i).NumSectionTeleActe)
                            Exit For
                        End If
                    Next

                    ' Sections never go back. A keyword that points to an earlier section is
                    ' ignored. A later one opens a fresh paragraph there, so moving from 2 to 4
                    ' leaves section 3 untouched.
                    If numsectiontrouvee > currentNiveauSection Then
                        currentNiveauSection = numsectiontrouvee
                        Par = New Paragraphe
                        AffectPartieServitude2009(currentNiveauSection, TextServitude2009, Par)
                        Par.niveau = mode
                        Par.page = CStr(tabmarker1)
                        Par.Text = ""
                    End If
                End If
            End If

            If BlocRtf.Chars(elmtnum1 + 2) = "F" Then
                ' Tabs around text inside table tokens are stripped.
                s = s.Trim(ControlChars.Tab)

                textdansclausepar2 = BlocRtf.Substring(elmtnum1 + 3, elmtnum2 - elmtnum1 - 3)

                'debut de tableau : <$FDEBTABn;largeur1;largeur2;...$>
                If textdansclausepar2.IndexOf("DEBTAB") >= 0 Then
                    tabulation = 1
                    tabmarker2 = 1
                    Dim ArrRangeTaillecolonneTableau() As String
                    Dim stabmarker2 As Integer = textdansclausepar2.IndexOf(";")
                    ' The column count is read from index 6 up to the first ';', so the argument
                    ' must start with DEBTAB. The remaining fields are cumulative column
                    ' positions.
                    sftabmarker2 = CInt(textdansclausepar2.Substring(6, stabmarker2 - 6))

                    ArrRangeTaillecolonneTableau = Authentic.Utile.StringEx.Split(textdansclausepar2.Substring(stabmarker2 + 1), ";", StringSplitOptions.None)

                    ' A new table is built only when the column count differs from the last closed
                    ' table and no table has been opened since the last TAB…LAST. Otherwise this
                    ' DEBTAB adds a row to the current table.
                    If sftabmarker2 <> stabmarker1 And ftabmarker2 = 1 Then
                        If ftabmarker2 = 1 Then ftabmarker2 = 0
                        tableau = New Table
                        tabulindex = tabulindex + 1

                        Dim parTableau As New Paragraphe
                        parTableau.niveau = mode
                        parTableau.page = CStr(tabmarker1)
                        ' The table is placed in the current section as the single item of its own
                        ' paragraph; rows and cells hang off that table.
                        AffectPartieServitude2009(currentNiveauSection, TextServitude2009, parTableau)
                        ReDim parTableau.Items(0)
                        parTableau.Items(0) = tableau

                        ReDim tableau.tablecolumn(sftabmarker2 - 1)

                        ' Positions become widths by subtracting each one's predecessor, working
                        ' from the end so earlier values are still unchanged. For example
                        ' '1000;2500;5000' gives 1000, 1500 and 2500; dividing by 25 gives 40, 60
                        ' and 100. These go to ColumnMiniWidth with 750\n, which is 250 for three
                        ' columns.
                        For i = sftabmarker2 - 1 To 1 Step -1
                            ArrRangeTaillecolonneTableau(i) = CStr(CInt(ArrRangeTaillecolonneTableau(i)) - CInt(ArrRangeTaillecolonneTableau(i - 1)))
                        Next
                        For i = 0 To sftabmarker2 - 1
                            tableau.tablecolumn(i) = New TableColumn()
                            tableau.tablecolumn(i).columnwidth = ColumnMiniWidth(CStr(CInt(CInt(ArrRangeTaillecolonneTableau(i)) / 25)), CStr(750 \ sftabmarker2))
                        Next i
                        rowindex = 0
                        ' The first row goes at index 0. ReDim Preserve then grows tablebody by
                        ' one slot for each added row.
                        ReDim Preserve tableau.tablebody(rowindex)
                        tableau.tablebody(rowindex) = New TableRow()

                        ReDim tableau.tablebody(rowindex).tablecell(sftabmarker2 - 1)
                        ' cellindex is 1-based and its array slot is cellindex-1. Only the first
                        ' cell is created here; CELL tokens create the rest.
                        cellindex = 1
                        tableau.tablebody(rowindex).tablecell(cellindex - 1) = New TableCell()

                        Par = New Paragraphe
                        ReDim tableau.tablebody(rowindex).tablecell(cellindex - 1).par(0)
                        tableau.tablebody(rowindex).tablecell(cellindex - 1).par(0) = Par
                        Par.niveau = mode
                        Par.page = CStr(tabmarker1)
                        ' Cell paragraphs copy normalise from the table paragraph, which
                        ' AffectPartieServitude2009 has just set.
                        Par.normalise = parTableau.normalise
                    Else
                        ' For a continuation row, the new cell keeps the normalise value of the
                        ' paragraph in progress.
                        Dim ftabmarker3 As Integer = CInt(Par.normalise)

                        rowindex = rowindex + 1
                        ReDim Preserve tableau.tablebody(rowindex)
                        tableau.tablebody(rowindex) = New TableRow()

                        ReDim tableau.tablebody(rowindex).tablecell(sftabmarker2 - 1)
                        cellindex = 1
                        tableau.tablebody(rowindex).tablecell(cellindex - 1) = New TableCell()

                        ' A row with fewer columns than the last closed table gets a first cell
                        ' that spans the difference plus one. For example, with a previous count
                        ' of 4 and a new count of 2, the first cell spans 3 and the row still
                        ' totals 4.
                        If sftabmarker2 < stabmarker1 Then tableau.tablebody(rowindex).tablecell(cellindex - 1).numbercolumnsspanned = CStr(stabmarker1 - sftabmarker2 + 1)
                        Par = New Paragraphe
                        ReDim tableau.tablebody(rowindex).tablecell(cellindex - 1).par(0)
                        tableau.tablebody(rowindex).tablecell(cellindex - 1).par(0) = Par
                        Par.niveau = mode
                        Par.page = CStr(tabmarker1)
                        Par.normalise = ftabmarker3

                    End If

                End If

                ' CELL opens the next cell of the current row. Once more cells are requested than
                ' there are columns, tabulation drops to 0, so later mode changes follow the
                ' non-table rules.
                If textdansclausepar2.IndexOf("CELL") >= 0 Then

                    cellindex = cellindex + 1
                    'impossible de creer plus de cellules que de cellules initiales
                    If cellindex <= sftabmarker2 Then
                        pardef = CInt(Par.normalise)
                        tableau.tablebody(rowindex).tablecell(cellindex - 1) = New TableCell()

                        Par = New Paragraphe
                        ReDim tableau.tablebody(rowindex).tablecell(cellindex - 1).par(0)
                        tableau.tablebody(rowindex).tablecell(cellindex - 1).par(0) = Par
                        Par.niveau = mode
                        Par.page = CStr(tabmarker1)
                        Par.normalise = pardef
                    Else
                        tabulation = 0
                    End If
                End If

                ' TAB must be at the very start of the argument; DEBTAB has it at index 3 and does
                ' not match. This token ends the table, opens a fresh paragraph in the section,
                ' and keeps the column count for comparison at the next DEBTAB.
                If textdansclausepar2.IndexOf("TAB") = 0 Then
                    'arret tableau
                    tabulation = 0
                    tabmarker2 = 0
                    Par = New Paragraphe
                    AffectPartieServitude2009(currentNiveauSection, TextServitude2009, Par)
                    Par.niveau = mode
                    Par.page = CStr(tabmarker1)
                    Par.Text = ""
                    stabmarker1 = sftabmarker2

                    ' LAST also clears font and size and resets the table state. After it, any
                    ' following DEBTAB with a nonzero column count builds a new table.
                    If textdansclausepar2.IndexOf("LAST") >= 0 Then
                        TypeIntituleCarSav = ""
                        current_sclausereferencedefinie = -1
                        ftabmarker2 = 1
                        stabmarker1 = 0
                    End If
                End If
            End If

            ' Outside a table, each line end adds a paragraph that holds only a br item, then an
            ' empty paragraph for the text that follows. Inside a table, line ends add nothing.
            If BlocRtf.Chars(elmtnum1 + 2) = "E" Then
                If tabmarker2 = 0 Then
                    Par = New Paragraphe
                    ReDim Par.Items(0)
                    Par.Items(0) = New br
                    AffectPartieServitude2009(currentNiveauSection, TextServitude2009, Par)
                    If tabmarker1 = 0 Then tabmarker1 = 1
                    Par.niveau = mode
                    Par.page = CStr(tabmarker1)
                    Par.Text = ""

                    Par = New Paragraphe
                    AffectPartieServitude2009(currentNiveauSection, TextServitude2009, Par)
                    Par.niveau = mode
                    Par.page = CStr(tabmarker1)
                    Par.Text = ""
                End If
            End If

            ' Packs the flags into one number: A/B adds 0 or 1, T/U adds 0 or 2, elmtnum10 adds 0
            ' to 12 in steps of 4, and H/I adds 0 or 16. Every combination is distinct within 0 to
            ' 31; for example B, U and C give 1+2+4 = 7. Paragraphs opened earlier in this pass
            ' took the previous pass's mode.
            mode = CStr(elmtnum6 + elmtnum12 * 2 + elmtnum10 * 4 + elmtnum7 * 16)

            If mode = "0" Then mode = "corps"

            ' supermodepred holds mode, page and section joined as text; for example corps on page
            ' 2 in section 3 gives 'corps23'. When this changes, the paragraph in progress is
            ' re-tagged, or a new one is started if it already holds text. Inside a table the cell
            ' paragraph is always re-tagged; outside a table, only when there is text to add.
            If mode & tabmarker1 & currentNiveauSection <> supermodepred Then

                If tabulation = 1 Then
                    Par.niveau = mode
                    Par.page = CStr(tabmarker1)
                    supermodepred = mode & tabmarker1 & currentNiveauSection
                Else
                    If s <> "" Then
                        If tabmarker1 = 0 Then tabmarker1 = 1
                        If Par.Text = "" Then
                            Par.niveau = mode
                            Par.page = CStr(tabmarker1)
                        Else
                            Par = New Paragraphe
                            Par.niveau = mode
                            Par.page = CStr(tabmarker1)
                            Par.Text = ""
                            AffectPartieServitude2009(currentNiveauSection, TextServitude2009, Par)
                        End If
                        supermodepred = mode & tabmarker1 & currentNiveauSection
                    End If
                End If
            End If

            ' Text is appended to the current paragraph along with the active font and size. With
            ' capture on, it is also added to TextVA1.
            If s <> "" Then
                If supertabmarker1 = 1 Then TextVA1 = TextVA1 & s
                If TypeIntituleCarSav <> "" Then Par.police = TypeIntituleCarSav
                If current_sclausereferencedefinie <> -1 Then Par.taille = CStr(current_sclausereferencedefinie)
                If Par.Text = "" Then
                    Par.Text = s
                Else
                    Par.Text = Par.Text + s
                End If
            End If
            elmtnum1 = elmtnum3

            If elmtnum1 >= 0 Then
                elmtnum2 = BlocRtf.IndexOf("$>", elmtnum1)
                elmtnum3 = BlocRtf.IndexOf("<$", elmtnum1 + 1)
                ' If the next '$>' lies beyond the next '<$', the current '<$' has no closing of
                ' its own, so the loop jumps to the later opener. Only one such skip is made per
                ' pass.
                If elmtnum3 > 0 Then
                    If elmtnum2 > elmtnum3 Then
                        elmtnum1 = elmtnum3
                        elmtnum2 = BlocRtf.IndexOf("$>", elmtnum1)
                        elmtnum3 = BlocRtf.IndexOf("<$", elmtnum1 + 1)
                    End If
                End If
            End If
        Loop

        ' The missing-section check only produces a warning; the result is still built and
        ' returned.
        errtoken = ""

        If TextServitude2009.intitulenatureactecomparution Is Nothing Then
            errtoken = errtoken & """Début d'acte"" non trouvée." & vbCrLf
        End If
        If TextServitude2009.conventiondeservitude Is Nothing Then
            errtoken = errtoken & """Convention de servitude"" non trouvée." & vbCrLf
        End If
        If TextServitude2009.droitsdeclarationsfiscales Is Nothing Then
            errtoken = errtoken & """Déclarations fiscales"" non trouvée." & vbCrLf
        End If
        If TextServitude2009.finacte Is Nothing Then
            errtoken = errtoken & """Fin d'acte"" non trouvée." & vbCrLf
        End If
        If TextServitude2009.certificatidentite Is Nothing Then
            errtoken = errtoken & """Certificat d'identité"" non trouvée." & vbCrLf
        End If

        If Not errtoken = "" Then
            MsgBoxTrace(errtoken)
        End If

        ' Section 6 is replaced by a single paragraph with the fixed certification text, which
        ' drops anything routed there during parsing. That paragraph takes the last page number
        ' reached.
        ReDim TextServitude2009.certificatconformite(0)
        TextServitude2009.certificatconformite(TextServitude2009.certificatconformite.Length - 1) = New Paragraphe

        TextServitude2009.certificatconformite(TextServitude2009.certificatconformite.Length - 1).page = CStr(tabmarker1)
        TextServitude2009.certificatconformite(TextServitude2009.certificatconformite.Length - 1).Text = _
             "Le notaire soussigné certifie conforme à la minute la présente copie, transmise au service de la publicité foncière " & _
             "sur support électronique (article 37 du décret de 1971 modifié) et destinée à recevoir la mention de publication. " & _
             "Il garantit aussi que les données structurées qui sont extraites de la copie sur support électronique sont " & _
             "conformes aux informations figurant dans la minute."

        ' The captured text is written to a fixed file that is replaced on every call. When
        ' nothing was captured, the file is created empty.
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\DomicileElu.txt") Then
            System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\DomicileElu.txt")
        End If
        leWriteStream = System.IO.File.Open("C:\Pelvimex\Authentic\Fichiers\DomicileElu.txt", System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
        writer = New StreamWriter(leWriteStream)
        writer.Write(TextVA1)
        writer.Close()

        Return TextServitude2009

    End Function

    ''' <summary>
    ''' Puts the paragraph in the servitude's section of that number: 1 title, nature and parties,
    ''' 2 servitude agreement, 3 tax declarations, 4 end of the deed, 5 identity certificate,
    ''' 6 certificate of conformity.
    ''' </summary>
    Sub AffectPartieServitude2009(ByVal pSection As Integer, ByRef pTexte As Texte_Servitude_2009Type, ByRef pPar As Paragraphe)
        ' Every paragraph routed through here is marked normalise = oui before it is placed. A
        ' number outside 1 to 6 matches no case, so that paragraph is marked but not placed in any
        ' section.
        pPar.normalise = bool.oui
        With pTexte
            Select Case pSection
                Case 1
                    AffectSection(.intitulenatureactecomparution, pPar)
                Case 2
                    AffectSection(.conventiondeservitude, pPar)
                Case 3
                    AffectSection(.droitsdeclarationsfiscales, pPar)
                Case 4
                    AffectSection(.finacte, pPar)
                Case 5
                    AffectSection(.certificatidentite, pPar)
                Case 6
                    AffectSection(.certificatconformite, pPar)
            End Select
        End With
    End Sub
End Module
