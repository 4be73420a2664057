' Converts a marked-up text, whose formatting is carried by "<$X...$>" markers, into a
' TexteRadiation2009 whose paragraphs are spread over the four sections of a
' PartieNormaliseeRadiation2009. GetProdTexteRadiation2009 reads each marker in turn. It keeps the
' current style, font, size, section and table state in local counters, and hands each new
' paragraph to AffectPartieRadia2009, which files it in the section matching the current section
' number. Section numbers come from the ParaRad.xml configuration and only ever move forward.
' After the loop, missing sections are reported in one message, and a fixed certification
' paragraph is appended to the release section.
Imports System.Xml
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports Authentic.Notariat.Fichier

Partial Module ModXml


#Region "Création d'un texte xml"

    ''' <summary>
    ''' Each marker is "&lt;$" plus a letter plus an optional argument plus "$&gt;". The text
    ''' between one marker's "$&gt;" and the next "&lt;$" is the text that marker governs. Margins
    ''' are returned in the presentation block; the ByRef arguments are only read.
    ''' </summary>
    Public Function GetProdTexteRadiation2009(ByVal BlocRtf As String, ByVal DocName As String, ByRef Margl As String, ByRef Margr As String, ByRef Margt As String, ByRef Margb As String) As TexteRadiation2009
        'Crée un texte xml
        '=================

        Dim iPar As Integer
        Dim i As Integer
        Dim oTable As Table = Nothing
        Dim oPar As Paragraphe
        Dim OldPar As String
        Dim par As String
        Dim MyPar As String
        Dim MyText As String

        ' Style counters set by marker letters: C gets 0..3 and the others 0 or 1. They are
        ' combined into the paragraph level string after each marker.
        Dim L As Integer
        Dim C As Integer
        Dim G As Integer
        Dim F As Integer
        Dim nTab As Integer
        Dim nRow As Integer
        Dim nCell As Integer
        Dim NbCol As Integer
        ' nParTab is 1 when the next DEBTAB may open a new table and 0 while a table is being
        ' continued. NbColTab is the column count of the last row closed, or 0 after LAST.
        Dim nParTab As Integer
        Dim NbColTab As Integer = 0
        Dim mode As Integer

        Dim NumPar As Integer
        Dim IndiceBloc As Integer
        Dim Pos0 As Integer
        Dim Pos1 As Integer
        Dim Pos2 As Integer

        Dim BlocTexte As String
        Dim NomBloc As String
        Dim NomChamp As String

        'Compteur de parties
        Dim NumPartie As Integer
        ' Size taken from the last "S" marker; -1 means none, so no size is set on paragraphs.
        Dim NumDer As Integer
        Dim OldNum As Integer
        Dim OldDefaut As String
        ' Set to 1 between DEBTAB and the closing TAB field, so that section, font, size and
        ' line-break markers inside a table do not start new section paragraphs.
        Dim BloquePartie As Integer
        Dim ParFinNormalisee As Integer = 0

        Dim myTexte As New TexteRadiation2009
        Dim oClausesPartie As Authentic.Data.Rao.Parametrage.ClausesPartie

        Dim curDocProvider As Authentic.Utile.IO.AutoRefreshFileInfo = Nothing


        myTexte.presentation = New Presentation
        myTexte.presentation.marge = New TAmargeType
        ' Each margin string is divided by 70 and rounded with CInt, which rounds halves to even:
        ' "1417" gives 20.24, so 20.
        myTexte.presentation.marge.gauche = CInt(CInt(Margl) / 70)
        myTexte.presentation.marge.haut = CInt(CInt(Margt) / 70)
        myTexte.presentation.marge.droite = CInt(CInt(Margr) / 70)
        myTexte.presentation.marge.bas = CInt(CInt(Margb) / 70)

        myTexte.presentation.style = GetTabStyle()


        'Chargement du paramétrage des parties ==============================
        ModMain.gRaoTermo.ProgressBar1.Increment(10)

        ' The section mapping of block names is loaded before parsing, because every "D" marker is
        ' looked up in oClausesPartie.
        curDocProvider = ModMain.gRaoFileProvider.EtudeProvider.GetParadi("ParaRad.xml", True)
        oClausesPartie = DeSerializeObject(curDocProvider.FullName, GetType(Authentic.Data.Rao.Parametrage.ClausesPartie))
        '=============


        nRow = -1
        nTab = -1
        nCell = 0
        mode = 0
        BloquePartie = 0
        nParTab = 1

        myTexte.partienormalisee = New PartieNormaliseeRadiation2009

        NumPartie = 1

        oPar = New Paragraphe
        oPar.niveau = "corps"
        oPar.page = "1"
        oPar.Text = ""

        ' Section 1 is seeded with an empty "corps" paragraph, so text before any section marker
        ' has a paragraph to land in.
        myTexte.partienormalisee.dateredacteur = New Paragraphe() {oPar}

        'Gestion des blocs décor----------------------------

        Dim colBlocsValeurFixeTrouves As New System.Collections.Generic.List(Of String)
        ' Pre-scan of every "<$DZZZ:" marker, advancing one character past each match so that none
        ' is counted twice.
        Pos1 = 0
        While Pos1 >= 0
            Pos1 = BlocRtf.IndexOf("<$DZZZ:", Pos1)
            If Pos1 >= 0 Then
                Pos2 = BlocRtf.IndexOf("$>", Pos1)
                ' Keeps the name after "<$D" in upper case, to compare with the upper-cased
                ' NomQualifie. The search starts at index 0 and stops when IndexOf returns -1.
                NomBloc = BlocRtf.Substring(Pos1 + 3, Pos2 - Pos1 - 3)
                colBlocsValeurFixeTrouves.Add(NomBloc.ToUpper())
                Pos1 = Pos1 + 1
            End If
        End While
        '---------------------------------------------------


        IndiceBloc = 1

        iPar = 0
        C = 0
        L = 0
        G = 0
        F = 0
        OldPar = ""
        NumPar = 0


        ''pour récupération d'un num fixe passé dans l'entete (uniquement pour les entetes de bloc )
        NumDer = -1
        Dim fdefaut As String = ""

        ' 09-12-2008
        ' remplacement multiples
        BlocRtf = BlocRtf.Replace(ChrW(12), "")
        ' Form feeds are dropped and every line end, CRLF or LF, becomes an "<$E$>" marker, so
        ' line breaks go through the same marker loop as the other markers.
        BlocRtf = BlocRtf.Replace(ChrW(13) & ChrW(10), ChrW(10))
        BlocRtf = BlocRtf.Replace(ChrW(10), "<$E$>")

        ' Pos1 is the current marker start, Pos2 its closing "$>", and Pos0 the next "<$", or -1
        ' at the last marker.
        Pos1 = BlocRtf.IndexOf("<$")
        If Pos1 >= 0 Then
            Pos2 = BlocRtf.IndexOf("$>", Pos1)
            Pos0 = BlocRtf.IndexOf("<$", Pos1 + 1)
        End If

        While Pos1 >= 0

            If Pos0 >= 0 Then
                ' For the last marker, the text runs to the end of the string.
                BlocTexte = BlocRtf.Substring(Pos2 + 2, Pos0 - Pos2 - 2)
            Else
                BlocTexte = BlocRtf.Substring(Pos2 + 2)
            End If

            ' The three words may appear anywhere in the text and in any case; only the current
            ' paragraph count is recorded.
            If BlocTexte.ToUpper().IndexOf("FIN") >= 0 And BlocTexte.ToUpper().IndexOf("PARTIE") >= 0 And BlocTexte.ToUpper.IndexOf("NORMALISEE") >= 0 Then
                ParFinNormalisee = iPar
            End If

            ' The third character of the marker is its letter. The letters P, L to J, T/U, A/B and
            ' H/I only update counters; the rest act below.
            Select Case BlocRtf(Pos1 + 2)
                Case "P"
                    iPar += 1
                Case "L"
                    C = 0
                Case "R"
                    C = 2
                Case "C"
                    C = 1
                Case "J"
                    C = 3
                Case "T"
                    L = 0
                Case "U"
                    L = 1
                Case "A"
                    G = 0
                Case "B"
                    G = 1
                Case "H"
                    F = 0
                Case "I"
                    F = 1

                Case "S"

                    'Si c'est une entité de section
                    OldNum = NumDer
                    ' The digits after "S" become the size. A change outside a table opens a fresh
                    ' paragraph in the current section, so that text in the new size is kept
                    ' apart.
                    NumDer = CInt(BlocRtf.Substring(Pos1 + 3, Pos2 - Pos1 - 3))
                    If BloquePartie = 0 And OldNum <> NumDer Then
                        oPar = New Paragraphe
                        AffectPartieRadia2009(NumPartie, myTexte, oPar, iPar)
                        ' par still holds the style worked out after the previous marker; it is
                        ' recomputed after this Select.
                        oPar.niveau = par
                        oPar.page = iPar
                        oPar.Text = ""
                    End If

                Case "W"

                    'Si c'est une entité de section
                    OldNum = NumDer
                    ' "W" clears the size. It opens a new paragraph only if a size was active.
                    NumDer = -1

                    If BloquePartie = 0 And OldNum <> NumDer Then
                        oPar = New Paragraphe
                        AffectPartieRadia2009(NumPartie, myTexte, oPar, iPar)
                        oPar.niveau = par
                        oPar.page = iPar
                        oPar.Text = ""
                    End If

                Case "K"
                    OldDefaut = fdefaut
                    ' The text after "K" is the font name, compared with the previous one so that
                    ' a change opens a new paragraph.
                    fdefaut = BlocRtf.Substring(Pos1 + 3, Pos2 - Pos1 - 3)
                    'Ajout 3-2015 Paragraphe hors section
                    If BloquePartie = 0 And OldDefaut <> fdefaut Then
                        oPar = New Paragraphe
                        AffectPartieRadia2009(NumPartie, myTexte, oPar, iPar)
                        oPar.niveau = par
                        oPar.page = iPar
                        oPar.Text = ""
                    End If

                Case "G"
                    OldDefaut = fdefaut
                    ' "G" clears the font, with the same new-paragraph rule as "K".
                    fdefaut = ""
                    If BloquePartie = 0 And OldDefaut <> fdefaut Then
                        oPar = New Paragraphe
                        AffectPartieRadia2009(NumPartie, myTexte, oPar, iPar)
                        oPar.niveau = par
                        oPar.page = iPar
                        oPar.Text = ""
                    End If

                Case "D"
                    NomBloc = BlocRtf.Substring(Pos1 + 3, Pos2 - Pos1 - 3)
                    ' Only the first occurrence of a given "<$D...$>" marker is handled; later
                    ' repeats of the same name are ignored. A name such as "ABC_2" is looked up as
                    ' "ABC".
                    If BlocRtf.IndexOf("<$D" & NomBloc & "$>") = Pos1 Then
                        Dim ind As Integer = NomBloc.IndexOf("_")
                        If ind > 0 Then NomBloc = NomBloc.Substring(0, ind)

                        Dim nSection As Integer = NumPartie
                        ' The first clause wins. Its Value must contain "{name}", and its
                        ' upper-cased NomQualifie must not be one of the "ZZZ:" names collected
                        ' earlier. Failing that, NomQualifie must equal the name, case aside.
                        For i = 0 To oClausesPartie.ClauseSection.Count - 1
                            If oClausesPartie.ClauseSection(i).Value IsNot Nothing Then
                                If oClausesPartie.ClauseSection(i).Value.IndexOf("{" & NomBloc & "}") >= 0 Then

                                    If Not colBlocsValeurFixeTrouves.Contains(oClausesPartie.ClauseSection(i).ClauseRebalisage.NomQualifie.ToUpper()) Then
                                        nSection = CInt(oClausesPartie.ClauseSection(i).NumSectionTeleActe)
                                        Exit For
                                    End If

                                End If
                            End If

                            If Not NomBloc.ToUpper() = oClausesPartie.ClauseSection(i).ClauseRebalisage.NomQualifie.ToUpper() Then Continue For
                            nSection = CInt(oClausesPartie.ClauseSection(i).NumSectionTeleActe)
                            Exit For
                        Next
                        ' Sections only advance. In section 2, a block mapped to 4 moves to 4 and
                        ' opens a paragraph there; a later block mapped to 3 changes nothing.
                        If nSection > NumPartie Then
                            NumPartie = nSection
                            oPar = New Paragraphe
                            AffectPartieRadia2009(NumPartie, myTexte, oPar, iPar)
                            oPar.niveau = par
                            oPar.page = iPar
                            oPar.Text = ""
                        End If
                    End If

                Case "F"

                    BlocTexte = BlocTexte.Trim(ControlChars.Tab)
                    NomChamp = BlocRtf.Substring(Pos1 + 3, Pos2 - Pos1 - 3)
                    'début tableau
                    If NomChamp.IndexOf("DEBTAB") >= 0 Then
                        mode = 1
                        BloquePartie = 1

                        Dim uchaine() As String
                        Dim p1 As Integer
                        p1 = NomChamp.IndexOf(";")
                        ' The field has the form "DEBTAB<n>;<pos1>;<pos2>;...". For
                        ' "DEBTAB3;1000;3000;5000", NbCol is 3 and uchaine is {1000,3000,5000}.
                        NbCol = CInt(NomChamp.Substring(6, p1 - 6))
                        uchaine = Authentic.Utile.StringEx.Split(NomChamp.Substring(p1 + 1), ";", System.StringSplitOptions.None)


                        ' A new table is built only after a LAST row, or at the first table, and
                        ' when the column count differs from the last row closed. Otherwise the
                        ' row is added to oTable.
                        If NbCol <> NbColTab And nParTab = 1 Then
                            If nParTab = 1 Then nParTab = 0
                            oTable = New Table
                            nTab += 1
                            Dim xPar As New Paragraphe
                            xPar.niveau = par
                            xPar.page = iPar
                            AffectPartieRadia2009(NumPartie, myTexte, xPar, iPar)

                            xPar.Items = New Object() {oTable}
                            ReDim oTable.tablecolumn(NbCol - 1)
                            ' Working backwards turns cumulative right edges into widths without
                            ' overwriting a value still needed: {1000,3000,5000} becomes
                            ' {1000,2000,2000}.
                            For i = NbCol - 1 To 1 Step -1
                                uchaine(i) = CType(uchaine(i), Integer) - CType(uchaine(i - 1), Integer)
                            Next

                            For i = 0 To NbCol - 1
                                oTable.tablecolumn(i) = New TableColumn
                                ' Each width is divided by 25, giving 40, 80 and 80. It is passed
                                ' with an even share of 750, here 250, to ColumnMiniWidth.
                                oTable.tablecolumn(i).columnwidth = ColumnMiniWidth(CStr(CInt(CType(uchaine(i), Integer) / 25)), CStr(750 \ NbCol))
                            Next

                            nRow = 0
                            ReDim Preserve oTable.tablebody(nRow)

                            oTable.tablebody(nRow) = New TableRow()
                            ReDim oTable.tablebody(nRow).tablecell(NbCol - 1)

                            nCell = 1
                            oTable.tablebody(nRow).tablecell(nCell - 1) = New TableCell()

                            oPar = New Paragraphe()
                            ReDim oTable.tablebody(nRow).tablecell(nCell - 1).par(0)
                            oTable.tablebody(nRow).tablecell(nCell - 1).par(0) = oPar

                            oPar.niveau = par
                            oPar.page = iPar
                            ' The table sits in its own wrapper paragraph filed in the section.
                            ' Cell paragraphs are not filed; they inherit the wrapper's normalise
                            ' flag.
                            oPar.normalise = xPar.normalise

                        Else

                            Dim oldnorm As Integer
                            oldnorm = CInt(oPar.normalise)
                            'sauvegarde
                            nRow = nRow + 1
                            ReDim Preserve oTable.tablebody(nRow)

                            oTable.tablebody(nRow) = New TableRow()
                            ReDim oTable.tablebody(nRow).tablecell(NbCol - 1)

                            nCell = 1
                            ' A row with fewer columns than the previous one makes its first cell
                            ' span the surplus: 2 columns after 4 gives a span of 3.
                            oTable.tablebody(nRow).tablecell(nCell - 1) = New TableCell()

                            'continuer sur cette table si lastcell
                            '29-12-2006----------------------------
                            If NbCol < NbColTab Then oTable.tablebody(nRow).tablecell(nCell - 1).numbercolumnsspanned = CStr(NbColTab - NbCol + 1)
                            '----------------------------
                            oPar = New Paragraphe()

                            ReDim oTable.tablebody(nRow).tablecell(nCell - 1).par(0)
                            oTable.tablebody(nRow).tablecell(nCell - 1).par(0) = oPar

                            oPar.niveau = par
                            oPar.page = iPar
                            oPar.normalise = oldnorm
                        End If
                    End If

                    ' Each CELL field moves to the next cell of the current row and gives it a
                    ' fresh paragraph. A CELL past the last column only leaves table mode.
                    If NomChamp.IndexOf("CELL") >= 0 Then
                        nCell = nCell + 1
                        If nCell <= NbCol Then
                            Dim oldnorm As Integer

                            oldnorm = CInt(oPar.normalise)

                            oTable.tablebody(nRow).tablecell(nCell - 1) = New TableCell()

                            oPar = New Paragraphe()
                            ReDim oTable.tablebody(nRow).tablecell(nCell - 1).par(0)
                            oTable.tablebody(nRow).tablecell(nCell - 1).par(0) = oPar
                            oPar.niveau = par
                            oPar.page = iPar
                            oPar.normalise = oldnorm
                        Else
                            mode = 0
                        End If
                    End If

                    'fin tableau
                    If NomChamp.IndexOf("TAB") = 0 Then
                        ' DEBTAB contains "TAB" at index 3, so only field names that start with
                        ' TAB close the row here. Section handling resumes, and a new section
                        ' paragraph receives the text that follows.
                        mode = 0
                        BloquePartie = 0

                        oPar = New Paragraphe
                        AffectPartieRadia2009(NumPartie, myTexte, oPar, iPar)

                        oPar.niveau = par
                        oPar.page = iPar
                        oPar.Text = ""

                        ' Kept so that the next DEBTAB can tell whether it continues this table
                        ' and how many columns to span.
                        NbColTab = NbCol

                        ' A LAST row ends the table, clears the font and size, and lets the next
                        ' DEBTAB start a new table.
                        If NomChamp.IndexOf("LAST") >= 0 Then
                            fdefaut = ""
                            NumDer = -1
                            nParTab = 1
                            NbColTab = 0
                        End If
                    End If

            End Select

            'contrôle de saut de ligne ?
            If BlocRtf(Pos1 + 2) = "E" Then
                ' Outside tables a line break becomes a paragraph holding only a br item, followed
                ' by an empty paragraph that takes the next text. Inside tables it adds nothing.
                If BloquePartie = 0 Then
                    oPar = New Paragraphe()
                    ReDim oPar.Items(0)
                    oPar.Items(0) = New br()
                    AffectPartieRadia2009(NumPartie, myTexte, oPar, iPar)
                    If iPar = 0 Then iPar = 1
                    oPar.niveau = par
                    oPar.page = iPar
                    oPar.Text = ""

                    oPar = New Paragraphe
                    AffectPartieRadia2009(NumPartie, myTexte, oPar, iPar)
                    oPar.niveau = par
                    oPar.page = iPar
                    oPar.Text = ""
                End If
            End If

            ' Style code = G + 2L + 4C + 16F: with "B", "U" and "C", that is 1 + 2 + 4 = 7. A zero
            ' code is named "corps".
            par = CStr(G + L * 2 + C * 4 + F * 16)

            If par = "0" Then par = "corps"

            ' Style, paragraph count and section are joined into one key; a change in any of them
            ' calls for a paragraph change.
            MyPar = par & CStr(iPar) & CStr(NumPartie)

            If MyPar <> OldPar Then
                ' In table mode the cell paragraph is relabelled rather than replaced, so the cell
                ' keeps a single paragraph.
                If mode = 1 Then
                    oPar.niveau = par
                    oPar.page = iPar

                    OldPar = par & CStr(iPar) & CStr(NumPartie)
                Else
                    If BlocTexte <> "" Then

                        If iPar = 0 Then iPar = 1

                        'ICI controle de paragraphes multiples------------------------------
                        If oPar.Text = "" Then
                            oPar.niveau = par
                            oPar.page = iPar
                        Else

                            oPar = New Paragraphe
                            oPar.niveau = par
                            oPar.page = iPar
                            oPar.Text = ""
                            AffectPartieRadia2009(NumPartie, myTexte, oPar, iPar)
                        End If
                        OldPar = par & CStr(iPar) & CStr(NumPartie)
                    End If
                End If
            End If

            MyText = BlocTexte

            If MyText <> "" Then

                ' Font and size are applied to the paragraph that receives the text, so they take
                ' effect only on paragraphs that get text.
                If fdefaut <> "" Then oPar.police = fdefaut

                If NumDer <> -1 Then oPar.taille = CStr(NumDer)

                If oPar.Text = "" Then
                    oPar.Text = MyText
                Else
                    oPar.Text = oPar.Text & MyText
                End If

            End If

            ' Moves to the next marker. If another "<$" comes before this marker's "$>", that
            ' later "<$" is taken as the marker start instead.
            Pos1 = Pos0

            If Pos0 >= 0 Then
                Pos2 = BlocRtf.IndexOf("$>", Pos1)
                Pos0 = BlocRtf.IndexOf("<$", Pos1 + 1)
                If Pos0 > 0 Then
                    If Pos2 > Pos0 Then
                        Pos1 = Pos0
                        Pos2 = BlocRtf.IndexOf("$>", Pos1)
                        Pos0 = BlocRtf.IndexOf("<$", Pos1 + 1)
                    End If
                End If
            End If

        End While
        '_________________
        'Controle des valeurs attendues 
        Dim sestrompe As String = ""

        'les deux valeurs de la nouvelle partie normalisée dateredacteur et indications préalable et comparant
        If myTexte.partienormalisee.dateredacteur Is Nothing Then
            ' Each missing section adds one line. All lines are shown together in one message, and
            ' the text is still returned.
            sestrompe &= """Date rédacteur"" non trouvée." & vbCrLf
        End If
        If myTexte.partienormalisee.comparantchainepouvoirs Is Nothing Then
            sestrompe &= """Comparant-chaine-pouvoirs"" non trouvée." & vbCrLf
        End If

        If myTexte.partienormalisee.indicationsprealablesmainlevee Is Nothing Then
            sestrompe &= """Indications-préalables-mainlevée"" non trouvée." & vbCrLf
        End If

        If sestrompe <> "" Then
            ModTrace.MsgBoxTrace(sestrompe)
        End If


        '_________________
        If myTexte.partienormalisee.mainlevee Is Nothing Then
            ' The release section is grown by one so that the certification paragraph always comes
            ' last, even when no paragraph was filed there.
            ReDim myTexte.partienormalisee.mainlevee(0)
        Else
            ReDim Preserve myTexte.partienormalisee.mainlevee(myTexte.partienormalisee.mainlevee.Length)
        End If
        myTexte.partienormalisee.mainlevee(myTexte.partienormalisee.mainlevee.Length - 1) = New Paragraphe
        myTexte.partienormalisee.mainlevee(myTexte.partienormalisee.mainlevee.Length - 1).page = iPar
        ' This paragraph is stored directly rather than through AffectPartieRadia2009, so its
        ' normalise flag is not set. Its page is the final paragraph count.
        myTexte.partienormalisee.mainlevee(myTexte.partienormalisee.mainlevee.Length - 1).Text = "Le notaire soussigné certifie conforme à la minute  la présente copie, transmise au service de la publicité foncière sur support électronique  (article 37 du décret de 1971 modifié) et destinée à recevoir la mention de radiation. " &
"Il garantit aussi que les données structurées qui sont extraites de la copie sur support électronique sont conformes aux informations figurant dans la minute."

        '________________


        Return myTexte

    End Function

#End Region

    ''' <summary>
    ''' Puts the paragraph in the radiation's section of that number: 1 date and drafter, 2 parties
    ''' and powers, 3 preliminary indications, 4 release.
    ''' </summary>
    Sub AffectPartieRadia2009(ByVal pSection As Integer, ByRef pTexte As TexteRadiation2009, ByRef pPar As Paragraphe, ByVal pPage As Integer)
        ' Every paragraph passed in is flagged as belonging to the standardised part, whatever the
        ' section number.
        pPar.normalise = bool.oui
        If pTexte.partienormalisee Is Nothing Then pTexte.partienormalisee = New PartieNormaliseeRadiation2009
        With pTexte.partienormalisee
            ' A section number outside 1 to 4 leaves the paragraph flagged but not filed in any
            ' section.
            Select Case pSection
                Case 1
                    AffectSection(.dateredacteur, pPar)
                Case 2
                    AffectSection(.comparantchainepouvoirs, pPar)
                Case 3
                    AffectSection(.indicationsprealablesmainlevee, pPar)
                Case 4
                    AffectSection(.mainlevee, pPar)
            End Select
        End With
    End Sub
End Module
