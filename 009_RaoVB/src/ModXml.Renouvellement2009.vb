' Converts a renewal text, flattened into one string of <$X...$> tags and text runs, into a
' TexteRenouvellement2009 whose paragraphs are filed into the numbered sections of its normalised
' part. GetProdTexteRenouvellement2009 walks the tags once and keeps running state: page,
' alignment, three on/off style flags, font, size, current section and any table being built. It
' starts a new Paragraphe whenever that state changes. Each top-level paragraph goes through
' AffectPartieRenouvellement2009, which marks it normalised and stores it in the section selected
' by number. Section numbers come from keywords read from ParaRenouve.xml, and four required
' sections are checked once the walk ends.
Imports System.Xml
Imports Aspose.Words
Imports Authentic.Notariat.Redaction

Imports Authentic.Rao
Imports Authentic.Rao.IO.Serialize

Partial Module ModXml

#Region "Affectations des propositions de Renouvellement 2009"
    ''' <summary>
    ''' Margins arrive as numeric strings and are divided by 70. BlocRtf is consumed tag by tag.
    ''' Text runs become paragraph text, style tags change the running state, and F tags build
    ''' tables. DocName is not read, and the ByRef margins are not reassigned.
    ''' </summary>
    Public Function GetProdTexteRenouvellement2009(ByVal BlocRtf As String, ByVal DocName As String, ByRef Margl As String, ByRef Margr As String, ByRef Margt As String, ByRef Margb As String) As TexteRenouvellement2009
        Dim Res As TexteRenouvellement2009 = New TexteRenouvellement2009
        Dim VBi As Integer
        Dim VBniveau As String
        Dim VBv As String
        Dim VBbr As String
        Dim VBalign As Integer
        Dim VBcodeTU As Integer
        Dim VBcodeAB As Integer
        Dim VBcodeHI As Integer
        Dim VBco As Integer
        Dim VBal As Integer
        Dim VBat As Integer
        Dim VBaw As Integer
        Dim VBau As Integer

        'Constitution de la présentation de la marge
        Res.presentation = New Presentation
        Res.presentation.marge = New TAmargeType
        ' CInt on the Double quotient rounds half to even, so 1400 gives 20 and 1435 (20.5) also
        ' gives 20.
        Res.presentation.marge.gauche = CStr(CInt(CInt(Margl) / 70))
        Res.presentation.marge.haut = CStr(CInt(CInt(Margt) / 70))
        Res.presentation.marge.droite = CStr(CInt(CInt(Margr) / 70))
        Res.presentation.marge.bas = CStr(CInt(CInt(Margb) / 70))
        Res.presentation.style = GetTabStyle()
        ModMain.gRaoTermo.ProgressBar1.Increment(10)

        Dim VBui As Integer
        Dim newVBcc As Authentic.Data.Rao.Parametrage.ClausesPartie
        Dim FichierParaRenouve As Authentic.Utile.IO.AutoRefreshFileInfo = Nothing
        ' Each ClauseSection entry pairs a keyword Value with a NumSectionTeleActe section number.
        ' These drive the section switching inside the loop.
        FichierParaRenouve = ModMain.gRaoFileProvider.EtudeProvider.GetParadi("ParaRenouve.xml", True)
        newVBcc = CType(DeSerializeObject(FichierParaRenouve.FullName, GetType(Authentic.Data.Rao.Parametrage.ClausesPartie)), Authentic.Data.Rao.Parametrage.ClausesPartie)

        Dim Par As Paragraphe
        Dim VBca As Integer
        Dim TexteT As Table = Nothing
        Dim VBbc As Integer
        Dim VBce As Integer
        Dim VBbe As Integer
        Dim VBbi As Integer
        Dim VBbj As Integer
        Dim VBsautTa As Integer = 0
        Dim VBbl As Integer = 0
        ' VBca is the current row index and VBbc counts tables started. VBce is the 1-based
        ' current cell. VBbe is 1 while text goes into a cell, and VBbi is 1 between DEBTAB and
        ' the closing TAB tag. VBbj is 1 while a new table may be opened, and VBbl holds the
        ' column count of the previous row.
        VBca = -1
        VBbc = -1
        VBce = 0
        VBbe = 0
        VBbi = 0
        VBbj = 1

        '____________________________________________________________________________________________
        'Constitution du tableau de texte mise en conformité par partie  pour le renouvellement 2009
        '____________________________________________________________________________________________
        Res.partienormalisee = New PartieNormaliseeRenouvellement2009

        ' The current section number starts at 1. Text seen before any keyword therefore lands in
        ' section 1.
        VBui = 1

        Par = New Paragraphe
        Par.niveau = "corps"
        Par.page = "1"
        Par.Text = ""

        ' Section 1 is seeded with one empty "corps" paragraph on page 1, and Par still points to
        ' it. The first text run fills this paragraph rather than creating a new one.
        Res.partienormalisee.naturedateeffetdateecheance = New Paragraphe() {Par}

        VBco = 1
        ' VBau is the page counter and starts at 0. Places that emit content raise it to 1, so
        ' output pages start at 1.
        VBau = 0
        VBalign = 0
        VBcodeTU = 0
        VBcodeAB = 0
        VBcodeHI = 0
        VBv = ""

        ' A size of -1 and an empty font name both mean "not set", and Par.taille / Par.police are
        ' then left alone.
        Dim VBbm As Integer = -1
        Dim VBbp As Integer
        Dim VBbx As String = ""

        ' Form feeds are dropped. CrLf is folded to Lf first, so one Windows line break produces a
        ' single <$E$> tag instead of two. Line breaks are then handled like any other tag.
        BlocRtf = BlocRtf.Replace(vbFormFeed, "")
        BlocRtf = BlocRtf.Replace(vbCrLf, vbLf)
        BlocRtf = BlocRtf.Replace(vbLf, "<$E$>")

        ' VBal is the start of the current tag, VBat its closing "$>", and VBaw the start of the
        ' next tag. Any text before the first tag is never read, and a string without tags skips
        ' the loop.
        VBal = BlocRtf.IndexOf("<$")
        VBat = BlocRtf.IndexOf("$>", VBal)
        VBaw = BlocRtf.IndexOf("<$", VBal + 1)

        Dim VBbq As String
        Dim VBErreur As String
        Dim VBi1 As Integer
        Dim VBcx As String
        Dim VBcz As Integer

        Do While VBal >= 0
            ' On récupère la partie text si elle est a insérer.
            If VBaw >= 0 Then
                ' The text run is everything between this tag's "$>" and the next "<$". In
                ' "<$B$>Bonjour<$E$>" it is "Bonjour" for the B tag. For the last tag it runs to
                ' the end of the string.
                VBbr = BlocRtf.Substring(VBat + 2, VBaw - VBat - 2)
            Else
                VBbr = BlocRtf.Substring(VBat + 2)
            End If

            If VBbr.ToUpper.IndexOf("FIN") >= 0 And VBbr.ToUpper.IndexOf("PARTIE") >= 0 And VBbr.ToUpper.IndexOf("NORMALISEE") >= 0 Then
                VBsautTa = VBau
            End If

            If VBbr <> "" Then
                ' The run is upper-cased but keyword values are not, so only upper-case keywords
                ' can match. The first matching entry in file order wins, and entries with no
                ' Value are skipped.
                VBi1 = VBui
                For VBi = 0 To newVBcc.ClauseSection.Count - 1
                    If Not newVBcc.ClauseSection.Item(VBi).Value Is Nothing Then
                        If VBbr.ToUpper.IndexOf(newVBcc.ClauseSection.Item(VBi).Value) >= 0 Then
                            VBi1 = newVBcc.ClauseSection.Item(VBi).NumSectionTeleActe
                            Exit For
                        End If
                    End If
                Next
                ' Moving to another section opens a fresh paragraph there, using the level
                ' computed on the previous pass.
                If VBi1 <> VBui Then
                    VBui = VBi1
                    Par = New Paragraphe
                    AffectPartieRenouvellement2009(VBui, Res, Par)
                    Par.niveau = VBniveau
                    Par.page = VBau
                    Par.Text = ""
                End If
            End If

            ' The letter right after "<$" is the tag code. P advances the page. L, R, C and J set
            ' alignment 0, 2, 1 and 3, and the pairs T/U, A/B and H/I clear or set three flags.
            If BlocRtf.Chars(VBal + 2) = "P" Then VBau = VBau + 1
            If BlocRtf.Chars(VBal + 2) = "L" Then VBalign = 0
            If BlocRtf.Chars(VBal + 2) = "R" Then VBalign = 2
            If BlocRtf.Chars(VBal + 2) = "C" Then VBalign = 1
            If BlocRtf.Chars(VBal + 2) = "J" Then VBalign = 3
            If BlocRtf.Chars(VBal + 2) = "T" Then VBcodeTU = 0
            If BlocRtf.Chars(VBal + 2) = "U" Then VBcodeTU = 1
            If BlocRtf.Chars(VBal + 2) = "A" Then VBcodeAB = 0
            If BlocRtf.Chars(VBal + 2) = "B" Then VBcodeAB = 1
            If BlocRtf.Chars(VBal + 2) = "H" Then VBcodeHI = 0
            If BlocRtf.Chars(VBal + 2) = "I" Then VBcodeHI = 1
            ' S carries a numeric size after the letter, as in "<$S24$>". Outside a table, a size
            ' that differs from the previous one starts a new paragraph so that sizes do not mix
            ' within one paragraph.
            If BlocRtf.Chars(VBal + 2) = "S" Then
                VBbp = VBbm
                VBbm = CInt(BlocRtf.Substring(VBal + 3, VBat - VBal - 3))
                If VBbi = 0 And VBbp <> VBbm Then
                    Par = New Paragraphe
                    AffectPartieRenouvellement2009(VBui, Res, Par)
                    Par.niveau = VBniveau
                    Par.page = VBau
                    Par.Text = ""
                End If
            End If
            ' W clears the size back to -1. It starts a new paragraph under the same rule as S.
            If BlocRtf.Chars(VBal + 2) = "W" Then
                VBbp = VBbm
                VBbm = -1
                If VBbi = 0 And VBbp <> VBbm Then
                    Par = New Paragraphe
                    AffectPartieRenouvellement2009(VBui, Res, Par)
                    Par.niveau = VBniveau
                    Par.page = VBau
                    Par.Text = ""
                End If
            End If
            ' K carries a font name and G clears it. Outside a table, a change starts a new
            ' paragraph.
            If BlocRtf.Chars(VBal + 2) = "K" Then
                VBbq = VBbx
                VBbx = BlocRtf.Substring(VBal + 3, VBat - VBal - 3)
                If VBbi = 0 And VBbq <> VBbx Then
                    Par = New Paragraphe
                    AffectPartieRenouvellement2009(VBui, Res, Par)
                    Par.niveau = VBniveau
                    Par.page = VBau
                    Par.Text = ""
                End If
            End If
            If BlocRtf.Chars(VBal + 2) = "G" Then
                VBbq = VBbx
                VBbx = ""
                If VBbi = 0 And VBbq <> VBbx Then
                    Par = New Paragraphe
                    AffectPartieRenouvellement2009(VBui, Res, Par)
                    Par.niveau = VBniveau
                    Par.page = VBau
                    Par.Text = ""
                End If
            End If
            If BlocRtf.Chars(VBal + 2) = "D" Then
            End If
            If BlocRtf.Chars(VBal + 2) = "F" Then

                'Champ formule
                VBbr = VBbr.Trim(New Char() {vbTab})

                ' The field payload is the text between the F letter and "$>". Its keywords decide
                ' the table handling below.
                VBcx = BlocRtf.Substring(VBal + 3, VBat - VBal - 3)
                Dim VBnormaliseCell As Integer
                'Parametrage de cellules  de tableau
                If VBcx.IndexOf("DEBTAB") >= 0 Then
                    VBbe = 1
                    VBbi = 1

                    Dim columnswidth As String()
                    Dim VBcy As Integer = VBcx.IndexOf(";")
                    ' The payload reads DEBTAB, a column count, then ";"-separated cumulative
                    ' right edges. For "DEBTAB3;1000;2500;4000" the count is 3, and at least that
                    ' many edges must follow.
                    VBcz = CInt(VBcx.Substring(6, VBcy - 6))
                    columnswidth = Authentic.Utile.StringEx.Split(VBcx.Substring(VBcy + 1), ";", StringSplitOptions.None)

                    ' A new table opens only while VBbj is 1 and the count differs from the
                    ' previous row's. Otherwise the row is added to the current TexteT.
                    If VBcz <> VBbl And VBbj = 1 Then

                        If VBbj = 1 Then VBbj = 0

                        TexteT = New Table
                        VBbc = VBbc + 1

                        'Paragraphe contenant le tableau
                        Dim ParTab As Paragraphe = New Paragraphe
                        ParTab.niveau = VBniveau
                        ParTab.page = VBau
                        ' Only the paragraph wrapping the table is filed into a section. Cell
                        ' paragraphs live inside the table.
                        AffectPartieRenouvellement2009(VBui, Res, ParTab)
                        ParTab.Items = New Object() {TexteT}

                        ReDim TexteT.tablecolumn(VBcz - 1)

                        'Calcul des largeurs des colonnes du tableau pour le fractionnement avec ";"
                        For VBi = VBcz - 1 To 1 Step -1
                            columnswidth(VBi) = CInt(columnswidth(VBi)) - CInt(columnswidth(VBi - 1))
                        Next

                        For VBi = 0 To VBcz - 1
                            TexteT.tablecolumn(VBi) = New TableColumn
                            ' Each width is divided by 25, e.g. 1500 gives 60, and passed to
                            ' ColumnMiniWidth together with 750 \ count (250 for 3 columns).
                            TexteT.tablecolumn(VBi).columnwidth = ColumnMiniWidth(CStr(CInt(CInt(columnswidth(VBi)) / 25)), CStr(750 \ VBcz))
                        Next

                        VBca = 0

                        ReDim Preserve TexteT.tablebody(VBca)
                        TexteT.tablebody(VBca) = New TableRow
                        ReDim TexteT.tablebody(VBca).tablecell(VBcz - 1)

                        VBce = 1

                        TexteT.tablebody(VBca).tablecell(VBce - 1) = New TableCell

                        Par = New Paragraphe

                        'Constitution d'un paragraphe dans la cellule de debut de tableau
                        ReDim TexteT.tablebody(VBca).tablecell(VBce - 1).par(0)
                        TexteT.tablebody(VBca).tablecell(VBce - 1).par(0) = Par
                        Par.niveau = VBniveau
                        Par.page = VBau
                        ' The first cell copies the normalised flag that
                        ' AffectPartieRenouvellement2009 set on the wrapping paragraph.
                        Par.normalise = ParTab.normalise

                    Else

                        'Traitement de la ligne suivante du tableau
                        Dim VBnormalise As Integer
                        ' A continuing row inherits the normalised flag from the paragraph that
                        ' was current before the row started.
                        VBnormalise = Par.normalise

                        VBca = VBca + 1
                        ReDim Preserve TexteT.tablebody(VBca)
                        TexteT.tablebody(VBca) = New TableRow
                        ReDim TexteT.tablebody(VBca).tablecell(VBcz - 1)
                        VBce = 1

                        TexteT.tablebody(VBca).tablecell(VBce - 1) = New TableCell

                        ' A row with fewer columns than the previous one widens its first cell.
                        ' With 4 columns before and 2 now, it spans 3.
                        If VBcz < VBbl Then TexteT.tablebody(VBca).tablecell(VBce - 1).numbercolumnsspanned = CStr(VBbl - VBcz + 1)

                        Par = New Paragraphe
                        ReDim TexteT.tablebody(VBca).tablecell(VBce - 1).par(0)
                        TexteT.tablebody(VBca).tablecell(VBce - 1).par(0) = Par

                        Par.niveau = VBniveau
                        Par.page = VBau
                        Par.normalise = VBnormalise

                    End If

                End If

                ' CELL moves to the next cell. Once the count is exceeded, VBbe drops to 0 and
                ' later text no longer goes into a cell paragraph.
                If VBcx.IndexOf("CELL") >= 0 Then
                    VBce = VBce + 1
                    If VBce <= VBcz Then
                        VBnormaliseCell = Par.normalise
                        TexteT.tablebody(VBca).tablecell(VBce - 1) = New TableCell
                        Par = New Paragraphe
                        ReDim TexteT.tablebody(VBca).tablecell(VBce - 1).par(0)
                        TexteT.tablebody(VBca).tablecell(VBce - 1).par(0) = Par
                        Par.niveau = VBniveau
                        Par.page = VBau
                        Par.normalise = VBnormaliseCell
                    Else
                        VBbe = 0
                    End If
                End If

                ' Only payloads starting with TAB close the row. DEBTAB contains "TAB" but not at
                ' position 0, so it does not match here.
                If VBcx.IndexOf("TAB") = 0 Then
                    VBbe = 0
                    VBbi = 0

                    ' Attente prochaine formule
                    Par = New Paragraphe
                    AffectPartieRenouvellement2009(VBui, Res, Par)
                    Par.niveau = VBniveau
                    Par.page = VBau
                    Par.Text = ""

                    ' The row's column count is remembered for span and new-table decisions. LAST
                    ' also resets font and size and allows the next DEBTAB to open a new table.
                    VBbl = VBcz
                    If VBcx.IndexOf("LAST") >= 0 Then
                        VBbx = ""
                        VBbm = -1
                        VBbj = 1
                        VBbl = 0

                    End If

                End If

            End If

            ' Outside a table, an E tag files a paragraph holding only a br item, then opens an
            ' empty paragraph for the text that follows. Inside a table the tag is ignored.
            If BlocRtf.Chars(VBal + 2) = "E" Then
                If VBbi = 0 Then
                    Par = New Paragraphe
                    Par.Items = New Object() {New br}
                    AffectPartieRenouvellement2009(VBui, Res, Par)
                    If VBau = 0 Then VBau = 1
                    Par.niveau = VBniveau
                    Par.page = VBau
                    Par.Text = ""

                    Par = New Paragraphe
                    AffectPartieRenouvellement2009(VBui, Res, Par)
                    Par.niveau = VBniveau
                    Par.page = VBau
                    Par.Text = ""

                End If


            End If

            VBniveau = CStr(VBcodeAB + VBcodeTU * 2 + VBalign * 4 + VBcodeHI * 16)
            If VBniveau = "0" Then VBniveau = "corps"

            ' The key joins level, page and section. Paragraph bookkeeping runs only when one of
            ' the three changes.
            If VBniveau & VBau & VBui <> VBv Then
                ' A cell paragraph is restyled in place. A top-level paragraph is restyled if
                ' still empty, and otherwise replaced by a new one filed in the current section.
                If VBbe = 1 Then '----------> Test pour savoir si c'est un paragraphe à placer dans le tableau
                    'C'est un tableau donc il est créé
                    Par.niveau = VBniveau
                    Par.page = VBau
                    VBv = VBniveau & VBau & VBui
                Else
                    ' Empty runs leave VBv unchanged, so the change is picked up again at the next
                    ' run that carries text.
                    If VBbr <> "" Then
                        If VBau = 0 Then VBau = 1
                        If Par.Text = "" Then
                            Par.niveau = VBniveau
                            Par.page = VBau
                        Else
                            Par = New Paragraphe
                            Par.niveau = VBniveau
                            Par.page = VBau
                            Par.Text = ""
                            AffectPartieRenouvellement2009(VBui, Res, Par)
                        End If
                        VBv = VBniveau & VBau & VBui
                    End If
                End If
            End If

            ' Font and size go on whichever paragraph receives the text. Consecutive runs with the
            ' same key are concatenated into it.
            If VBbr <> "" Then

                If VBbx <> "" Then
                    Par.police = VBbx
                End If

                If VBbm <> -1 Then
                    Par.taille = CStr(VBbm)
                End If

                If Par.Text = "" Then
                    Par.Text = VBbr
                Else
                    Par.Text = Par.Text + VBbr
                End If
            End If



            VBal = VBaw


            If VBal >= 0 Then
                VBat = BlocRtf.IndexOf("$>", VBal)
                VBaw = BlocRtf.IndexOf("<$", VBal + 1)
                ' If the next "$>" lies beyond the next "<$", the current "<$" is unclosed and is
                ' skipped once.
                If VBaw > 0 Then
                    If VBat > VBaw Then
                        VBal = VBaw
                        VBat = BlocRtf.IndexOf("$>", VBal)
                        VBaw = BlocRtf.IndexOf("<$", VBal + 1)
                    End If
                End If
            End If

        Loop

        '___________________________________________________________________________________________________________
        '  Vérification du bon chargement de chaque partie dans le cas du texte  de Renouvellement normal
        '____________________________________________________________________________________________________________

        VBErreur = ""

        ' Only these four sections are required. A section still Nothing after the walk received
        ' no paragraph.
        If Res.partienormalisee.inscriptioninitiale Is Nothing Then VBErreur = VBErreur & "" & """Inscription initiale"" non trouvée." & Chr(13).ToString & Chr(10).ToString
        If Res.partienormalisee.modifications Is Nothing Then VBErreur = VBErreur & "" & """Modifications de l'inscription"" non trouvée." & Chr(13).ToString & Chr(10).ToString
        If Res.partienormalisee.proprietairegreveactuel Is Nothing Then VBErreur = VBErreur & "" & """Propriétaire grévé actuel"" non trouvée." & Chr(13).ToString & Chr(10).ToString
        If Res.partienormalisee.immeublegreve Is Nothing Then VBErreur = VBErreur & "" & """Immeuble grévé"" non trouvée." & Chr(13).ToString & Chr(10).ToString


        ' Missing sections are reported through MsgBoxTrace, and the partial result is still
        ' returned.
        If VBErreur <> "" Then
            Call MsgBoxTrace(VBErreur)
        End If

        Return Res

    End Function


#End Region

    ''' <summary>
    ''' Puts the paragraph in the renewal's section of that number: 1 nature, dates of effect and
    ''' expiry, 2 initial inscription, 3 reminder, 4 changes, 5 person notified, 6 present owner,
    ''' 7 property charged, 8 special provisions, 9 certifications.
    ''' </summary>
    Sub AffectPartieRenouvellement2009(ByVal pSection As Integer, ByRef pTexte As TexteRenouvellement2009, ByRef pPar As Paragraphe)
        ' Every paragraph passed here is flagged normalised, even if its number matches no case
        ' below.
        pPar.normalise = bool.oui
        ' The normalised part is created on demand, so the method can be called before the caller
        ' has initialised it.
        If pTexte.partienormalisee Is Nothing Then pTexte.partienormalisee = New PartieNormaliseeRenouvellement2009
        With pTexte.partienormalisee
            ' Numbers outside 1 to 9, which can come from NumSectionTeleActe in ParaRenouve.xml,
            ' file the paragraph nowhere.
            Select Case pSection
                Case 1
                    AffectSection(.naturedateeffetdateecheance, pPar)
                Case 2
                    AffectSection(.inscriptioninitiale, pPar)
                Case 3
                    AffectSection(.rappel, pPar)
                Case 4
                    AffectSection(.modifications, pPar)
                Case 5
                    AffectSection(.personnenotifiee, pPar)
                Case 6
                    AffectSection(.proprietairegreveactuel, pPar)
                Case 7
                    AffectSection(.immeublegreve, pPar)
                Case 8
                    AffectSection(.dispositionsparticulieresrenvois, pPar)
                Case 9
                    AffectSection(.certifications, pPar)
            End Select
        End With
    End Sub
End Module
