' Builds a Texte_Regularisation_ATTR_Type from a text block marked up with "<$...$>" commands.
' GetProdTexteRegularisationATTR2009 walks the text one marker at a time. It treats the letter
' after each "<$" as a command (page, layout flags, size, font, table or paragraph break) and the
' text after "$>" as content. The content is checked against ClauseSection entries from
' ParaRegularisationATTR.xml to pick a section number. Every paragraph or table that starts a new
' block goes through AffectPartieRegularisationATTR2009, which files it in that section. Style,
' page, font, size and table state are locals carried from one marker to the next, so the result
' depends on marker order.
Imports Authentic.Configuration
Imports Authentic.Data.Rao.Parametrage
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Reflection


Imports Authentic.Rao
Imports Authentic.Rao.Data.IO
Imports Authentic.Utile.StringEx
Imports Authentic.Utile.IO
Imports Authentic.Utile


Partial Module ModXml

#Region "Regularisation ATTR 2009"

    ''' <summary>
    ''' Returns the whole document tree; the four margin strings are passed ByRef but only read, and
    ''' each must parse as a number or CInt throws.
    ''' </summary>
    Public Function GetProdTexteRegularisationATTR2009(BlocRtf As String, DocName As String, ByRef Margl As String, ByRef Margr As String, ByRef Margt As String, ByRef Margb As String) As Texte_Regularisation_ATTR_Type
        Dim obj As New Texte_Regularisation_ATTR_Type
        Dim i, j As Integer
        Dim typeparagraphe As String = "corps"
        Dim st1 As String
        Dim sd1 As String
        Dim sss As String
        Dim marg_lft, marg_rght, inddeb, test_deb, t As Integer
        Dim kkkkk, ss, nn, num_page As Integer
        Dim test_find As Integer = -1


        obj.presentation = New Presentation
        obj.presentation.marge = New TAmargeType
        ' Each margin is divided by 70 and rounded with CInt, e.g. "1400" gives "20"; CInt rounds
        ' halves to even, so "1435" (20.5) also gives "20".
        obj.presentation.marge.gauche = CStr(CInt(CInt(Margl) / 70))
        obj.presentation.marge.haut = CStr(CInt(CInt(Margt) / 70))
        obj.presentation.marge.droite = CStr(CInt(CInt(Margr) / 70))
        obj.presentation.marge.bas = CStr(CInt(CInt(Margb) / 70))
        obj.presentation.style = GetTabStyle()

        gRaoTermo.ProgressBar1.Increment(10)

        ' Recherche du Parametrage XML de la partie
        Dim paradigme As ClausesPartie
        Dim fiParadi As AutoRefreshFileInfo = Nothing
        fiParadi = gRaoFileProvider.EtudeProvider.GetParadi("ParaRegularisationATTR.xml", True)
        ' Only the ClauseSection list of this configuration is used below, to map content text to
        ' a section number.
        paradigme = DeSerializeObject(fiParadi.FullName, GetType(ClausesPartie))

        Dim Para As Paragraphe
        Dim lastrow As Integer
        Dim Table_ As Table
        Dim coij, lastcol, flutab, opentab, premtab, numpartie As Integer
        Dim pagefinpartie As Integer = 0
        Dim debtab As Integer = 0

        lastrow = -1
        coij = -1
        lastcol = 0
        flutab = 0
        opentab = 0
        premtab = 1
        ' The first paragraph is put straight into attestationrectificative without
        ' AffectPartieRegularisationATTR2009, so its normalise flag is left unset, unlike every
        ' later paragraph.
        obj.partienormaliseeATTR = New Partie_Normalisee_Regularisation_ATTR_Type
        numpartie = 1
        Para = New Paragraphe
        Para.niveau = "corps"
        Para.page = "1"
        Para.Text = ""
        obj.partienormaliseeATTR.partienormalisee = New Partie_Normalisee_Regularisation_ATTR_TypePartienormalisee
        obj.partienormaliseeATTR.partienormalisee.attestationrectificative = New Paragraphe() {Para}
        t = 1
        num_page = 0
        marg_lft = 0
        marg_rght = 0
        inddeb = 0
        test_deb = 0
        st1 = ""
        j = 0

        Dim k1 As Integer = -1
        Dim kk As Integer
        Dim PolEncours As String = ""

        ' Elimination des sauts de pages
        BlocRtf = BlocRtf.Replace(vbFormFeed, "")
        ' Elimination des sauts de ligne
        BlocRtf = BlocRtf.Replace(vbCrLf, vbLf)
        ' Transformation retour a la ligne en balise de saut de paragraphe
        BlocRtf = BlocRtf.Replace(vbLf, "<$E$>")


        ' kkkkk is the current "<$", ss its closing "$>" and nn the next "<$"; with no marker at
        ' all the loop never runs and an empty object is returned.
        kkkkk = BlocRtf.IndexOf("<$")
        If kkkkk >= 0 Then ss = BlocRtf.IndexOf("$>", kkkkk)
        nn = BlocRtf.IndexOf("<$", kkkkk + 1)

        Dim s1 As String
        Dim Numsect As Integer
        Dim stab As String
        Dim notab As Integer

        While kkkkk >= 0
            If nn >= 0 Then
                ' sss is the content after the current marker, up to the next marker or the end of
                ' the block.
                sss = BlocRtf.Substring(ss + 2, nn - ss - 2)
            Else
                sss = BlocRtf.Substring(ss + 2)
            End If

            ' Test changement de partie
            ' -------------------------
            If sss.ToUpper.IndexOf("FIN") >= 0 And sss.ToUpper.IndexOf("PARTIE") >= 0 And sss.ToUpper.IndexOf("NORMALISEE") >= 0 Then pagefinpartie = num_page

            ' ----------------------------------------------------------------------

            If sss <> "" Then
                ' The section stays unchanged unless a configured value occurs in the upper-cased
                ' content; the first match wins, so a value containing lowercase letters can never
                ' match.
                Numsect = numpartie
                For i = 0 To paradigme.ClauseSection.Count - 1
                    If Not (paradigme.ClauseSection(i).Value Is Nothing) Then
                        If sss.ToUpper.IndexOf(paradigme.ClauseSection(i).Value) >= 0 Then
                            Numsect = paradigme.ClauseSection(i).NumSectionTeleActe
                            Exit For
                        End If
                    End If
                Next i

                ' A section change always opens a fresh paragraph in the new section, even inside
                ' a table.
                If Numsect <> numpartie Then
                    numpartie = Numsect
                    Para = New Paragraphe
                    AffectPartieRegularisationATTR2009(numpartie, obj, Para)
                    Para.niveau = typeparagraphe
                    Para.page = num_page
                    Para.Text = ""
                End If
            End If

            ' Only the single letter after "<$" selects the command; letters with no branch, such
            ' as "E" for line breaks before the paragraph-break block below, only add their
            ' content.
            If BlocRtf(kkkkk + 2) = "P" Then num_page = num_page + 1
            If BlocRtf(kkkkk + 2) = "L" Then marg_lft = 0
            If BlocRtf(kkkkk + 2) = "R" Then marg_lft = 2
            If BlocRtf(kkkkk + 2) = "C" Then marg_lft = 1
            If BlocRtf(kkkkk + 2) = "J" Then marg_lft = 3
            If BlocRtf(kkkkk + 2) = "T" Then marg_rght = 0
            If BlocRtf(kkkkk + 2) = "U" Then marg_rght = 1
            If BlocRtf(kkkkk + 2) = "A" Then inddeb = 0
            If BlocRtf(kkkkk + 2) = "B" Then inddeb = 1
            If BlocRtf(kkkkk + 2) = "H" Then test_deb = 0
            If BlocRtf(kkkkk + 2) = "I" Then test_deb = 1
            If BlocRtf(kkkkk + 2) = "S" Then
                kk = k1
                ' The digits between "S" and "$>" become the current size, e.g. "<$S12$>" sets k1
                ' to 12; non-numeric text makes CInt throw.
                k1 = CInt(BlocRtf.Substring(kkkkk + 3, ss - kkkkk - 3))
                ' Outside a table, a size change starts a new paragraph so that one paragraph
                ' never mixes sizes; "W" below does the same when it resets the size to -1.
                If opentab = 0 And kk <> k1 Then
                    Para = New Paragraphe
                    AffectPartieRegularisationATTR2009(numpartie, obj, Para)
                    Para.niveau = typeparagraphe
                    Para.page = num_page
                    Para.Text = ""
                End If
            End If
            If BlocRtf(kkkkk + 2) = "W" Then
                kk = k1
                k1 = -1
                If opentab = 0 And kk <> k1 Then
                    Para = New Paragraphe
                    AffectPartieRegularisationATTR2009(numpartie, obj, Para)
                    Para.niveau = typeparagraphe
                    Para.page = num_page
                    Para.Text = ""
                End If
            End If
            If BlocRtf(kkkkk + 2) = "K" Then
                s1 = PolEncours
                ' The font name is the whole text between "K" and "$>"; "G" clears it, and either
                ' one starts a new paragraph outside a table when the font really changes.
                PolEncours = BlocRtf.Substring(kkkkk + 3, ss - kkkkk - 3)
                If opentab = 0 And s1 <> PolEncours Then
                    Para = New Paragraphe
                    AffectPartieRegularisationATTR2009(numpartie, obj, Para)
                    Para.niveau = typeparagraphe
                    Para.page = num_page
                    Para.Text = ""
                End If
            End If
            If BlocRtf(kkkkk + 2) = "G" Then
                s1 = PolEncours
                PolEncours = ""
                If opentab = 0 And s1 <> PolEncours Then
                    Para = New Paragraphe
                    AffectPartieRegularisationATTR2009(numpartie, obj, Para)
                    Para.niveau = typeparagraphe
                    Para.page = num_page
                    Para.Text = ""
                End If
            End If
            If BlocRtf(kkkkk + 2) = "D" Then

            End If

            If BlocRtf(kkkkk + 2) = "F" Then
                sss = sss.Trim(vbTab)
                stab = BlocRtf.Substring(kkkkk + 3, ss - kkkkk - 3)
                Dim ParagrapheImports As Integer

                ' Expected form is "DEBTAB<columns>;<pos1>;<pos2>;...", with DEBTAB at the start
                ' because the column count is read from index 6 up to the first ";".
                If stab.IndexOf("DEBTAB") >= 0 Then
                    flutab = 1
                    opentab = 1
                    Dim scol() As String
                    Dim celltab As Integer = stab.IndexOf(";")
                    notab = CInt(stab.Substring(6, celltab - 6))
                    scol = StringEx.Split(stab.Substring(celltab + 1), ";", StringSplitOptions.None)

                    ' premtab is 1 only before the first row of a table, so the first DEBTAB
                    ' builds a new Table and later ones add rows until a "TAB...LAST" command
                    ' resets premtab.
                    If notab <> debtab And premtab = 1 Then
                        ' Debut de tabulation

                        If premtab = 1 Then premtab = 0
                        Table_ = New Table
                        coij = coij + 1
                        Dim ParTemp As New Paragraphe
                        ParTemp.niveau = typeparagraphe
                        ParTemp.page = num_page

                        ' Only the paragraph holding the table is filed in a section; cell
                        ' paragraphs live inside the table and copy its normalise flag.
                        AffectPartieRegularisationATTR2009(numpartie, obj, ParTemp)

                        ParTemp.Items = New Object() {Table_}
                        ReDim Table_.tablecolumn(notab - 1)

                        ' Positions are cumulative and are turned into widths by subtracting
                        ' backwards, so each subtraction still sees the original left neighbour,
                        ' e.g. 1000;2500;4000 becomes 1000;1500;1500.
                        For i = notab - 1 To 1 Step -1
                            scol(i) = CInt(scol(i)) - CInt(scol(i - 1))
                        Next

                        For i = 0 To notab - 1
                            Table_.tablecolumn(i) = New TableColumn
                            ' Each width is divided by 25 (1500 gives 60) and passed to
                            ' ColumnMiniWidth together with 750 split evenly over the columns (250
                            ' for three).
                            Table_.tablecolumn(i).columnwidth = ColumnMiniWidth(CInt(CInt(scol(i)) / 25), 750 \ notab)
                        Next
                        lastrow = 0
                        ReDim Preserve Table_.tablebody(lastrow)
                        Table_.tablebody(lastrow) = New TableRow
                        ReDim Table_.tablebody(lastrow).tablecell(notab - 1)
                        lastcol = 1
                        Table_.tablebody(lastrow).tablecell(lastcol - 1) = New TableCell
                        Para = New Paragraphe
                        Table_.tablebody(lastrow).tablecell(lastcol - 1).par = New Paragraphe() {Para}
                        Para.niveau = typeparagraphe
                        Para.page = num_page
                        Para.normalise = ParTemp.normalise

                    Else
                        ' A later DEBTAB adds a row to the open table and keeps the normalise flag
                        ' of the current paragraph.
                        Dim ParagNormalise As Integer = Para.normalise
                        lastrow = lastrow + 1

                        ReDim Preserve Table_.tablebody(lastrow)
                        Table_.tablebody(lastrow) = New TableRow
                        ReDim Table_.tablebody(lastrow).tablecell(notab - 1)
                        lastcol = 1
                        Table_.tablebody(lastrow).tablecell(lastcol - 1) = New TableCell
                        ' When this row has fewer columns than the previous one, its first cell
                        ' spans the difference plus one, e.g. 4 then 2 columns gives a span of 3.
                        If notab < debtab Then Table_.tablebody(lastrow).tablecell(lastcol - 1).numbercolumnsspanned = (debtab - notab + 1)
                        Para = New Paragraphe
                        Table_.tablebody(lastrow).tablecell(lastcol - 1).par = New Paragraphe() {Para}
                        Para.niveau = typeparagraphe
                        Para.page = num_page
                        Para.normalise = ParagNormalise
                    End If

                End If

                ' CELL moves to the next cell of the current row; once past the last column,
                ' flutab is cleared so later style changes no longer update the cell paragraph.
                If stab.IndexOf("CELL") >= 0 Then
                    lastcol = lastcol + 1
                    If lastcol <= notab Then
                        ParagrapheImports = Para.normalise
                        Table_.tablebody(lastrow).tablecell(lastcol - 1) = New TableCell
                        Para = New Paragraphe
                        Table_.tablebody(lastrow).tablecell(lastcol - 1).par = New Paragraphe() {Para}
                        Para.niveau = typeparagraphe
                        Para.page = num_page
                        Para.normalise = ParagrapheImports
                    Else
                        flutab = 0
                    End If
                End If


                ' Matches only commands that begin with TAB; "DEBTAB" has TAB at index 3, so a row
                ' start never closes the table.
                If stab.IndexOf("TAB") = 0 Then
                    flutab = 0
                    opentab = 0
                    Para = New Paragraphe
                    AffectPartieRegularisationATTR2009(numpartie, obj, Para)
                    Para.niveau = typeparagraphe
                    Para.page = num_page
                    Para.Text = ""

                    ' Keeping the column count in debtab lets the next row compare against it for
                    ' spanning.
                    debtab = notab
                    ' LAST ends the table: font and size are reset and premtab is set again, so
                    ' the next DEBTAB builds a new Table.
                    If stab.IndexOf("LAST") >= 0 Then
                        PolEncours = ""
                        k1 = -1
                        premtab = 1
                        debtab = 0
                    End If
                End If
            End If


            ' _____________________________________________________________________
            ' Saut de paragraphe

            If BlocRtf(kkkkk + 2) = "E" Then
                ' Paragraph breaks are ignored inside a table; outside one they add a paragraph
                ' holding only a br item, then an empty paragraph for the text that follows.
                If opentab = 0 Then

                    ' suite au nouveau normalise (par = {br,"texte"} on ajoute le br apres la creation du paragraphe)
                    Para = New Paragraphe
                    Para.Items = New Object() {New br}

                    AffectPartieRegularisationATTR2009(numpartie, obj, Para)

                    ' Page numbers start at 0 before any "P" marker, but a paragraph is never
                    ' given page 0 here.
                    If num_page = 0 Then num_page = 1
                    Para.niveau = typeparagraphe
                    Para.page = num_page
                    Para.Text = ""

                    Para = New Paragraphe
                    AffectPartieRegularisationATTR2009(numpartie, obj, Para)
                    Para.niveau = typeparagraphe
                    Para.page = num_page
                    Para.Text = ""
                End If
            End If

            typeparagraphe = (inddeb + marg_rght * 2 + marg_lft * 4 + test_deb * 16).ToString
            If typeparagraphe = "0" Then typeparagraphe = "corps"
            ' st1 remembers the style, page and section last applied, so the paragraph is only
            ' touched when one of them changes.
            If typeparagraphe & num_page & numpartie <> st1 Then
                If flutab = 1 Then
                    Para.niveau = typeparagraphe
                    Para.page = num_page
                    st1 = typeparagraphe & num_page & numpartie
                Else
                    If sss <> "" Then
                        If num_page = 0 Then num_page = 1

                        ' An empty current paragraph is restyled in place instead of leaving an
                        ' empty paragraph behind; one with text is followed by a new filed
                        ' paragraph.
                        If Para.Text = "" Then
                            Para.niveau = typeparagraphe
                            Para.page = num_page
                        Else

                            Para = New Paragraphe
                            Para.niveau = typeparagraphe
                            Para.page = num_page
                            Para.Text = ""
                            AffectPartieRegularisationATTR2009(numpartie, obj, Para)
                        End If
                        st1 = typeparagraphe & num_page & numpartie
                    End If
                End If
            End If


            If sss <> "" Then
                ' Font and size are written on every piece of content, so the last value seen for
                ' a paragraph is the one it keeps.
                If PolEncours <> "" Then Para.police = PolEncours
                If k1 <> -1 Then Para.taille = k1
                If Para.Text = "" Then
                    Para.Text = sss
                Else
                    Para.Text = Para.Text + sss
                End If

            End If


            kkkkk = nn

            If kkkkk >= 0 Then
                ss = BlocRtf.IndexOf("$>", kkkkk)
                nn = BlocRtf.IndexOf("<$", kkkkk + 1)
                ' If the "$>" found lies after the next "<$", the current "<$" has no closing of
                ' its own, and scanning restarts from that next marker.
                If nn > 0 Then
                    If ss > nn Then
                        kkkkk = nn
                        ss = BlocRtf.IndexOf("$>", kkkkk)
                        nn = BlocRtf.IndexOf("<$", kkkkk + 1)
                    End If
                End If
            End If

        End While

        Return obj
    End Function


