' Turns a text that carries "<$X...$>" markers into the structure of an ACTR regularisation deed,
' and places paragraphs of a 2008 deed by section number. GetProdTexteRegularisationACTR2009 walks
' the markers once, keeping the current page, level, font, size, table and section as local state.
' It uses the clause file ParaRegularisationACTR.xml to decide which section each piece of text or
' variable belongs to. Every paragraph it opens outside a table goes through
' AffectPartieRegularisationACTR2009, which creates missing containers and hands the paragraph to
' AffectSection. AffectPartie2008 does the same routing for TexteActe2008, driven by the globals
' gPart2 and gSousPart2.
Option Strict Off
Imports Authentic.Data
Imports Authentic.Data.Rao
Imports Authentic.Notariat
Imports Authentic.Outils
Imports Authentic.Utile
Imports System.Collections.Generic
Imports System.Reflection
Imports Authentic.Data.Rao.Parametrage
Imports Newtonsoft.Json
Imports Formalite
Imports Authentic.Data.Rao.RaoReecriture

Partial Module ModXml

    ''' <summary>
    ''' Builds the result in one pass over the markers. Text between one marker's "$&gt;" and the
    ''' next "&lt;$" is appended to the current paragraph. A change of section, font, size, level or
    ''' page, a line end, or a table boundary opens a new paragraph first. It then shows a trace
    ''' message for any of three sections still missing. DocName is not read here. The margin
    ''' strings are read but not written back.
    ''' </summary>
    Public Function GetProdTexteRegularisationACTR2009(ByVal BlocRtf As String, ByVal DocName As String, ByRef Margl As String, ByRef Margr As String, ByRef Margt As String, ByRef Margb As String) As Texte_Regularisation_ACTR_Type

        Dim Texte_Regularisation_ACTRTypeP As Texte_Regularisation_ACTR_Type = New Texte_Regularisation_ACTR_Type
        Dim i As Integer

        Dim CurNiveau As String
        Dim CurNiveauStd As String
        Dim BlocElem As String
        Dim posi As Integer
        Dim Posif As Integer, Posifi As Integer, IdxP As Integer
        Dim Idx As Integer
        Dim Idx1 As Integer

        Dim Nbpages As Integer
        Dim NoPar As Integer
        Dim NoVar As Integer, NoVi As Integer, PosVi As Integer, NoVarCall As Integer

        Texte_Regularisation_ACTRTypeP.Presentation = New Presentation
        Texte_Regularisation_ACTRTypeP.Presentation.Marge = New TAMargeType
        ' Margins arrive as numeric strings and are divided by 70 with CInt rounding, e.g. "1400"
        ' gives 20 and "1435" (20.5) rounds to even, giving 20.
        Texte_Regularisation_ACTRTypeP.Presentation.Marge.Gauche = CInt(CInt(Margl) / 70)
        Texte_Regularisation_ACTRTypeP.Presentation.Marge.Haut = CInt(CInt(Margt) / 70)
        Texte_Regularisation_ACTRTypeP.Presentation.Marge.Droite = CInt(CInt(Margr) / 70)
        Texte_Regularisation_ACTRTypeP.Presentation.Marge.Bas = CInt(CInt(Margb) / 70)

        Texte_Regularisation_ACTRTypeP.Presentation.Style = GetTabStyle()
        gRaoTermo.ProgressBar1.Increment(10)

        ' Pour la prod on n'a pas de bloc, on balaye la totalité du RTF

        Dim infosAnoDocXml As Authentic.Utile.IO.AutoRefreshFileInfo = Nothing
        ' Each ClauseSection read from this file pairs a text fragment (Value) and a
        ' ClauseRebalisage.NomQualifie with the section number NumSectionTeleActe used by
        ' AffectPartieRegularisationACTR2009.
        infosAnoDocXml = gRaoFileProvider.EtudeProvider.GetParadi("ParaRegularisationACTR.xml", True)
        Dim ClausesPartie As Authentic.Data.Rao.Parametrage.ClausesPartie = DeserializeObject(infosAnoDocXml.FullName, GetType(Authentic.Data.Rao.Parametrage.ClausesPartie))

        Dim Paragraphe As Paragraphe
        Dim Table As Table
        Dim NoPartieNormaliseeFin As Integer = 0
        Dim NbMaxCol As Integer = 0
        Dim Ligne As Integer = -1
        Dim NumTable As Integer = -1
        Dim Colonne As Integer = 0
        Dim InLigneBlanche As Integer = 0
        Dim InTable As Integer = 0
        Dim InLigneBlanche2 As Integer = 1
        Dim SectionCourante As Integer

        Texte_Regularisation_ACTRTypeP.texteacteregularisation = New Texte_Regularisation_ACTR_TypeTexteacteregularisation

        ' Text before any recognised section marker belongs to section 1, so the opening paragraph
        ' is placed straight into acterectificatif as a one-element array rather than through
        ' AffectPartieRegularisationACTR2009.
        SectionCourante = 1  'pour mode prod (acte entier avec des champs). Pour mod condition on a le TAddSection
        Paragraphe = New Paragraphe
        Paragraphe.niveau = "corps"
        Paragraphe.page = "1"
        Paragraphe.Text = ""

        ReDim Texte_Regularisation_ACTRTypeP.texteacteregularisation.acterectificatif(0)
        Texte_Regularisation_ACTRTypeP.texteacteregularisation.acterectificatif(0) = Paragraphe

        Dim CurTaille As Integer, CurTaillep As Integer
        Dim CurPolice As String, CurPolicep As String

        ' VarList collects every "ZZZ:" variable present in the text. At "D" markers, a clause
        ' whose qualified name is already among them is not used to move to its section by its
        ' "{name}" fragment.
        Dim VarList As New List(Of String)
        Dim vart As String
        Dim ix As Integer
        Dim jx As Integer
        PosVi = 0
        While PosVi >= 0
            ' The search starts at index 0. Each name is stored upper-cased and starts after "<$D",
            ' so it keeps the "ZZZ:" part.
            PosVi = BlocRtf.IndexOf("<$DZZZ:", PosVi)
            If PosVi >= 0 Then
                ' Each "<$DZZZ:" must be closed by a later "$>". Otherwise jx is -1, the length
                ' given to Substring is negative, and it throws.
                jx = BlocRtf.IndexOf("$>", PosVi)
                vart = BlocRtf.Substring(PosVi + 3, jx - PosVi - 3)
                VarList.Add(vart.ToUpper)
                ' Moving one character past the match makes the next IndexOf find the following
                ' occurrence, not the same one again.
                PosVi = PosVi + 1
            End If
        End While

        IdxP = 1
        Nbpages = 0
        NoPar = 0
        NoVar = 0
        NoVi = 0
        NoVarCall = 0
        CurNiveauStd = ""
        Idx = 0

        CurTaille = -1
        CurPolice = ""

        ' Form feeds are dropped and both CRLF and bare LF become the marker "<$E$>", so line ends
        ' are handled by the "E" branch of the main loop like any other marker.
        BlocRtf = BlocRtf.Replace(vbFormFeed, "")
        BlocRtf = BlocRtf.Replace(vbCrLf, vbLf)
        BlocRtf = BlocRtf.Replace(vbLf, "<$E$>")

        ' The text must hold at least one "<$". If posi is -1, IndexOf with a negative start index
        ' throws.
        posi = BlocRtf.IndexOf("<$")
        Posif = BlocRtf.IndexOf("$>", posi)
        Posifi = BlocRtf.IndexOf("<$", posi + 1)

        Dim SectionTrouvee As Integer
        Dim SectionVariable As Integer
        Dim NbMaxColLigne As Integer

        ' At the top of each pass, posi is the start of the current "<$", Posif its "$>", and
        ' Posifi the next "<$" or -1. BlocElem is the plain text between the marker and the next
        ' one, or up to the end of the text.
        While posi >= 0
            If Posifi >= 0 Then
                BlocElem = BlocRtf.Substring(Posif + 2, Posifi - Posif - 2)
            Else
                BlocElem = BlocRtf.Substring(Posif + 2)
            End If

            ' Remembers the page count reached when the text mentions the end of the normalised
            ' part, matched as three words anywhere in the text, in any case.
            If BlocElem.ToUpper.IndexOf("FIN") >= 0 And BlocElem.ToUpper.IndexOf("PARTIE") >= 0 And BlocElem.ToUpper.IndexOf("NORMALISEE") >= 0 Then
                NoPartieNormaliseeFin = Nbpages
            End If

            If BlocElem <> "" Then
                SectionTrouvee = SectionCourante
                For i = 0 To ClausesPartie.ClauseSection.Count - 1
                    If ClausesPartie.ClauseSection(i).Value IsNot Nothing Then
                        ' The text is upper-cased but Value is not, so only upper-case fragments
                        ' can match. The first matching clause wins, and unlike the "D" branch
                        ' this may move to a lower section number.
                        If BlocElem.ToUpper.IndexOf(ClausesPartie.ClauseSection(i).Value) >= 0 Then
                            SectionTrouvee = ClausesPartie.ClauseSection(i).NumSectionTeleActe
                            Exit For
                        End If
                    End If
                Next

                If SectionTrouvee <> SectionCourante Then
                    SectionCourante = SectionTrouvee
                    Paragraphe = New Paragraphe
                    AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                    ' On the very first marker CurNiveau has not yet been computed, so the new
                    ' paragraph's level is Nothing until the level update further down sets it.
                    Paragraphe.niveau = CurNiveau
                    Paragraphe.page = Nbpages
                    Paragraphe.Text = ""
                End If
            End If

            ' The letter right after "<$" selects the action. P counts pages; the other single
            ' letters below set the parts that make up CurNiveau.
            If BlocRtf(posi + 2) = "P" Then
                Nbpages = Nbpages + 1
            End If
            ' L, R, C and J set NoPar to 0, 2, 1 and 3. T/U set NoVar, A/B set NoVi and H/I set
            ' NoVarCall, each to 0/1.
            If BlocRtf(posi + 2) = "L" Then
                NoPar = 0
            End If
            If BlocRtf(posi + 2) = "R" Then
                NoPar = 2
            End If
            If BlocRtf(posi + 2) = "C" Then
                NoPar = 1
            End If
            If BlocRtf(posi + 2) = "J" Then
                NoPar = 3
            End If
            If BlocRtf(posi + 2) = "T" Then
                NoVar = 0
            End If
            If BlocRtf(posi + 2) = "U" Then
                NoVar = 1
            End If
            If BlocRtf(posi + 2) = "A" Then
                NoVi = 0
            End If
            If BlocRtf(posi + 2) = "B" Then
                NoVi = 1
            End If
            If BlocRtf(posi + 2) = "H" Then
                NoVarCall = 0
            End If
            If BlocRtf(posi + 2) = "I" Then
                NoVarCall = 1
            End If
            ' "<$S24$>" sets the size to 24. Outside a table a different size starts a new
            ' paragraph, so each paragraph carries a single size.
            If BlocRtf(posi + 2) = "S" Then
                CurTaillep = CurTaille
                CurTaille = CInt(BlocRtf.Substring(posi + 3, Posif - posi - 3))
                If InTable = 0 And CurTaillep <> CurTaille Then
                    Paragraphe = New Paragraphe
                    AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                    Paragraphe.niveau = CurNiveau
                    Paragraphe.page = Nbpages
                    Paragraphe.Text = ""
                End If
            End If
            ' W clears the size back to -1, which means no taille is written. It also splits the
            ' paragraph if a size was set.
            If BlocRtf(posi + 2) = "W" Then
                CurTaillep = CurTaille
                CurTaille = -1
                If InTable = 0 And CurTaillep <> CurTaille Then
                    Paragraphe = New Paragraphe
                    AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                    Paragraphe.niveau = CurNiveau
                    Paragraphe.page = Nbpages
                    Paragraphe.Text = ""
                End If
            End If
            ' K sets the font name taken from the marker text, splitting the paragraph on change
            ' outside a table; G below clears it.
            If BlocRtf(posi + 2) = "K" Then
                CurPolicep = CurPolice
                CurPolice = BlocRtf.Substring(posi + 3, Posif - posi - 3)
                If InTable = 0 And CurPolicep <> CurPolice Then
                    Paragraphe = New Paragraphe
                    AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                    Paragraphe.niveau = CurNiveau
                    Paragraphe.page = Nbpages
                    Paragraphe.Text = ""
                End If
            End If
            If BlocRtf(posi + 2) = "G" Then
                CurPolicep = CurPolice
                CurPolice = ""
                If InTable = 0 And CurPolicep <> CurPolice Then
                    Paragraphe = New Paragraphe
                    AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                    Paragraphe.niveau = CurNiveau
                    Paragraphe.page = Nbpages
                    Paragraphe.Text = ""
                End If
            End If

            ' A "D" marker carries a variable name that may move the text to a later section.
            If BlocRtf(posi + 2) = "D" Then
                vart = BlocRtf.Substring(posi + 3, Posif - posi - 3)
                ' Only the first occurrence of a given variable marker in the text is considered;
                ' later repeats of the same name are ignored.
                If BlocRtf.IndexOf("<$D" & vart & "$>") = posi Then
                    Idx1 = vart.IndexOf("_")
                    ' A suffix from the first underscore is dropped, e.g. "NOM_2" becomes "NOM". A
                    ' leading underscore (index 0) is kept.
                    If Idx1 > 0 Then
                        vart = vart.Substring(0, Idx1)
                    End If
                    SectionVariable = SectionCourante
                    For ix = 0 To ClausesPartie.ClauseSection.Count - 1
                        If ClausesPartie.ClauseSection(ix).Value IsNot Nothing Then
                            ' The "{name}" search is case-sensitive, while the qualified-name
                            ' comparison below ignores case. That comparison also runs for clauses
                            ' whose Value is Nothing.
                            If ClausesPartie.ClauseSection(ix).Value.IndexOf("{" & vart & "}") >= 0 Then
                                If Not VarList.Contains(ClausesPartie.ClauseSection(ix).ClauseRebalisage.NomQualifie.ToUpper) Then
                                    SectionVariable = ClausesPartie.ClauseSection(ix).NumSectionTeleActe
                                    Exit For
                                End If
                            End If
                        End If
                        If vart.ToUpper = ClausesPartie.ClauseSection(ix).ClauseRebalisage.NomQualifie.ToUpper Then
                            SectionVariable = ClausesPartie.ClauseSection(ix).NumSectionTeleActe
                            Exit For
                        End If
                    Next

                    ' A variable can only move the text forward: a clause pointing to an earlier
                    ' or equal section leaves the current one in place.
                    If SectionVariable > SectionCourante Then
                        SectionCourante = SectionVariable
                        Paragraphe = New Paragraphe
                        AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                        Paragraphe.niveau = CurNiveau
                        Paragraphe.page = Nbpages
                        Paragraphe.Text = ""
                    End If
                End If
            End If

            ' F markers drive tables. "DEBTAB<n>;w1;...;wn" starts a row of n columns, "CELL"
            ' moves to the next cell, and a marker starting with "TAB" ends the row.
            If BlocRtf(posi + 2) = "F" Then
                BlocElem = BlocElem.Trim(vbTab)
                vart = BlocRtf.Substring(posi + 3, Posif - posi - 3)
                Dim PoliceTabp As Integer
                If vart.IndexOf("DEBTAB") >= 0 Then

                    InLigneBlanche = 1
                    InTable = 1
                    Dim NoTab As Integer = vart.IndexOf(";")
                    ' The column count is read from position 6 up to the first semicolon, so
                    ' "DEBTAB" must start the marker text, e.g. "DEBTAB3;1000;2500;5000" gives 3.
                    NbMaxColLigne = CInt(vart.Substring(6, NoTab - 6))

                    Dim TabTaille() As String = StringEx.Split(vart.Substring(NoTab + 1), ";", StringSplitOptions.None)

                    ' A new table starts only when the column count differs from the previous
                    ' row's and no table is open. InLigneBlanche2 is cleared here and set again
                    ' only by a "TABLAST" marker, so rows in between are appended to the same
                    ' table.
                    If NbMaxColLigne <> NbMaxCol And InLigneBlanche2 = 1 Then
                        'Ligne bidon à ne pas supprimer pour word
                        If InLigneBlanche2 = 1 Then
                            InLigneBlanche2 = 0
                        End If
                        Table = New Table
                        NumTable = NumTable + 1
                        Dim ParaNoCol As New Paragraphe
                        ParaNoCol.niveau = CurNiveau
                        ParaNoCol.page = Nbpages
                        AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, ParaNoCol)
                        ' The table sits inside a wrapper paragraph that is placed in the current
                        ' section. The cell paragraphs themselves are not passed to
                        ' AffectPartieRegularisationACTR2009.
                        ParaNoCol.Items = New Object() {Table}

                        ReDim Table.tablecolumn(NbMaxColLigne - 1)

                        ' The widths arrive as cumulative right edges. Going downward turns them
                        ' into single widths while each left neighbour is still cumulative, e.g.
                        ' 1000, 2500, 5000 becomes 1000, 1500, 2500.
                        For i = NbMaxColLigne - 1 To 1 Step -1
                            TabTaille(i) = CInt(TabTaille(i)) - CInt(TabTaille(i - 1))
                        Next
                        For i = 0 To NbMaxColLigne - 1
                            Table.tablecolumn(i) = New TableColumn
                            ' Each width is divided by 25 and rounded (1500 gives 60). It is
                            ' passed to ColumnMiniWidth together with 750 integer-divided by the
                            ' column count (250 for 3 columns).
                            Table.tablecolumn(i).columnwidth = ColumnMiniWidth(CStr(CInt(CInt(TabTaille(i)) / 25)), CStr(750 \ NbMaxColLigne))
                        Next

                        Ligne = 0
                        ReDim Preserve Table.tablebody(Ligne)
                        Table.tablebody(Ligne) = New TableRow
                        ReDim Table.tablebody(Ligne).tablecell(NbMaxColLigne - 1)
                        Colonne = 1
                        Table.tablebody(Ligne).tablecell(Colonne - 1) = New TableCell
                        Paragraphe = New Paragraphe
                        ReDim Table.tablebody(Ligne).tablecell(Colonne - 1).par(0)
                        Table.tablebody(Ligne).tablecell(Colonne - 1).par(0) = Paragraphe
                        Paragraphe.niveau = CurNiveau
                        Paragraphe.page = Nbpages
                        Paragraphe.normalise = ParaNoCol.normalise

                    Else
                        ' A row of an open table is appended. PoliceTabp carries the previous
                        ' paragraph's normalise flag over to the new cell paragraph.
                        PoliceTabp = Paragraphe.normalise
                        Ligne = Ligne + 1
                        ReDim Preserve Table.tablebody(Ligne)
                        Table.tablebody(Ligne) = New TableRow
                        ReDim Table.tablebody(Ligne).tablecell(NbMaxColLigne - 1)
                        Colonne = 1
                        Table.tablebody(Ligne).tablecell(Colonne - 1) = New TableCell
                        ' A row with fewer columns than the previous row makes its first cell span
                        ' the difference plus one, e.g. 2 columns after 4 gives a span of 3.
                        If NbMaxColLigne < NbMaxCol Then
                            Table.tablebody(Ligne).tablecell(Colonne - 1).numbercolumnsspanned = CStr(NbMaxCol - NbMaxColLigne + 1)
                        End If

                        Paragraphe = New Paragraphe
                        ReDim Table.tablebody(Ligne).tablecell(Colonne - 1).par(0)
                        Table.tablebody(Ligne).tablecell(Colonne - 1).par(0) = Paragraphe
                        Paragraphe.niveau = CurNiveau
                        Paragraphe.page = Nbpages
                        Paragraphe.normalise = CType(PoliceTabp, bool)

                    End If

                End If

                ' Each CELL opens the next cell of the row with its own paragraph. A CELL beyond
                ' the row's column count only leaves the InLigneBlanche state.
                If vart.IndexOf("CELL") >= 0 Then

                    Colonne = Colonne + 1
                    If Colonne <= NbMaxColLigne Then
                        PoliceTabp = Paragraphe.normalise
                        Table.tablebody(Ligne).tablecell(Colonne - 1) = New TableCell
                        Paragraphe = New Paragraphe
                        ReDim Table.tablebody(Ligne).tablecell(Colonne - 1).par(0)
                        Table.tablebody(Ligne).tablecell(Colonne - 1).par(0) = Paragraphe
                        Paragraphe.niveau = CurNiveau
                        Paragraphe.page = Nbpages
                        Paragraphe.normalise = CType(PoliceTabp, bool)
                    Else
                        InLigneBlanche = 0
                    End If
                End If

                ' Only a marker starting with "TAB" ends the row; "DEBTAB" contains "TAB" at
                ' position 3 and does not match. Text after the row goes to a fresh paragraph in
                ' the current section.
                If vart.IndexOf("TAB") = 0 Then
                    InLigneBlanche = 0
                    InTable = 0
                    Paragraphe = New Paragraphe
                    AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                    Paragraphe.niveau = CurNiveau
                    Paragraphe.page = Nbpages
                    Paragraphe.Text = ""
                    NbMaxCol = NbMaxColLigne
                    ' "LAST" closes the whole table: font and size reset, and NbMaxCol goes back
                    ' to 0 so the next DEBTAB always starts a new table.
                    If vart.IndexOf("LAST") >= 0 Then
                        CurPolice = ""
                        CurTaille = -1
                        InLigneBlanche2 = 1
                        NbMaxCol = 0
                    End If
                End If
            End If

            ' Outside a table a line end adds a paragraph holding only a br item, then opens an
            ' empty paragraph for the following text. Inside a table line ends add nothing.
            If BlocRtf(posi + 2) = "E" Then
                If InTable = 0 Then
                    Paragraphe = New Paragraphe
                    Paragraphe.Items = New Object() {New br}
                    AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                    If Nbpages = 0 Then
                        Nbpages = 1
                    End If
                    Paragraphe.niveau = CurNiveau
                    Paragraphe.page = Nbpages
                    Paragraphe.Text = ""
                    Paragraphe = New Paragraphe
                    AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                    Paragraphe.niveau = CurNiveau
                    Paragraphe.page = Nbpages
                    Paragraphe.Text = ""
                End If
            End If

            'Fin affect

            CurNiveau = CStr(NoVi + NoVar * 2 + NoPar * 4 + NoVarCall * 16)
            If CurNiveau = "0" Then
                CurNiveau = "corps"
            End If
            ' The key joins level, page and section, e.g. "12" on page 3 of section 1 gives
            ' "1231". Outside a table it is updated only when text follows, so a change with no
            ' text is carried forward to the next text.
            If CurNiveau + Nbpages.ToString + SectionCourante.ToString <> CurNiveauStd Then  ' Cas particulier : dans une même cellule d'un tableau même niv
                ' Inside a table the cell paragraph is only relabelled, so one cell keeps a single
                ' paragraph even when the level changes.
                If InLigneBlanche = 1 Then
                    Paragraphe.niveau = CurNiveau
                    Paragraphe.page = Nbpages
                    CurNiveauStd = CurNiveau + Nbpages.ToString + SectionCourante.ToString
                Else
                    If BlocElem <> "" Then
                        If Nbpages = 0 Then
                            Nbpages = 1
                        End If
                        ' An empty paragraph is reused for the new level instead of leaving an
                        ' empty one behind; otherwise a new paragraph is opened in the current
                        ' section.
                        If Paragraphe.Text = "" Then
                            Paragraphe.niveau = CurNiveau
                            Paragraphe.page = Nbpages
                        Else
                            Paragraphe = New Paragraphe
                            Paragraphe.niveau = CurNiveau
                            Paragraphe.page = Nbpages
                            Paragraphe.Text = ""
                            AffectPartieRegularisationACTR2009(SectionCourante, Texte_Regularisation_ACTRTypeP, Paragraphe)
                        End If
                        CurNiveauStd = CurNiveau + Nbpages.ToString + SectionCourante.ToString
                    End If
                End If
            End If

            ' Font and size are written only when set, so a paragraph opened after G or W keeps
            ' whatever AffectSection and the constructor leave.
            If BlocElem <> "" Then
                If CurPolice <> "" Then
                    Paragraphe.police = CurPolice
                End If
                If CurTaille <> -1 Then
                    Paragraphe.taille = CurTaille
                End If

                If Paragraphe.Text = "" Then
                    Paragraphe.Text = BlocElem
                Else
                    Paragraphe.Text = Paragraphe.Text & BlocElem
                End If
            End If

            ' Moves to the next marker and recomputes its "$>" and the following "<$"; the loop
            ' ends when no further "<$" exists.
            posi = Posifi
            If posi >= 0 Then
                Posif = BlocRtf.IndexOf("$>", posi)
                Posifi = BlocRtf.IndexOf("<$", posi + 1)
                If Posifi > 0 Then
                    ' When the next "<$" comes before this marker's "$>", the marker has no
                    ' closing of its own and is skipped by jumping one marker ahead.
                    If Posif > Posifi Then
                        'Bloc sans $>
                        posi = Posifi
                        Posif = BlocRtf.IndexOf("$>", posi)
                        Posifi = BlocRtf.IndexOf("<$", posi + 1)
                    End If
                End If
            End If
        End While

        Dim TraceMsg As String

        TraceMsg = ""

        ' Lists, in French, each of the three regularising-deed sections still Nothing after the
        ' pass, and shows them together in one trace message.
        If Texte_Regularisation_ACTRTypeP.texteacteregularisation.dateredacteur Is Nothing Then
            TraceMsg = TraceMsg & """Date et lieu"" non trouvée." & vbCrLf
        End If
        If Texte_Regularisation_ACTRTypeP.texteacteregularisation.acterectificatif Is Nothing Then
            TraceMsg = TraceMsg & """Qualification"" non trouvée." & vbCrLf
        End If
        If Texte_Regularisation_ACTRTypeP.texteacteregularisation.rejetformalite Is Nothing Then
            TraceMsg = TraceMsg & """Rejet"" non trouvée." & vbCrLf
        End If

        If TraceMsg <> "" Then
            MsgBoxTrace(TraceMsg)
        End If

        Return Texte_Regularisation_ACTRTypeP

    End Function
    ''' <summary>
    ''' Places a paragraph in a 2008 deed. When the global gPart2 is 1, or the section is -1, the
    ''' paragraph is marked non-normalised and goes to the second part, chosen by gSousPart2 (0, 1
    ''' or 2). Otherwise it is marked normalised and goes to the normalised-part field for sections
    ''' 1 to 12. Any other section or gSousPart2 value leaves it marked but handed to no section.
    ''' </summary>
    Sub AffectPartie2008(ByRef NumSectionTeleActe As Integer, ByRef TAActe As TexteActe2008, ByRef CurPara As Paragraphe)

        If gPart2 = 1 Then
            CurPara.normalise = bool.non

            If TAActe.deuxiemepartie Is Nothing Then
                TAActe.deuxiemepartie = New TexteActeDeuxiemepartie
            End If

            Select Case gSousPart2

                Case 0

                    AffectSection(TAActe.deuxiemepartie.par, CurPara)

                Case 1

                    AffectSection(TAActe.deuxiemepartie.certificatidentiteparties, CurPara)

                Case 2

                    AffectSection(TAActe.deuxiemepartie.par1, CurPara)

            End Select

        Else
            CurPara.normalise = bool.oui
            ' The second part is created on demand, but partienormalisee is not. It must already
            ' exist before sections 1 to 12 are placed.
            With TAActe.partienormalisee
                Select Case NumSectionTeleActe


                    Case -1

                        CurPara.normalise = bool.non

                        If TAActe.deuxiemepartie Is Nothing Then
                            TAActe.deuxiemepartie = New TexteActeDeuxiemepartie
                        End If

                        Select Case gSousPart2

                            Case 0

                                AffectSection(TAActe.deuxiemepartie.par, CurPara)

                            Case 1

                                AffectSection(TAActe.deuxiemepartie.certificatidentiteparties, CurPara)

                            Case 2

                                AffectSection(TAActe.deuxiemepartie.par1, CurPara)

                        End Select

                    Case 1
                        AffectSection(.dateredacteur, CurPara)
                    Case 2
                        AffectSection(.qualificationjuridique, CurPara)
                    Case 3
                        AffectSection(.etatcivilparties, CurPara)
                    Case 4
                        AffectSection(.designationimmeuble, CurPara)
                    Case 5
                        AffectSection(.effetrelatif, CurPara)
                    Case 6
                        AffectSection(.autresoperationsapublier, CurPara)
                    Case 7
                        AffectSection(.chargesconditions, CurPara)
                    Case 8
                        AffectSection(.proprieteentreejouissance, CurPara)
                    Case 9
                        AffectSection(.prixmodalitespaiement, CurPara)
                    Case 10
                        AffectSection(.declfiscale, CurPara)
                    Case 11
                        AffectSection(.projetliqdroits, CurPara)
                    Case 12
                        AffectSection(.mentioncloture, CurPara)
                End Select
            End With

        End If

    End Sub

    ''' <summary>
    ''' Puts the paragraph in the ACTR regularisation's section of that number. 1 to 3 are the
    ''' regularising deed (1 the rectifying deed, where the text starts, 2 date and drafter,
    ''' 3 rejected formality); 4 to 14 the normalised part of the deed regularised, in its order
    ''' (date and drafter to closing mention); 15 its identity certificate, 16 its references at the
    ''' end, 17 its certificate of conformity.
    ''' </summary>
    Sub AffectPartieRegularisationACTR2009(ByVal pSection As Integer, ByRef pTexte As Texte_Regularisation_ACTR_Type, ByRef pPar As Paragraphe)
        ' Every paragraph placed here is marked normalised, whatever its section.
        pPar.normalise = bool.oui
        ' Missing containers are created on each call, so callers can pass a result whose parts
        ' are still Nothing. They are created even when pSection matches no case.
        If pTexte.texteacteregularisation Is Nothing Then pTexte.texteacteregularisation = New Texte_Regularisation_ACTR_TypeTexteacteregularisation
        If pTexte.texteactearegulariser Is Nothing Then pTexte.texteactearegulariser = New Partie_Normalisee_Regularisation_ACTR_Type
        With pTexte.texteactearegulariser
            If .partienormalisee Is Nothing Then .partienormalisee = New Partie_Normalisee_Regularisation_ACTR_TypePartienormalisee
            If .deuxiemepartie Is Nothing Then .deuxiemepartie = New Partie_Normalisee_Regularisation_ACTR_TypeDeuxiemepartie
            ' Numbers outside 1 to 17 match no case, and the paragraph is handed to no section.
            Select Case pSection
                Case 1
                    AffectSection(pTexte.texteacteregularisation.acterectificatif, pPar)
                Case 2
                    AffectSection(pTexte.texteacteregularisation.dateredacteur, pPar)
                Case 3
                    AffectSection(pTexte.texteacteregularisation.rejetformalite, pPar)
                Case 4
                    AffectSection(.partienormalisee.dateredacteur, pPar)
                Case 5
                    AffectSection(.partienormalisee.etatcivilparties, pPar)
                Case 6
                    AffectSection(.partienormalisee.designationimmeuble, pPar)
                Case 7
                    AffectSection(.partienormalisee.effetrelatif, pPar)
                Case 8
                    AffectSection(.partienormalisee.autresoperationsapublier, pPar)
                Case 9
                    AffectSection(.partienormalisee.chargesconditions, pPar)
                Case 10
                    AffectSection(.partienormalisee.proprieteentreejouissance, pPar)
                Case 11
                    AffectSection(.partienormalisee.prixmodalitespaiement, pPar)
                Case 12
                    AffectSection(.partienormalisee.declfiscale, pPar)
                Case 13
                    AffectSection(.partienormalisee.projetliqdroits, pPar)
                Case 14
                    AffectSection(.partienormalisee.mentioncloture, pPar)
                Case 15
                    AffectSection(.deuxiemepartie.certificatidentiteparties, pPar)
                Case 16
                    AffectSection(.renvoisinfine, pPar)
                Case 17
                    AffectSection(.certificatconformite, pPar)
            End Select
        End With
    End Sub
End Module
