' Turns a block of text carrying "<$...$>" markers into a TexteActe2009 document. It sets the
' margins and styles, makes a single pass over the markers, then completes the sections and writes
' two side files. The letter just after each "<$" does one of several things: it changes
' formatting state (alignment, title, indent, italic, size, font), starts paragraphs or line
' breaks, builds tables, or names a clause. A named clause can move the output forward to a later
' part and section, as given by the clause-parameter file that GetNatureFparam selects.
' AffectPartie2009100pc is the single place that files a paragraph into the section matching the
' current part and section numbers, and it marks the paragraph as normalised or not. The pass also
' fills the module-level buffers gTabPVI, gTabTFCTC and gTabTCTNRC at slot gIndex - 1 and sets
' gMultidisposition, all before WriteMention is called and the files are written.
Imports Authentic.Utile
Imports Authentic.Data.Rao.Parametrage
Imports Authentic.IO.FtpRedact
Imports Authentic.Data.Rao
Imports System.Windows
Imports System.Runtime.InteropServices
Imports Authentic.Configuration
Imports Authentic.FtpRedact
Imports Authentic.Notariat
Imports Authentic.Rao.Notariat.Fichier
Imports Authentic.Outils
Imports Authentic.IO
Imports Authentic.Data.Portail
Imports Authentic.Portail
Imports System.Int32
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.IO
Partial Module ModXml

