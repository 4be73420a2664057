' Turns a tagged text stream into the structured BORR regularisation document by walking it tag by
' tag. Margins and styles are set first, and a clause table loaded from ParaRegularisationBORR.xml
' maps recognised wording to section numbers. Each "<$X...$>" tag changes a running state (page,
' alignment, tabulation, italic, bold, font, table position), and the text that follows it is
' appended to the current Paragraphe. New paragraphs reach their section through
' AffectPartieRegularisationBORR2009, which marks them normalised and creates missing containers.
' The certificate and signature sections are filled after the loop with fixed wording and the
' given date.
Imports RaoVB.ChiffrementEncodage.Chiffrement
Imports System.Xml
Imports System.Xml.Serialization
Imports Authentic.Notariat.Redaction

Partial Module ModXml

    Public Function GetProdTexteRegularisationBORR2009(ByVal aDateSign As String _
                                      , ByVal BlocRtf As String, ByVal DocName As String, ByRef Margl As String, ByRef Margr As String, ByRef Margt As String, ByRef Margb As String) As Texte_Regularisation_BORR_Type
        Dim TextePartieRegularisationBORR As New Texte_Regularisation_BORR_Type
        Dim CompteurEncart As Integer = -1
        Dim j As Integer, TypePar As String, CodeLine As String, CodeLinePre As String, Bloc As String, _
        Alignement As Integer, Tabulation As Integer, Italic As Integer, Gras As Integer, NumarTitre As Integer, NormalisePre As Integer, AlineaPre As Integer, AlineaPred As Integer, _
        Italicd As Integer, Grasd As Integer, NumarTitred As Integer
        TextePartieRegularisationBORR.presentation = New Presentation
        TextePartieRegularisationBORR.presentation.marge = New TAmargeType
        ' Margins arrive as numeric strings and are divided by 70 and rounded, so "1400" gives 20;
        ' a non-numeric string makes CInt throw.
        TextePartieRegularisationBORR.presentation.marge.gauche = CInt(CInt(Margl) / 70)
        TextePartieRegularisationBORR.presentation.marge.haut = CInt(CInt(Margt) / 70)
        TextePartieRegularisationBORR.presentation.marge.droite = CInt(CInt(Margr) / 70)
        TextePartieRegularisationBORR.presentation.marge.bas = CInt(CInt(Margb) / 70)
        TextePartieRegularisationBORR.presentation.style = GetTabStyle()
        gRaoTermo.ProgressBar1.Increment(10)

        Dim Paradi As Authentic.Data.Rao.Parametrage.ClausesPartie
        Dim XmlFileDataInfo As Authentic.Utile.IO.AutoRefreshFileInfo = Nothing
        ' Each ClauseSection entry pairs a Value, searched for in the text, with the section
        ' number that the text switches to when it is found.
        XmlFileDataInfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaRegularisationBORR.xml", True)
        Paradi = DeSerializeObject(XmlFileDataInfo.FullName, GetType(Authentic.Data.Rao.Parametrage.ClausesPartie))

        Dim i As Integer
        Dim Pagefinpartie As Integer = 0
        Dim Tabcellnumbre As Integer = 0
        Dim Tab As Table
        Dim Tabcolonne As Integer, Tabcellule As Integer, Tabligne_numero As Integer, Tabencours_de_lecture As Integer, Tabdans_tableau As Integer, Tabpremiere_ligne As Integer

        ' Table state: Tabligne_numero is the current row index, Tabcellule the 1-based cell
        ' counter, Tabencours_de_lecture and Tabdans_tableau flag that cells are being filled, and
        ' Tabpremiere_ligne is 1 until a table's first row has been built.
        Tabligne_numero = -1
        Tabcolonne = -1
        Tabcellule = 0
        Tabencours_de_lecture = 0
        Tabdans_tableau = 0
        Tabpremiere_ligne = 1
        Dim NumPartieActe As Integer
        Dim ParTexte As Paragraphe
        Dim j1 As Integer
        ''''''''''''''''' Création de la 'partie' du texte
        TextePartieRegularisationBORR.partienormaliseeBORR = New Partie_Normalisee_Regularisation_BORR_Type
        NumPartieActe = 1
        ParTexte = New Paragraphe
        ParTexte.niveau = "corps"
        ParTexte.page = "1"
        ParTexte.Text = ""
        TextePartieRegularisationBORR.partienormaliseeBORR.partienormalisee = New Partie_Normalisee_Regularisation_BORR_TypePartienormalisee
        ' The first paragraph is put straight into section 1 without going through
        ' AffectPartieRegularisationBORR2009, so text before any recognised clause lands in the
        ' rectifying schedule and this paragraph's normalise flag is not set here.
        ReDim TextePartieRegularisationBORR.partienormaliseeBORR.partienormalisee.bordereaurectificatif(0)
        TextePartieRegularisationBORR.partienormaliseeBORR.partienormalisee.bordereaurectificatif(0) = ParTexte
        Dim Pagedeb As Integer = 1
        Dim Page As Integer = 0
        Alignement = 0
        Tabulation = 0
        Italic = 0
        Gras = 0
        CodeLine = ""
        j = 0
        Dim fontsize As Integer = -1
        Dim fontsizeDERN As Integer
        Dim fontname As String = ""
        ' Form feeds are dropped and every line end, CRLF or bare LF, becomes an "<$E$>" tag, so
        ' the loop only has to deal with tags; CRLF must be folded first or it would leave a CR
        ' before each tag.
        BlocRtf = BlocRtf.Replace(Chr(12), "")
        BlocRtf = BlocRtf.Replace(vbCrLf, Chr(10))
        BlocRtf = BlocRtf.Replace(Chr(10), "<$E$>")
        ' Indexdeb points at the current tag's "<$", Indexfin at its "$>" and Indexfini at the
        ' next tag's "<$"; the code letter is the character at Indexdeb + 2 and its argument lies
        ' between that letter and "$>".
        Dim Indexdeb As Integer = BlocRtf.IndexOf("<$")
        Dim Indexfin As Integer = -1
        If Indexdeb >= 0 Then Indexfin = BlocRtf.IndexOf("$>", Indexdeb)
        Dim Indexfini As Integer = BlocRtf.IndexOf("<$", Indexdeb + 1)
        Dim fontnameDERN As String
        Dim Tabcellnumbre1 As Integer
        ' The loop stops when no tag is left; text before the first "<$" is never read, because
        ' Bloc always starts after a tag's "$>".
        Do Until Indexdeb < 0
            If Indexfini >= 0 Then
                ' Bloc is the text between this tag and the next one, or the rest of the stream
                ' after the last tag.
                Bloc = BlocRtf.Substring(Indexfin + 2, Indexfini - Indexfin - 2)
            Else
                Bloc = BlocRtf.Substring(Indexfin + 2)
            End If

            'bloc(1)
            If Bloc.ToUpper.IndexOf("FIN") >= 0 And Bloc.ToUpper.IndexOf("PARTIE") >= 0 And Bloc.ToUpper.IndexOf("NORMALISEE") >= 0 Then
                Pagefinpartie = Page
            End If
            If Bloc <> "" Then
                Dim Num As Integer = NumPartieActe
                ' Values are looked for in the upper-cased Bloc with a case-sensitive IndexOf, so
                ' they only match when written in upper case; the first matching entry wins.
                For i = 0 To Paradi.ClauseSection.Count - 1
                    If Paradi.ClauseSection.Item(i).Value IsNot Nothing Then
                        If Bloc.ToUpper.IndexOf(Paradi.ClauseSection.Item(i).Value) >= 0 Then
                            Num = Paradi.ClauseSection(i).NumSectionTeleActe
                            Exit For
                        End If
                    End If
                Next
                ' A section change opens a new paragraph in the new section; it gets the previous
                ' tag's style code, because CodeLinePre is only recomputed further down.
                If Num <> NumPartieActe Then
                    NumPartieActe = Num
                    ParTexte = New Paragraphe
                    AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexte)
                    ParTexte.niveau = CodeLinePre
                    ParTexte.page = Page
                    ParTexte.Text = ""
                End If
            End If
            'bloc(2)
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "P" Then
                Page = Page + 1
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "L" Then
                Alignement = 0
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "R" Then
                Alignement = 2
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "C" Then
                Alignement = 1
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "J" Then
                Alignement = 3
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "T" Then
                Tabulation = 0
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "U" Then
                Tabulation = 1
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "A" Then
                Italic = 0
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "B" Then
                Italic = 1
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "H" Then
                Gras = 0
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "I" Then
                Gras = 1
            End If
            ' For "<$S12$>" the size becomes 12; outside a table a new paragraph opens only when
            ' the size really changes, so each font run gets its own paragraph, while inside a
            ' table the cell paragraph keeps collecting text.
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "S" Then
                fontsizeDERN = fontsize
                fontsize = BlocRtf.Substring(Indexdeb + 3, Indexfin - Indexdeb - 3)
                If Tabdans_tableau = 0 And fontsizeDERN <> fontsize Then
                    ParTexte = New Paragraphe
                    AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexte)
                    ParTexte.niveau = CodeLinePre
                    ParTexte.page = Page
                    ParTexte.Text = ""
                End If
            End If
            ' W drops the size back to -1, which means no taille is written; it also opens a new
            ' paragraph only if a size had been set.
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "W" Then
                fontsizeDERN = fontsize
                fontsize = -1
                If Tabdans_tableau = 0 And fontsizeDERN <> fontsize Then
                    ParTexte = New Paragraphe
                    AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexte)
                    ParTexte.niveau = CodeLinePre
                    ParTexte.page = Page
                    ParTexte.Text = ""
                End If
            End If
            ' K sets the font name from the tag's argument and G clears it, following the same
            ' new-paragraph rule as the size tags.
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "K" Then
                fontnameDERN = fontname
                fontname = BlocRtf.Substring(Indexdeb + 3, Indexfin - Indexdeb - 3)
                If Tabdans_tableau = 0 And fontnameDERN <> fontname Then
                    ParTexte = New Paragraphe
                    AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexte)
                    ParTexte.niveau = CodeLinePre
                    ParTexte.page = Page
                    ParTexte.Text = ""
                End If
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "G" Then
                fontnameDERN = fontname
                fontname = ""
                If Tabdans_tableau = 0 And fontnameDERN <> fontname Then
                    ParTexte = New Paragraphe
                    AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexte)
                    ParTexte.niveau = CodeLinePre
                    ParTexte.page = Page
                    ParTexte.Text = ""
                End If
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "D" Then
            End If
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "F" Then
                ' Table commands come in F tags; the text after them is stripped of tab characters
                ' before it is stored.
                Bloc = Bloc.Trim(vbTab)
                Dim A As String = BlocRtf.Substring(Indexdeb + 3, Indexfin - Indexdeb - 3)
                ' A row opens with "DEBTAB<n>;p1;p2;...", where n is the cell count read from
                ' position 6 up to the first ";" and the p values are cumulative column positions.
                If A.IndexOf("DEBTAB") >= 0 Then
                    Tabencours_de_lecture = 1
                    Tabdans_tableau = 1
                    Dim Pos As Integer = A.IndexOf(";")
                    Tabcellnumbre1 = A.Substring(6, Pos - 6)
                    Dim s As String() = Authentic.Utile.StringEx.Split(A.Substring(Pos + 1), ";", StringSplitOptions.None)
                    ' A new table is built only for the first row at the start or after a
                    ' TAB...LAST tag, which resets the count to 0; every other DEBTAB appends a
                    ' row to the current Tab.
                    If Tabcellnumbre1 <> Tabcellnumbre And Tabpremiere_ligne = 1 Then
                        If Tabpremiere_ligne = 1 Then Tabpremiere_ligne = 0
                        ' The table is the only item of its own paragraph, which is placed in the
                        ' current section like ordinary text.
                        Tab = New Table
                        Tabcolonne = Tabcolonne + 1
                        Dim ParTexteEncart As New Paragraphe
                        ParTexteEncart.niveau = CodeLinePre
                        ParTexteEncart.page = Page
                        AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexteEncart)
                        ReDim ParTexteEncart.Items(0)
                        ParTexteEncart.Items(0) = Tab
                        ReDim Tab.tablecolumn(Tabcellnumbre1 - 1)
                        ' Cumulative positions become widths by differencing from the end
                        ' backwards, so that each subtraction still sees the original left value;
                        ' "1000;2500;5000" gives 1000, 1500 and 2500.
                        For i = Tabcellnumbre1 - 1 To 1 Step -1
                            s(i) = CInt(s(i)) - CInt(s(i - 1))
                        Next
                        For i = 0 To Tabcellnumbre1 - 1
                            Tab.tablecolumn(i) = New TableColumn
                            ' Each width is divided by 25 (1500 gives 60) and passed to
                            ' ColumnMiniWidth together with 750 \ n, which is 250 for three
                            ' columns.
                            Tab.tablecolumn(i).columnwidth = ColumnMiniWidth(CStr(CInt(CInt(s(i)) / 25)), CStr(750 \ Tabcellnumbre1))
                        Next
                        Tabligne_numero = 0
                        ReDim Preserve Tab.tablebody(Tabligne_numero)
                        Tab.tablebody(Tabligne_numero) = New TableRow
                        ReDim Tab.tablebody(Tabligne_numero).tablecell(Tabcellnumbre1 - 1)
                        ' Each cell holds one paragraph, and that paragraph becomes ParTexte so
                        ' that the following text fills the cell; the normalise flag is copied
                        ' from the enclosing paragraph, because cells never go through
                        ' AffectPartieRegularisationBORR2009.
                        Tabcellule = 1
                        Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1) = New TableCell
                        ParTexte = New Paragraphe
                        ReDim Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1).par(0)
                        Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1).par(0) = ParTexte
                        ParTexte.niveau = CodeLinePre
                        ParTexte.page = Page
                        ParTexte.normalise = ParTexteEncart.normalise
                    Else
                        ' The flag is saved before ParTexte is replaced by the new row's first
                        ' cell paragraph.
                        Dim Normalised As Integer = ParTexte.normalise
                        Tabligne_numero = Tabligne_numero + 1
                        ReDim Preserve Tab.tablebody(Tabligne_numero)
                        Tab.tablebody(Tabligne_numero) = New TableRow
                        ReDim Tab.tablebody(Tabligne_numero).tablecell(Tabcellnumbre1 - 1)
                        Tabcellule = 1
                        Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1) = New TableCell
                        ' A row with fewer cells than the previous row makes its first cell span
                        ' the difference plus one; with 3 columns before and 2 now, it spans 2.
                        If Tabcellnumbre1 < Tabcellnumbre Then
                            Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1).numbercolumnsspanned = CStr(Tabcellnumbre - Tabcellnumbre1 + 1)
                        End If
                        ParTexte = New Paragraphe
                        ReDim Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1).par(0)
                        Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1).par(0) = ParTexte
                        ParTexte.niveau = CodeLinePre
                        ParTexte.page = Page
                        ParTexte.normalise = Normalised
                    End If
                End If
                ' CELL moves to the next cell of the row; a CELL past the row's count adds no cell
                ' and only clears the reading flag.
                If A.IndexOf("CELL") >= 0 Then
                    Tabcellule = Tabcellule + 1
                    If Tabcellule <= Tabcellnumbre1 Then
                        Dim Normalised As Integer = ParTexte.normalise
                        Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1) = New TableCell
                        ParTexte = New Paragraphe
                        ReDim Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1).par(0)
                        Tab.tablebody(Tabligne_numero).tablecell(Tabcellule - 1).par(0) = ParTexte
                        ParTexte.niveau = CodeLinePre
                        ParTexte.page = Page
                        ParTexte.normalise = Normalised
                    Else
                        Tabencours_de_lecture = 0
                    End If
                End If
                ' "TAB" at position 0 ends a row; DEBTAB does not match here because its "TAB" is
                ' at position 3. The text that follows goes to a fresh paragraph in the section,
                ' and the row's cell count is kept for the span check on the next row.
                If A.IndexOf("TAB") = 0 Then
                    Tabencours_de_lecture = 0
                    Tabdans_tableau = 0
                    ParTexte = New Paragraphe
                    AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexte)
                    ParTexte.niveau = CodeLinePre
                    ParTexte.page = Page
                    ParTexte.Text = ""
                    Tabcellnumbre = Tabcellnumbre1
                    ' LAST closes the whole table: the font state is reset and the first-row flag
                    ' is raised again, so the next DEBTAB starts a new Table.
                    If A.IndexOf("LAST") >= 0 Then
                        fontname = ""
                        fontsize = -1
                        Tabpremiere_ligne = 1
                        Tabcellnumbre = 0
                    End If
                End If
            End If
            'bloc(3)
            If CStr(BlocRtf.Chars(Indexdeb + 2)) = "E" Then
                ' Outside a table a line end adds a paragraph holding a br, then an empty
                ' paragraph for the text that follows; inside a table line ends are ignored.
                If Tabdans_tableau = 0 Then
                    ParTexte = New Paragraphe
                    ReDim ParTexte.Items(0)
                    ParTexte.Items(0) = New br
                    AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexte)
                    ' Page stays 0 until the first P tag, so anything placed before it is recorded
                    ' as page 1.
                    If Page = 0 Then
                        Page = 1
                    End If
                    ParTexte.niveau = CodeLinePre
                    ParTexte.page = Page
                    ParTexte.Text = ""
                    ParTexte = New Paragraphe
                    AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexte)
                    ParTexte.niveau = CodeLinePre
                    ParTexte.page = Page
                    ParTexte.Text = ""
                End If
            End If
            'bloc(4)
            'codeline
            CodeLinePre = CStr(Italic + Tabulation * 2 + Alignement * 4 + Gras * 16)
            If CodeLinePre = "0" Then
                CodeLinePre = "corps"
            End If
            ' The key joins style, page and section. Inside a table the cell paragraph is restyled
            ' in place; outside, only non-empty text acts on a change, reusing the current
            ' paragraph if it is still empty and otherwise opening a new one.
            If CodeLinePre & Page & NumPartieActe <> CodeLine Then
                If Tabencours_de_lecture = 1 Then
                    ParTexte.niveau = CodeLinePre
                    ParTexte.page = Page
                    CodeLine = CodeLinePre & Page & NumPartieActe
                Else
                    If Bloc <> "" Then
                        If Page = 0 Then
                            Page = 1
                        End If
                        If ParTexte.Text = "" Then
                            ParTexte.niveau = CodeLinePre
                            ParTexte.page = Page
                        Else
                            ParTexte = New Paragraphe
                            ParTexte.niveau = CodeLinePre
                            ParTexte.page = Page
                            ParTexte.Text = ""
                            AffectPartieRegularisationBORR2009(NumPartieActe, TextePartieRegularisationBORR, ParTexte)
                        End If
                        CodeLine = CodeLinePre & Page & NumPartieActe
                    End If
                End If
            End If
            ' Font name and size are written onto the paragraph that receives the text, so a
            ' paragraph takes the last values in force when its text was added.
            If Bloc <> "" Then
                If fontname <> "" Then
                    ParTexte.police = fontname
                End If
                If fontsize <> -1 Then
                    ParTexte.taille = CStr(fontsize)
                End If
                If ParTexte.Text = "" Then
                    ParTexte.Text = Bloc
                Else
                    ParTexte.Text = ParTexte.Text & Bloc
                End If
            End If
            'bloc(5)
            Indexdeb = Indexfini
            If Indexdeb >= 0 Then
                Indexfin = BlocRtf.IndexOf("$>", Indexdeb)
                Indexfini = BlocRtf.IndexOf("<$", Indexdeb + 1)
                If Indexfini > 0 Then
                    If Indexfin > Indexfini Then
                        Indexdeb = Indexfini
                        Indexfin = BlocRtf.IndexOf("$>", Indexdeb)
                        Indexfini = BlocRtf.IndexOf("<$", Indexdeb + 1)
                    End If
                End If
            End If
        Loop


        ' ReDim without Preserve replaces anything routed to section 4 during the loop with the
        ' single fixed certificate paragraph, dated to the last page reached.
        ReDim TextePartieRegularisationBORR.partienormaliseeBORR.certificatconformite(0)
        TextePartieRegularisationBORR.partienormaliseeBORR.certificatconformite(TextePartieRegularisationBORR.partienormaliseeBORR.certificatconformite.Length - 1) = New Paragraphe
        TextePartieRegularisationBORR.partienormaliseeBORR.certificatconformite(TextePartieRegularisationBORR.partienormaliseeBORR.certificatconformite.Length - 1).page = Page
        TextePartieRegularisationBORR.partienormaliseeBORR.certificatconformite(TextePartieRegularisationBORR.partienormaliseeBORR.certificatconformite.Length - 1).Text = "Le notaire soussigné, certifie conformes au bordereau rectificatif transmis au service de la publicité foncière sur support électronique, les données structurées qui y sont jointes."

        ' Section 5 is likewise replaced by one paragraph holding aDateSign, on the last page.
        ReDim TextePartieRegularisationBORR.partienormaliseeBORR.datesignature(0)
        TextePartieRegularisationBORR.partienormaliseeBORR.datesignature(TextePartieRegularisationBORR.partienormaliseeBORR.datesignature.Length - 1) = New Paragraphe
        TextePartieRegularisationBORR.partienormaliseeBORR.datesignature(TextePartieRegularisationBORR.partienormaliseeBORR.datesignature.Length - 1).page = Page
        TextePartieRegularisationBORR.partienormaliseeBORR.datesignature(TextePartieRegularisationBORR.partienormaliseeBORR.datesignature.Length - 1).Text = aDateSign

        Return TextePartieRegularisationBORR
    End Function

    ''' <summary>
    ''' Puts the paragraph in the BORR regularisation's section of that number: 1 rectifying
    ''' schedule, 2 rejected formality, 3 rectifications, 4 certificate of conformity, 5 signature
    ''' date.
    ''' </summary>
    Sub AffectPartieRegularisationBORR2009(ByVal pSection As Integer, ByRef pTexte As Texte_Regularisation_BORR_Type, ByRef pPar As Paragraphe)
        ' Every paragraph routed here is marked normalised, and this is the value that table cells
        ' copy.
        pPar.normalise = bool.oui
        ' The containers are created on demand, so the routing also works on a text whose
        ' normalised part has not been set up yet.
        If pTexte.partienormaliseeBORR Is Nothing Then pTexte.partienormaliseeBORR = New Partie_Normalisee_Regularisation_BORR_Type
        If pTexte.partienormaliseeBORR.partienormalisee Is Nothing Then pTexte.partienormaliseeBORR.partienormalisee = New Partie_Normalisee_Regularisation_BORR_TypePartienormalisee
        With pTexte.partienormaliseeBORR
            ' Any other section number matches no case, so the paragraph is marked but placed in
            ' no section.
            Select Case pSection
                Case 1
                    AffectSection(.partienormalisee.bordereaurectificatif, pPar)
                Case 2
                    AffectSection(.partienormalisee.rejetformalite, pPar)
                Case 3
                    AffectSection(.partienormalisee.rectifications, pPar)
                Case 4
                    AffectSection(.certificatconformite, pPar)
                Case 5
                    AffectSection(.datesignature, pPar)
            End Select
        End With
    End Sub
End Module