#End Region

    ''' <summary>
    ''' Puts the paragraph in the ATTR regularisation's section of that number: 1 rectifying
    ''' attestation, 2 rejected formality, 3 rectifications, 4 certificate of conformity.
    ''' </summary>
    Sub AffectPartieRegularisationATTR2009(ByVal pSection As Integer, ByRef pTexte As Texte_Regularisation_ATTR_Type, ByRef pPar As Paragraphe)
        ' The flag is set before the section check, so a section number other than 1 to 4 still
        ' marks the paragraph but files it nowhere.
        pPar.normalise = bool.oui
        If pTexte.partienormaliseeATTR Is Nothing Then pTexte.partienormaliseeATTR = New Partie_Normalisee_Regularisation_ATTR_Type
        If pTexte.partienormaliseeATTR.partienormalisee Is Nothing Then pTexte.partienormaliseeATTR.partienormalisee = New Partie_Normalisee_Regularisation_ATTR_TypePartienormalisee
        With pTexte.partienormaliseeATTR
            Select Case pSection
                Case 1
                    AffectSection(.partienormalisee.attestationrectificative, pPar)
                Case 2
                    AffectSection(.partienormalisee.rejetformalite, pPar)
                Case 3
                    AffectSection(.partienormalisee.rectifications, pPar)
                Case 4
                    ' Section 4 is held on partienormaliseeATTR itself, not inside
                    ' partienormalisee like sections 1 to 3.
                    AffectSection(.certificatconformite, pPar)
            End Select
        End With
    End Sub
End Module