#Region "Fonctions générant du VEFA"

    ''' <summary>
    ''' Builds the whole act from BlocRtf; DocName is not read here, and the four margin strings,
    ''' though ByRef, are only read. Each new paragraph goes through AffectPartie2009100pc, which
    ''' files it under the current NumPartie and NumSection. So the order of markers in BlocRtf
    ''' decides the order of paragraphs within each section.
    ''' </summary>
    Public Function GetActeTexteActe2009(ByVal BlocRtf As String, ByVal DocName As String, ByRef Margl As String, ByRef Margr As String, ByRef Margt As String, ByRef Margb As String) As TexteActe2009

        Dim TexteActe As New TexteActe2009
        Dim j, nb1 As Integer
        Dim stylecort, LigneSuivante, S As String
        Dim couralign, courTitre, imbriqu, couritalique, ind, debutind, finind, finind2, PartieCour, AncpartieCour As Integer
        Dim Name As String
        Dim courpar As Integer
        Dim courPartieTab As Integer = 0
        courpar = 0
        AncpartieCour = -1
        ' gIndex picks the slot of the global mention buffers that text is appended to; it
        ' restarts at 1 for each act and only an X marker changes it.
        gIndex = 1

        TexteActe.presentation = New Presentation

        TexteActe.presentation.marge = New TAmargeType
        ' Each margin string is divided by 70 and rounded by CInt, which rounds halves to even:
        ' "1400" gives 20, and "1435" (20.5) also gives 20. A margin that is not numeric makes
        ' CInt throw before any text is read.
        TexteActe.presentation.marge.gauche = CType(CInt(CInt(Margl) / 70), String)
        TexteActe.presentation.marge.haut = CType(CInt(CInt(Margt) / 70), String)
        TexteActe.presentation.marge.droite = CType(CInt(CInt(Margr) / 70), String)
        TexteActe.presentation.marge.bas = CType(CInt(CInt(Margb) / 70), String)
        TexteActe.presentation.style = GetTabStyle()

        gRaoTermo.ProgressBar1.Increment(10)

        Dim Texterefmultidisposition As String
        Dim clausesparticulieres As ClausesPartie
        ' The nature code chooses which clause-parameter file is read; any code not listed falls
        ' back to Paradi2009.xml.
        Dim ParaDiVI As String = GetNatureFparam()
        Dim fileinfo As Authentic.Utile.IO.AutoRefreshFileInfo = Nothing

        Select Case ParaDiVI
            Case "VIC"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaVefa2009.xml", True)
            Case "VIP"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaVefaSimple2009.xml", True)
            Case "VIF"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaVif.xml", True)
            Case "SIS"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaSis.xml", True)
            Case "RIS"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaRis.xml", True)
            Case "LIC"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaLic.xml", True)
            Case "VIS"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaVis.xml", True)
            Case "DEP"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaDep.xml", True)
            Case "TRAPE"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaTrape.xml", True)
            Case "CBI"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaCBI.xml", True)
            Case "VIG"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaVIG.xml", True)
            Case "CVIP"
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("ParaCVIP.xml", True)
            Case Else
                fileinfo = gRaoFileProvider.EtudeProvider.GetParadi("Paradi2009.xml", True)
        End Select

        ' Each ClauseSection of the deserialised file carries a NumPartieTeleActe and a
        ' NumSectionTeleActe; the D-marker handling below reads them to decide where a clause's
        ' text goes.
        clausesparticulieres = DeSerializeObject(fileinfo.FullName, GetType(ClausesPartie))

        Dim OldParagraphe As Paragraphe
        Dim couritabligne As Integer
        Dim Tableau As Table = Nothing
        Dim courtabcell As Integer = 1
        Dim Tranumtab, courtabcol, jumeopen, courtab, T1, NumPartie, NumSection, debutmodeleantepartie, Tnbcol, courcourant, newcourant As Integer
        Dim copiederniercourant, anciennepolice As String
        Dim LivreFoncier As Integer
        Dim Copie As Boolean = False

        LivreFoncier = 0
        ' Set only when the marker appears after the first character, since IndexOf > 0 ignores a
        ' match at position 0. In PERVAL mode it decides whether the identity certificate and par1
        ' of the second part are forced to exist.
        If BlocRtf.IndexOf("<$DVIDT:TZ1ALF") > 0 Then
            LivreFoncier = 1
        End If

        debutmodeleantepartie = 0
        Tnbcol = 0
        couritabligne = -1
        ' Table state: Tranumtab counts tables started, couritabligne is the current row and
        ' courtabcol the current 1-based column. courtab is 1 while inside a table and jumeopen is
        ' 1 while the cells of a row are open. Tnbcol keeps the column count of the last finished
        ' row, and T1 is 1 when the next DEBTAB may start a new table.
        Tranumtab = -1
        courtabcol = 0
        jumeopen = 0
        courtab = 0
        T1 = 1

        TexteActe.partienormalisee = New Partie_normalisee2009
        NumPartie = 1
        NumSection = 1

        ' The first current paragraph is put straight into dateredacteur without
        ' AffectPartie2009100pc, so courpar does not count it; any text met before the first new
        ' paragraph is added to it.
        OldParagraphe = New Paragraphe
        OldParagraphe.niveau = "corps"
        OldParagraphe.page = "1"
        OldParagraphe.Text = ""
        TexteActe.partienormalisee.dateredacteur = New Paragraphe(0) {}
        TexteActe.partienormalisee.dateredacteur(0) = OldParagraphe

        ' Only the PVI list is tested for Nothing, yet the TFCTC, TCTNRC, MULTIDISPOSITION and
        ' DOMELU lists are also read below.
        If gTabClausesParticulieresPVI Is Nothing Then
            LireFichierClausesParticulieres()
        End If

        ' Holds the names of ZZZ clauses found anywhere in the text; a clause section whose
        ' qualified name is in this list can no longer be matched through the braces in its Value.
        Dim ListeClausesZZZ As New List(Of String)
        debutind = 0
        ' Collects ZZZ clause names before the main pass, upper-cased and keeping the "ZZZ:"
        ' prefix, so "<$DZZZ:Abc$>" stores "ZZZ:ABC". The search starts at position 0.
        Do Until debutind < 0
            debutind = BlocRtf.IndexOf("<$DZZZ:", debutind)
            If debutind >= 0 Then
                finind = BlocRtf.IndexOf("$>", debutind)
                Name = BlocRtf.Substring(debutind + 3, finind - debutind - 3)
                ListeClausesZZZ.Add(Name.ToUpper())
                ' Advancing by one only steps past the current "<$"; the next IndexOf then finds
                ' the following occurrence.
                debutind = debutind + 1
            End If
        Loop

        ind = 1
        PartieCour = 0
        couralign = 0
        courTitre = 0
        imbriqu = 0
        couritalique = 0
        LigneSuivante = ""
        nb1 = 0
        courcourant = -1
        copiederniercourant = ""

        'Remplace les sauts de ligne normaux
        'par des sauts de ligne forcés
        'pour que les paragraphes de l'acte soient respectés dans le telediagramme generé
        BlocRtf = BlocRtf.Replace(vbFormFeed, "")
        ' CRLF is folded into LF first so that each line end becomes exactly one "<$E$>" marker
        ' rather than two.
        BlocRtf = BlocRtf.Replace(vbCrLf, vbLf)
        BlocRtf = BlocRtf.Replace(vbLf, "<$E$>")

        ' debutind, finind and finind2 are the start of the current marker, its closing "$>" and
        ' the start of the next marker; the loop always works on this triple. BlocRtf must hold at
        ' least one "<$", otherwise debutind is -1 and the IndexOf on the next line throws.
        debutind = BlocRtf.IndexOf("<$")
        finind = BlocRtf.IndexOf("$>", debutind)
        finind2 = BlocRtf.IndexOf("<$", debutind + 1)

        Dim Perval As Integer
        Dim F As System.IO.Stream
        Dim S1 As System.IO.StreamWriter
        Dim deb, NouvSection, NouvPartie As Integer
        Dim SimpBalise As String
        Dim textepartie As String
        Dim fin2 As Integer
        Dim Msg As String

        ' One iteration per marker: S is the text after the marker, and the letter at debutind + 2
        ' updates state or places paragraphs. Then the style key is checked and S is appended to
        ' the current paragraph.
        Do Until debutind < 0

            'Analyse du bloc par balise
            If finind2 >= 0 Then
                ' For "<$J$>Hello<$E$>", debutind is 0, finind 3 and finind2 10, so S =
                ' Substring(5, 5) = "Hello". After the last marker, S runs to the end of the
                ' block.
                S = BlocRtf.Substring(finind + 2, finind2 - finind - 2)
            Else
                S = BlocRtf.Substring(finind + 2)
            End If

            ' A text run holding FIN, PARTIE and NORMALISEE, in any case and order, turns on copy
            ' mode. From then on every iteration forces part 2, resetting the section to 1 only
            ' when the part actually changes, so later section moves inside part 2 are kept.
            If S.ToUpper.IndexOf("FIN") >= 0 And S.ToUpper.IndexOf("PARTIE") >= 0 And S.ToUpper.IndexOf("NORMALISEE") >= 0 Then
                debutmodeleantepartie = PartieCour
                Copie = True
            Else
                If Copie Then
                    If NumPartie <> 2 Then
                        NumPartie = 2
                        NumSection = 1
                    End If
                End If
            End If

            ' X marker: the text after "<$X" and one further character, up to "$>", becomes
            ' gIndex, so "<$X_12$>" gives 12. A value of 0, or one that CInt rejects, gives 1.
            If BlocRtf.Chars(debutind + 2) = "X" Then
                'modele partie'
                gStrIdx = BlocRtf.Substring(debutind + 4, finind - debutind - 4)

                Try
                    gIndex = CInt(gStrIdx)
                    If gIndex = 0 Then
                        gIndex = 1
                    End If
                Catch ex As Exception
                    gIndex = 1
                End Try

            End If

            'alinéa
            If BlocRtf.Chars(debutind + 2) = "P" Then
                ' PartieCour counts P markers. It is written as the page of every paragraph
                ' started afterwards and is part of the style key, so text after a P marker opens
                ' a new paragraph unless the current one is still empty.
                PartieCour = PartieCour + 1
            End If

            'gauche
            If BlocRtf.Chars(debutind + 2) = "L" Then
                ' couralign enters the style code as 4 × its value: L gives 0, C gives 4, R gives
                ' 8 and J gives 12.
                couralign = 0
            End If
            'droite
            If BlocRtf.Chars(debutind + 2) = "R" Then
                couralign = 2
            End If
            'centre
            If BlocRtf.Chars(debutind + 2) = "C" Then
                couralign = 1
            End If
            'justifie
            If BlocRtf.Chars(debutind + 2) = "J" Then
                couralign = 3
            End If

            'titre
            If BlocRtf.Chars(debutind + 2) = "T" Then
                ' courTitre enters the style code as 2 × its value; T clears it and U sets it.
                courTitre = 0
            End If

            If BlocRtf.Chars(debutind + 2) = "U" Then
                courTitre = 1
            End If
            'aligne à gauche
            If BlocRtf.Chars(debutind + 2) = "A" Then
                ' imbriqu adds 1 to the style code; A clears it and B sets it.
                imbriqu = 0
            End If
            'aligné à droite
            If BlocRtf.Chars(debutind + 2) = "B" Then
                imbriqu = 1
            End If
            'italique
            If BlocRtf.Chars(debutind + 2) = "H" Then
                couritalique = 0
            End If

            If BlocRtf.Chars(debutind + 2) = "I" Then
                couritalique = 1
            End If

            'Taille
            If BlocRtf.Chars(debutind + 2) = "S" Then
                ' S marker: the digits after "<$S" become the current size, which later text
                ' writes into taille; non-numeric content makes CInt throw. Outside a table, a
                ' change of size closes the current paragraph by filing a fresh empty one, so runs
                ' of different sizes never share a paragraph. Inside a table the cell paragraph is
                ' kept.
                newcourant = courcourant
                courcourant = CInt(BlocRtf.Substring(debutind + 3, finind - debutind - 3))
                If courtab = 0 And newcourant <> courcourant Then

                    OldParagraphe = New Paragraphe
                    AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, OldParagraphe, courpar, PartieCour)
                    OldParagraphe.niveau = stylecort
                    OldParagraphe.page = CStr(PartieCour)

                    OldParagraphe.Text = ""
                End If
            End If

            'Fin de la taille
            If BlocRtf.Chars(debutind + 2) = "W" Then
                ' W ends the size: -1 means no taille is written. A fresh paragraph is filed only
                ' if a size was set, since going from -1 to -1 is no change.
                newcourant = courcourant
                courcourant = -1
                If courtab = 0 And newcourant <> courcourant Then

                    OldParagraphe = New Paragraphe
                    AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, OldParagraphe, courpar, PartieCour)
                    OldParagraphe.niveau = stylecort
                    OldParagraphe.page = CStr(PartieCour)

                    OldParagraphe.Text = ""
                End If
            End If

            'Police
            If BlocRtf.Chars(debutind + 2) = "K" Then
                ' K sets the font name that is copied into police of later text. As with sizes, a
                ' change outside a table starts a new paragraph, while the same name repeated does
                ' not.
                anciennepolice = copiederniercourant
                copiederniercourant = BlocRtf.Substring(debutind + 3, finind - debutind - 3)
                If courtab = 0 And anciennepolice <> copiederniercourant Then

                    OldParagraphe = New Paragraphe
                    AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, OldParagraphe, courpar, PartieCour)
                    OldParagraphe.niveau = stylecort
                    OldParagraphe.page = CStr(PartieCour)

                    OldParagraphe.Text = ""

                End If
            End If

            'Fin de la police
            If BlocRtf.Chars(debutind + 2) = "G" Then
                ' G clears the font; with an empty name, police is no longer written.
                anciennepolice = copiederniercourant
                copiederniercourant = ""
                If courtab = 0 And anciennepolice <> copiederniercourant Then
                    OldParagraphe = New Paragraphe
                    AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, OldParagraphe, courpar, PartieCour)
                    OldParagraphe.niveau = stylecort
                    OldParagraphe.page = CStr(PartieCour)
                    OldParagraphe.Text = ""

                End If
            End If

            'Est-ce une clause particulieres ?
            If BlocRtf.Chars(debutind + 2) = "D" Then

                ' D marker: the clause name is whatever follows "<$D". The part before the first
                ' underscore is used for every lookup, so "ABC_2" is looked up as "ABC", while a
                ' leading underscore (deb = 0) keeps the whole name.
                Name = BlocRtf.Substring(debutind + 3, finind - debutind - 3)

                'mise en oeuvre d'une clause
                SimpBalise = Name
                deb = Name.IndexOf("_")
                If deb > 0 Then
                    Name = Name.Substring(0, deb)
                End If

                ' These three flags are recomputed at each D marker and stay in force until the
                ' next one. While a flag is set, every text run S is also appended to the matching
                ' global buffer at slot gIndex - 1.
                If gTabClausesParticulieresPVI.Contains(Name) Then
                    'La clause est dans la liste des clauses particulières PVI'
                    gMentionLegalePVI = 1
                Else
                    gMentionLegalePVI = 0
                End If

                If gTabClausesParticulieresTFCTC.Contains(Name) Then
                    'La clause est dans la liste des clauses particulières
                    'Terrain devant faire l'objet d'un contrat de construction
                    'à mentionner dans les actes sur plan'
                    gMentionLegaleTFCTC = 1
                Else
                    gMentionLegaleTFCTC = 0
                End If


                If gTabClausesParticulieresTCTNRC.Contains(Name) Then
                    'La clause est dans la liste des clauses particulières
                    'terrain à construire transmis non rempli de son contrat'
                    'à mentionner dans les actes sur plan'
                    gMentionLegaleTCTNRC = 1
                Else
                    gMentionLegaleTCTNRC = 0
                End If

                ' Routing happens only at the first occurrence of the exact marker in BlocRtf.
                ' IndexOf returns the first match, so a repeated marker later on only refreshes
                ' the flags above.
                If BlocRtf.IndexOf("<$D" & SimpBalise & "$>") = debutind Then
                    ' This method only sets gMultidisposition and never clears it, so one such
                    ' clause is enough for the marker file written at the end.
                    If gTabClausesParticulieresMULTIDISPOSITION.Contains(Name) Then
                        gMultidisposition = 1
                    End If

                    ' While courPartieTab is 1, text runs are gathered in
                    ' Texterefmultidisposition, which ends up in DomicileElu.txt.
                    If gTabClausesParticulieresDOMELU.Contains(Name) Then
                        courPartieTab = 1
                    Else
                        courPartieTab = 0
                    End If

                    ' Without a match in the loop below, these stay equal to the current numbers
                    ' and the output does not move.
                    NouvSection = NumSection
                    NouvPartie = NumPartie

                    'Pour chaque clause spécifique
                    For j = 0 To clausesparticulieres.ClauseSection.Count - 1

                        If Not clausesparticulieres.ClauseSection(j).Value Is Nothing AndAlso clausesparticulieres.ClauseSection(j).Value.IndexOf("{" & Name & "}") >= 0 AndAlso Not ListeClausesZZZ.Contains(clausesparticulieres.ClauseSection(j).ClauseRebalisage.NomQualifie.ToUpper()) Then
                            'si la clause spécifique contient la balise
                            NouvSection = CInt(clausesparticulieres.ClauseSection(j).NumSectionTeleActe)
                            NouvPartie = CInt(clausesparticulieres.ClauseSection(j).NumPartieTeleActe)
                            Exit For
                        End If

                        If Name.ToUpper = clausesparticulieres.ClauseSection(j).ClauseRebalisage.NomQualifie.ToUpper Then
                            NouvSection = CInt(clausesparticulieres.ClauseSection(j).NumSectionTeleActe)
                            NouvPartie = CInt(clausesparticulieres.ClauseSection(j).NumPartieTeleActe)
                            Exit For
                        End If

                    Next

                    ' AndAlso binds tighter than OrElse, so the move happens for a later part, or
                    ' for a later section in the same part. From part 1 section 5, a clause at 1/3
                    ' leaves the output there, while 1/7 and 2/1 both move it, so text never goes
                    ' back to an earlier section. A move files a fresh paragraph in the new place.
                    If NouvPartie > NumPartie OrElse NouvPartie = NumPartie AndAlso NouvSection > NumSection Then
                        'alors si la nouvelle partie définie par la clause spécifique est supérieure à la partie actuelle
                        'alors elle devient la nouvelle partie
                        NumSection = NouvSection
                        NumPartie = NouvPartie

                        OldParagraphe = New Paragraphe

                        AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, OldParagraphe, courpar, PartieCour)
                        OldParagraphe.niveau = stylecort
                        OldParagraphe.page = CStr(PartieCour)
                        OldParagraphe.Text = ""

                    End If

                End If

            End If
            ' F marker: table control. The text run loses leading and trailing tabs, and
            ' textepartie holds the marker body.
            If BlocRtf.Chars(debutind + 2) = "F" Then
                S = S.Trim(Chr(9))
                textepartie = BlocRtf.Substring(debutind + 3, finind - debutind - 3)
                Dim ParamNormalise As Integer

                'Est il demandé pour debuter un tableau ?
                If textepartie.IndexOf("DEBTAB") >= 0 Then
                    jumeopen = 1
                    courtab = 1

                    Dim A As String() 'Array
                    Dim PosSep As Integer = textepartie.IndexOf(";")
                    fin2 = CInt(textepartie.Substring(6, PosSep - 6))
                    A = Authentic.Utile.StringEx.Split(textepartie.Substring(PosSep + 1), ";", StringSplitOptions.None)

                    ' A new Table is made only when the column count differs from the last
                    ' finished row and T1 is 1. T1 drops to 0 here and returns to 1 only on a
                    ' TAB...LAST marker; otherwise the row is appended to the current Tableau. On
                    ' the first DEBTAB Tnbcol is 0, so any non-zero count starts a table.
                    If fin2 <> Tnbcol And T1 = 1 Then

                        If T1 = 1 Then
                            T1 = 0
                        End If

                        ' The table is carried as the single item of a wrapper paragraph filed
                        ' with AffectPartie2009100pc, so it lands in the current part and section
                        ' like any paragraph. The wrapper's normalise value is then copied into
                        ' the cell paragraph.
                        Tableau = New Table

                        Tranumtab = Tranumtab + 1
                        Dim paragraphe2009 As New Paragraphe
                        paragraphe2009.niveau = stylecort
                        paragraphe2009.page = CStr(PartieCour)

                        AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, paragraphe2009, courpar, PartieCour)


                        ReDim paragraphe2009.Items(0)
                        paragraphe2009.Items(0) = Tableau

                        ReDim Tableau.tablecolumn(fin2 - 1)

                        ' Positions become widths from right to left, so each subtraction still
                        ' sees the original previous value: {1000, 2500, 5000} turns into {1000,
                        ' 1500, 2500}. A difference of zero or less leaves the value unchanged,
                        ' and the first column keeps its position as its width.
                        For j = fin2 - 1 To 1 Step -1
                            If CInt(A(j)) - CInt(A(j - 1)) > 0 Then
                                A(j) = CStr(CInt(A(j)) - CInt(A(j - 1)))
                            End If
                        Next

                        For j = 0 To fin2 - 1

                            Tableau.tablecolumn(j) = New TableColumn
                            ' Each width is divided by 25 and rounded, giving 40, 60 and 100 for
                            ' the example. It is passed to ColumnMiniWidth together with 750
                            ' integer-divided by the column count (250 for three columns).
                            Tableau.tablecolumn(j).columnwidth = ColumnMiniWidth(CStr(CInt(CInt(A(j)) / 25)), CStr(750 \ fin2))

                        Next

                        couritabligne = 0

                        ReDim Preserve Tableau.tablebody(couritabligne)

                        Tableau.tablebody(couritabligne) = New TableRow
                        ' The row gets fin2 cell slots, but only the first cell is created; CELL
                        ' markers create the others, so slots past the last CELL stay Nothing.
                        Tableau.tablebody(couritabligne).tablecell = New TableCell(fin2 - 1) {}

                        courtabcol = 1

                        Tableau.tablebody(couritabligne).tablecell(courtabcol - 1) = New TableCell

                        OldParagraphe = New Paragraphe

                        ' The cell's par array grows by one to take the new current paragraph, and
                        ' all following text of this cell goes into it.
                        If Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par Is Nothing Then
                            ReDim Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(0)
                            Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(0) = OldParagraphe
                        Else
                            ReDim Preserve Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par.Length)

                            Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par.Length - 1) = OldParagraphe
                        End If

                        OldParagraphe.niveau = stylecort
                        OldParagraphe.page = CStr(PartieCour)
                        OldParagraphe.normalise = paragraphe2009.normalise


                    Else
                        ' Same table: a new row is appended, and the normalise value of the
                        ' current paragraph is carried into the new row's first paragraph.
                        Dim Alignement As Integer = CInt(OldParagraphe.normalise)
                        couritabligne = couritabligne + 1


                        ReDim Preserve Tableau.tablebody(couritabligne)

                        Tableau.tablebody(couritabligne) = New TableRow

                        ' A count of 0 is treated as one cell so that the cell array below is not
                        ' empty.
                        If fin2 = 0 Then
                            fin2 = 1
                        End If

                        Tableau.tablebody(couritabligne).tablecell = New TableCell(fin2 - 1) {}

                        courtabcol = 1

                        Tableau.tablebody(couritabligne).tablecell(courtabcol - 1) = New TableCell

                        ' A row with fewer columns than the last finished row widens its first
                        ' cell to fill the difference. With Tnbcol 4 and fin2 2, the first cell
                        ' spans 3 columns and the second spans one, making 4.
                        If fin2 < Tnbcol Then
                            Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).numbercolumnsspanned = CStr(Tnbcol - fin2 + 1)
                        End If

                        OldParagraphe = New Paragraphe

                        If Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par Is Nothing Then
                            ReDim Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(0)
                            Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(0) = OldParagraphe
                        Else
                            ReDim Preserve Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par.Length)

                            Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par.Length - 1) = OldParagraphe
                        End If

                        OldParagraphe.niveau = stylecort
                        OldParagraphe.page = CStr(PartieCour)
                        OldParagraphe.normalise = Alignement

                    End If

                End If

                ' CELL moves to the next column. Within the declared count, a new cell with its
                ' own paragraph is created, inheriting normalise, and courtabcell records it. Past
                ' the count nothing is created and jumeopen drops to 0.
                If textepartie.IndexOf("CELL") >= 0 Then
                    courtabcol = courtabcol + 1

                    If courtabcol <= fin2 Then
                        ParamNormalise = CInt(OldParagraphe.normalise)

                        Tableau.tablebody(couritabligne).tablecell(courtabcol - 1) = New TableCell

                        OldParagraphe = New Paragraphe

                        If Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par Is Nothing Then
                            ReDim Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(0)
                            Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(0) = OldParagraphe
                        Else
                            ReDim Preserve Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par.Length)

                            Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par.Length - 1) = OldParagraphe
                        End If


                        OldParagraphe.niveau = stylecort
                        OldParagraphe.page = CStr(PartieCour)
                        OldParagraphe.normalise = ParamNormalise

                        courtabcell = courtabcol

                    Else

                        jumeopen = 0

                    End If

                End If

                ' A body starting with TAB ends the row ("DEBTAB" does not match, since its TAB is
                ' at position 3). The table is left and a fresh paragraph is filed outside it.
                ' Tnbcol keeps the row's count, so the next DEBTAB with the same count adds a row
                ' to the same table.
                If textepartie.IndexOf("TAB") = 0 Then
                    courtabcell = 1
                    jumeopen = 0
                    courtab = 0
                    OldParagraphe = New Paragraphe
                    AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, OldParagraphe, courpar, PartieCour)
                    OldParagraphe.niveau = stylecort
                    OldParagraphe.page = CStr(PartieCour)
                    OldParagraphe.Text = ""

                    Tnbcol = fin2
                    ' LAST also ends the table itself: font and size are cleared, T1 allows a new
                    ' table, and Tnbcol set to 0 makes the next DEBTAB start one.
                    If textepartie.IndexOf("LAST") >= 0 Then
                        copiederniercourant = ""
                        courcourant = -1
                        T1 = 1
                        Tnbcol = 0
                    End If

                End If

            End If
            ' E marker, one per original line end. Outside a table, a paragraph holding only a br
            ' item is filed, then a fresh empty paragraph. LigneSuivante is set to the current key
            ' so the style check below does not open a third one.
            If BlocRtf.Chars(debutind + 2) = "E" Then

                If courtab = 0 Then

                    OldParagraphe = New Paragraphe
                    ReDim OldParagraphe.Items(0)
                    'objet vide pour générer <br>
                    OldParagraphe.Items(0) = New br

                    AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, OldParagraphe, courpar, PartieCour)
                    ' From the first line break on, PartieCour is at least 1, so this and later
                    ' paragraphs get page 1 or more.
                    If PartieCour = 0 Then
                        PartieCour = 1
                    End If

                    OldParagraphe.niveau = stylecort
                    OldParagraphe.page = CStr(PartieCour)
                    OldParagraphe.Text = ""

                    OldParagraphe = New Paragraphe
                    AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, OldParagraphe, courpar, PartieCour)
                    OldParagraphe.niveau = stylecort
                    OldParagraphe.page = CStr(PartieCour)
                    OldParagraphe.Text = ""

                    LigneSuivante = stylecort & CStr(PartieCour) & CStr(NumSection)
                Else

                    ' Inside a table, the br paragraph goes into the current cell and becomes the
                    ' current paragraph, so text after the break is added to it.
                    OldParagraphe = New Paragraphe
                    ReDim OldParagraphe.Items(0)
                    'objet vide pour générer <br>
                    OldParagraphe.Items(0) = New br

                    ' After a CELL beyond the declared count, courtabcol passes the last created
                    ' cell; it is pulled back to courtabcell so the break lands in an existing
                    ' cell.
                    If courtabcell < courtabcol Then
                        courtabcol = courtabcell
                    End If

                    If Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par Is Nothing Then
                        ReDim Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(0)
                        Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(0) = OldParagraphe
                    Else
                        ReDim Preserve Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par.Length)

                        Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par(Tableau.tablebody(couritabligne).tablecell(courtabcol - 1).par.Length - 1) = OldParagraphe
                    End If

                    OldParagraphe.niveau = stylecort
                    OldParagraphe.page = CStr(PartieCour)
                    OldParagraphe.Text = ""
                End If


            End If

            ' Style code: imbriqu + 2 × courTitre + 4 × couralign + 16 × couritalique. A centred
            ' italic title gives 0 + 2 + 4 + 16 = 22, and all zero gives "corps".
            stylecort = CStr(imbriqu + courTitre * 2 + couralign * 4 + couritalique * 16)

            If stylecort = "0" Then
                stylecort = "corps"
            End If
            ' LigneSuivante keys the last paragraph opened as style, page and section
            ' concatenated. When the key changes inside an open row, the current paragraph is only
            ' relabelled. Otherwise, and only if text follows, an empty current paragraph is
            ' relabelled and a non-empty one is replaced by a newly filed paragraph. With no text,
            ' the key stays stale and the change is applied at the next text run.
            If stylecort & CStr(PartieCour) & CStr(NumSection) <> LigneSuivante Then
                If jumeopen = 1 Then
                    OldParagraphe.niveau = stylecort
                    OldParagraphe.page = CStr(PartieCour)
                    LigneSuivante = stylecort & CStr(PartieCour) & CStr(NumSection)
                Else
                    If S <> "" Then
                        If OldParagraphe.Text = "" Then
                            OldParagraphe.niveau = stylecort
                            OldParagraphe.page = CStr(PartieCour)
                        Else
                            OldParagraphe = New Paragraphe
                            OldParagraphe.niveau = stylecort
                            OldParagraphe.page = CStr(PartieCour)

                            OldParagraphe.Text = ""
                            AffectPartie2009100pc(CType(NumSection, clausesectionNumSectionTeleActe), CType(NumPartie, clausesectionNumPartieTeleActe), TexteActe, OldParagraphe, courpar, PartieCour)

                        End If

                        LigneSuivante = stylecort & CStr(PartieCour) & CStr(NumSection)
                    End If
                End If
            End If


            If S <> "" Then

                ' Each active target gets the same run S: first the multidisposition text, then
                ' the mention buffers at slot gIndex - 1.
                If courPartieTab = 1 Then
                    Texterefmultidisposition &= S
                End If
                If gMentionLegaleTCTNRC = 1 Then
                    ' The buffer grows so that slot gIndex - 1 exists: with gIndex 3 and a
                    ' one-element buffer it becomes three elements, keeping earlier entries.
                    ' Concatenating with an unset slot yields just S.
                    If gIndex > gTabTCTNRC.Length Then
                        ReDim Preserve gTabTCTNRC(gIndex - 1)
                    End If
                    gTabTCTNRC(gIndex - 1) = gTabTCTNRC(gIndex - 1) & S

                End If

                If gMentionLegaleTFCTC = 1 Then
                    If gIndex > gTabTFCTC.Length Then
                        ReDim Preserve gTabTFCTC(gIndex - 1)
                    End If
                    gTabTFCTC(gIndex - 1) = gTabTFCTC(gIndex - 1) & S
                End If

                If gMentionLegalePVI = 1 Then
                    If gIndex > gTabPVI.Length Then
                        ReDim Preserve gTabPVI(gIndex - 1)
                    End If
                    gTabPVI(gIndex - 1) = gTabPVI(gIndex - 1) & S
                End If
                ' Font and size are set on the paragraph receiving the text; several runs in one
                ' paragraph leave the last values.
                If copiederniercourant <> "" Then
                    OldParagraphe.police = copiederniercourant
                End If


                If courcourant <> -1 Then
                    OldParagraphe.taille = CStr(courcourant)
                End If

                ' PartieCour is raised to 1 once text is seen, though this paragraph's page was
                ' already written.
                If PartieCour = 0 Then
                    PartieCour = 1
                End If

                If OldParagraphe.Text = "" Then
                    ' Only &Atilde; and &atilde; are decoded here; other entities pass through.
                    OldParagraphe.Text = S.Replace("&Atilde;", "Ã").Replace("&atilde;", "ã")
                Else
                    OldParagraphe.Text = OldParagraphe.Text & S.Replace("&Atilde;", "Ã").Replace("&atilde;", "ã")
                End If
            End If


            ' Advance: the next marker becomes the current one.
            debutind = finind2
            If debutind >= 0 Then
                finind = BlocRtf.IndexOf("$>", debutind)
                finind2 = BlocRtf.IndexOf("<$", debutind + 1)

                ' If this marker's "$>" lies beyond the following "<$", the marker is abandoned
                ' and the later one is processed instead; the text between the two starts is not
                ' read.
                If finind2 > 0 Then
                    If finind > finind2 Then
                        debutind = finind2
                        finind = BlocRtf.IndexOf("$>", debutind)
                        finind2 = BlocRtf.IndexOf("<$", debutind + 1)
                    End If
                End If

            End If

        Loop

        ' PERVAL mode comes from the third command argument. In it, sections left empty get one
        ' unset slot each and empty trailing paragraphs are trimmed. Outside it, missing sections
        ' are listed in a message instead.
        Perval = 0
        If gCmdNbArgs > 2 AndAlso gCmdArgs(2) = "PERVAL" Then
            Perval = 1
        End If

        If Perval = 1 Then

            ModTrace.WriteTrace("Copie Perval " & gCmdArgs(1) & " - Livre foncier =" & CStr(LivreFoncier))

            If TexteActe.partienormalisee.qualificationjuridique Is Nothing Then
                ' ReDim on a Nothing array gives a one-element array whose slot is unset.
                ReDim TexteActe.partienormalisee.qualificationjuridique(0)
            End If

            If TexteActe.partienormalisee.etatcivilparties Is Nothing Then
                ReDim TexteActe.partienormalisee.etatcivilparties(0)
            End If

            If TexteActe.partienormalisee.effetrelatif Is Nothing Then
                ReDim TexteActe.partienormalisee.effetrelatif(0)
            End If

            If TexteActe.partienormalisee.autresoperationsapublier Is Nothing Then
                TexteActe.partienormalisee.autresoperationsapublier = New Partie_normaliseeAutresoperationsapublier
                TexteActe.partienormalisee.autresoperationsapublier.par = New Paragraphe(0) {}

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

            If TexteActe.deuxiemepartie Is Nothing Then
                TexteActe.deuxiemepartie = New TexteActeDeuxiemepartie
                TexteActe.deuxiemepartie.par = New Paragraphe(0) {}
            End If


            ' The pass ends with an empty paragraph from the last line break, so a last paragraph
            ' with no text and no items is dropped. If it was the only one, Length - 2 is -1 and
            ' ReDim leaves an empty array. The slot created just above is Nothing and so is kept.
            If TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 1) IsNot Nothing AndAlso String.IsNullOrEmpty(TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 1).Text) AndAlso TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 1).Items Is Nothing Then
                ReDim Preserve TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 2)
            End If
            ' With LivreFoncier set, the identity certificate and par1 are made to exist; without
            ' it, their trailing empty paragraph is trimmed like the body's.
            If LivreFoncier = 1 Then

                If TexteActe.deuxiemepartie.certificatidentiteparties Is Nothing Then
                    ReDim Preserve TexteActe.deuxiemepartie.certificatidentiteparties(0)
                End If
                If TexteActe.deuxiemepartie.par1 Is Nothing Then
                    ReDim Preserve TexteActe.deuxiemepartie.par1(0)
                End If

            Else
                If TexteActe.deuxiemepartie.certificatidentiteparties IsNot Nothing AndAlso TexteActe.deuxiemepartie.certificatidentiteparties.Length > 0 AndAlso String.IsNullOrEmpty(TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 1).Text) AndAlso TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 1).Items Is Nothing Then
                    ReDim Preserve TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 2)
                End If
                If TexteActe.deuxiemepartie.par1 IsNot Nothing AndAlso TexteActe.deuxiemepartie.par1.Length > 0 AndAlso String.IsNullOrEmpty(TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 1).Text) AndAlso TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 1).Items Is Nothing Then
                    ReDim Preserve TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 2)
                End If
            End If
        Else
            ' Each required section still Nothing adds a line to Msg, and the message is shown
            ' once if any line was added. The other-operations section is created silently instead
            ' of being reported.
            Msg = ""
            If TexteActe.partienormalisee.qualificationjuridique Is Nothing Then
                Msg &= """Qualification juridique"" non trouvée." & vbCrLf
            End If
            If TexteActe.partienormalisee.etatcivilparties Is Nothing Then
                Msg &= """Etat civil des parties"" non trouvée." & vbCrLf
            End If
            If TexteActe.partienormalisee.designationimmeuble Is Nothing Then
                Msg &= """Désignation des immeubles"" non trouvée." & vbCrLf
            End If
            If TexteActe.partienormalisee.effetrelatif Is Nothing Then
                Msg &= """Effet relatif"" non trouvée." & vbCrLf
            End If
            If TexteActe.partienormalisee.autresoperationsapublier Is Nothing Then
                TexteActe.partienormalisee.autresoperationsapublier = New Partie_normaliseeAutresoperationsapublier
            End If
            If TexteActe.partienormalisee.chargesconditions Is Nothing Then
                Msg &= """Charges et conditions"" non trouvée." & vbCrLf
            End If
            If TexteActe.partienormalisee.proprieteentreejouissance Is Nothing Then
                Msg &= """Propriété entrée en jouissance"" non trouvée." & vbCrLf
            End If
            If TexteActe.partienormalisee.prixmodalitespaiement Is Nothing Then
                Msg &= """Prix modalités de paiement"" non trouvée." & vbCrLf
            End If
            If TexteActe.partienormalisee.declfiscale Is Nothing Then
                Msg &= """Déclaration fiscale"" non trouvée." & vbCrLf
            End If
            If TexteActe.partienormalisee.projetliqdroits Is Nothing Then
                Msg &= """Projet de liquidation des droits"" non trouvée." & vbCrLf
            End If
            If TexteActe.partienormalisee.mentioncloture Is Nothing Then
                Msg &= """Mention de clôture"" non trouvée." & vbCrLf
            End If
            If Msg <> "" Then
                MsgBoxTrace(Msg)
            End If

            If TexteActe.deuxiemepartie Is Nothing Then
                TexteActe.deuxiemepartie = New TexteActeDeuxiemepartie
                TexteActe.deuxiemepartie.par = New Paragraphe(0) {}
            End If

            ' If the last body slot is Nothing, reading its Text throws and the catch reports the
            ' second part as missing. This is the case when deuxiemepartie was created just above.
            ' The And operator evaluates both sides, so Items is read too.
            Try
                If (TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 1).Text Is Nothing OrElse TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 1).Text = "") And TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 1).Items Is Nothing Then
                    ReDim Preserve TexteActe.deuxiemepartie.par(TexteActe.deuxiemepartie.par.Length - 2)
                End If
            Catch ex As Exception
                MsgBoxTrace("Deuxième partie de l'acte non trouvée.")
            End Try

            ' A second part with no identity-certificate array throws here and is reported instead
            ' of trimmed.
            Try
                If (TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 1).Text Is Nothing OrElse TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 1).Text = "") And TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 1).Items Is Nothing Then
                    ReDim Preserve TexteActe.deuxiemepartie.certificatidentiteparties(TexteActe.deuxiemepartie.certificatidentiteparties.Length - 2)
                End If
            Catch ex As Exception
                MsgBoxTrace("Certification d'identité non trouvée.")
            End Try

            If TexteActe.deuxiemepartie.par1 IsNot Nothing AndAlso TexteActe.deuxiemepartie.par1.Length > 0 AndAlso String.IsNullOrEmpty(TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 1).Text) AndAlso TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 1).Items Is Nothing Then
                ReDim Preserve TexteActe.deuxiemepartie.par1(TexteActe.deuxiemepartie.par1.Length - 2)

            End If
        End If


        ' The conformity certificate is always replaced by a single fixed paragraph whose page is
        ' the last PartieCour.
        TexteActe.certificatconformite = New Paragraphe(0) {}
        TexteActe.certificatconformite(0) = New Paragraphe
        TexteActe.certificatconformite(0).page = CStr(PartieCour)
        TexteActe.certificatconformite(0).Text = "Le notaire soussigné certifie conforme à la minute " & _
        " la présente copie, transmise au service de la publicité foncière sur support électronique " & _
        " (article 37 du décret de 1971 modifié) et destinée à recevoir la mention de publication. " & _
        "Il garantit aussi que les données structurées qui sont extraites de la copie sur support " & _
        "électronique sont conformes aux informations figurant dans la minute."

        ' Runs after the pass that filled the global mention buffers and flags.
        Call WriteMention()

        ' The multidisposition file is removed and recreated empty only when the flag was set, so
        ' after this call it exists only when a multidisposition clause was met.
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\multidisposition.txt") Then
            System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\multidisposition.txt")
        End If
        If gMultidisposition <> 0 Then
            Authentic.Utile.FileHelper.SetFic("C:\Pelvimex\Authentic\Fichiers\multidisposition.txt", "")
        End If

        If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\DomicileElu.txt") Then
            System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\DomicileElu.txt")
        End If

        ' DomicileElu.txt is rewritten every time, with FileMode.Create truncating it. With no
        ' domicile text collected, Texterefmultidisposition is Nothing and the file is left empty.
        F = System.IO.File.Open("C:\Pelvimex\Authentic\Fichiers\DomicileElu.txt", System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
        S1 = New System.IO.StreamWriter(F)
        S1.Write(Texterefmultidisposition)
        S1.Close()

        Return TexteActe

    End Function

#End Region

    ''' <summary>
    ''' Puts the paragraph where the parameter file sends its clause. Part 1: the sections of the
    ''' normalised part in their order, 1 date and drafter to 12 closing mention and 13 references
    ''' at the end, section 6 being the paragraphs of the other operations to publish. Part 2, or
    ''' section -1: the second part, section 2 the parties' identity certificate, 3 its closing
    ''' paragraphs, any other its body. courpar counts the paragraphs placed.
    ''' </summary>
    Sub AffectPartie2009100pc(ByVal NumSection As clausesectionNumSectionTeleActe, ByVal NumPartie As clausesectionNumPartieTeleActe,
                              ByRef TAActe As TexteActe2009, ByRef CurPara As Paragraphe, ByRef courpar As Integer, ByVal PartieCour As Integer)
        ' courpar counts every call, including those whose section matches no case below.
        courpar += 1
        ' Part 2 sends any section to the second part, and section -1 sends the paragraph there
        ' from any part. Such paragraphs are marked not normalised; the others are marked
        ' normalised.
        If NumPartie = clausesectionNumPartieTeleActe.Item2 OrElse NumSection = clausesectionNumSectionTeleActe.ItemMoins1 Then
            CurPara.normalise = bool.non
            ' deuxiemepartie is created on first use, so it exists after any paragraph of part 2
            ' has been filed.
            If TAActe.deuxiemepartie Is Nothing Then TAActe.deuxiemepartie = New TexteActeDeuxiemepartie
            With TAActe.deuxiemepartie
                Select Case NumSection
                    Case clausesectionNumSectionTeleActe.Item2
                        AffectSection(.certificatidentiteparties, CurPara)
                    Case clausesectionNumSectionTeleActe.Item3
                        AffectSection(.par1, CurPara)
                    Case Else
                        AffectSection(.par, CurPara)
                End Select
            End With
        Else
            CurPara.normalise = bool.oui
            With TAActe.partienormalisee
                ' In part 1, a section outside 1 to 13 matches no case: the paragraph is marked
                ' normalised and counted but stored nowhere, so text added to it never reaches the
                ' act.
                Select Case CInt(NumSection)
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
                        ' These paragraphs live in a sub-object rather than a plain array, so the
                        ' holder is created before the first one is filed.
                        If .autresoperationsapublier Is Nothing Then .autresoperationsapublier = New Partie_normaliseeAutresoperationsapublier
                        AffectSection(.autresoperationsapublier.par, CurPara)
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
                    Case 13
                        AffectSection(.renvoisinfine, CurPara)
                End Select
            End With
        End If
    End Sub
End Module
