' Converts a text marked with "<$X...$>" tags into the structured simplified radiation document.
' GetProdTexteRadiationSimple2009 walks the tags in order and keeps running formatting state:
' page, alignment, underline, bold, italic, font name and size. It turns the text between tags
' into Paragraphe objects or table cells. Each new paragraph is filed through
' AffectPartieRadiaSimple2009 into the current section, and clause keywords matched against the
' ClausesPartie settings move that section forward. After the scan, missing mandatory sections are
' reported and a fixed certification paragraph is appended to the publication section.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Server
Imports System.Data.SqlTypes
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports System.Reflection
Imports CleanRTF

Imports System.IO.File
Imports Scripting
Imports Outils = Authentic.Outils
Imports Authentic.Notariat.Fichier
Imports Authentic.Notariat
Imports Authentic.IO.FtpRedact
Imports Authentic.Outils.Base64
Imports Authentic.Outils.Cryptographie
Imports Authentic.Outils.Constantes
Imports Authentic.Portail
Imports Authentic.Portail.Fichier
Imports Authentic.Portail.Facturation
Imports Authentic.EnvoiMail.Smtp
Imports Authentic.Xml.Applatir
Imports Authentic.Xml.Conversion
Imports Authentic.Xml.XPath

Imports Authentic.Redaction
Imports Authentic.Redaction.PurgeRtf
Imports Authentic.Redaction.Modele
Imports Authentic.Rao
Imports IOFileInfo = Authentic.Rao.IO.FileInfo
Imports Authentic.Rao.IO
Imports Authentic.Data.Rao
Imports Authentic.Data.Rao.Xml

Partial Module ModXml

