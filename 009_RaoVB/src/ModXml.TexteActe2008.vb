' Converts a text block, in which each "<$...$>" marker switches bold, underline, alignment, font,
' size, page, clause code or table structure, into a TexteActe2008 tree of paragraphs and tables;
' it also flattens a TexteActe2009 result into the older layout. GetActeTexteActe2008 walks the
' markers in order. Local variables hold the current style, the page counter c, the section number
' newpar and the table position, and each new paragraph is passed to AffectPartie2008 with newpar.
' Clause codes set global mention flags, which decide whether text is appended to gTabPVI,
' gTabTFCTC and gTabTCTNRC at slot gIndex - 1. GetActeTexteActePseudo2008 calls
' GetActeTexteActe2009 first, then uses CopyTabPar to merge the sub-lists of
' autresoperationsapublier into one par array.
Imports System.Xml
Partial Module ModXml

  'REM 2009 DEBUT
  Function GetActeTexteActe2008(ByVal BlocRtf As String _
  , ByVal DocName As String _
  , ByRef Margl As String _
  , ByRef Margr As String _
  , ByRef Margt As String _
  , ByRef Margb As String _
  ) As TexteActe2008
    Dim TexteActe As New TexteActe2008
    ' c counts "P" page markers and becomes every paragraph's page; c1 holds the alignment code 0
    ' to 3 set by the L, C, R and J markers.
    Dim c As Integer
    Dim c1 As Integer
    Dim souligne As Integer
    Dim gras As Integer
    Dim currentStyle As String
    Dim i As Integer
    Dim j As Integer
    Dim LastPageCaptured As Integer = -1
    Dim PosBalOuvrante As Integer
    Dim PosBalFermante As Integer
    Dim PosBalOuvrante1 As Integer
    ' gIndex restarts at 1, so mention text goes to slot 0 until an "X" marker supplies another
    ' index.
    gIndex = 1
    TexteActe.presentation = New Presentation
    TexteActe.presentation.marge = New TAmargeType
    ' Each margin is divided by 70 and rounded by CInt, which rounds halves to even: 1435 gives
    ' 20.5, then 20, while 1470 gives 21. A margin that is not numeric makes CInt throw.
    TexteActe.presentation.marge.gauche = CStr(CInt(CInt(Margl) / 70))
    TexteActe.presentation.marge.haut = CStr(CInt(CInt(Margt) / 70))
    TexteActe.presentation.marge.droite = CStr(CInt(CInt(Margr) / 70))
    TexteActe.presentation.marge.bas = CStr(CInt(CInt(Margb) / 70))

    TexteActe.presentation.style = GetTabStyle()
    gRaoTermo.ProgressBar1.Increment(10)
    Dim style As Integer
    Dim PosCrochetFermant As Integer
    Dim Valeur As String
    Dim page As Integer
    Dim align As Integer
    Dim npar As Integer
    Dim npartext As Integer
    Dim Possautpar As Integer
    Dim currentpar As Paragraphe
    Dim PosBalOuvrante2 As Integer
    Dim actionlineonly As Integer
    Dim tablerow As Integer
    Dim iscell As Integer
    Dim currenttable As Table
    Dim newtablecolumn As Integer
    Dim newrow As Integer
    Dim newcolumn As Integer
    Dim strfile As System.IO.StreamReader
    Dim strdoc As String
    Dim ClausesPartie As Authentic.Data.Rao.Parametrage.ClausesPartie
    Dim newTabstop1 As Integer
    Dim Newsection As Integer
    Dim paramfile As Authentic.Utile.IO.AutoRefreshFileInfo = Nothing
    ' The parameter file is read as ISO-8859-1 (code page 28591), and only the trimmed text
    ' between the first <RefNat> and </RefNat> is kept. If </RefNat> is missing, the Substring
    ' call throws.
    strfile = New System.IO.StreamReader("C:\Pelvimex\Authentic\Fichiers\Fparam.txt", System.Text.Encoding.GetEncoding(28591))
    strdoc = strfile.ReadToEnd()
    strfile.Close()
    Dim PosBalOuvrante1param As Integer
    Dim PosBalFermantecodeEtude As Integer

    PosBalOuvrante1param = strdoc.IndexOf("<RefNat>") + 8 'REFNAT
    PosBalFermantecodeEtude = strdoc.IndexOf("</RefNat>")
    strdoc = strdoc.Substring(PosBalOuvrante1param, PosBalFermantecodeEtude - PosBalOuvrante1param).Trim

    ' The RefNat code selects which parameter file is deserialized; any code not listed falls back
    ' to Paradi.xml.
    If strdoc = "VIC" Then
      paramfile = gRaoFileProvider.EtudeProvider.GetParadi("ParaVefa.xml", True)
    ElseIf strdoc = "VIP" Then
      paramfile = gRaoFileProvider.EtudeProvider.GetParadi("ParaVefaSimple.xml", True)
    ElseIf strdoc = "VIF" Then
      paramfile = gRaoFileProvider.EtudeProvider.GetParadi("ParaVif.xml", True)
    Else
      paramfile = gRaoFileProvider.EtudeProvider.GetParadi("Paradi.xml", True)
    End If

    ' ClausesPartie maps clause codes, written as "{code}" inside each ClauseSection value, to the
    ' section number later stored in newpar.
    ClausesPartie = DeSerializeObject(paramfile.FullName, GetType(Authentic.Data.Rao.Parametrage.ClausesPartie))

    Dim newpar As Integer
    Dim currenttabletitle As Paragraphe
    Dim currenttable1 As Integer
    Dim newrow1 As Integer

    '******REM REM 2009 vérification début première partie 
    Dim PartiePrec As Integer = 0
    Dim SousPartiePrec As Integer = 0
    Dim TxtNivPrec As String
    Dim ApresTable As Integer

    ' newrow1 is the current table row, currenttable1 counts the tables created and newcolumn is
    ' the 1-based cell in the row. ApresTable is 1 while a table row is open, and npar is 1 while
    ' table markers stop section paragraphs from being created.
    newrow1 = -1
    currenttable1 = -1
    newcolumn = 0
    ApresTable = 0
    npar = 0 'n'extraire que les paragraphes du corps
    ' newTabstop1 = 1 means the next DEBTAB marker creates a new table. It drops to 0 once a table
    ' exists and returns to 1 on a TAB...LAST marker.
    newTabstop1 = 1
    TexteActe.partienormalisee = New Partie_normalisee

    newpar = 1
    ' The first paragraph goes into dateredacteur with level "corps" and page 1; text is appended
    ' to it until the first new paragraph replaces currentpar.
    currentpar = New Paragraphe    'le premier paragraph a extraire
    currentpar.niveau = "corps"
    currentpar.page = "1"
    currentpar.Text = ""
    TexteActe.partienormalisee.dateredacteur = New Paragraphe(0) {currentpar}

    ' The loader runs only while the PVI list is Nothing, although the loop also reads the TFCTC
    ' and TCTNRC lists.
    If gTabClausesParticulieresPVI Is Nothing Then
      LireFichierClausesParticulieres()
    End If
    ' gPart2 and gSousPart2 are global flags raised by the loop; gSousPart2 moves from 0 to 1 on
    ' certain clause codes and to 2 on the next code that is not one of them.
    gPart2 = 0
    gSousPart2 = 0
    npartext = 1 'numero de paragrahe
    c = 0
    c1 = 0
    souligne = 0
    gras = 0
    align = 0
    TxtNivPrec = ""
    j = 0
    Dim i1 As Integer = -1
    Dim TabstopDEF As Integer
    Dim NewFont As String
    Dim Oldpolice As String = ""
    ' Form feeds are dropped and every line end, CRLF or LF, becomes an "<$E$>" marker, so line
    ' breaks go through the same loop as formatting. Text before the first "<$" is never read.
    BlocRtf = BlocRtf.Replace(ChrW(12), "")
    BlocRtf = BlocRtf.Replace(Chr(13) & Chr(10), Chr(10))
    BlocRtf = BlocRtf.Replace(Chr(10), "<$E$>")
    ' actionlineonly points at the "$>" that closes the current marker and Possautpar at the next
    ' "<$"; the text between them is the marker's text.
    PosBalOuvrante2 = BlocRtf.IndexOf("<$")
    If PosBalOuvrante2 >= 0 Then
      actionlineonly = BlocRtf.IndexOf("$>", PosBalOuvrante2)
      Possautpar = BlocRtf.IndexOf("<$", PosBalOuvrante2 + 1)
    End If

    ' Condition Tabstop = 1
    Dim PolicePrec As String
    Dim Texte As String
    Dim StrDebtab As String
    Dim PosA As Integer
    ' Each pass handles one marker in three steps. The letter two characters after "<$" picks the
    ' action, the style number is then recomputed, and finally Texte is appended to the current
    ' paragraph.
    While PosBalOuvrante2 >= 0
      If Possautpar >= 0 Then
        ' The text runs from just after "$>" to the next "<$", or to the end of the block for the
        ' last marker.
        Texte = BlocRtf.Substring(actionlineonly + 2, Possautpar - actionlineonly - 2)
      Else
        Texte = BlocRtf.Substring(actionlineonly + 2)
      End If
      ' Text that contains FIN, PARTIE and NORMALISEE anywhere, in any case and not necessarily
      ' adjacent, raises gPart2 and records the page in PartiePrec.
      If Texte.ToUpper.IndexOf("FIN") >= 0 And Texte.ToUpper.IndexOf("PARTIE") >= 0 And Texte.ToUpper.IndexOf("NORMALISEE") >= 0 Then
        PartiePrec = c
        gPart2 = 1
      End If
      ' For "X", the number is read from four characters after "<$", so one character after the
      ' letter is skipped. It must be an integer or CInt throws, and 0 is mapped to 1.
      If BlocRtf(PosBalOuvrante2 + 2) = "X" Then
        gStrIdx = BlocRtf.Substring(PosBalOuvrante2 + 4, actionlineonly - PosBalOuvrante2 - 4)
        gIndex = CInt(gStrIdx)
        If gIndex = 0 Then gIndex = 1
      End If

      If BlocRtf(PosBalOuvrante2 + 2) = "P" Then
        c = c + 1
      End If
      ' L, C, R and J set c1 to 0, 2, 1 and 3; c1 carries weight 4 in the style number.
      If BlocRtf(PosBalOuvrante2 + 2) = "L" Then
        c1 = 0
      End If
      If BlocRtf(PosBalOuvrante2 + 2) = "R" Then
        c1 = 2
      End If
      If BlocRtf(PosBalOuvrante2 + 2) = "C" Then
        c1 = 1
      End If
      If BlocRtf(PosBalOuvrante2 + 2) = "J" Then
        c1 = 3
      End If
      ' These pairs turn flags off and on: T/U for underline, A/B for bold, H/I for the align
      ' flag.
      If BlocRtf(PosBalOuvrante2 + 2) = "T" Then
        souligne = 0
      End If
      If BlocRtf(PosBalOuvrante2 + 2) = "U" Then
        souligne = 1
      End If
      If BlocRtf(PosBalOuvrante2 + 2) = "A" Then
        gras = 0
      End If
      If BlocRtf(PosBalOuvrante2 + 2) = "B" Then
        gras = 1
      End If
      If BlocRtf(PosBalOuvrante2 + 2) = "H" Then
        align = 0
      End If
      If BlocRtf(PosBalOuvrante2 + 2) = "I" Then
        align = 1
      End If
      ' "S" carries the font size right after the letter. Outside a table, a change of size starts
      ' a new paragraph so that each paragraph keeps a single taille; repeating the same size does
      ' not split.
      If BlocRtf(PosBalOuvrante2 + 2) = "S" Then
        TabstopDEF = i1
        i1 = CInt(BlocRtf.Substring(PosBalOuvrante2 + 3, (actionlineonly - PosBalOuvrante2 - 3)))

        If npar = 0 And TabstopDEF <> i1 Then
          currentpar = New Paragraphe
          AffectPartie2008(newpar, TexteActe, currentpar)
          currentpar.niveau = currentStyle
          currentpar.page = CStr(c)
          currentpar.Text = ""
        End If
      End If
      ' "W" clears the size to -1, so no taille is written; it splits a paragraph only if a size
      ' was set before.
      If BlocRtf(PosBalOuvrante2 + 2) = "W" Then
        TabstopDEF = i1
        i1 = -1
        If npar = 0 And TabstopDEF <> i1 Then
          currentpar = New Paragraphe
          AffectPartie2008(newpar, TexteActe, currentpar)
          currentpar.niveau = currentStyle
          currentpar.page = CStr(c)
          currentpar.Text = ""
        End If
      End If

      ' Gestion Police

      If BlocRtf(PosBalOuvrante2 + 2) = "K" Then
        PolicePrec = Oldpolice
        Oldpolice = BlocRtf.Substring(PosBalOuvrante2 + 3, (actionlineonly - PosBalOuvrante2 - 3))
        If npar = 0 And PolicePrec <> Oldpolice Then
          currentpar = New Paragraphe
          AffectPartie2008(newpar, TexteActe, currentpar)
          currentpar.niveau = currentStyle
          currentpar.page = CStr(c)
          currentpar.Text = ""
        End If
      End If
      If BlocRtf(PosBalOuvrante2 + 2) = "G" Then
        PolicePrec = Oldpolice
        Oldpolice = ""
        If npar = 0 And PolicePrec <> Oldpolice Then
          currentpar = New Paragraphe
          AffectPartie2008(newpar, TexteActe, currentpar)
          currentpar.niveau = currentStyle
          currentpar.page = CStr(c)
          currentpar.Text = ""
        End If
      End If

      ' The three mention flags are reset before the duplicate check, so a repeated clause code
      ' leaves them all at 0 and its text is collected nowhere.
      If BlocRtf(PosBalOuvrante2 + 2) = "D" Then
        Valeur = BlocRtf.Substring(PosBalOuvrante2 + 3, (actionlineonly - PosBalOuvrante2 - 3))
        gMentionLegalePVI = 0
        gMentionLegaleTFCTC = 0
        gMentionLegaleTCTNRC = 0

        ' IndexOf returns the first occurrence of this exact marker in the whole block, so only
        ' the first occurrence of a clause code is processed.
        If BlocRtf.IndexOf("<$D" & Valeur & "$>") = PosBalOuvrante2 Then
          ' Everything from the first underscore on is cut, e.g. "ABC_2" becomes "ABC"; a leading
          ' underscore (PosA = 0) is kept.
          PosA = Valeur.IndexOf("_")
          If PosA > 0 Then
            Valeur = Valeur.Substring(0, PosA)
          End If
          ' A code starting with VIDT:TZ1ALF raises gPart2 in the same way as the FIN PARTIE
          ' NORMALISEE text.
          If Valeur.IndexOf("VIDT:TZ1ALF") = 0 Then
            PartiePrec = c
            gPart2 = 1
          End If
          ' Each flag is 1 when the code is in its list. The flags decide which global text arrays
          ' receive the text that follows, until the next "D" marker.
          If gTabClausesParticulieresTFCTC.Contains(Valeur) Then
            gMentionLegaleTFCTC = 1
          Else
            gMentionLegaleTFCTC = 0
          End If
          If gTabClausesParticulieresPVI.Contains(Valeur) Then
            gMentionLegalePVI = 1
          Else
            gMentionLegalePVI = 0
          End If
          If gTabClausesParticulieresTCTNRC.Contains(Valeur) Then
            gMentionLegaleTCTNRC = 1
          Else
            gMentionLegaleTCTNRC = 0
          End If
          ' gSousPart2 becomes 1 on codes beginning with VIDU:VO1 or VICR:VO1, and moves to 2 on
          ' the next code that does not; once at 2 it stays there in this branch.
          If Valeur.IndexOf("VIDU:VO1") = 0 Or Valeur.IndexOf("VIDU:VO1PM") = 0 Or Valeur.IndexOf("VIDU:VO1PMLF") = 0 Or Valeur.IndexOf("VICR:VO1") = 0 Then
            gSousPart2 = 1
          Else
            If gSousPart2 = 1 Then
              gSousPart2 = 2
            End If
          End If
          ' The first ClauseSection whose value contains "{code}" gives the section. If none
          ' matches, newpar is unchanged; a different section starts a new paragraph filed under
          ' it.
          Newsection = newpar
          For i = 0 To ClausesPartie.ClauseSection.Count - 1
            If ClausesPartie.ClauseSection(i).Value.IndexOf("{" & Valeur & "}") >= 0 Then
              Newsection = ClausesPartie.ClauseSection(i).NumSectionTeleActe
              Exit For
            End If
          Next
          If Not Newsection = newpar Then
            newpar = Newsection
            currentpar = New Paragraphe
            AffectPartie2008(newpar, TexteActe, currentpar)
            currentpar.niveau = currentStyle
            currentpar.page = CStr(c)
            currentpar.Text = ""
          End If
        End If
      End If

      ' "F" markers carry table commands, and tabs are trimmed from both ends of their text.
      If BlocRtf(PosBalOuvrante2 + 2) = "F" Then
        Texte = Texte.Trim(Chr(9))
        StrDebtab = BlocRtf.Substring(PosBalOuvrante2 + 3, (actionlineonly - PosBalOuvrante2 - 3))
        ' The payload holds the column count after "DEBTAB" up to the first ";", then cumulative
        ' right edges separated by ";". Substring(6) assumes DEBTAB starts the payload.
        If StrDebtab.IndexOf("DEBTAB") >= 0 Then 'REM 2009 début de ligne normalisée 
          ApresTable = 1
          npar = 1
          Dim TabCol() As String
          '******REM 2009 variables supplementaires "PosA" et "PosE"
          Dim PosE As Integer = StrDebtab.IndexOf(";")
          ' newrow holds the number of columns, not a row index.
          newrow = CInt(StrDebtab.Substring(6, PosE - 6))
          '******REM 2009 lecture des longeurs des colonnes 
          TabCol = Authentic.Utile.StringEx.Split(StrDebtab.Substring(PosE + 1), ";", StringSplitOptions.None)

          ' A new table is made only when newTabstop1 is 1 and the column count differs from
          ' SousPartiePrec. After that, newTabstop1 is 0, so later DEBTAB markers add rows until
          ' TAB...LAST resets it.
          If Not newrow = SousPartiePrec And newTabstop1 = 1 Then
            If newTabstop1 = 1 Then
              newTabstop1 = 0
            End If
            'créer un nouveau tableau 
            currenttable = New Table
            currenttable1 = currenttable1 + 1
            ' The title paragraph is filed in the section and its Items holds the table, so the
            ' table takes the title's place among the section's paragraphs.
            currenttabletitle = New Paragraphe
            'REM 2009 Init titre tableau
            currenttabletitle.niveau = currentStyle
            currenttabletitle.page = CStr(c)
            AffectPartie2008(newpar, TexteActe, currenttabletitle)
            currenttabletitle.Items = New Object(0) {currenttable}
            '  ajouter titre 
            currenttable.tablecolumn = New TableColumn(newrow - 1) {}
            ' Example: edges 1000;2500;4000 give widths 1000, 1500, 1500. The loop runs backward
            ' so each subtraction uses the previous column's unchanged edge; an edge that does not
            ' increase is left as it is.
            For i = newrow - 1 To 1 Step -1
              If CInt(TabCol(i)) - CInt(TabCol(i - 1)) > 0 Then
                TabCol(i) = CInt(TabCol(i)) - CInt(TabCol(i - 1))
              End If
            Next
            For i = 0 To newrow - 1
              currenttable.tablecolumn(i) = New TableColumn
              'REM 2009 Calcul des longeurs des colonnes de chaque tableau
              currenttable.tablecolumn(i).columnwidth = ColumnMiniWidth(CStr(CInt(CInt(TabCol(i)) / 25)), CStr(750 \ newrow))
            Next
            '  ajoute n° colonnes et longeurs
            newrow1 = 0 'REV 2009 conservation du "tablerow" de 2009 en cours d' edition
            ' Row 0 starts with cell 0 holding one paragraph, and text goes there until a CELL
            ' marker moves on.
            ReDim Preserve currenttable.tablebody(newrow1)
            currenttable.tablebody(newrow1) = New TableRow
            currenttable.tablebody(newrow1).tablecell = New TableCell(newrow - 1) {}
            newcolumn = 1
            currenttable.tablebody(newrow1).tablecell(newcolumn - 1) = New TableCell
            '  1ere cellule 1 vide 
            currentpar = New Paragraphe
            ReDim currenttable.tablebody(newrow1).tablecell(newcolumn - 1).par(0)
            currenttable.tablebody(newrow1).tablecell(newcolumn - 1).par(0) = currentpar
            currentpar.niveau = currentStyle
            currentpar.page = CStr(c)
            ' The cell paragraph takes the normalise value of the title paragraph as it stands
            ' after AffectPartie2008.
            currentpar.normalise = currenttabletitle.normalise
          Else
            ' For a continuing table, the row index is increased and ReDim Preserve grows
            ' tablebody by one row.
            Dim normaliseprec As Integer = CInt(currentpar.normalise)
            ' 2ème ligne entamée : ajouter les nouvelles cellules
            newrow1 = newrow1 + 1
            ReDim Preserve currenttable.tablebody(newrow1)
            currenttable.tablebody(newrow1) = New TableRow
            ' cas particulier de ligne réduite ed c initiale >> 1
            If newrow = 0 Then newrow = 1
            currenttable.tablebody(newrow1).tablecell = New TableCell(newrow - 1) {}
            ' premiere cellule vide 
            newcolumn = 1
            currenttable.tablebody(newrow1).tablecell(newcolumn - 1) = New TableCell
            ' fusion de cellules
            If newrow < SousPartiePrec Then
              currenttable.tablebody(newrow1).tablecell(newcolumn - 1).numbercolumnsspanned = CStr(SousPartiePrec - newrow + 1)
            End If
            currentpar = New Paragraphe
            ReDim currenttable.tablebody(newrow1).tablecell(newcolumn - 1).par(0)
            currenttable.tablebody(newrow1).tablecell(newcolumn - 1).par(0) = currentpar
            currentpar.niveau = currentStyle
            currentpar.page = CStr(c)
            currentpar.normalise = CType(normaliseprec, bool)
          End If
        End If

        ' CELL moves to the next cell, whose paragraph inherits the normalise value. Going past
        ' the last column closes the row by clearing ApresTable and adds no cell.
        If StrDebtab.IndexOf("CELL") >= 0 Then 'REM 2009 cellule
          newcolumn = newcolumn + 1
          If newcolumn > newrow Then
            ApresTable = 0
          Else
            Dim normalisecell As Integer = CInt(currentpar.normalise)
            currenttable.tablebody(newrow1).tablecell(newcolumn - 1) = New TableCell
            currentpar = New Paragraphe
            ReDim currenttable.tablebody(newrow1).tablecell(newcolumn - 1).par(0)
            currenttable.tablebody(newrow1).tablecell(newcolumn - 1).par(0) = currentpar
            currentpar.niveau = currentStyle
            currentpar.page = CStr(c)
            currentpar.normalise = CType(normalisecell, bool)
          End If
        End If

        ' Only a payload that starts with TAB matches; DEBTAB has TAB at index 3. It closes the
        ' row, returns to section paragraphs and stores the column count in SousPartiePrec.
        If StrDebtab.IndexOf("TAB") = 0 Then ' debut tableau : pas de typage ligne
          ApresTable = 0
          npar = 0
          currentpar = New Paragraphe
          AffectPartie2008(newpar, TexteActe, currentpar)
          currentpar.niveau = currentStyle
          currentpar.page = CStr(c)
          currentpar.Text = ""
          SousPartiePrec = newrow
          ' LAST ends the table: font and size are cleared, and newTabstop1 = 1 with
          ' SousPartiePrec = 0 makes the next DEBTAB create a new table.
          If StrDebtab.IndexOf("LAST") >= 0 Then 'REM 2009 fin du tableau entamé
            'REM 2009 Si après le bloc tableau la police est au premier article.
            Oldpolice = ""
            i1 = -1
            newTabstop1 = 1
            SousPartiePrec = 0
          End If

        End If
      End If

      ' Outside a table, a line break adds a paragraph holding only a br item and then an empty
      ' paragraph. TxtNivPrec is set so the style check below does not add a third. Inside a
      ' table, line breaks add nothing and the text continues in the cell.
      If BlocRtf(PosBalOuvrante2 + 2) = "E" Then
        If npar = 0 Then
          currentpar = New Paragraphe
          'REM 2009 Saut de ligne ajout élement BR

          currentpar.Items = New Object(0) {New br}

          AffectPartie2008(newpar, TexteActe, currentpar)
          currentpar.niveau = currentStyle
          currentpar.page = CStr(c)
          currentpar.Text = ""

          currentpar = New Paragraphe
          AffectPartie2008(newpar, TexteActe, currentpar)
          currentpar.niveau = currentStyle
          currentpar.page = CStr(c)
          currentpar.Text = ""
          TxtNivPrec = currentStyle & CStr(c) & CStr(newpar)
        End If
      End If
      ' The style number sums bold 1, underline 2, c1 times 4 and the align flag 16; bold and
      ' centered gives 1 + 4 = "5", and all zero is named "corps". Paragraphs created earlier in
      ' the same pass used the previous style.
      currentStyle = CStr(gras + souligne * 2 + c1 * 4 + align * 16)

      If currentStyle = "0" Then
        currentStyle = "corps"
      End If
      ' TxtNivPrec combines style, page and section. When it changes inside a table row, the cell
      ' paragraph is relabelled. Outside a table, and only when the marker has text, an empty
      ' paragraph is relabelled and a non-empty one is followed by a new paragraph.
      If currentStyle & CStr(c) & CStr(newpar) <> TxtNivPrec Then
        If ApresTable = 1 Then
          currentpar.niveau = currentStyle
          currentpar.page = CStr(c)
          TxtNivPrec = currentStyle & CStr(c) & CStr(newpar)
        Else
          If Texte <> "" Then
            If currentpar.Text = "" Then
              currentpar.niveau = currentStyle
              currentpar.page = CStr(c)
            Else
              'REM 2009 Un article commence par un "<$" donc il y a rupture du mécanisme de concaténation 
              currentpar = New Paragraphe
              currentpar.niveau = currentStyle
              currentpar.page = CStr(c)
              currentpar.Text = ""
              AffectPartie2008(newpar, TexteActe, currentpar)
            End If
            TxtNivPrec = currentStyle & CStr(c) & CStr(newpar)
          End If
        End If
      End If


      ' The text is appended with no separator to each active mention array at gIndex - 1; ReDim
      ' Preserve grows the array first so the slot exists. An array that is Nothing makes .Length
      ' throw.
      If Texte <> "" Then
        If gMentionLegaleTCTNRC = 1 Then
          If gIndex > gTabTCTNRC.Length Then
            ReDim Preserve gTabTCTNRC(gIndex - 1)
          End If
          gTabTCTNRC(gIndex - 1) &= Texte
        End If
        If gMentionLegaleTFCTC = 1 Then
          If gIndex > gTabTFCTC.Length Then
            ReDim Preserve gTabTFCTC(gIndex - 1)
          End If
          gTabTFCTC(gIndex - 1) &= Texte
        End If
        If gMentionLegalePVI = 1 Then
          If gIndex > gTabPVI.Length Then
            ReDim Preserve gTabPVI(gIndex - 1)
          End If
          gTabPVI(gIndex - 1) &= Texte
        End If
        '**REM 2009 Police du texte transformée
        If Oldpolice <> "" Then
          currentpar.police = Oldpolice
        End If
        If i1 <> -1 Then
          currentpar.taille = CStr(i1)
        End If
        If currentpar.Text = "" Then
          currentpar.Text = Texte
        Else
          'REM 2009 Ajout de la transformation du texte 
          currentpar.Text &= Texte
        End If
      End If

      ' The next "<$" becomes the current marker. If its "$>" lies beyond the following "<$", it
      ' has no close before the next opener, so it is skipped once and the scan moves to the
      ' following "<$".
      PosBalOuvrante2 = Possautpar
      If PosBalOuvrante2 >= 0 Then
        actionlineonly = BlocRtf.IndexOf("$>", PosBalOuvrante2)
        Possautpar = BlocRtf.IndexOf("<$", PosBalOuvrante2 + 1)
        If Possautpar > 0 Then
          If actionlineonly > Possautpar Then
            PosBalOuvrante2 = Possautpar
            actionlineonly = BlocRtf.IndexOf("$>", PosBalOuvrante2)
            Possautpar = BlocRtf.IndexOf("<$", PosBalOuvrante2 + 1)
          End If
        End If
      End If

    End While

    ' Every normalized part left Nothing gets a one-element array whose element is Nothing, so
    ' each part array exists.
    If TexteActe.partienormalisee.qualificationjuridique Is Nothing Then
      ReDim TexteActe.partienormalisee.qualificationjuridique(0)
    End If
    If TexteActe.partienormalisee.etatcivilparties Is Nothing Then
      ReDim TexteActe.partienormalisee.etatcivilparties(0)
    End If
    If TexteActe.partienormalisee.effetrelatif Is Nothing Then
      ReDim TexteActe.partienormalisee.effetrelatif(0)
    End If
    If TexteActe.partienormalisee.autresoperationsapublier Is Nothing Then
      ReDim TexteActe.partienormalisee.autresoperationsapublier(0)
    End If
    If TexteActe.partienormalisee.chargesconditions Is Nothing Then
      ReDim TexteActe.partienormalisee.chargesconditions(0)
    End If
    If TexteActe.partienormalisee.proprieteentreejouissance Is Nothing Then
      ReDim TexteActe.partienormalisee.proprieteentreejouissance(0)
    End If
    If TexteActe.partienormalisee.prixmodalitespaiement Is Nothing Then
      ReDim TexteActe.partienormalisee.prixmodalitespaiement(0)
    End If
    If TexteActe.partienormalisee.declfiscale Is Nothing Then
      ReDim TexteActe.partienormalisee.declfiscale(0)
    End If
    If TexteActe.partienormalisee.projetliqdroits Is Nothing Then
      ReDim TexteActe.partienormalisee.projetliqdroits(0)
    End If
    If TexteActe.partienormalisee.mentioncloture Is Nothing Then
      ReDim TexteActe.partienormalisee.mentioncloture(0)
    End If
    ' A missing deuxiemepartie is created with a single empty paragraph.
    If TexteActe.deuxiemepartie Is Nothing Then
      TexteActe.deuxiemepartie = New TexteActeDeuxiemepartie
      TexteActe.deuxiemepartie.par = New Paragraphe(0) {New Paragraphe}
    End If
    ' si 2 dernieres lignes vides supprimer 1 
    ' attention premiere partie vide 
    If (TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 1).Text Is Nothing OrElse TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 1).Text = "") And TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 1).Items Is Nothing Then
      ReDim Preserve TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 2)
    End If
    If TexteActe.deuxiemepartie.certificatidentiteparties IsNot Nothing AndAlso (TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 1).Text Is Nothing OrElse TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 1).Text = "") AndAlso TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 1).Items Is Nothing Then
      ReDim Preserve TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 2)
    End If
    If TexteActe.deuxiemepartie.par1 IsNot Nothing AndAlso (TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 1).Text Is Nothing OrElse TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 1).Text = "") AndAlso TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 1).Items Is Nothing Then
      ReDim Preserve TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 2)
    End If

    ' The conformity certificate is fixed text, stamped with the last counted page.
    ReDim TexteActe.certificatconformite(0)
    TexteActe.certificatconformite(0) = New Paragraphe
    TexteActe.certificatconformite(0).page = CStr(c)
    TexteActe.certificatconformite(0).Text = "Le notaire soussigné certifie conforme à la minute  la présente copie, transmise au service de la publicité foncière sur support électronique  (article 37 du décret de 1971 modifié) et destinée à recevoir la mention de publication. Il garantit aussi que les données structurées qui sont extraites de la copie sur support électronique sont conformes aux informations figurant dans la minute."

    '*** prise en compte des Mentions marginales
    WriteMention()
    Return TexteActe

  End Function
  
  ''' <summary>
  ''' Appends the Tabpar array of aTabPar(0) to aNewpar from index aNbPar and returns the new
  ''' length; other elements of aTabPar are not read. With aNbPar 2 and three paragraphs, aNewpar
  ''' grows to 5 with copies at 2 to 4. When aTabPar is Nothing, aNbPar comes back unchanged.
  ''' </summary>
  Function CopyTabPar(ByVal aTabPar() As TabparType, ByRef aNewpar() As Paragraphe, ByVal aNbPar As Integer) As Integer
    If Not aTabPar Is Nothing Then
      ReDim Preserve aNewpar(aNbPar + aTabPar(0).Tabpar.Length - 1)
      Array.Copy(aTabPar(0).Tabpar, 0, aNewpar, aNbPar, aTabPar(0).Tabpar.Length)
      CopyTabPar = aNewpar.Length
    Else
      CopyTabPar = aNbPar
    End If
  End Function

  '**REM 2009 procédure de transformation des Articles 2009 en Articles 2008
  'REM 2009 Il ne reste que TEXTABENUMERE.AUTREOPERATION.PAR
  Function GetActeTexteActePseudo2008(ByVal BlocTxt As String _
  , ByVal DocName As String _
  , ByRef Margl As String _
  , ByRef Margr As String _
  , ByRef Margt As String _
  , ByRef Margb As String _
  ) As TexteActe2009
    Dim ActeTexte2009 As TexteActe2009
    Dim newpar As Integer
    ' par starts as a zero-length array, so it keeps Length 0 when no sub-list has paragraphs.
    Dim par(-1) As Paragraphe
    Try

      ' The sub-lists are merged in a fixed order: servitude, renonciation, indivision, tontine,
      ' préférence, usage and habitation, intervention, then the existing par list.
      ActeTexte2009 = GetActeTexteActe2009(BlocTxt, DocName, Margl, Margr, Margt, Margb)
      newpar = 0
      newpar = CopyTabPar(ActeTexte2009.partienormalisee.autresoperationsapublier.constitutionservitude, par, newpar)
      newpar = CopyTabPar(ActeTexte2009.partienormalisee.autresoperationsapublier.renonciationextinctioncharges, par, newpar)
      newpar = CopyTabPar(ActeTexte2009.partienormalisee.autresoperationsapublier.conventionindivision, par, newpar)
      newpar = CopyTabPar(ActeTexte2009.partienormalisee.autresoperationsapublier.pactetontinier, par, newpar)
      newpar = CopyTabPar(ActeTexte2009.partienormalisee.autresoperationsapublier.pactepreference, par, newpar)
      newpar = CopyTabPar(ActeTexte2009.partienormalisee.autresoperationsapublier.droitusagehabitation, par, newpar)
      newpar = CopyTabPar(ActeTexte2009.partienormalisee.autresoperationsapublier.intervention, par, newpar)
      If Not ActeTexte2009.partienormalisee.autresoperationsapublier.par Is Nothing Then
        ReDim Preserve par(newpar + ActeTexte2009.partienormalisee.autresoperationsapublier.par.Length - 1)
        Array.Copy(ActeTexte2009.partienormalisee.autresoperationsapublier.par, 0, par, newpar, ActeTexte2009.partienormalisee.autresoperationsapublier.par.Length)
        newpar = par.Length
      End If
      ' The replacement happens only when at least one paragraph was collected. The new
      ' autresoperationsapublier holds only par and drops every sub-list.
      If par.Length > 0 Then
        ActeTexte2009.partienormalisee.autresoperationsapublier = New Partie_normaliseeAutresoperationsapublier
        ActeTexte2009.partienormalisee.autresoperationsapublier.par = par

      End If

    Catch ex As Exception

    End Try
    ' Exceptions are swallowed. The result is Nothing if GetActeTexteActe2009 threw; otherwise it
    ' is the unmerged result, because the replacement is the last step.
    Return ActeTexte2009

  End Function

End Module
