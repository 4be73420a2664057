' Converts a text block carrying "<$X...$>" markers into the structured attestation object.
' GetProdTexteAttestation2009 walks the markers in order and keeps running formatting, page,
' section and table state. It appends text to a current paragraph and replaces that paragraph
' whenever the state changes. Each new paragraph is routed through AffectPartieAttestation2009,
' which flags it and hands it to AffectSection with the section array for the current section
' number. Section numbers come from the clause mapping deserialised from ParaAttestation.xml and
' only ever increase during a pass; afterwards missing sections are reported and the certification
' and tax sections are overwritten.
Imports System.Runtime.InteropServices
Imports Authentic.Utile
Imports Authentic.Utile.IO

Imports Authentic.Data.Rao.Parametrage


Partial Module ModXml


    ''' <summary>
    ''' Expects markers of the form "&lt;$" + letter + payload + "$&gt;"; the letter at offset 2 of
    ''' each marker selects a handler, and the text up to the next "&lt;$" is the content that
    ''' follows that marker.
    ''' </summary>
    Public Function GetProdTexteAttestation2009( _
ByVal BlocRtf As String _
, ByVal DocName As String _
, ByRef Margl As String _
, ByRef Margr As String _
, ByRef Margt As String _
, ByRef Margb As String _
) As Texte_Att_Deces_2009Type
        ' Sections that no marker ever routes a paragraph to stay Nothing and are listed in the
        ' message at the end.
        Dim resultat As New Texte_Att_Deces_2009Type
        Dim i As Integer
        Dim j As Integer
        Dim nomniveau As String
        Dim paraprec As String
        Dim paraencours As String
        ' li_sans, sauttexte, sa_av and sp_si keep the last value set by their marker letters and
        ' are combined into the level code nomniveau on each pass.
        Dim li_sans As Integer
        Dim sauttexte As Integer
        Dim sa_av As Integer
        Dim sp_si As Integer
        Dim numpage As Integer
        Dim k As Integer
        Dim m As Integer
        Dim n As Integer
        ' Counts P markers and serves as each paragraph's page number; it starts at 0 and is
        ' raised to 1 before text or a line break is placed.
        Dim precisenumerooverture As Integer

        resultat.presentation = New Presentation
        resultat.presentation.marge = New TAmargeType
        ' Margins arrive as numeric strings; each is converted, divided by 70 and rounded, so
        ' "1400" becomes 20.
        resultat.presentation.marge.gauche = CInt(CInt(Margl) / 70)
        resultat.presentation.marge.haut = CInt(CInt(Margt) / 70)
        resultat.presentation.marge.droite = CInt(CInt(Margr) / 70)
        resultat.presentation.marge.bas = CInt(CInt(Margb) / 70)
        resultat.presentation.style = GetTabStyle()
        gRaoTermo.ProgressBar1.Increment(10)

        Dim referencepartiesupplementaire As String
        Dim qRebalisageDoc As ClausesPartie
        Dim rebalisageQRF As AutoRefreshFileInfo = Nothing
        ' The deserialised ClausesPartie supplies the ClauseSection entries that the D handler
        ' uses to map a tag to a section number (NumSectionTeleActe).
        rebalisageQRF = gRaoFileProvider.EtudeProvider.GetParadi("ParaAttestation.xml", True)
        qRebalisageDoc = DirectCast(DeSerializeObject(rebalisageQRF.FullName, GetType(ClausesPartie)), ClausesPartie)

        Dim Para As Paragraphe
        Dim t_lig As Integer
        Dim t As Table = Nothing
        Dim t_par As Integer
        Dim t_col As Integer
        Dim t_niveau As Integer
        Dim pleine_largeur As Integer
        Dim force_normalise As Integer
        Dim preciseindexpartieactuelclause As Integer

        'Table
        Dim nbparavanttabentete As Integer = 0
        ' Column count of the last finished row; 0 means no real comparison, so the next DEBTAB
        ' opens a new table.
        Dim last_t_taille_col_reelle As Integer = 0
        t_lig = -1
        t_par = -1
        t_col = 0
        ' t_niveau is 1 while the current cell paragraph should take level and page updates in
        ' place.
        t_niveau = 0
        ' pleine_largeur is 1 inside a table row and suppresses the paragraph breaks of S, W, K, G
        ' and E markers, so content stays in the current cell.
        pleine_largeur = 0
        ' force_normalise at 1 lets the next DEBTAB create a new table; it is cleared once one is
        ' created and set again by a TAB...LAST marker.
        force_normalise = 1
        ' Current section number, starting at section 1, the title.
        preciseindexpartieactuelclause = 1

        ' The initial paragraph is placed directly as the only title entry, bypassing
        ' AffectPartieAttestation2009, so it does not get the normalise flag set there; text
        ' before the first section change is appended to it.
        Para = New Paragraphe
        Para.niveau = "corps"
        Para.page = "1"
        Para.Text = ""
        ReDim resultat.titre(0)
        resultat.titre(0) = Para

        Dim paratailleencadree As Integer
        Dim tempo As Integer
        Dim paraencourspolicefont As String
        Dim paraactuelfontePred As String

        'Détection des références présentes et supplémentaires
        Dim listereference As New System.Collections.Generic.List(Of String)
        ' Collects every "<$DZZZ:" reference before parsing; the stored value starts after "<$D",
        ' so "<$DZZZ:ABC$>" yields "ZZZ:ABC", upper-cased, and the D handler skips clauses whose
        ' qualified name is in this list.
        k = -1
        Do
            k = BlocRtf.IndexOf("<$DZZZ:", k + 1)
            If k >= 0 Then
                m = BlocRtf.IndexOf("$>", k)
                referencepartiesupplementaire = BlocRtf.Substring(k + 3, m - k - 3)
                listereference.Add(referencepartiesupplementaire.ToUpper)
            End If
        Loop Until k < 0

        numpage = 1
        precisenumerooverture = 0
        li_sans = 0
        sauttexte = 0
        sa_av = 0
        sp_si = 0
        paraprec = ""
        j = 0
        paratailleencadree = -1
        paraencourspolicefont = ""
        ' Line breaks are normalised to LF and then turned into "<$E$>" markers, so each one is
        ' handled as an E marker; form feeds are dropped.
        BlocRtf = BlocRtf.Replace(vbFormFeed, "")
        BlocRtf = BlocRtf.Replace(vbCrLf, vbLf)
        BlocRtf = BlocRtf.Replace(vbLf, "<$E$>")
        ' Throughout the loop k is the current marker start, m its closing "$>" and n the next
        ' marker start.
        k = BlocRtf.IndexOf("<$")
        m = BlocRtf.IndexOf("$>", k)
        n = BlocRtf.IndexOf("<$", k + 1)
        Dim sMsgManquante As String
        Dim ipos As Integer
        Dim nouvpreciseindexpartieactuelclause As Integer
        Dim et As String
        Dim t_taille_col_theorique As Integer
        Do Until k < 0
            If n >= 0 Then
                ' The content belonging to the current marker runs from just after its "$>" to the
                ' next marker, or to the end of the block.
                paraencours = BlocRtf.Substring(m + 2, n - m - 2)
            Else
                paraencours = BlocRtf.Substring(m + 2)
            End If

            ' When that content contains FIN, PARTIE and NORMALISEE in any case, the current page
            ' count is recorded.
            If paraencours.ToUpper.IndexOf("FIN") >= 0 And paraencours.ToUpper.IndexOf("PARTIE") >= 0 And paraencours.ToUpper.IndexOf("NORMALISEE") >= 0 Then
                nbparavanttabentete = precisenumerooverture
            End If

            ' P advances the page counter; L, R, C and J set li_sans to 0, 2, 1 and 3; the pairs
            ' T/U, A/B and H/I switch sauttexte, sa_av and sp_si between 0 and 1.
            If BlocRtf(k + 2) = "P" Then precisenumerooverture = precisenumerooverture + 1
            If BlocRtf(k + 2) = "L" Then li_sans = 0
            If BlocRtf(k + 2) = "R" Then li_sans = 2
            If BlocRtf(k + 2) = "C" Then li_sans = 1
            If BlocRtf(k + 2) = "J" Then li_sans = 3
            If BlocRtf(k + 2) = "T" Then sauttexte = 0
            If BlocRtf(k + 2) = "U" Then sauttexte = 1
            If BlocRtf(k + 2) = "A" Then sa_av = 0
            If BlocRtf(k + 2) = "B" Then sa_av = 1
            If BlocRtf(k + 2) = "H" Then sp_si = 0
            If BlocRtf(k + 2) = "I" Then sp_si = 1
            ' S takes its payload as a size ("<$S12$>" gives 12); outside a table a changed size
            ' opens a new empty paragraph in the current section, so texts of different sizes are
            ' not merged.
            If BlocRtf(k + 2) = "S" Then
                tempo = paratailleencadree
                paratailleencadree = CInt(BlocRtf.Substring(k + 3, m - k - 3))
                If pleine_largeur = 0 And tempo <> paratailleencadree Then
                    Para = New Paragraphe
                    AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, Para, precisenumerooverture)
                    Para.niveau = nomniveau
                    Para.page = precisenumerooverture
                    Para.Text = ""
                End If
            End If

            ' W resets the size to -1, the value meaning no size is written onto paragraphs, with
            ' the same paragraph break on change.
            If BlocRtf(k + 2) = "W" Then
                tempo = paratailleencadree
                paratailleencadree = -1
                If pleine_largeur = 0 And tempo <> paratailleencadree Then
                    Para = New Paragraphe
                    AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, Para, precisenumerooverture)
                    Para.niveau = nomniveau
                    Para.page = precisenumerooverture
                    Para.Text = ""
                End If
            End If
            ' K takes its payload as the font name and G clears it to empty; a change outside a
            ' table opens a new paragraph, as for sizes.
            If BlocRtf(k + 2) = "K" Then
                paraactuelfontePred = paraencourspolicefont
                paraencourspolicefont = BlocRtf.Substring(k + 3, m - k - 3)
                If pleine_largeur = 0 And paraactuelfontePred <> paraencourspolicefont Then
                    Para = New Paragraphe
                    AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, Para, precisenumerooverture)
                    Para.niveau = nomniveau
                    Para.page = precisenumerooverture
                    Para.Text = ""
                End If
            End If
            If BlocRtf(k + 2) = "G" Then
                paraactuelfontePred = paraencourspolicefont
                paraencourspolicefont = ""
                If pleine_largeur = 0 And paraactuelfontePred <> paraencourspolicefont Then
                    Para = New Paragraphe
                    AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, Para, precisenumerooverture)
                    Para.niveau = nomniveau
                    Para.page = precisenumerooverture
                    Para.Text = ""
                End If
            End If
            ' D names a section tag and acts only at the first occurrence of that exact tag in the
            ' block, so a repeated tag never moves the section again.
            If BlocRtf(k + 2) = "D" Then
                et = BlocRtf.Substring(k + 3, m - k - 3)
                If BlocRtf.IndexOf("<$D" & et & "$>") = k Then
                    'on positionne que par rapport a une balise debut
                    'detection _s et _o
                    ipos = et.ToUpper.LastIndexOf("_O")
                    If ipos > 0 And et.ToUpper.EndsWith("_O") Then
                        et = et.Substring(0, ipos)
                    End If
                    ipos = et.ToUpper.LastIndexOf("_S")
                    If ipos > 0 And et.ToUpper.EndsWith("_S") Then
                        et = et.Substring(0, ipos)
                    End If
                    '********place dans le preciseindexpartieactuelclause de l'indicement prioritaire**************
                    nouvpreciseindexpartieactuelclause = preciseindexpartieactuelclause
                    ' The first matching clause wins: one matches when its Value contains "{tag}"
                    ' and its qualified name is not among the references found earlier, or when
                    ' its qualified name equals the tag, ignoring case.
                    For i = 0 To qRebalisageDoc.ClauseSection.Count - 1
                        If Not qRebalisageDoc.ClauseSection(i).Value Is Nothing Then
                            'valeur contient la case a cocher active
                            'verification de precence de la balise dans le modele
                            If qRebalisageDoc.ClauseSection(i).Value.IndexOf("{" & et & "}") >= 0 Then
                                'la rubrique traitée doit exister dans la partie
                                'mais ne doit pas avoir d autre reference presente(sauf celle de la partie)
                                If listereference.Contains(qRebalisageDoc.ClauseSection(i).ClauseRebalisage.NomQualifie.ToUpper) = False Then
                                    nouvpreciseindexpartieactuelclause = qRebalisageDoc.ClauseSection(i).NumSectionTeleActe
                                    Exit For
                                End If
                            End If
                        End If
                        If et.ToUpper = qRebalisageDoc.ClauseSection(i).ClauseRebalisage.NomQualifie.ToUpper Then
                            nouvpreciseindexpartieactuelclause = qRebalisageDoc.ClauseSection(i).NumSectionTeleActe
                            Exit For
                        End If
                    Next
                    ' The section only moves forward; a tag mapped to a lower or equal number
                    ' changes nothing, and a new paragraph is opened only on an actual move.
                    If nouvpreciseindexpartieactuelclause > preciseindexpartieactuelclause Then
                        'il y a eu changement de niveau directement vers un niveau inferieur.
                        preciseindexpartieactuelclause = nouvpreciseindexpartieactuelclause
                        Para = New Paragraphe
                        AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, Para, precisenumerooverture)
                        Para.niveau = nomniveau
                        Para.page = precisenumerooverture
                        Para.Text = ""
                    End If
                End If
            End If

            ' F carries table markers in its payload; tabs around the following text are trimmed.
            If BlocRtf(k + 2) = "F" Then
                paraencours = paraencours.Trim(ControlChars.Tab)
                et = BlocRtf.Substring(k + 3, m - k - 3)
                ' DEBTAB starts a row; the payload is "DEBTAB", the column count, then cumulative
                ' right edges separated by semicolons, e.g. "DEBTAB3;100;250;400".
                If et.IndexOf("DEBTAB") >= 0 Then
                    t_niveau = 1
                    pleine_largeur = 1
                    Dim t_taille_col_theorique2() As String
                    Dim ss As Integer = et.IndexOf(";")
                    t_taille_col_theorique = CInt(et.Substring(6, ss - 6))
                    t_taille_col_theorique2 = Authentic.Utile.StringEx.Split(et.Substring(ss + 1), ";", StringSplitOptions.None)
                    ' A new table is created only when force_normalise is 1 and the count differs
                    ' from the last row's; otherwise the row is appended to the current table t,
                    ' so later DEBTAB rows join it until a TAB...LAST marker.
                    If t_taille_col_theorique <> last_t_taille_col_reelle And force_normalise = 1 Then
                        ' verifier que c est un délimiteur qui a contruit le tableau 
                        'sans risquer d etre trompé par une case vide
                        If force_normalise = 1 Then force_normalise = 0
                        ' une normalisation doit avoir lieu si quelquechose a été fait avant
                        t = New Table
                        'une ligne pour le titre
                        t_par = t_par + 1
                        ' The table becomes the single item of paragraph p, and p, not the cell
                        ' paragraphs, is routed into the current section.
                        Dim p As New Paragraphe
                        p.niveau = nomniveau
                        p.page = precisenumerooverture
                        AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, p, precisenumerooverture)
                        p.Items = New Object(0) {}
                        p.Items(0) = t
                        ReDim t.tablecolumn(t_taille_col_theorique - 1)
                        ' Edges become widths by subtracting each previous edge, working downwards
                        ' so earlier values are still unchanged: 100;250;400 gives 100;150;150.
                        For i = t_taille_col_theorique - 1 To 1 Step -1
                            t_taille_col_theorique2(i) = CInt(t_taille_col_theorique2(i)) - CInt(t_taille_col_theorique2(i - 1))
                        Next
                        For i = 0 To t_taille_col_theorique - 1
                            t.tablecolumn(i) = New TableColumn
                            ' Each width is divided by 25 and rounded (150 gives 6) and passed
                            ' with 750 divided by the column count (250 for 3 columns) to
                            ' ColumnMiniWidth.
                            t.tablecolumn(i).columnwidth = ColumnMiniWidth(CInt(CInt(t_taille_col_theorique2(i)) / 25), 750 \ t_taille_col_theorique)
                        Next
                        t_lig = 0
                        ReDim Preserve t.tablebody(t_lig)
                        t.tablebody(t_lig) = New TableRow
                        ReDim t.tablebody(t_lig).tablecell(t_taille_col_theorique - 1)
                        ' t_col is 1-based, so the cell index is always t_col - 1.
                        t_col = 1
                        t.tablebody(t_lig).tablecell(t_col - 1) = New TableCell
                        Para = New Paragraphe
                        ReDim t.tablebody(t_lig).tablecell(t_col - 1).par(0)
                        t.tablebody(t_lig).tablecell(t_col - 1).par(0) = Para
                        Para.niveau = nomniveau
                        Para.page = precisenumerooverture
                        Para.normalise = p.normalise
                    Else
                        ' The new row's first cell paragraph keeps the normalise flag of the
                        ' paragraph that was current.
                        Dim save_par_normalise As Integer = Para.normalise
                        t_lig = t_lig + 1
                        ReDim Preserve t.tablebody(t_lig)
                        t.tablebody(t_lig) = New TableRow
                        ReDim t.tablebody(t_lig).tablecell(t_taille_col_theorique - 1)
                        t_col = 1
                        t.tablebody(t_lig).tablecell(t_col - 1) = New TableCell
                        ' A row with fewer columns than the last finished row makes its first cell
                        ' span the difference plus one: after a 3-column row, a 2-column row's
                        ' first cell spans 2.
                        If t_taille_col_theorique < last_t_taille_col_reelle Then
                            t.tablebody(t_lig).tablecell(t_col - 1).numbercolumnsspanned = CInt(last_t_taille_col_reelle - t_taille_col_theorique + 1)
                        End If
                        Para = New Paragraphe
                        ReDim t.tablebody(t_lig).tablecell(t_col - 1).par(0)
                        t.tablebody(t_lig).tablecell(t_col - 1).par(0) = Para
                        Para.niveau = nomniveau
                        Para.page = precisenumerooverture
                        Para.normalise = save_par_normalise
                    End If

                End If

                ' CELL moves to the next column; past the declared count no cell is created and
                ' t_niveau drops to 0, so the level handling below treats the current paragraph as
                ' outside a table.
                If et.IndexOf("CELL") >= 0 Then
                    t_col = t_col + 1
                    If t_col <= t_taille_col_theorique Then
                        Dim save_par_normalise As Integer = Para.normalise
                        t.tablebody(t_lig).tablecell(t_col - 1) = New TableCell
                        Para = New Paragraphe
                        ReDim t.tablebody(t_lig).tablecell(t_col - 1).par(0)
                        t.tablebody(t_lig).tablecell(t_col - 1).par(0) = Para
                        Para.niveau = nomniveau
                        Para.page = precisenumerooverture
                        Para.normalise = save_par_normalise
                    Else
                        t_niveau = 0
                    End If
                End If

                ' A payload starting with TAB ends the row (DEBTAB contains TAB, but not at index
                ' 0); table mode ends, a fresh paragraph opens in the current section and the
                ' row's column count is kept for the span comparison.
                If et.IndexOf("TAB") = 0 Then
                    t_niveau = 0
                    pleine_largeur = 0
                    Para = New Paragraphe
                    AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, Para, precisenumerooverture)
                    Para.niveau = nomniveau
                    Para.page = precisenumerooverture
                    Para.Text = ""
                    last_t_taille_col_reelle = t_taille_col_theorique
                    ' TAB...LAST ends the table: font and size are reset, and force_normalise 1
                    ' with last count 0 makes the next DEBTAB create a new table.
                    If et.IndexOf("LAST") >= 0 Then
                        paraencourspolicefont = ""
                        paratailleencadree = -1
                        force_normalise = 1 ' on doit de nouveau avoir une normalisation
                        last_t_taille_col_reelle = 0  ' pas de comparaison forcer la premiere fois
                    End If
                End If
            End If


            ' E outside a table adds a paragraph holding only a br item, then a second empty
            ' paragraph that receives the following text; inside a table a line break adds
            ' nothing.
            If BlocRtf(k + 2) = "E" Then
                If pleine_largeur = 0 Then
                    Para = New Paragraphe
                    ReDim Para.Items(0)
                    Para.Items(0) = New br
                    AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, Para, precisenumerooverture)
                    If precisenumerooverture = 0 Then precisenumerooverture = 1
                    Para.niveau = nomniveau
                    Para.page = precisenumerooverture
                    Para.Text = ""
                    Para = New Paragraphe
                    AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, Para, precisenumerooverture)
                    Para.niveau = nomniveau
                    Para.page = precisenumerooverture
                    Para.Text = ""
                End If
            End If


            ' The four flags form a number from 0 to 31, stored as text: sa_av 1, sauttexte 0,
            ' li_sans 2, sp_si 1 gives 1+0+8+16 = "25", and 0 is named "corps". Paragraphs created
            ' by the handlers above still carry the previous level; the step below corrects them
            ' while they are empty.
            nomniveau = (sa_av + sauttexte * 2 + li_sans * 4 + sp_si * 16)
            If (nomniveau = "0") Then
                nomniveau = "corps"
            End If

            ' The key joins level, page and section; when it changes, the current paragraph is
            ' reparametered if empty or replaced if it already holds text.
            If (nomniveau & precisenumerooverture & preciseindexpartieactuelclause) <> paraprec Then

                ' In a table cell the cell paragraph is updated in place, even when it already has
                ' text.
                If t_niveau = 1 Then
                    Para.niveau = nomniveau
                    Para.page = precisenumerooverture
                    paraprec = nomniveau & precisenumerooverture & preciseindexpartieactuelclause
                Else
                    ' Outside a table, empty content leaves paraprec unchanged, so the change
                    ' takes effect when text next arrives.
                    If paraencours <> "" Then

                        If (precisenumerooverture = 0) Then precisenumerooverture = 1

                        'on ne créer un nouveau paragraphe que si on change de nv ou de page
                        If (Para.Text = "") Then
                            'le paragraphe courrant ne contien pas encore de texte
                            'donc on le reparametre
                            Para.niveau = nomniveau
                            Para.page = precisenumerooverture
                        Else
                            'le paragrphe en cours avait déja du texte (ou pas de texte mais c est not loin d etre fini)
                            'on positionne donc pour la prochaine insertion un nouveau paragraphe à creer 
                            Para = New Paragraphe
                            Para.niveau = nomniveau
                            Para.page = precisenumerooverture
                            Para.Text = ""
                            AffectPartieAttestation2009(preciseindexpartieactuelclause, resultat, Para, precisenumerooverture)
                        End If

                        paraprec = nomniveau & precisenumerooverture & preciseindexpartieactuelclause
                    End If
                End If
            End If

            ' Content is appended with the current font and size, so one paragraph accumulates the
            ' text of consecutive markers that share a key.
            If paraencours <> "" Then
                'on vient enfin de remplir para 
                'par rapport au css

                If paraencourspolicefont <> "" Then
                    Para.police = paraencourspolicefont
                End If

                If paratailleencadree <> -1 Then
                    Para.taille = paratailleencadree
                End If

                If Para.Text = "" Then
                    Para.Text = paraencours
                Else
                    Para.Text = Para.Text + paraencours
                End If
            End If

            ' The next marker becomes current.
            k = n
            If k >= 0 Then
                m = BlocRtf.IndexOf("$>", k)
                n = BlocRtf.IndexOf("<$", k + 1)
                '<$D DANS CAS CONTRAT PARTAGE COUPE PAR SAUT DE PAGE
                If n > 0 Then
                    If m > n Then
                        k = n
                        m = BlocRtf.IndexOf("$>", k)
                        n = BlocRtf.IndexOf("<$", k + 1)
                    End If
                End If
            End If
        Loop
        ' Each of the six sections still Nothing gets one line in a message shown through
        ' MsgBoxTrace; the build continues anyway.
        sMsgManquante = ""

        If resultat.datelieuredactionqualificationjuridique Is Nothing Then
            sMsgManquante &= """" & "Date / Lieu / Qualification juridique" & """ non trouvée." & vbCrLf
        End If

        If resultat.succession Is Nothing Then
            sMsgManquante &= """" & "Succession" & """ non trouvée." & vbCrLf
        End If

        If resultat.interventionayantsdroit Is Nothing Then
            sMsgManquante &= """" & "Intervention et ayants droit" & """ non trouvée." & vbCrLf
        End If

        If resultat.immeubles Is Nothing Then
            sMsgManquante &= """" & "Immeuble(s)" & """ non trouvée." & vbCrLf
        End If

        If resultat.formalitespublicitefonciere Is Nothing Then
            sMsgManquante &= """" & "Formalités de publicité foncière" & """ non trouvée." & vbCrLf
        End If

        If resultat.certificationidentite Is Nothing Then
            sMsgManquante &= """" & "Certification d'identité" & """ non trouvée." & vbCrLf
        End If

        If sMsgManquante <> "" Then
            MsgBoxTrace(sMsgManquante)
        End If

        ' ReDim discards any paragraphs routed to section 8 and leaves a single paragraph with a
        ' br item and the fixed certification text, on the last page number.
        ReDim resultat.certifications(0)
        resultat.certifications(resultat.certifications.Length - 1) = New Paragraphe
        resultat.certifications(resultat.certifications.Length - 1).page = precisenumerooverture
        ReDim resultat.certifications(resultat.certifications.Length - 1).Items(0)
        resultat.certifications(resultat.certifications.Length - 1).Items(0) = New br
        resultat.certifications(resultat.certifications.Length - 1).Text = "Le notaire soussigné certifie conforme à la minute la présente copie, transmise au service de la publicité foncière sur support électronique (article 37 du décret de 1971 modifié) et destinée à recevoir la mention de publication. Il garantit aussi que les données structurées qui sont extraites de la copie sur support électronique sont conformes aux informations figurant dans la minute."

        ' Section 9 is likewise reduced to a single empty paragraph on the last page number.
        ReDim resultat.droitsdeclarationsfiscales(0)
        resultat.droitsdeclarationsfiscales(resultat.droitsdeclarationsfiscales.Length - 1) = New Paragraphe
        resultat.droitsdeclarationsfiscales(resultat.droitsdeclarationsfiscales.Length - 1).page = precisenumerooverture
        resultat.droitsdeclarationsfiscales(resultat.droitsdeclarationsfiscales.Length - 1).Text = ""


        Return resultat
    End Function


    ''' <summary>
    ''' Puts the paragraph in the attestation's section of that number: 1 title, 2 date, place and
    ''' legal qualification, 3 succession, 4 heirs' intervention, 5 properties, 6 land registry
    ''' formalities, 7 identity certificate, 8 certifications, 9 tax declarations.
    ''' </summary>
    Sub AffectPartieAttestation2009(ByVal pSection As Integer, ByRef pTexte As Texte_Att_Deces_2009Type, ByRef pPar As Paragraphe, ByVal pPage As Integer)
        ' normalise is set before dispatch, so each paragraph routed here carries it, including
        ' those with a number outside 1 to 9 that reach no section.
        pPar.normalise = bool.oui
        With pTexte
            Select Case pSection
                Case 1
                    ' Section 1 is titre, which already holds the initial paragraph placed before
                    ' parsing.
                    AffectSection(.titre, pPar)
                Case 2
                    AffectSection(.datelieuredactionqualificationjuridique, pPar)
                Case 3
                    AffectSection(.succession, pPar)
                Case 4
                    AffectSection(.interventionayantsdroit, pPar)
                Case 5
                    AffectSection(.immeubles, pPar)
                Case 6
                    AffectSection(.formalitespublicitefonciere, pPar)
                Case 7
                    AffectSection(.certificationidentite, pPar)
                Case 8
                    AffectSection(.certifications, pPar)
                Case 9
                    AffectSection(.droitsdeclarationsfiscales, pPar)
            End Select
        End With
    End Sub
End Module