#Region "Fusion Texte de l'acte"

    Public Function GetProdTexteRadiationSimple2009(ByVal BlocRtf As String, ByVal DocName As String, ByRef Margl As String, ByRef Margr As String, ByRef Margt As String, ByRef Margb As String) As TexteRadiationSimplifiee2009
        Dim retour As New TexteRadiationSimplifiee2009
        Dim StyleEnCours As String
        Dim StyleEnCours2 As String
        Dim i, j As Integer
        Dim style As String
        Dim strs As String
        Dim ps, pe, pf, PositionInitiale As Integer
        Dim pp, pe2 As Integer
        Dim t As Integer
        Dim PositionPage, PositionTiret, PositionDepuis As Integer
        Dim PositionRetrait, PositionFin As Integer
        Dim ListeSections As Integer
        Dim ClausesPartie As Authentic.Data.Rao.Parametrage.ClausesPartie
        Dim PositionEnCours As Integer
        Dim FichierInfo As Authentic.Utile.IO.AutoRefreshFileInfo = Nothing

        Dim FontSizeEnCours As Integer
        Dim FontSizeEnCoursINI As Integer
        Dim FamilleEnCours As String
        Dim FamilleEnCoursINI As String
        Dim FontSizeDernierCar As Integer
        Dim FamilleDernierCar As String
        Dim bidon As Integer = -1
        Dim curPar As Paragraphe
        Dim bidonchv As String
        Dim bidonchvPrec As String

        retour.presentation = New Presentation
        retour.presentation.marge = New TAmargeType
        ' Each incoming margin is divided by 70 and rounded by CInt, so "1417" becomes "20". A
        ' non-numeric margin string makes CInt throw.
        retour.presentation.marge.gauche = CType(CInt(CInt(Margl) / 70), String)
        retour.presentation.marge.haut = CType(CInt(CInt(Margt) / 70), String)
        retour.presentation.marge.droite = CType(CInt(CInt(Margr) / 70), String)
        retour.presentation.marge.bas = CType(CInt(CInt(Margb) / 70), String)

        retour.presentation.style = GetTabStyle()
        ' Advances the termination screen's progress bar by a fixed step before the settings file
        ' is read.
        gRaoTermo.ProgressBar1.Increment(10)
        ' Loads ParaRadSimple.xml and deserialises it into ClausesPartie, whose ClauseSection
        ' entries map clause keywords to section numbers for the D tags below.
        FichierInfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaRadSimple.xml", True)
        ClausesPartie = CType(DeSerializeObject(FichierInfo.FullName, GetType(Authentic.Data.Rao.Parametrage.ClausesPartie)), Authentic.Data.Rao.Parametrage.ClausesPartie)

        Dim PositionFinTxt As Integer = 0
        Dim NumColonneprec As Integer = 0
        Dim NumParagraphe As Paragraphe
        Dim tab As Table
        Dim colonneEnCours As Integer
        Dim NumTable As Integer = -1
        Dim NumTableprec As Integer = -1
        Dim NumColonne As Integer = 0
        Dim premiereFoisTab As Integer = 0
        Dim retoureffacetab As Integer = 0
        Dim premiereFoisTableau As Integer = 1
        retour.partienormalisee = New PartieNormaliseeRadiationSimplifiee2009

        ' Sections are numbered 1 to 4 as in AffectPartieRadiaSimple2009, and the scan starts in
        ' section 1.
        Dim PartieEnCours As Integer = 1
        NumParagraphe = New Paragraphe
        NumParagraphe.niveau = "corps"
        NumParagraphe.page = "1"
        NumParagraphe.Text = ""
        ' The first paragraph is placed straight into dateredacteur without going through
        ' AffectPartieRadiaSimple2009, and text met before any paragraph change is appended to it.
        retour.partienormalisee.dateredacteur = New Paragraphe() {NumParagraphe}
        Dim clausesespece As New List(Of String)
        Dim controleSectionTrouvee As Integer
        Dim numSectionTrouvee As Integer
        Dim PartiePrec As Integer
        Dim MotClause As String
        Dim ChaineClause As String
        'on crée un tableau des clauses d'espèces.
        PositionEnCours = 0
        ' Collects every "<$DZZZ:...$>" keyword in upper case, still carrying its "ZZZ:" prefix.
        ' The search starts at index 0. A tag without a closing "$>" makes Substring throw.
        While PositionEnCours >= 0
            PositionEnCours = BlocRtf.IndexOf("<$DZZZ:", PositionEnCours)
            If PositionEnCours >= 0 Then
                pf = BlocRtf.IndexOf("$>", PositionEnCours)
                MotClause = BlocRtf.Substring(PositionEnCours + 3, pf - PositionEnCours - 3)
                clausesespece.Add(MotClause.ToUpper)
                PositionEnCours = PositionEnCours + 1
            End If
        End While
        PartieEnCours = 1
        Dim NumParCommence As Integer
        PositionPage = 0
        PositionTiret = 0
        PositionRetrait = 0
        PositionDepuis = 0
        PositionFin = 0
        StyleEnCours = ""
        FontSizeEnCoursINI = 0
        ' -1 means no explicit font size and an empty bidonchv means no explicit font name; text
        ' is then written without taille or police.
        NumParCommence = -1
        bidonchv = ""

        ' on remplace les sauts de page 
        BlocRtf = BlocRtf.Replace(vbFormFeed, "")

        ' on homogeneise et on transforme la chaine de caractere
        BlocRtf = BlocRtf.Replace(vbCrLf, vbLf).Replace(vbLf, "<$E$>")

        ' on trouve le debut et la fin de la 1° balise (l'indexof comprend un caractère de base)
        ps = BlocRtf.IndexOf("<$")
        ' description : - 1° caractere de la balise, pf = caractère de fin de la balise "$>") 
        pf = BlocRtf.IndexOf("$>", ps)
        ' pp = position debut de la 2° balise
        pp = BlocRtf.IndexOf("<$", ps + 1)

        ' ce bloc analyse le bloc rtf depuis le début jusqu'a la fin, chaque passage dans la boucle 
        ' traite une balise.
        ' Si le bloc commence par autre chose qu'une balise on ne le traite pas

        While ps >= 0
            ' s : le texte entre deux balises (non traite)
            If pp >= 0 Then
                ' strs is the text run after the current tag, up to the next "<$" or the end of
                ' the block.
                strs = BlocRtf.Substring(pf + 2, pp - pf - 2)
            Else
                strs = BlocRtf.Substring(pf + 2)
            End If
            ' L1,R1,C1 et J1 suivant le premier caractere de la balise
            If strs.ToUpper.IndexOf("FIN") >= 0 And strs.ToUpper.IndexOf("PARTIE") >= 0 And strs.ToUpper.IndexOf("NORMALISEE") >= 0 Then PositionFinTxt = PositionPage
            ' aligne Gauche, Droite, Centré ou justifié 
            If CStr(BlocRtf.Chars(ps + 2)) = "P" Then PositionPage = PositionPage + 1
            If CStr(BlocRtf.Chars(ps + 2)) = "L" Then PositionTiret = 0
            If CStr(BlocRtf.Chars(ps + 2)) = "R" Then PositionTiret = 2
            If CStr(BlocRtf.Chars(ps + 2)) = "C" Then PositionTiret = 1
            If CStr(BlocRtf.Chars(ps + 2)) = "J" Then PositionTiret = 3
            ' texte souligne (1) ou non(0)
            If CStr(BlocRtf.Chars(ps + 2)) = "T" Then PositionDepuis = 0
            If CStr(BlocRtf.Chars(ps + 2)) = "U" Then PositionDepuis = 1
            ' texte gras (1) ou non (0)
            If CStr(BlocRtf.Chars(ps + 2)) = "A" Then PositionRetrait = 0
            If CStr(BlocRtf.Chars(ps + 2)) = "B" Then PositionRetrait = 1
            ' texte italique (1) ou non (0)
            If CStr(BlocRtf.Chars(ps + 2)) = "H" Then PositionFin = 0
            If CStr(BlocRtf.Chars(ps + 2)) = "I" Then PositionFin = 1
            If CStr(BlocRtf.Chars(ps + 2)) = "S" Then
                PartiePrec = NumParCommence
                ' The payload between the letter and "$>" must be an integer, or the conversion
                ' throws.
                NumParCommence = CType(BlocRtf.Substring(ps + 3, pf - ps - 3), Integer)
                ' A new paragraph starts only when the size really changes and no table is open,
                ' since retoureffacetab is 1 between DEBTAB and TAB.
                If retoureffacetab = 0 And Not PartiePrec = NumParCommence Then
                    NumParagraphe = New Paragraphe
                    AffectPartieRadiaSimple2009(PartieEnCours, retour, NumParagraphe, PositionPage)

                    NumParagraphe.niveau = style
                    NumParagraphe.page = CType(PositionPage, String)
                    NumParagraphe.Text = ""
                End If
            End If
            If CStr(BlocRtf.Chars(ps + 2)) = "W" Then
                PartiePrec = NumParCommence
                NumParCommence = -1
                ' W clears the explicit size; like S it opens a new paragraph only if a size was
                ' set before.
                If retoureffacetab = 0 And Not PartiePrec = NumParCommence Then
                    NumParagraphe = New Paragraphe
                    AffectPartieRadiaSimple2009(PartieEnCours, retour, NumParagraphe, PositionPage)

                    NumParagraphe.niveau = style
                    NumParagraphe.page = CType(PositionPage, String)
                    NumParagraphe.Text = ""
                End If
            End If

            If CStr(BlocRtf.Chars(ps + 2)) = "K" Then
                bidonchvPrec = bidonchv
                ' K stores a font name that is later written to police; G clears it, and each
                ' change outside a table starts a new paragraph.
                bidonchv = CType(BlocRtf.Substring(ps + 3, pf - ps - 3), String)
                If retoureffacetab = 0 And bidonchvPrec <> bidonchv Then
                    NumParagraphe = New Paragraphe
                    AffectPartieRadiaSimple2009(PartieEnCours, retour, NumParagraphe, PositionPage)

                    NumParagraphe.niveau = style
                    NumParagraphe.page = CType(PositionPage, String)
                    NumParagraphe.Text = ""
                End If
            End If
            If CStr(BlocRtf.Chars(ps + 2)) = "G" Then
                bidonchvPrec = bidonchv
                bidonchv = ""
                If retoureffacetab = 0 And bidonchvPrec <> bidonchv Then
                    NumParagraphe = New Paragraphe
                    AffectPartieRadiaSimple2009(PartieEnCours, retour, NumParagraphe, PositionPage)

                    NumParagraphe.niveau = style
                    NumParagraphe.page = CType(PositionPage, String)
                    NumParagraphe.Text = ""
                End If
            End If
            If CStr(BlocRtf.Chars(ps + 2)) = "D" Then
                MotClause = CType(BlocRtf.Substring(ps + 3, pf - ps - 3), String)
                'se prémunir des clauses d'espèces
                If BlocRtf.IndexOf("<$D" & MotClause & "$>") = ps Then
                    'traitement de restitution d'acte dans un CR

                    Dim p As Integer = MotClause.IndexOf("_")
                    ' A suffix after "_" is dropped, so "ORIGINE_2" is looked up as "ORIGINE". A
                    ' leading "_" (p = 0) keeps the whole word.
                    If p > 0 Then MotClause = MotClause.Substring(0, p)

                    ControleSectionTrouvee = PartieEnCours
                    ' The first matching entry wins. An entry matches when its Value contains
                    ' "{keyword}" and its qualified name is not among the collected
                    ' specific-clause keywords, or when its qualified name equals the keyword,
                    ' ignoring case.
                    For i = 0 To ClausesPartie.ClauseSection.Count - 1

                        If Not ClausesPartie.ClauseSection.Item(i).Value Is Nothing Then

                            If ClausesPartie.ClauseSection.Item(i).Value.IndexOf("{" & MotClause & "}") >= 0 Then
                                'ce test permet de choisir les doublons de manière cohérente 
                                If Not clausesespece.Contains(ClausesPartie.ClauseSection.Item(i).ClauseRebalisage.NomQualifie.ToUpper) Then

                                    ControleSectionTrouvee = CType(ClausesPartie.ClauseSection.Item(i).NumSectionTeleActe, Integer)
                                    Exit For

                                End If

                            End If

                        End If
                        If MotClause.ToUpper = ClausesPartie.ClauseSection.Item(i).ClauseRebalisage.NomQualifie.ToUpper Then
                            ControleSectionTrouvee = CType(ClausesPartie.ClauseSection.Item(i).NumSectionTeleActe, Integer)
                            Exit For
                        End If

                    Next
                    ' Sections only move forward. With section 2 current, a keyword mapped to
                    ' section 1 is ignored, while one mapped to 3 switches to 3 and opens a new
                    ' paragraph there.
                    If ControleSectionTrouvee > PartieEnCours Then
                        PartieEnCours = ControleSectionTrouvee
                        NumParagraphe = New Paragraphe
                        AffectPartieRadiaSimple2009(PartieEnCours, retour, NumParagraphe, PositionPage)

                        NumParagraphe.niveau = style
                        NumParagraphe.page = CType(PositionPage, String)
                        NumParagraphe.Text = ""
                    End If
                End If

            End If

            ' traitement des tableaux
            If CStr(BlocRtf.Chars(ps + 2)) = "F" Then
                ' Leading and trailing tabs are stripped from the run, so cell text carries no tab
                ' separators.
                strs = strs.Trim(vbTab)
                Dim Mottab As String = CType(BlocRtf.Substring(ps + 3, pf - ps - 3), String)
                ' on trouve un début de tableau

                If Mottab.IndexOf("DEBTAB") >= 0 Then
                    premiereFoisTab = 1
                    retoureffacetab = 1
                    Dim sep As Integer = Mottab.IndexOf(";")
                    ' The column count sits between "DEBTAB" and the first ";". For
                    ' "DEBTAB3;1000;3000;5000" it is 3, and the rest holds cumulative right edges.
                    colonneEnCours = CType(Mottab.Substring(6, sep - 6), Integer)
                    Dim column() As String = Authentic.Utile.StringEx.Split(Mottab.Substring(sep + 1), ";", StringSplitOptions.None)
                    ' A new table is built only when the column count differs from the previous
                    ' row's and no table is already in progress. Otherwise the DEBTAB adds a row
                    ' to the current table, which the TAB...LAST tag closes.
                    If colonneEnCours <> NumColonneprec And premiereFoisTableau = 1 Then

                        If premiereFoisTableau = 1 Then premiereFoisTableau = 0
                        tab = New Table
                        NumTableprec = NumTableprec + 1
                        Dim ParagrapheTable As New Paragraphe
                        ParagrapheTable.niveau = style
                        ParagrapheTable.page = CType(PositionPage, String)
                        AffectPartieRadiaSimple2009(PartieEnCours, retour, ParagrapheTable, PositionPage)

                        ReDim ParagrapheTable.Items(0)
                        ParagrapheTable.Items(0) = tab

                        ReDim tab.tablecolumn(colonneEnCours - 1)
                        For i = colonneEnCours - 1 To 1 Step -1
                            ' Going from the last column down turns cumulative edges into widths:
                            ' 1000, 3000, 5000 become 1000, 2000, 2000.
                            column(i) = CStr(CInt(column(i)) - CInt(column(i - 1)))
                        Next i
                        ' on affecte la largeur pour chaque colonne
                        For i = 0 To colonneEnCours - 1
                            tab.tablecolumn(i) = New TableColumn
                            ' Widths are divided by 25 (1000 gives 40). A zero width falls back to
                            ' 750 shared among the columns, so 250 each for three.
                            tab.tablecolumn(i).columnwidth = ColumnMiniWidth(CStr(CInt(CInt(column(i)) / 25)), CStr(750 \ colonneEnCours))
                        Next i
                        ' on commence par positionner le premier row et la premiere cellule
                        NumTable = 0
                        ' A new table's first row is row 0; later DEBTAB tags add rows through
                        ' NumTable.
                        ReDim Preserve tab.tablebody(NumTable)
                        tab.tablebody(NumTable) = New TableRow
                        ReDim tab.tablebody(NumTable).tablecell(colonneEnCours - 1)

                        NumColonne = 1
                        tab.tablebody(NumTable).tablecell(NumColonne - 1) = New TableCell
                        NumParagraphe = New Paragraphe
                        ReDim tab.tablebody(NumTable).tablecell(NumColonne - 1).par(0)
                        tab.tablebody(NumTable).tablecell(NumColonne - 1).par(0) = NumParagraphe

                        NumParagraphe.niveau = style
                        NumParagraphe.page = CType(PositionPage, String)
                        ' The first cell paragraph takes the normalise flag that
                        ' AffectPartieRadiaSimple2009 set on the paragraph holding the table.
                        NumParagraphe.normalise = ParagrapheTable.normalise
                    Else
                        'si on change de row 
                        t = NumParagraphe.normalise
                        NumTable = NumTable + 1

                        'on met a jour le tableau Repartition
                        ReDim Preserve tab.tablebody(NumTable)
                        tab.tablebody(NumTable) = New TableRow
                        ' et on l'alimente
                        ReDim tab.tablebody(NumTable).tablecell(colonneEnCours - 1)

                        ' on affecte le nombre 1 à la premiere cellule de cette colonne
                        NumColonne = 1

                        tab.tablebody(NumTable).tablecell(NumColonne - 1) = New TableCell


                        If colonneEnCours < NumColonneprec Then
                            ' When this row has fewer columns than the previous one, its first
                            ' cell spans the difference plus one. A 2-column row after a 3-column
                            ' row gets a span of 2.
                            tab.tablebody(NumTable).tablecell(NumColonne - 1).numbercolumnsspanned = CStr(NumColonneprec - colonneEnCours + 1)
                        End If

                        NumParagraphe = New Paragraphe
                        ReDim tab.tablebody(NumTable).tablecell(NumColonne - 1).par(0)


                        tab.tablebody(NumTable).tablecell(NumColonne - 1).par(0) = NumParagraphe


                        NumParagraphe.niveau = style
                        NumParagraphe.page = CType(PositionPage, String)
                        NumParagraphe.normalise = CType(t, bool)

                    End If

                End If
                ' Each CELL tag moves to the next column. With 3 columns, the second and third
                ' CELL create cells 2 and 3, and a further CELL only leaves first-time table mode.
                If Mottab.IndexOf("CELL") >= 0 Then
                    ' on recupere la variable concernant le style au niveu [numtable].[numcell]
                    NumColonne = NumColonne + 1
                    If NumColonne > colonneEnCours Then
                        premiereFoisTab = 0
                    Else
                        t = NumParagraphe.normalise
                        tab.tablebody(NumTable).tablecell(NumColonne - 1) = New TableCell
                        NumParagraphe = New Paragraphe

                        ReDim tab.tablebody(NumTable).tablecell(NumColonne - 1).par(0)

                        tab.tablebody(NumTable).tablecell(NumColonne - 1).par(0) = NumParagraphe

                        NumParagraphe.niveau = style
                        NumParagraphe.page = CType(PositionPage, String)
                        NumParagraphe.normalise = CType(t, bool)
                    End If
                End If

                ' The closing tag must start with "TAB"; "DEBTAB" also contains TAB, but at index
                ' 3, so it never matches here.
                If Mottab.IndexOf("TAB") = 0 Then
                    retoureffacetab = 0
                    premiereFoisTab = 0
                    NumParagraphe = New Paragraphe
                    AffectPartieRadiaSimple2009(PartieEnCours, retour, NumParagraphe, PositionPage)

                    NumParagraphe.niveau = style
                    NumParagraphe.page = CType(PositionPage, String)
                    NumParagraphe.Text = ""
                    ' The column count is remembered for the next DEBTAB's span and
                    ' table-continuation checks. LAST resets it, together with the font and size,
                    ' so the next DEBTAB starts a new table.
                    NumColonneprec = colonneEnCours
                    If Mottab.IndexOf("LAST") >= 0 Then
                        bidonchv = ""
                        NumParCommence = -1
                        premiereFoisTableau = 1
                        NumColonneprec = 0
                    End If

                End If
            End If
            ' Every line end was turned into an E tag. Outside a table each one files a paragraph
            ' holding a br item, then an empty paragraph to receive the following text.
            If CStr(BlocRtf.Chars(ps + 2)) = "E" Then
                If retoureffacetab = 0 Then
                    NumParagraphe = New Paragraphe
                    ReDim NumParagraphe.Items(0)
                    NumParagraphe.Items(0) = New br

                    AffectPartieRadiaSimple2009(PartieEnCours, retour, NumParagraphe, PositionPage)
                    ' Text before the first P tag is given page 1, not page 0.
                    If PositionPage = 0 Then PositionPage = 1
                    NumParagraphe.niveau = style
                    NumParagraphe.page = CType(PositionPage, String)
                    NumParagraphe.Text = ""

                    NumParagraphe = New Paragraphe
                    AffectPartieRadiaSimple2009(PartieEnCours, retour, NumParagraphe, PositionPage)

                    NumParagraphe.niveau = style
                    NumParagraphe.page = CType(PositionPage, String)
                    NumParagraphe.Text = ""
                End If
            End If
            ' The style code packs the flags into distinct values from 0 to 31. Bold (1),
            ' underlined (2), centred (1 × 4) and italic (16) give 23; justified bold alone gives
            ' 13; nothing set gives "corps".
            style = CType(PositionRetrait + PositionDepuis * 2 + PositionTiret * 4 + PositionFin * 16, String)
            If style = "0" Then style = "corps"
            ' The key joins style, page and section so that a change in any of them is detected
            ' against the last applied key.
            If style + CType(PositionPage, String) + CType(PartieEnCours, String) <> StyleEnCours Then
                ' While a table row is being filled, the current cell paragraph is restyled
                ' instead of starting a new paragraph.
                If premiereFoisTab = 1 Then
                    NumParagraphe.niveau = style
                    NumParagraphe.page = CType(PositionPage, String)

                    StyleEnCours = style + CType(PositionPage, String) + CType(PartieEnCours, String)
                Else

                    ' Outside tables a style change only matters when text follows. An empty
                    ' current paragraph is restyled in place; otherwise a new one is filed in the
                    ' current section.
                    If strs <> "" Then
                        If PositionPage = 0 Then PositionPage = 1
                        If NumParagraphe.Text = "" Then
                            NumParagraphe.niveau = style
                            NumParagraphe.page = CType(PositionPage, String)
                        Else
                            NumParagraphe = New Paragraphe
                            NumParagraphe.niveau = style
                            NumParagraphe.page = CType(PositionPage, String)

                            NumParagraphe.Text = ""
                            AffectPartieRadiaSimple2009(PartieEnCours, retour, NumParagraphe, PositionPage)
                        End If
                        StyleEnCours = style + CType(PositionPage, String) + CType(PartieEnCours, String)
                    End If
                End If
            End If


            If strs <> "" Then
                If bidonchv <> "" Then NumParagraphe.police = bidonchv
                ' Font name and size from the K and S tags are applied to the paragraph receiving
                ' the text, so they persist until G, W or TAB...LAST clears them.
                If Not NumParCommence = -1 Then NumParagraphe.taille = CType(NumParCommence, String)
                If NumParagraphe.Text = "" Then
                    NumParagraphe.Text = strs
                Else
                    NumParagraphe.Text = NumParagraphe.Text & strs
                End If
            End If
            ps = pp
            If ps >= 0 Then
                ' on trouve la fin de la balise
                pf = BlocRtf.IndexOf("$>", ps)
                ' on trouve le debut de la balise suivante
                pp = BlocRtf.IndexOf("<$", ps + 1)
                ' When a "<$" appears before the current tag's "$>", scanning jumps once to that
                ' inner "<$" and treats it as the tag.
                If pp > 0 Then
                    If pf > pp Then
                        ps = pp
                        pf = BlocRtf.IndexOf("$>", ps)
                        pp = BlocRtf.IndexOf("<$", ps + 1)
                    End If
                End If

            End If
        End While
        ' Missing mandatory sections are collected into one message, reported through MsgBoxTrace,
        ' and the document is still returned.
        Dim ListeChampsObligatoiresManquants As String = ""

        If retour.partienormalisee.dateredacteur Is Nothing Then
            ListeChampsObligatoiresManquants = ListeChampsObligatoiresManquants & """Date rédacteur"" non trouvée." & vbCrLf
        End If
        If retour.partienormalisee.suretesradiees Is Nothing Then
            ListeChampsObligatoiresManquants = ListeChampsObligatoiresManquants & """Suretés radiées"" non trouvée." & vbCrLf
        End If
        If retour.partienormalisee.certification Is Nothing Then
            ListeChampsObligatoiresManquants = ListeChampsObligatoiresManquants & """Certification"" non trouvée." & vbCrLf
        End If
        If ListeChampsObligatoiresManquants <> "" Then
            MsgBoxTrace(ListeChampsObligatoiresManquants)
        End If
        If retour.partienormalisee.publication Is Nothing Then
            ReDim retour.partienormalisee.publication(0)
        Else
            ' The publication array is grown by one, keeping existing paragraphs, so the fixed
            ' certification text is always its last element and carries the final page number.
            ReDim Preserve retour.partienormalisee.publication(retour.partienormalisee.publication.Length)
        End If
        retour.partienormalisee.publication(retour.partienormalisee.publication.Length - 1) = New Paragraphe
        retour.partienormalisee.publication(retour.partienormalisee.publication.Length - 1).page = CType(PositionPage, String)

        retour.partienormalisee.publication(retour.partienormalisee.publication.Length - 1).Text = "Le notaire soussigné certifie conforme à la minute " & _
                                                                                                   " la présente copie, transmise au service de la publicité foncière sur support électronique " & _
                                                                                                   " (article 37 du décret de 1971 modifié) et destinée à recevoir la mention de radiation." & _
                                                                                                   " Il garantit aussi que les données structurées qui sont extraites de la copie sur support électronique" & _
                                                                                                   " sont conformes aux informations figurant dans la minute."
        Return retour
    End Function
    ''' <summary>
    ''' Returns the minimum only when the source width is exactly the string "0"; any other value,
    ''' even "00", is returned unchanged.
    ''' </summary>
    Public Function ColumnMiniWidth(ByVal aSrcWidth As String, ByVal aMinWidth As String) As String
        If aSrcWidth = "0" Then
            ColumnMiniWidth = aMinWidth
        Else
            ColumnMiniWidth = aSrcWidth
        End If
    End Function
#End Region

    ''' <summary>
    ''' Puts the paragraph in the simplified radiation's section of that number: 1 date and
    ''' drafter, 2 securities released, 3 certification, 4 publication.
    ''' </summary>
    Sub AffectPartieRadiaSimple2009(ByVal pSection As Integer, ByRef pTexte As TexteRadiationSimplifiee2009, ByRef pPar As Paragraphe, ByVal pPage As Integer)
        ' Every filed paragraph is marked normalised. A section number outside 1 to 4 still sets
        ' the flag but files the paragraph nowhere.
        pPar.normalise = bool.oui
        If pTexte.partienormalisee Is Nothing Then pTexte.partienormalisee = New PartieNormaliseeRadiationSimplifiee2009
        With pTexte.partienormalisee
            Select Case pSection
                Case 1
                    AffectSection(.dateredacteur, pPar)
                Case 2
                    AffectSection(.suretesradiees, pPar)
                Case 3
                    AffectSection(.certification, pPar)
                Case 4
                    AffectSection(.publication, pPar)
            End Select
        End With
    End Sub
End Module
