' Turns a deed's cadastral parcel variables into printable tables, and also loads the calculation
' definitions and converts a surveyor's parcel file into property rows. GetCadastreFrt and
' GetOneCadastreFrt build the tables as objects in a RichTextFormat document. GetCadastre and
' GetOneCadastre return them as RTF text spliced from template files. Both cadastre paths run the
' same steps: load the 41 row variables, add any missing commune (43_) entries, group rows by
' distinct commune value, then print the rows without a volume (42_) as one table and the rows of
' each volume under their own heading, with areas summed into 51/52/53 totals before each table
' call. ChargeFicCalcul fills the gTab* arrays that IsVarFromCalcul searches, so it must run
' before it, and ConvGeometre writes rows under the same 41 to 50 codes that the cadastre methods
' look up.
Imports VB = Microsoft.VisualBasic
Imports Common.Logging

Imports Authentic.Outils
Imports Authentic.Notariat.Immeubles
Imports Authentic.Rao.Word.ModDalvanex
Imports Authentic.Rao.IO.Text.RichText
Imports Authentic.Utile.Design

''' <summary>
''' Module-level state is limited to the logger and the calculation tables below. The cadastre
''' methods work only on locals, their parameters and the rtf document.
''' </summary>
Module ModCalcul

    Private log As ILog = LogManager.GetLogger(GetType(ModCalcul))

    ''' <summary>
    ''' Index of the last loaded calculation, not a count. ChargeFicCalcul sets it to -1 before
    ''' reading, so -1 means none and the loops over the four arrays run 0 To gNbCalcul.
    ''' </summary>
    Public gNbCalcul As Integer
    ''' <summary>
    ''' Calculation numbers, taken from the text between "&lt;CALCUL-" and the first "&gt;" of each
    ''' line. An entry has the same index here as in the three arrays below.
    ''' </summary>
    Public gTabNumCalcul() As String
    ''' <summary>
    ''' Calculation result names, each stored by ChargeFicCalcul with a "$$$" prefix in front of the
    ''' trimmed text between "&gt;" and "=". IsVarFromCalcul skips the entries that start with that
    ''' prefix.
    ''' </summary>
    Public gTabVarCalcul() As String
    ''' <summary>
    ''' Set to an empty string for each calculation as it is loaded.
    ''' </summary>
    Public gTabVarCalculIdx() As String
    ''' <summary>
    ''' Operand names of each calculation as a list in which every name is followed by ";", e.g.
    ''' "A;B;". Whole-integer constants are removed from it, and IsVarFromCalcul splits it back on
    ''' ";".
    ''' </summary>
    Public gTabVarCalculVar() As String


    ''' <summary>
    ''' Appends to the last section of rtf the cadastre of the rows under aRacineVar &amp;
    ''' aCentaireVar &amp; "41" &amp; aFinVar, one commune and volume block at a time. Each block
    ''' becomes a table through GetOneCadastreFrt, preceded where needed by a "Commune de" or volume
    ''' heading paragraph. When the loop appends no paragraph at all, one table of every row is
    ''' written instead.
    ''' </summary>
    Public Sub GetCadastreFrt(ByRef rtf As RichTextFormat, ByVal arVBATabNomVar() As String, ByRef arVBATabValVar() As String, _
                          ByVal aRacineVar As String, ByVal aCentaireVar As String, ByVal aFinVar As String)

        '---- Variables locales 
        Dim aPosCommune As Integer, aPosFin As Integer, aPosVol As Integer, m As Integer, o As Integer, s As Integer
        Dim x As Integer, aPosRacine As Integer, aPosSep As Integer, aIdxCommune As Integer
        Dim arVBATabParam3(0) As String, ligne As String
        Dim aNbVol As Integer, aLigneVol() As String
        Dim arVBATabMotClef1(0) As String
        Dim arVBATabMotClef2(0) As String
        Dim arVBATabMotClef3(0) As String
        Dim arBufClef1(0) As String
        Dim arBufClef2(0) As String
        Dim arBufClef3(0) As String
        Dim arBufVal(0) As String

        Dim para As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TextParagraph
        Dim fmt As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.FormattingGroup
        '----

        Dim sect = rtf.Document.Sections.Last()

        Dim fmtc As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.FormattingGroup

        '-- On saut une ligne
        fmtc = sect.TrailingFormat.Copy
        ' The blank paragraph appended next carries hidden character formatting. The Normal style,
        ' visible again, is then made the trailing format so that the headings and text added
        ' afterwards show.
        fmtc.CharacterFormatting.Visible = False
        sect.TrailingFormat = fmtc
        sect.AppendTextParagraph()
        ' Baseline paragraph count taken right after the separator. It is compared with the count
        ' at the end to decide whether the fallback table is needed.
        Dim aNbParaInit As Integer = sect.Paragraphs.Count()

        fmt = rtf.Header.StyleSheet.BuiltInStyles.Normal.InstantiateFormat
        fmt.CharacterFormatting.Visible = True
        sect.TrailingFormat = fmt

        '-- Rechercher l'éventuelle balise de fin 
        Dim arVBATabParam30(0) As String
        Dim arVBATabMotClef10(0) As String
        Dim arVBATabMotClef20(0) As String
        Dim arVBATabMotClef30(0) As String
        ' The variable aRacineVar & "30" & aFinVar is read on its own. Its arVBATabMotClef20 slot
        ' is the argument position that holds values in the call below, and it supplies the value
        ' given to the commune entries added further down.
        arVBATabParam30(0) = aRacineVar & "30" & aFinVar
        Call VBGetTabVarFromC(arVBATabParam30, arVBATabMotClef10, arVBATabMotClef20, arVBATabMotClef30, 0, 0)

        '---- Charger les lignes 41 c'est à dire les géographes
        arVBATabMotClef1(0) = aRacineVar & aCentaireVar & "41" & aFinVar
        ' Fetches every variable matching the 41 row pattern. From here on, arVBATabMotClef1,
        ' arVBATabMotClef2, arVBATabMotClef3 and arVBATabParam3 are used as parallel arrays of
        ' names, states, values and a fourth attribute, and every step that grows one of them
        ' grows all four.
        Call VBGetTabVarFromC(arVBATabMotClef1, arVBATabMotClef2, arVBATabMotClef3, arVBATabParam3, 1, 0)

        '------------------------
        '-- CAS MULTI COMMUNES --
        '------------------------
        Dim aNbCommune As Integer
        Dim acommuneLigne() As String
        ' aNbCommune is the last used index of acommuneLigne, -1 while nothing is counted. The
        ' array starts with one empty slot, so a first commune whose value is empty is already
        ' found there and is not counted.
        aNbCommune = -1
        ReDim acommuneLigne(0)
        acommuneLigne(0) = ""

        '-- Véréfier que pour la dernière commune il y a bien un numéro d'immeuble
        '---- Si le Patrimoine est rempli avec uniquement une ou plusieurs natures dans un Lot,
        '---- il ne serait pas normal que le numéro du lot ne soit pas rempli à -43_ suivant
        Dim aNumLot As String, aNomVarNew As String
        ' Each row whose name splits into exactly three parts on "_" must have a commune entry,
        ' and one is appended when it is missing. The For bound is evaluated once on entry, so the
        ' entries appended inside the loop are not visited again.
        For o = 0 To arVBATabMotClef1.Length - 1
            If Authentic.Utile.StringEx.Split(arVBATabMotClef1(o), "_", StringSplitOptions.None).Length = 3 Then
                ' The lot part is the text before the first "_" and the row part is the text after
                ' the last "_". Example: "R_46_7" with aCentaireVar empty gives aNumLot "R" and
                ' aNomVarNew "7", so the code looks for "R_43_7".
                aNumLot = arVBATabMotClef1(o).Substring(0, arVBATabMotClef1(o).IndexOf("_"))
                aNomVarNew = arVBATabMotClef1(o).Substring(arVBATabMotClef1(o).LastIndexOf("_") + 1)
                If Array.IndexOf(arVBATabMotClef1, aNumLot & "_" & aCentaireVar & "43_" & aNomVarNew) < 0 Then
                    ' All four arrays grow by one together, which keeps the index shared by name,
                    ' state, value and attribute aligned. The new entry copies the state and
                    ' attribute of the row that triggered it.
                    ReDim Preserve arVBATabMotClef1(arVBATabMotClef1.Length)
                    ReDim Preserve arVBATabMotClef2(arVBATabMotClef2.Length)
                    ReDim Preserve arVBATabMotClef3(arVBATabMotClef3.Length)
                    ReDim Preserve arVBATabParam3(arVBATabParam3.Length)
                    arVBATabMotClef1(arVBATabMotClef1.Length - 1) = aNumLot & "_" & aCentaireVar & "43_" & aNomVarNew
                    arVBATabMotClef2(arVBATabMotClef2.Length - 1) = arVBATabMotClef2(o)
                    ' The added commune entry takes its value from the 30 marker read above, not
                    ' from the row itself.
                    arVBATabMotClef3(arVBATabMotClef3.Length - 1) = arVBATabMotClef20(0)
                    arVBATabParam3(arVBATabParam3.Length - 1) = arVBATabParam3(o)
                End If
            End If
        Next

        '---- Compter combien il y a de communes différentes
        For o = 0 To arVBATabMotClef1.Length - 1
            ' Distinct commune values come from the 43_ entries that also contain aFinVar. A value
            ' already in acommuneLigne is skipped, so each commune is printed once.
            aPosCommune = arVBATabMotClef1(o).IndexOf(aRacineVar & aCentaireVar & "43_")
            If aPosCommune > -1 Then
                aPosFin = arVBATabMotClef1(o).IndexOf(aFinVar)
                If aPosFin > -1 Then
                    '-------
                    If Array.IndexOf(acommuneLigne, arVBATabMotClef3(o)) < 0 Then
                        ' When the first distinct value is counted, aNbCommune becomes 0 and the
                        ' value overwrites the initial empty slot.
                        aNbCommune = aNbCommune + 1
                        ReDim Preserve acommuneLigne(aNbCommune)
                        ' An empty commune value is moved to the front by shifting the others
                        ' right, so rows without a commune name print first. Example: for values
                        ' "", "A", "", "B", the first "" matches the initial slot and is skipped,
                        ' "A" fills slot 0, the next "" shifts to {"", "A"}, and "B" is appended,
                        ' ending with {"", "A", "B"} and aNbCommune 2.
                        If arVBATabMotClef3(o) = "" And aNbCommune > 0 Then
                            '------ Ajouter en tête de la variable pour avoir les commune sans adresse avant celles avec adresse
                            For s = aNbCommune To 1 Step -1
                                acommuneLigne(s) = acommuneLigne(s - 1)
                            Next
                            acommuneLigne(0) = arVBATabMotClef3(o)
                        Else
                            acommuneLigne(aNbCommune) = arVBATabMotClef3(o)
                        End If
                    End If
                End If
            End If
        Next

        Dim arNumLigneVarNonVide() As String
        Dim arBufClefVarNonVide2() As String
        Dim arBufValVarNonVide() As String
        Dim arBufClefLot() As String

        ' One pass per commune. When every commune value is empty, aNbCommune stays -1, this loop
        ' does not run, and the fallback after it writes a single table.
        For m = 0 To aNbCommune
            '------------------
            '-- CAS MONO VOL --
            '------------------
            ReDim arBufClef1(0)
            ReDim arBufClef2(0)
            ReDim arBufVal(0)
            ReDim arBufClef3(0)
            ' x is the last filled index of the four buffers, which are reset to one empty slot
            ' for each commune. If no row matches, they keep that single empty entry.
            x = -1
            For o = 0 To arVBATabMotClef1.Length - 1
                ' Entries whose state is "4" are left out of every buffer, and so out of every
                ' table built from them.
                If arVBATabMotClef2(o) <> "4" Then
                    aPosRacine = arVBATabMotClef1(o).IndexOf(aRacineVar)
                    If aPosRacine > -1 Then
                        aPosFin = arVBATabMotClef1(o).IndexOf(aFinVar)
                        If aPosFin > -1 Then
                            ' The row key is the text between the first "_" after aRacineVar and
                            ' the first aFinVar. A row is kept when the 43_ entry with the same
                            ' key holds the value of the commune being printed.
                            aPosSep = arVBATabMotClef1(o).IndexOf("_", aPosRacine + aRacineVar.Length)
                            If aPosSep > -1 Then
                                '-------
                                ligne = arVBATabMotClef1(o).Substring(aPosSep + 1, aPosFin - aPosSep - 1)
                                ' Example: with aCentaireVar empty, the name aRacineVar & "46_3" &
                                ' aFinVar has key "3", and its commune is the value of aRacineVar
                                ' & "43_3" & aFinVar.
                                aIdxCommune = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "43_" & ligne & aFinVar)
                                If arVBATabMotClef3(aIdxCommune) = acommuneLigne(m) Then
                                    '---------
                                    x = x + 1
                                    ReDim Preserve arBufClef1(x)
                                    ReDim Preserve arBufClef2(x)
                                    ReDim Preserve arBufVal(x)
                                    ReDim Preserve arBufClef3(x)
                                    arBufClef1(x) = arVBATabMotClef1(o)
                                    arBufClef2(x) = arVBATabMotClef2(o)
                                    ' The buffers do not follow the order of the source arrays:
                                    ' arBufVal receives the value and arBufClef3 the fourth
                                    ' attribute. GetOneCadastreFrt is later given arBufVal as its
                                    ' value array.
                                    arBufVal(x) = arVBATabMotClef3(o)
                                    arBufClef3(x) = arVBATabParam3(o)
                                End If
                            End If
                        End If
                    End If
                End If

            Next

            ' The first commune gets a heading only when there are several communes and its name
            ' is not empty. Because the empty name is sorted first, a nameless first group prints
            ' its tables with no heading.
            If m = 0 Then
                If aNbCommune > 0 Then
                    If acommuneLigne(m) <> "" Then
                        '-- On saute une ligne
                        fmt = rtf.Header.StyleSheet.BuiltInStyles.Normal.InstantiateFormat
                        para = sect.AppendTextParagraph()
                        para.LeadingFormat = fmt

                        sect.AppendText("Commune de " & acommuneLigne(m))
                    End If
                End If
            Else
                '-- On saute une ligne
                fmt = rtf.Header.StyleSheet.BuiltInStyles.Normal.InstantiateFormat
                ' Each later commune gets two paragraphs before its heading, leaving a blank line
                ' after the previous commune's tables.
                para = sect.AppendTextParagraph()
                para.LeadingFormat = fmt

                '-- On saute une ligne
                para = sect.AppendTextParagraph()
                sect.AppendText("Commune de " & acommuneLigne(m))
            End If

            '--------------------------
            '-- CAS MONO-COMMUNE --
            '--------------------------

            aNbVol = 1
            ' aLigneVol(0) is an empty sentinel. Volumes are stored from index 1 and aNbVol is
            ' their count plus one, so an empty 42_ value matches the sentinel and never forms a
            ' volume of its own.
            ReDim aLigneVol(0)
            aLigneVol(0) = ""
            For o = 0 To arBufClef1.Length - 1
                aPosVol = arBufClef1(o).IndexOf(aRacineVar & aCentaireVar & "42_")
                If aPosVol > -1 Then
                    aPosFin = arBufClef1(o).IndexOf(aFinVar)
                    If aPosFin > -1 Then
                        '-------
                        If Array.IndexOf(aLigneVol, arBufVal(o)) < 0 Then
                            '---------
                            ReDim Preserve aLigneVol(aNbVol)
                            aLigneVol(aNbVol) = arBufVal(o)
                            aNbVol = aNbVol + 1
                        End If
                    End If
                End If
            Next

            '-- Trier les volumes dans l'ordre
            Dim Ctrl As String
            Try
                ' Exchange sort of indexes 1 to aNbVol - 1 that leaves the sentinel in place. The
                ' comparison is on strings, so volume "10" sorts before "9".
                For s = 1 To aNbVol - 2
                    For x = s + 1 To aNbVol - 1
                        If aLigneVol(s) > aLigneVol(x) Then
                            Ctrl = aLigneVol(s)
                            aLigneVol(s) = aLigneVol(x)
                            aLigneVol(x) = Ctrl
                        End If
                    Next
                Next

            Catch ex As Exception

            End Try

            '-- Compter combien il y a de volumes différents
            Dim aLigneVolCu As ArrayList
            Dim aLigneVolTemp As Cadastre
            Dim ai As Integer
            '-- Tableau des parcelles cadastrales à utiliser
            aLigneVolCu = New ArrayList

            '----------------------------------
            '-- Recherche des parcelles à mettre dans le tableau final
            For o = 0 To arVBATabMotClef1.Length - 1
                If arVBATabMotClef2(o) <> "4" Then
                    ' Unlike the buffers, this scans the rows of every commune. Each name that
                    ' contains "_42" after its first character gives a Cadastre record of its
                    ' row's volume (42), prefix (45), section (46) and number (47), with an empty
                    ' string standing for any missing entry.
                    If arVBATabMotClef1(o).IndexOf("_42") > 0 Then
                        aPosRacine = arVBATabMotClef1(o).IndexOf(aRacineVar)
                        If aPosRacine > -1 Then
                            aPosFin = arVBATabMotClef1(o).IndexOf(aFinVar)
                            If aPosFin > -1 Then
                                aPosSep = arVBATabMotClef1(o).IndexOf("_", aPosRacine + aRacineVar.Length)
                                If aPosSep > -1 Then
                                    aLigneVolTemp = New Cadastre
                                    aNomVarNew = arVBATabMotClef1(o).Substring(aPosSep + 1, aPosFin - aPosSep - 1)
                                    ai = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "42_" & aNomVarNew & aFinVar)
                                    If ai = -1 Then
                                        aLigneVolTemp.Volume = ""
                                    Else
                                        aLigneVolTemp.Volume = arVBATabMotClef3(ai)
                                    End If

                                    ai = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "45_" & aNomVarNew & aFinVar)
                                    If ai = -1 Then
                                        aLigneVolTemp.Prefixe = ""
                                    Else
                                        aLigneVolTemp.Prefixe = arVBATabMotClef3(ai)
                                    End If

                                    ai = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "46_" & aNomVarNew & aFinVar)
                                    If ai = -1 Then
                                        aLigneVolTemp.Section = ""
                                    Else
                                        aLigneVolTemp.Section = arVBATabMotClef3(ai)
                                    End If

                                    ai = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "47_" & aNomVarNew & aFinVar)
                                    If ai = -1 Then
                                        aLigneVolTemp.NumeroSection = ""
                                    Else
                                        aLigneVolTemp.NumeroSection = arVBATabMotClef3(ai)
                                    End If
                                    aLigneVolCu.Add(aLigneVolTemp)

                                End If
                            End If
                        End If
                    End If
                End If
            Next

            '-- Si tous les lots sont dans tous les volumes, pas besoin de les lister, sauf s'il y a plus de 2 volumes
            Dim aMemeLotDansTousLesVolumes As Boolean = False
            Dim aVolCmp As String = ""
            Dim aLotTrouve As Boolean = False

            ' aNbVol counts the sentinel, so this test passes only from two distinct volumes
            ' upward. The flag stays True only if each record has, in every other volume, a record
            ' with the same section, prefix and number; the first record without such a match
            ' clears the flag and ends both loops.
            If aNbVol > 2 Then
                aMemeLotDansTousLesVolumes = True
                For Each aLotCu As Cadastre In aLigneVolCu
                    For o = 1 To aNbVol - 1
                        aVolCmp = aLigneVol(o)
                        aLotTrouve = False
                        ' A record is never compared against its own volume, so a parcel only
                        ' needs matches in the other volumes.
                        If aLotCu.Volume <> aVolCmp Then
                            For Each aLotCu2 As Cadastre In aLigneVolCu
                                If aLotCu2.Volume = aVolCmp Then
                                    If aLotCu2.Section = aLotCu.Section And aLotCu2.Prefixe = aLotCu.Prefixe And aLotCu2.NumeroSection = aLotCu.NumeroSection Then
                                        aLotTrouve = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If aLotTrouve = False Then
                                aMemeLotDansTousLesVolumes = False
                                Exit For
                            End If
                        End If
                    Next
                    If aMemeLotDansTousLesVolumes = False Then Exit For
                Next
            End If

            '--------------------------------
            '-- Boucle sur les volumes
            Dim aNbVarNonVide As Integer = 0
            Dim aNbSurfHa As Integer = 0

            ' First table of the commune: the buffer rows that have no 42_ entry under their key,
            ' that is, parcels outside any volume.
            For o = 0 To arBufClef1.Length - 1
                If arBufClef2(o) <> "4" Then
                    aPosRacine = arBufClef1(o).IndexOf(aRacineVar)
                    If aPosRacine > -1 Then
                        aPosFin = arBufClef1(o).IndexOf(aFinVar)
                        If aPosFin > -1 Then
                            aPosSep = arBufClef1(o).IndexOf("_", aPosRacine + aRacineVar.Length)
                            If aPosSep > -1 Then
                                '----------
                                ligne = arBufClef1(o).Substring(aPosSep + 1, aPosFin - aPosSep - 1)
                                If Array.IndexOf(arBufClef1, aRacineVar & aCentaireVar & "42_" & ligne & aFinVar) < 0 Then
                                    '-- Cas info non multi vol
                                    '-- On verifie s'il n'y a pas la variable avant d'en rajouter
                                    ai = 0
                                    ' The duplicate search is skipped for the first entry because
                                    ' arNumLigneVarNonVide is still Nothing on the first commune,
                                    ' and Array.IndexOf throws on a null array. On later communes
                                    ' aNbVarNonVide restarts at 0, and ReDim Preserve cuts the
                                    ' arrays back as entries are stored.
                                    If aNbVarNonVide = 0 Then
                                        ai = 1
                                    Else
                                        If Array.IndexOf(arNumLigneVarNonVide, arBufClef1(o)) < 0 Then
                                            ai = 1
                                        End If
                                    End If

                                    If ai = 1 Then
                                        ReDim Preserve arNumLigneVarNonVide(aNbVarNonVide)
                                        ReDim Preserve arBufClefVarNonVide2(aNbVarNonVide)
                                        ReDim Preserve arBufValVarNonVide(aNbVarNonVide)
                                        arNumLigneVarNonVide(aNbVarNonVide) = arBufClef1(o)
                                        arBufClefVarNonVide2(aNbVarNonVide) = arBufClef2(o)
                                        arBufValVarNonVide(aNbVarNonVide) = arBufVal(o)
                                        aNbVarNonVide = aNbVarNonVide + 1

                                        '-- On récupère la surface
                                        If arBufClef1(o).IndexOf("_" & aCentaireVar & "48_") > -1 Then
                                            ' Areas add up in centiares: hectares times 10000
                                            ' after removing "." separators, ares times 100, and
                                            ' centiares as they are. Values must convert with
                                            ' CInt. Example: 1 ha, 15 a, 30 ca gives 10000 + 1500
                                            ' + 30 = 11530.
                                            If arBufVal(o) <> "" Then
                                                aNbSurfHa = aNbSurfHa + (CInt(arBufVal(o).Replace(".", "")) * 10000)
                                            End If
                                        End If
                                        If arBufClef1(o).IndexOf("_" & aCentaireVar & "49_") > -1 Then
                                            If arBufVal(o) <> "" Then
                                                aNbSurfHa = aNbSurfHa + (CInt(arBufVal(o)) * 100)
                                            End If
                                        End If
                                        If arBufClef1(o).IndexOf("_" & aCentaireVar & "50_") > -1 Then
                                            If arBufVal(o) <> "" Then
                                                aNbSurfHa = aNbSurfHa + CInt(arBufVal(o))
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' Three total entries are appended after the rows under the 51, 52 and 53 names with
            ' an empty state, and GetOneCadastreFrt prints them in its total line. This happens
            ' only when at least one row was kept.
            If aNbVarNonVide > 0 Then
                ReDim Preserve arNumLigneVarNonVide(aNbVarNonVide + 2)
                ReDim Preserve arBufClefVarNonVide2(aNbVarNonVide + 2)
                ReDim Preserve arBufValVarNonVide(aNbVarNonVide + 2)

                arNumLigneVarNonVide(aNbVarNonVide) = aRacineVar & aCentaireVar & "51" & aFinVar
                arBufClefVarNonVide2(aNbVarNonVide) = ""
                ' Int applied to the Double division floors it, so 11530 splits as 1 ha with
                ' remainder 1530, then 15 a, leaving 30 ca.
                arBufValVarNonVide(aNbVarNonVide) = Int(aNbSurfHa / 10000)
                aNbSurfHa = aNbSurfHa - (Int(aNbSurfHa / 10000) * 10000)

                arNumLigneVarNonVide(aNbVarNonVide + 1) = aRacineVar & aCentaireVar & "52" & aFinVar
                arBufClefVarNonVide2(aNbVarNonVide + 1) = ""
                arBufValVarNonVide(aNbVarNonVide + 1) = Int(aNbSurfHa / 100)
                aNbSurfHa = aNbSurfHa - (Int(aNbSurfHa / 100) * 100)

                arNumLigneVarNonVide(aNbVarNonVide + 2) = aRacineVar & aCentaireVar & "53" & aFinVar
                arBufClefVarNonVide2(aNbVarNonVide + 2) = ""
                arBufValVarNonVide(aNbVarNonVide + 2) = aNbSurfHa
                aNbVarNonVide = aNbVarNonVide + 3

                ' This table holds only the current commune's rows that have no volume.
                Call GetOneCadastreFrt(rtf, arNumLigneVarNonVide, arBufClefVarNonVide2, arBufValVarNonVide, aRacineVar, aCentaireVar, aFinVar)

            End If

            '--------------------------------
            '-- Boucle sur les volumes
            For o = 1 To aNbVol - 1
                ' For each volume, aNbLot counts the distinct lot keys of the 42_ entries whose
                ' value is that volume. arBufClefLot is reused across volumes and is cut back by
                ' ReDim Preserve as keys are stored again.
                Dim aNbLot As Integer = 0
                For ai = 0 To arBufClef1.Length - 1
                    If arBufClef2(ai) <> "4" Then
                        aPosVol = arBufClef1(ai).IndexOf(aRacineVar & aCentaireVar & "42_")
                        If aPosVol > -1 Then
                            aPosFin = arBufClef1(ai).IndexOf(aFinVar)
                            If aPosFin > -1 Then
                                If arBufVal(ai) = aLigneVol(o) Then
                                    '-- On récupère le numero de lot
                                    aPosCommune = arBufClef1(ai).IndexOf("_" & aCentaireVar & "42_")
                                    ' The key starts four characters after the "_" & aCentaireVar
                                    ' & "42_" match, which is the length of "_42_" when
                                    ' aCentaireVar is empty. Example: "..._42_5" followed by
                                    ' aFinVar gives "5".
                                    ligne = arBufClef1(ai).Substring(aPosCommune + 4, aPosFin - aPosCommune - 4)

                                    ' The first key is stored without a search because
                                    ' arBufClefLot may still be Nothing at that point.
                                    If aNbLot = 0 Then
                                        ReDim Preserve arBufClefLot(aNbLot)
                                        arBufClefLot(aNbLot) = ligne
                                        aNbLot = aNbLot + 1
                                    Else
                                        If Array.IndexOf(arBufClefLot, ligne) < 0 Then
                                            ReDim Preserve arBufClefLot(aNbLot)
                                            arBufClefLot(aNbLot) = ligne
                                            aNbLot = aNbLot + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                '-- Rechercher les surface totale de chaque lot
                aNbVarNonVide = 0
                aNbSurfHa = 0
                For aj = 0 To aNbLot - 1
                    Dim AjoutHa As Integer = 0
                    Dim AjoutAr As Integer = 0
                    Dim AjoutCa As Integer = 0
                    For ak = 0 To arBufClef1.Length - 1
                        If arBufClef1(ak).IndexOf(aRacineVar) > -1 Then
                            ' Every buffer entry whose name contains "_" & key & aFinVar joins the
                            ' volume's table, whatever its code. Example: key "5" brings in that
                            ' lot's 45_5, 46_5 and 48_5 entries together.
                            aPosFin = arBufClef1(ak).IndexOf("_" & arBufClefLot(aj) & aFinVar)
                            If aPosFin > -1 Then
                                '-----------
                                ReDim Preserve arNumLigneVarNonVide(aNbVarNonVide)
                                ReDim Preserve arBufClefVarNonVide2(aNbVarNonVide)
                                ReDim Preserve arBufValVarNonVide(aNbVarNonVide)
                                arNumLigneVarNonVide(aNbVarNonVide) = arBufClef1(ak)
                                arBufClefVarNonVide2(aNbVarNonVide) = arBufClef2(ak)
                                arBufValVarNonVide(aNbVarNonVide) = arBufVal(ak)
                                aNbVarNonVide = aNbVarNonVide + 1

                                '-- On récupère la surface
                                If arBufClef1(ak).IndexOf("_" & aCentaireVar & "48_") > -1 And AjoutHa = 0 Then
                                    ' The AjoutHa, AjoutAr and AjoutCa flags let each lot add at
                                    ' most one hectare value, one are value and one centiare
                                    ' value, the first one met. Unlike the sum for rows without a
                                    ' volume, the hectare text here is converted without removing
                                    ' ".".
                                    AjoutHa = 1
                                    If arBufVal(ak) <> "" Then
                                        aNbSurfHa = aNbSurfHa + (CInt(arBufVal(ak)) * 10000)
                                    End If
                                End If
                                If arBufClef1(ak).IndexOf("_" & aCentaireVar & "49_") > -1 And AjoutAr = 0 Then
                                    AjoutAr = 1
                                    If arBufVal(ak) <> "" Then
                                        aNbSurfHa = aNbSurfHa + (CInt(arBufVal(ak)) * 100)
                                    End If
                                End If
                                If arBufClef1(ak).IndexOf("_" & aCentaireVar & "50_") > -1 And AjoutCa = 0 Then
                                    AjoutCa = 1
                                    If arBufVal(ak) <> "" Then
                                        aNbSurfHa = aNbSurfHa + CInt(arBufVal(ak))
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

                ' Totals are appended exactly as for the rows without a volume, here over the lots
                ' of the current volume only.
                If aNbVarNonVide > 0 Then
                    ReDim Preserve arNumLigneVarNonVide(aNbVarNonVide + 2)
                    ReDim Preserve arBufClefVarNonVide2(aNbVarNonVide + 2)
                    ReDim Preserve arBufValVarNonVide(aNbVarNonVide + 2)

                    arNumLigneVarNonVide(aNbVarNonVide) = aRacineVar & aCentaireVar & "51" & aFinVar
                    arBufClefVarNonVide2(aNbVarNonVide) = ""
                    arBufValVarNonVide(aNbVarNonVide) = Int(aNbSurfHa / 10000)
                    aNbSurfHa = aNbSurfHa - (Int(aNbSurfHa / 10000) * 10000)

                    arNumLigneVarNonVide(aNbVarNonVide + 1) = aRacineVar & aCentaireVar & "52" & aFinVar
                    arBufClefVarNonVide2(aNbVarNonVide + 1) = ""
                    arBufValVarNonVide(aNbVarNonVide + 1) = Int(aNbSurfHa / 100)
                    aNbSurfHa = aNbSurfHa - (Int(aNbSurfHa / 100) * 100)

                    arNumLigneVarNonVide(aNbVarNonVide + 2) = aRacineVar & aCentaireVar & "53" & aFinVar
                    arBufClefVarNonVide2(aNbVarNonVide + 2) = ""
                    arBufValVarNonVide(aNbVarNonVide + 2) = aNbSurfHa
                    aNbVarNonVide = aNbVarNonVide + 3

                    ' When every parcel appears in every volume, one heading lists all the volumes
                    ' and only the first volume's table is printed. Exit For then skips the
                    ' remaining volumes.
                    If aMemeLotDansTousLesVolumes = True Then
                        fmt = rtf.Header.StyleSheet.BuiltInStyles.Normal.InstantiateFormat
                        para = sect.AppendTextParagraph()
                        para.LeadingFormat = fmt

                        sect.AppendText("Pour les volumes numéro ")

                        ' Example: volumes "A", "B" and "C" (aNbVol 4) give "A, " from this loop
                        ' and then "B et C". With two volumes the loop is empty and only "A et B"
                        ' is written.
                        For ai = 1 To aNbVol - 3
                            sect.AppendText(aLigneVol(ai) & ", ")
                        Next
                        sect.AppendText(aLigneVol(aNbVol - 2) & " et " & aLigneVol(aNbVol - 1) & vbCrLf)

                        Call GetOneCadastreFrt(rtf, arNumLigneVarNonVide, arBufClefVarNonVide2, arBufValVarNonVide, aRacineVar, aCentaireVar, aFinVar)
                        Exit For
                    Else
                        fmt = rtf.Header.StyleSheet.BuiltInStyles.Normal.InstantiateFormat
                        para = sect.AppendTextParagraph()
                        para.LeadingFormat = fmt

                        ' Otherwise each volume gets its own heading paragraph followed by its own
                        ' table.
                        sect.AppendText("Dans le volume n° " & aLigneVol(o))

                        Call GetOneCadastreFrt(rtf, arNumLigneVarNonVide, arBufClefVarNonVide2, arBufValVarNonVide, aRacineVar, aCentaireVar, aFinVar)
                    End If
                End If
            Next
        Next m

        ' Fallback when the loop added no paragraph: the full arrays, including the state "4"
        ' entries that GetOneCadastreFrt filters itself and the added commune entries, are printed
        ' as one table.
        If sect.Paragraphs.Count() = aNbParaInit Then
            Call GetOneCadastreFrt(rtf, arVBATabMotClef1, arVBATabMotClef2, arVBATabMotClef3, aRacineVar, aCentaireVar, aFinVar)
        End If

    End Sub


    ''' <summary>
    ''' Appends one bordered table to the last section of rtf: a shaded header, one line per
    ''' distinct row key, and a total line. The three arrays are parallel and must be the same
    ''' length. Entries with state "4" do not define rows, but lookups by name search the whole name
    ''' array.
    ''' </summary>
    Public Sub GetOneCadastreFrt(ByRef rtf As Authentic.Rao.IO.Text.RichText.RichTextFormat, ByVal aVBATabNomVar() As String, ByRef aVBATabEtatVar() As String, ByRef aVBATabValVar() As String, _
                                ByVal aRacineVar As String, ByVal aCentaireVar As String, ByVal aFinVar As String)


        '---- Variables locales 
        Dim ligne As String
        Dim o As Integer, x As Integer, y As Integer, aIdxVar As Integer
        Dim aIdxHa As Integer, aIdxAr As Integer, aIdxCa As Integer, aLigneRemplie As Integer, aSurf As Integer
        Dim aSurfTxt As String, aValHa As String, aValAr As String, aValCa As String
        Dim aPosRacine As Integer, aPosFin As Integer, aPosSep As Integer, aNumLigne As String

        Dim fmt As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.FormattingGroup
        Dim tabl As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph
        Dim rang As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.Row
        Dim cell As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.Cell
        Dim fmtc As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.CellFormattingGroup
        Dim fmtp As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.FormattingGroup
        Dim cell1 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.Cell
        Dim cell2 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.Cell
        Dim cell3 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.Cell
        Dim cell4 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.Cell
        Dim rang2 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.Row
        Dim fmtr2 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.FormattingGroup
        Dim fmtc2 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.CellFormattingGroup
        Dim fmtp2 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.FormattingGroup
        Dim aIndexDeb As Integer = 0
        Dim arVBATabMotClef10() As String

        '------ Compter combien de balise mot clef 4 il y a 
        Dim aNbBalise4 As Integer

        '---- Recherche des variables numeros de lot dans la ligne
        For o = 0 To aVBATabNomVar.Length - 1
            ' Row keys are collected in order of first appearance, each once. A key is the text
            ' between the first "_" after aRacineVar and the first aFinVar.
            If aVBATabEtatVar(o) <> "4" Then
                aPosRacine = aVBATabNomVar(o).IndexOf(aRacineVar)
                If aPosRacine > -1 Then
                    aPosFin = aVBATabNomVar(o).IndexOf(aFinVar)
                    If aPosFin > -1 Then
                        aPosSep = aVBATabNomVar(o).IndexOf("_", aPosRacine + aRacineVar.Length)
                        If aPosSep > -1 Then
                            aNumLigne = aVBATabNomVar(o).Substring(aPosSep + 1, aPosFin - aPosSep - 1)
                            ' The first key is stored without a search because arVBATabMotClef10
                            ' is still Nothing until then.
                            If aIndexDeb = 0 Then
                                ReDim Preserve arVBATabMotClef10(aIndexDeb)
                                arVBATabMotClef10(aIndexDeb) = aNumLigne
                                aIndexDeb = aIndexDeb + 1
                            Else
                                If Array.IndexOf(arVBATabMotClef10, aNumLigne) < 0 Then
                                    ReDim Preserve arVBATabMotClef10(aIndexDeb)
                                    arVBATabMotClef10(aIndexDeb) = aNumLigne
                                    aIndexDeb = aIndexDeb + 1
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' aNbBalise4 becomes 1 as soon as any row has a nature entry, which uses code 117_ when
        ' aCentaireVar is empty and 17_ otherwise. It switches the whole table to the layout with
        ' a nature column.
        aNbBalise4 = 0
        For o = 0 To aIndexDeb - 1
            ' Keys must convert with CInt. The lookup then uses the integer's text, so a key "03"
            ' is searched as "3".
            x = CInt(arVBATabMotClef10(o)) - 1

            If aCentaireVar = "" Then
                aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "117_" & Format(x + 1, "") & aFinVar)
            Else
                aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "17_" & Format(x + 1, "") & aFinVar)
            End If
            If aIdxVar >= 0 Then
                aNbBalise4 = 1
                Exit For
            End If
        Next

        If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\AVSPCadastreCompacte.txt") And gCmdArgs(0) = "SPROD" Then
            Developpeur.swalle.ToDo(Nothing, False)
        End If

        ' The table goes into the last section, after whatever the caller has already appended
        ' there.
        tabl = rtf.Document.Sections.LastOrDefault.AppendTableParagraph()
        rang = tabl.AppendRow()
        fmt = rang.Format.Copy
        fmt.TableFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.TableFormattingGroup.AlignmentKind.Left
        rang.Format = fmt

        '------------
        cell = rang.AppendCell()
        ' Widths change with the layout, but every row sums to 8272: the header is 775 + 1342 +
        ' 3001 + 1600 + 1554 with a nature column and 862 + 924 + 909 + 3808 + 1769 without one.
        fmtc = cell.CellFormat.Copy
        If aNbBalise4 = 1 Then
            fmtc.Width = 775
        Else
            fmtc.Width = 862
        End If
        fmtc.BackgroundPattern = 1
        ' Only the header cells are shaded; the data and total cells get borders only.
        fmtc.ShadingHundrethPercent = 2000
        fmtc.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        cell.CellFormat = fmtc
        fmtp = cell.LeadingFormat.Copy
        fmtp.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Center
        Developpeur.swalle.ToDo("FirstLineIndentation ne marche pas", False)
        fmtp.ParagraphFormatting.FirstLineIndentation = 0
        cell.LeadingFormat = fmtp
        cell.AppendText("Préfixe")

        cell1 = rang.AppendCell()
        fmtc = cell1.CellFormat.Copy
        If aNbBalise4 = 1 Then
            fmtc.Width = 1342
        Else
            fmtc.Width = 924
        End If
        fmtc.BackgroundPattern = 1
        fmtc.ShadingHundrethPercent = 2000
        fmtc.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        cell1.CellFormat = fmtc
        fmtp = cell1.LeadingFormat.Copy
        fmtp.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Center
        fmtp.ParagraphFormatting.FirstLineIndentation = 0
        cell1.LeadingFormat = fmtp
        ' In the nature layout, the header's second cell spans the data rows' section and number
        ' columns (635 + 707 = 1342). The header texts from there on therefore sit one cell to the
        ' left: address third, area fourth, nature fifth.
        If aNbBalise4 = 1 Then
            cell1.AppendText("Section et N°")
        Else
            cell1.AppendText("Section")
        End If

        cell2 = rang.AppendCell()
        fmtc = cell2.CellFormat.Copy
        If aNbBalise4 = 1 Then
            fmtc.Width = 3001
        Else
            fmtc.Width = 909
        End If
        fmtc.BackgroundPattern = 1
        fmtc.ShadingHundrethPercent = 2000
        fmtc.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        cell2.CellFormat = fmtc
        fmtp = cell2.LeadingFormat.Copy
        fmtp.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Center
        fmtp.ParagraphFormatting.FirstLineIndentation = 0
        cell2.LeadingFormat = fmtp
        If aNbBalise4 = 1 Then
            cell2.AppendText("Adresse ou lieudit")
        Else
            cell2.AppendText("N°")
        End If

        cell3 = rang.AppendCell()
        fmtc = cell3.CellFormat.Copy
        If aNbBalise4 = 1 Then
            fmtc.Width = 1600
        Else
            fmtc.Width = 3808
        End If
        fmtc.BackgroundPattern = 1
        fmtc.ShadingHundrethPercent = 2000
        fmtc.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        cell3.CellFormat = fmtc
        fmtp = cell3.LeadingFormat.Copy
        If aNbBalise4 = 1 Then
            fmtp.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Left
        Else
            fmtp.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Center
        End If
        fmtp.ParagraphFormatting.FirstLineIndentation = 0
        cell3.LeadingFormat = fmtp
        If aNbBalise4 = 1 Then
            cell3.AppendText("Contenance")
        Else
            cell3.AppendText("Adresse ou lieudit")
        End If

        cell4 = rang.AppendCell()
        fmtc = cell4.CellFormat.Copy
        If aNbBalise4 = 1 Then
            fmtc.Width = 1554
        Else
            fmtc.Width = 1769
        End If
        fmtc.BackgroundPattern = 1
        fmtc.ShadingHundrethPercent = 2000
        fmtc.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        cell4.CellFormat = fmtc
        fmtp = cell4.LeadingFormat.Copy
        fmtp.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Left
        fmtp.ParagraphFormatting.FirstLineIndentation = 0
        cell4.LeadingFormat = fmtp
        If aNbBalise4 = 1 Then
            cell4.AppendText("Nature")
        Else
            cell4.AppendText("Contenance")
        End If

        For y = 0 To aIndexDeb - 1
            Dim rang0 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.Row
            Dim fmtr0 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.FormattingGroup
            Dim fmtc0 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.CellFormattingGroup
            Dim fmtp0 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.FormattingGroup

            ' Each data row is built with empty cells first and filled afterwards, so a row
            ' appears even when none of its fields exists.
            rang0 = tabl.AppendRow()
            fmtr0 = rang0.Format.Copy
            fmtr0.TableFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.TableFormattingGroup.AlignmentKind.Left
            rang0.Format = fmtr0

            cell = rang0.AppendCell()
            fmtc0 = cell.CellFormat.Copy
            If aNbBalise4 = 1 Then
                fmtc0.Width = 775
            Else
                fmtc0.Width = 862
            End If
            fmtc0.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            cell.CellFormat = fmtc0
            fmtp0 = cell.LeadingFormat.Copy
            fmtp0.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Center
            cell.LeadingFormat = fmtp0

            cell1 = rang0.AppendCell()
            fmtc0 = cell1.CellFormat.Copy
            If aNbBalise4 = 1 Then
                ' The section and number widths of 635 and 707 add up to the 1342 of the header
                ' cell above them.
                fmtc0.Width = 635
            Else
                fmtc0.Width = 924
            End If
            fmtc0.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            cell1.CellFormat = fmtc0
            fmtp0 = cell1.LeadingFormat.Copy
            fmtp0.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Center
            cell1.LeadingFormat = fmtp0

            cell2 = rang0.AppendCell()
            fmtc0 = cell2.CellFormat.Copy
            If aNbBalise4 = 1 Then
                fmtc0.Width = 707
            Else
                fmtc0.Width = 909
            End If
            fmtc0.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            cell2.CellFormat = fmtc0
            fmtp0 = cell2.LeadingFormat.Copy
            fmtp0.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Center
            cell2.LeadingFormat = fmtp0

            cell3 = rang0.AppendCell()
            fmtc0 = cell3.CellFormat.Copy
            If aNbBalise4 = 1 Then
                fmtc0.Width = 3001
            Else
                fmtc0.Width = 3808
            End If
            fmtc0.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            cell3.CellFormat = fmtc0
            fmtp0 = cell3.LeadingFormat.Copy
            fmtp0.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Center
            cell3.LeadingFormat = fmtp0

            cell4 = rang0.AppendCell()
            fmtc0 = cell4.CellFormat.Copy
            If aNbBalise4 = 1 Then
                fmtc0.Width = 1600
            Else
                fmtc0.Width = 1769
            End If
            fmtc0.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc0.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            cell4.CellFormat = fmtc0
            fmtp0 = cell4.LeadingFormat.Copy
            fmtp0.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Right
            cell4.LeadingFormat = fmtp0

            Dim cell5 As Authentic.Rao.IO.Text.RichText.RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.Cell = Nothing
            ' A sixth cell, for the nature, exists only in the nature layout. cell5 stays Nothing
            ' otherwise and is written only under the same test.
            If aNbBalise4 = 1 Then
                cell5 = rang0.AppendCell()
                fmtc0 = cell5.CellFormat.Copy
                fmtc0.Width = 1554
                fmtc0.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
                fmtc0.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
                fmtc0.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
                fmtc0.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
                cell5.CellFormat = fmtc0
                fmtp0 = cell5.LeadingFormat.Copy
                fmtp0.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Right
                cell5.LeadingFormat = fmtp0
            End If
            '--------------

            x = CInt(arVBATabMotClef10(y)) - 1

            aLigneRemplie = 0

            ' Cells are filled by looking up each code for this row key: 45 prefix into the first
            ' cell, 46 section, 47 number, 44 address, then the area into cell4 and the nature
            ' into cell5.
            aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "45_" & Format(x + 1, "") & aFinVar)
            If aIdxVar >= 0 Then
                aLigneRemplie = 1
                '-- Remplissage de la table
                cell.AppendText(aVBATabValVar(aIdxVar))
            End If

            aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "46_" & Format(x + 1, "") & aFinVar)
            If aIdxVar >= 0 Then
                aLigneRemplie = 1
                '-- Remplissage de la table
                cell1.AppendText(aVBATabValVar(aIdxVar))
            End If

            aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "47_" & Format(x + 1, "") & aFinVar)
            If aIdxVar >= 0 Then
                aLigneRemplie = 1
                '-- Remplissage de la table
                cell2.AppendText(aVBATabValVar(aIdxVar))
            End If

            aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "44_" & Format(x + 1, "") & aFinVar)
            If aIdxVar >= 0 Then
                aLigneRemplie = 1
                '-- Remplissage de la table
                cell3.AppendText(aVBATabValVar(aIdxVar))
            End If

            aIdxHa = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "48_" & Format(x + 1, "") & aFinVar)
            aIdxAr = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "49_" & Format(x + 1, "") & aFinVar)
            aIdxCa = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "50_" & Format(x + 1, "") & aFinVar)
            ' The area is written when any of the hectare (48), are (49) or centiare (50) entries
            ' exists, even if its value is empty.
            If aIdxHa >= 0 Or aIdxAr >= 0 Or aIdxCa >= 0 Then
                '-------
                aLigneRemplie = 1
                aValHa = ""
                aValAr = ""
                aValCa = ""
                If aIdxHa >= 0 Then aValHa = aVBATabValVar(aIdxHa)
                If aIdxAr >= 0 Then aValAr = aVBATabValVar(aIdxAr)
                If aIdxCa >= 0 Then aValCa = aVBATabValVar(aIdxCa)
                ligne = ""
                aSurf = 0
                ' Hectares lose their "." separators before conversion and show only when above
                ' zero. Ares show when above zero or after hectares, and centiares always show,
                ' each padded to two digits. Example: ha "", a "5", ca "3" gives "05 a 03 ca", and
                ' ha "1.250" alone gives "1250 ha 00 a 00 ca".
                If aValHa <> "" Then aSurf = CInt(aValHa.Replace(".", ""))
                If aSurf > 0 Then
                    '-- Premiere partie la surface en ha
                    If aSurf > 99 Then
                        aSurfTxt = Format(aSurf, "")
                    Else
                        aSurfTxt = Format(aSurf, "00")
                    End If
                    ligne = aSurfTxt & " ha "
                End If

                aSurf = 0
                If aValAr <> "" Then aSurf = CInt(aValAr)
                If aSurf > 0 Or ligne <> "" Then
                    '-- Premiere partie la surface en ar
                    aSurfTxt = Format(aSurf, "00")
                    ligne = ligne & aSurfTxt & " a "
                End If

                aSurf = 0
                If aValCa <> "" Then aSurf = CInt(aValCa)
                aSurfTxt = Format(aSurf, "00")
                ligne = ligne & aSurfTxt & " ca"
                '-- Remplissage de la table
                cell4.AppendText(ligne)
            End If

            If aNbBalise4 = 1 Then
                If aCentaireVar = "" Then
                    aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "117_" & Format(x + 1, "") & aFinVar)
                Else
                    aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "17_" & Format(x + 1, "") & aFinVar)
                End If
                If aIdxVar >= 0 Then
                    aLigneRemplie = 1
                    '-- Remplissage de la table
                    cell5.AppendText(aVBATabValVar(aIdxVar))
                End If
            End If

        Next

        '-- Ajout d'un ligne de total des sections
        rang2 = tabl.AppendRow()
        ' The total line has a label cell spanning every column before the area (5118 or 6503) and
        ' then the area cell. In the nature layout it adds an empty cell under the nature column,
        ' keeping the 8272 total.
        fmtr2 = rang2.Format.Copy
        fmtr2.TableFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.TableParagraph.TableFormattingGroup.AlignmentKind.Left
        rang2.Format = fmtr2

        cell = rang2.AppendCell()
        fmtc2 = cell.CellFormat.Copy
        If aNbBalise4 = 1 Then
            fmtc2.Width = 5118
        Else
            fmtc2.Width = 6503
        End If
        fmtc2.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc2.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc2.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc2.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        cell.CellFormat = fmtc2
        fmtp2 = cell.LeadingFormat.Copy
        fmtp2.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Right
        cell.LeadingFormat = fmtp2
        cell.AppendText("Contenance totale")

        cell1 = rang2.AppendCell()
        fmtc2 = cell1.CellFormat.Copy
        If aNbBalise4 = 1 Then
            fmtc2.Width = 1600
        Else
            fmtc2.Width = 1769
        End If
        fmtc2.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc2.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc2.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        fmtc2.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
        cell1.CellFormat = fmtc2
        fmtp2 = cell1.LeadingFormat.Copy
        fmtp2.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Right
        cell1.LeadingFormat = fmtp2

        ' The totals come from the 51, 52 and 53 entries that the callers append. They follow the
        ' same display rules as a row, except that the hectare text is converted without removing
        ' ".".
        aIdxHa = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "51" & aFinVar)
        aIdxAr = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "52" & aFinVar)
        aIdxCa = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "53" & aFinVar)
        If aIdxHa >= 0 Or aIdxAr >= 0 Or aIdxCa >= 0 Then
            '-------
            aValHa = ""
            aValAr = ""
            aValCa = ""
            If aIdxHa >= 0 Then aValHa = aVBATabValVar(aIdxHa)
            If aIdxAr >= 0 Then aValAr = aVBATabValVar(aIdxAr)
            If aIdxCa >= 0 Then aValCa = aVBATabValVar(aIdxCa)
            ligne = ""
            aSurf = 0
            If aValHa <> "" Then aSurf = CInt(aValHa)
            If aSurf > 0 Then
                '-- Premiere partie la surface en ha
                If aSurf > 99 Then
                    aSurfTxt = Format(aSurf, "")
                Else
                    aSurfTxt = Format(aSurf, "00")
                End If
                ligne = aSurfTxt & " ha "
            End If

            aSurf = 0
            If aValAr <> "" Then aSurf = CInt(aValAr)
            If aSurf > 0 Or ligne <> "" Then
                '-- Premiere partie la surface en ar
                aSurfTxt = Format(aSurf, "00")
                ligne = ligne & aSurfTxt & " a "
            End If

            aSurf = 0
            If aValCa <> "" Then aSurf = CInt(aValCa)
            aSurfTxt = Format(aSurf, "00")
            ligne = ligne & aSurfTxt & " ca"
            '-- Remplissage de la table
            cell1.AppendText(ligne)

        End If

        If aNbBalise4 = 1 Then
            cell2 = rang2.AppendCell()
            fmtc2 = cell2.CellFormat.Copy
            fmtc2.Width = 1554
            fmtc2.TopBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc2.LeftBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc2.BottomBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            fmtc2.RightBorder = New RichTextFormat.DocumentGroup.Border(RichTextFormat.DocumentGroup.Border.LineKind.SingleLine, Nothing)
            cell2.CellFormat = fmtc2
            fmtp2 = cell2.LeadingFormat.Copy
            fmtp2.ParagraphFormatting.Alignment = RichTextFormat.DocumentGroup.ParagraphGroup.ParagraphFormattingGroup.AlignmentKind.Right
            cell2.LeadingFormat = fmtp2

        End If

    End Sub


    ''' <summary>
    ''' Returns as RTF text what GetCadastreFrt builds as objects: the same commune and volume
    ''' grouping, area sums and 51/52/53 totals. Headings are written as literal RTF fragments and
    ''' tables come from GetOneCadastre. An empty result after the loop triggers a single table of
    ''' every row.
    ''' </summary>
    Public Function GetCadastre(ByVal arVBATabNomVar() As String, ByRef arVBATabValVar() As String, _
                                ByVal aRacineVar As String, ByVal aCentaireVar As String, ByVal aFinVar As String) As String


        '---- Variables locales 
        Dim aTexte As String, aTexteTab As String
        Dim m As Integer, o As Integer, s As Integer, x As Integer
        Dim aPosCommune As Integer, aPosFin As Integer, aPosVol As Integer, aPosLot As Integer
        Dim aPosRacine As Integer, aPosSep As Integer, aIdxCommune As Integer
        Dim arVBATabParam3(0) As String, ligne As String
        Dim aNbVol As Integer, aLigneVol() As String
        Dim arVBATabMotClef1(0) As String
        Dim arVBATabMotClef2(0) As String
        Dim arVBATabMotClef3(0) As String
        Dim arBufClef1(0) As String
        Dim arBufClef2(0) As String
        Dim arBufClef3(0) As String
        Dim arBufVal(0) As String

        '---- Cherche 
        aTexte = ""

        '-- Rechercher l'éventuelle balise de fin 
        Dim arVBATabParam30(0) As String
        Dim arVBATabMotClef10(0) As String
        Dim arVBATabMotClef20(0) As String
        Dim arVBATabMotClef30(0) As String
        arVBATabParam30(0) = aRacineVar & "30" & aFinVar
        ' The marker and the rows are read exactly as in GetCadastreFrt, and the steps up to the
        ' volume tables mirror it line for line, so a change to one method needs the same change
        ' in the other.
        Call VBGetTabVarFromC(arVBATabParam30, arVBATabMotClef10, arVBATabMotClef20, arVBATabMotClef30, 0, 0)

        '---- Charger les lignes 41 c'est à dire les géographes
        arVBATabMotClef1(0) = aRacineVar & aCentaireVar & "41" & aFinVar
        ' From here on, the four arrays are used as parallel names, states, values and fourth
        ' attribute, as in GetCadastreFrt.
        Call VBGetTabVarFromC(arVBATabMotClef1, arVBATabMotClef2, arVBATabMotClef3, arVBATabParam3, 1, 0)

        '------------------------
        '-- CAS MULTI COMMUNES --
        '------------------------
        Dim aNbCommune As Integer
        Dim acommuneLigne() As String
        aNbCommune = -1
        ReDim acommuneLigne(0)
        acommuneLigne(0) = ""

        '-- Véréfier que pour la dernière commune il y a bien un numéro d'immeuble
        '---- Si le Patrimoine est rempli avec uniquement une ou plusieurs natures dans un Lot,
        '---- il ne serait pas normal que le numéro du lot ne soit pas rempli à -43_ suivant
        Dim aNumLot As String, aNomVarNew As String
        ' Adds a missing commune entry for each three-part name. The loop bound is fixed on entry,
        ' so the entries added inside it are not revisited.
        For o = 0 To arVBATabMotClef1.Length - 1
            If Authentic.Utile.StringEx.Split(arVBATabMotClef1(o), "_", StringSplitOptions.None).Length = 3 Then
                aNumLot = arVBATabMotClef1(o).Substring(0, arVBATabMotClef1(o).IndexOf("_"))
                aNomVarNew = arVBATabMotClef1(o).Substring(arVBATabMotClef1(o).LastIndexOf("_") + 1)
                If Array.IndexOf(arVBATabMotClef1, aNumLot & "_" & aCentaireVar & "43_" & aNomVarNew) < 0 Then
                    ReDim Preserve arVBATabMotClef1(arVBATabMotClef1.Length)
                    ReDim Preserve arVBATabMotClef2(arVBATabMotClef2.Length)
                    ReDim Preserve arVBATabMotClef3(arVBATabMotClef3.Length)
                    ReDim Preserve arVBATabParam3(arVBATabParam3.Length)
                    arVBATabMotClef1(arVBATabMotClef1.Length - 1) = aNumLot & "_" & aCentaireVar & "43_" & aNomVarNew
                    arVBATabMotClef2(arVBATabMotClef2.Length - 1) = arVBATabMotClef2(o)
                    arVBATabMotClef3(arVBATabMotClef3.Length - 1) = arVBATabMotClef20(0)
                    arVBATabParam3(arVBATabParam3.Length - 1) = arVBATabParam3(o)
                End If
            End If
        Next

        '---- Compter combien il y a de communes différentes
        For o = 0 To arVBATabMotClef1.Length - 1
            aPosCommune = arVBATabMotClef1(o).IndexOf(aRacineVar & aCentaireVar & "43_")
            If aPosCommune > -1 Then
                aPosFin = arVBATabMotClef1(o).IndexOf(aFinVar)
                If aPosFin > -1 Then
                    '-------
                    If Array.IndexOf(acommuneLigne, arVBATabMotClef3(o)) < 0 Then
                        aNbCommune = aNbCommune + 1
                        ReDim Preserve acommuneLigne(aNbCommune)
                        ' Empty commune values move to the front so that rows without a commune
                        ' name print first.
                        If arVBATabMotClef3(o) = "" And aNbCommune > 0 Then
                            '------ Ajouter en tête de la variable pour avoir les commune sans adresse avant celles avec adresse
                            For s = aNbCommune To 1 Step -1
                                acommuneLigne(s) = acommuneLigne(s - 1)
                            Next
                            acommuneLigne(0) = arVBATabMotClef3(o)
                        Else
                            acommuneLigne(aNbCommune) = arVBATabMotClef3(o)
                        End If
                    End If
                End If
            End If
        Next

        Dim arNumLigneVarNonVide() As String
        Dim arBufClefVarNonVide2() As String
        Dim arBufValVarNonVide() As String
        Dim arBufClefLot() As String

        ' When every commune value is empty this loop does not run and aTexte stays empty, which
        ' leads to the fallback table at the end.
        For m = 0 To aNbCommune
            '------------------
            '-- CAS MONO VOL --
            '------------------
            ReDim arBufClef1(0)
            ReDim arBufClef2(0)
            ReDim arBufVal(0)
            ReDim arBufClef3(0)
            x = -1
            For o = 0 To arVBATabMotClef1.Length - 1
                If arVBATabMotClef2(o) <> "4" Then
                    aPosRacine = arVBATabMotClef1(o).IndexOf(aRacineVar)
                    If aPosRacine > -1 Then
                        aPosFin = arVBATabMotClef1(o).IndexOf(aFinVar)
                        If aPosFin > -1 Then
                            aPosSep = arVBATabMotClef1(o).IndexOf("_", aPosRacine + aRacineVar.Length)
                            If aPosSep > -1 Then
                                '-------
                                ligne = arVBATabMotClef1(o).Substring(aPosSep + 1, aPosFin - aPosSep - 1)
                                aIdxCommune = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "43_" & ligne & aFinVar)
                                If arVBATabMotClef3(aIdxCommune) = acommuneLigne(m) Then
                                    '---------
                                    x = x + 1
                                    ReDim Preserve arBufClef1(x)
                                    ReDim Preserve arBufClef2(x)
                                    ReDim Preserve arBufVal(x)
                                    ReDim Preserve arBufClef3(x)
                                    arBufClef1(x) = arVBATabMotClef1(o)
                                    arBufClef2(x) = arVBATabMotClef2(o)
                                    arBufVal(x) = arVBATabMotClef3(o)
                                    arBufClef3(x) = arVBATabParam3(o)
                                End If
                            End If
                        End If
                    End If
                End If

            Next

            If m = 0 Then
                If aNbCommune > 0 Then
                    ' The heading fragments begin with "}" and leave a group open, so they depend
                    ' on the text around them. A first-commune heading opens aTexte without \par,
                    ' while later ones put \par before "Commune de".
                    If acommuneLigne(m) <> "" Then
                        '-- On saute une ligne
                        aTexte = aTexte & "}\pard \ql \li0\ri0\widctlpar\aspalpha\aspnum\faauto\adjustright\rin0\lin0\itap0 {\cf2\insrsid8149094 Commune de " & acommuneLigne(m)
                    End If
                End If
            Else
                '-- On saute une ligne
                aTexte = aTexte & "}\pard \ql \li0\ri0\widctlpar\aspalpha\aspnum\faauto\adjustright\rin0\lin0\itap0 {\cf2\insrsid8149094 \par Commune de " & acommuneLigne(m)
            End If

            '--------------------------
            '-- CAS MONO-COMMUNE --
            '--------------------------

            aNbVol = 1
            ' Same sentinel as in GetCadastreFrt: volumes sit from index 1, and aNbVol is their
            ' count plus one.
            ReDim aLigneVol(0)
            aLigneVol(0) = ""
            For o = 0 To arBufClef1.Length - 1
                aPosVol = arBufClef1(o).IndexOf(aRacineVar & aCentaireVar & "42_")
                If aPosVol > -1 Then
                    aPosFin = arBufClef1(o).IndexOf(aFinVar)
                    If aPosFin > -1 Then
                        '-------
                        If Array.IndexOf(aLigneVol, arBufVal(o)) < 0 Then
                            '---------
                            ReDim Preserve aLigneVol(aNbVol)
                            aLigneVol(aNbVol) = arBufVal(o)
                            aNbVol = aNbVol + 1
                        End If
                    End If
                End If
            Next

            '-- Trier les volumes dans l'ordre
            Dim Ctrl As String
            Try
                ' String exchange sort of the volumes with the sentinel excluded, so "10" sorts
                ' before "9".
                For s = 1 To aNbVol - 2
                    For x = s + 1 To aNbVol - 1
                        If aLigneVol(s) > aLigneVol(x) Then
                            Ctrl = aLigneVol(s)
                            aLigneVol(s) = aLigneVol(x)
                            aLigneVol(x) = Ctrl
                        End If
                    Next
                Next

            Catch ex As Exception

            End Try

            '-- Compter combien il y a de volumes différents
            Dim aLigneVolCu As ArrayList
            Dim aLigneVolTemp As Cadastre
            Dim ai As Integer
            '-- Tableau des parcelles cadastrales à utiliser
            aLigneVolCu = New ArrayList

            '----------------------------------
            '-- Recherche des parcelles à mettre dans le tableau final
            For o = 0 To arVBATabMotClef1.Length - 1
                If arVBATabMotClef2(o) <> "4" Then
                    If arVBATabMotClef1(o).IndexOf("_42") > 0 Then
                        aPosRacine = arVBATabMotClef1(o).IndexOf(aRacineVar)
                        If aPosRacine > -1 Then
                            aPosFin = arVBATabMotClef1(o).IndexOf(aFinVar)
                            If aPosFin > -1 Then
                                aPosSep = arVBATabMotClef1(o).IndexOf("_", aPosRacine + aRacineVar.Length)
                                If aPosSep > -1 Then
                                    aLigneVolTemp = New Cadastre
                                    aNomVarNew = arVBATabMotClef1(o).Substring(aPosSep + 1, aPosFin - aPosSep - 1)
                                    ai = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "42_" & aNomVarNew & aFinVar)
                                    If ai = -1 Then
                                        aLigneVolTemp.Volume = ""
                                    Else
                                        aLigneVolTemp.Volume = arVBATabMotClef3(ai)
                                    End If

                                    ai = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "45_" & aNomVarNew & aFinVar)
                                    If ai = -1 Then
                                        aLigneVolTemp.Prefixe = ""
                                    Else
                                        aLigneVolTemp.Prefixe = arVBATabMotClef3(ai)
                                    End If

                                    ai = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "46_" & aNomVarNew & aFinVar)
                                    If ai = -1 Then
                                        aLigneVolTemp.Section = ""
                                    Else
                                        aLigneVolTemp.Section = arVBATabMotClef3(ai)
                                    End If

                                    ai = Array.IndexOf(arVBATabMotClef1, aRacineVar & aCentaireVar & "47_" & aNomVarNew & aFinVar)
                                    If ai = -1 Then
                                        aLigneVolTemp.NumeroSection = ""
                                    Else
                                        aLigneVolTemp.NumeroSection = arVBATabMotClef3(ai)
                                    End If
                                    aLigneVolCu.Add(aLigneVolTemp)

                                End If
                            End If
                        End If
                    End If
                End If
            Next

            '-- Si tous les lots sont dans tous les volumes, pas besoin de les lister, sauf s'il y a plus de 2 volumes
            Dim aMemeLotDansTousLesVolumes As Boolean = False
            Dim aVolCmp As String = ""
            Dim aLotTrouve As Boolean = False

            ' Set only from two distinct volumes upward, and only if every parcel record has a
            ' match of section, prefix and number in every other volume.
            If aNbVol > 2 Then
                aMemeLotDansTousLesVolumes = True
                For Each aLotCu As Cadastre In aLigneVolCu
                    For o = 1 To aNbVol - 1
                        aVolCmp = aLigneVol(o)
                        aLotTrouve = False
                        If aLotCu.Volume <> aVolCmp Then
                            For Each aLotCu2 As Cadastre In aLigneVolCu
                                If aLotCu2.Volume = aVolCmp Then
                                    If aLotCu2.Section = aLotCu.Section And aLotCu2.Prefixe = aLotCu.Prefixe And aLotCu2.NumeroSection = aLotCu.NumeroSection Then
                                        aLotTrouve = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If aLotTrouve = False Then
                                aMemeLotDansTousLesVolumes = False
                                Exit For
                            End If
                        End If
                    Next
                    If aMemeLotDansTousLesVolumes = False Then Exit For
                Next
            End If

            '--------------------------------
            '-- Boucle sur les volumes
            Dim aNbVarNonVide As Integer = 0
            Dim aNbSurfHa As Integer = 0

            ' Rows with no 42_ entry form the commune's first table. Their area is summed in
            ' centiares and split into the 51/52/53 totals.
            For o = 0 To arBufClef1.Length - 1
                If arBufClef2(o) <> "4" Then
                    aPosRacine = arBufClef1(o).IndexOf(aRacineVar)
                    If aPosRacine > -1 Then
                        aPosFin = arBufClef1(o).IndexOf(aFinVar)
                        If aPosFin > -1 Then
                            aPosSep = arBufClef1(o).IndexOf("_", aPosRacine + aRacineVar.Length)
                            If aPosSep > -1 Then
                                '----------
                                ligne = arBufClef1(o).Substring(aPosSep + 1, aPosFin - aPosSep - 1)
                                If Array.IndexOf(arBufClef1, aRacineVar & aCentaireVar & "42_" & ligne & aFinVar) < 0 Then
                                    '-- Cas info non multi vol
                                    '-- On verifie s'il n'y a pas la variable avant d'en rajouter
                                    ai = 0
                                    If aNbVarNonVide = 0 Then
                                        ai = 1
                                    Else
                                        If Array.IndexOf(arNumLigneVarNonVide, arBufClef1(o)) < 0 Then
                                            ai = 1
                                        End If
                                    End If

                                    If ai = 1 Then
                                        ReDim Preserve arNumLigneVarNonVide(aNbVarNonVide)
                                        ReDim Preserve arBufClefVarNonVide2(aNbVarNonVide)
                                        ReDim Preserve arBufValVarNonVide(aNbVarNonVide)
                                        arNumLigneVarNonVide(aNbVarNonVide) = arBufClef1(o)
                                        arBufClefVarNonVide2(aNbVarNonVide) = arBufClef2(o)
                                        arBufValVarNonVide(aNbVarNonVide) = arBufVal(o)
                                        aNbVarNonVide = aNbVarNonVide + 1

                                        '-- On récupère la surface
                                        If arBufClef1(o).IndexOf("_" & aCentaireVar & "48_") > -1 Then
                                            If arBufVal(o) <> "" Then
                                                aNbSurfHa = aNbSurfHa + (CInt(arBufVal(o).Replace(".", "")) * 10000)
                                            End If
                                        End If
                                        If arBufClef1(o).IndexOf("_" & aCentaireVar & "49_") > -1 Then
                                            If arBufVal(o) <> "" Then
                                                aNbSurfHa = aNbSurfHa + (CInt(arBufVal(o)) * 100)
                                            End If
                                        End If
                                        If arBufClef1(o).IndexOf("_" & aCentaireVar & "50_") > -1 Then
                                            If arBufVal(o) <> "" Then
                                                aNbSurfHa = aNbSurfHa + CInt(arBufVal(o))
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            If aNbVarNonVide > 0 Then
                ReDim Preserve arNumLigneVarNonVide(aNbVarNonVide + 2)
                ReDim Preserve arBufClefVarNonVide2(aNbVarNonVide + 2)
                ReDim Preserve arBufValVarNonVide(aNbVarNonVide + 2)

                arNumLigneVarNonVide(aNbVarNonVide) = aRacineVar & aCentaireVar & "51" & aFinVar
                arBufClefVarNonVide2(aNbVarNonVide) = ""
                arBufValVarNonVide(aNbVarNonVide) = Int(aNbSurfHa / 10000)
                aNbSurfHa = aNbSurfHa - (Int(aNbSurfHa / 10000) * 10000)

                arNumLigneVarNonVide(aNbVarNonVide + 1) = aRacineVar & aCentaireVar & "52" & aFinVar
                arBufClefVarNonVide2(aNbVarNonVide + 1) = ""
                arBufValVarNonVide(aNbVarNonVide + 1) = Int(aNbSurfHa / 100)
                aNbSurfHa = aNbSurfHa - (Int(aNbSurfHa / 100) * 100)

                arNumLigneVarNonVide(aNbVarNonVide + 2) = aRacineVar & aCentaireVar & "53" & aFinVar
                arBufClefVarNonVide2(aNbVarNonVide + 2) = ""
                arBufValVarNonVide(aNbVarNonVide + 2) = aNbSurfHa
                aNbVarNonVide = aNbVarNonVide + 3

                ' When aTexte is still empty the table text is used as it is, with no heading
                ' before it.
                If aTexte = "" Then
                    aTexte = GetOneCadastre(arNumLigneVarNonVide, arBufClefVarNonVide2, arBufValVarNonVide, aRacineVar, aCentaireVar, aFinVar)
                Else
                    aTexte = aTexte & GetOneCadastre(arNumLigneVarNonVide, arBufClefVarNonVide2, arBufValVarNonVide, aRacineVar, aCentaireVar, aFinVar)
                End If

            End If

            '--------------------------------
            '-- Boucle sur les volumes
            For o = 1 To aNbVol - 1
                ' Volume tables: each volume's lots are gathered and summed as in GetCadastreFrt,
                ' one area value of each unit per lot.
                Dim aNbLot As Integer = 0
                For ai = 0 To arBufClef1.Length - 1
                    If arBufClef2(ai) <> "4" Then
                        aPosVol = arBufClef1(ai).IndexOf(aRacineVar & aCentaireVar & "42_")
                        If aPosVol > -1 Then
                            aPosFin = arBufClef1(ai).IndexOf(aFinVar)
                            If aPosFin > -1 Then
                                If arBufVal(ai) = aLigneVol(o) Then
                                    '-- On récupère le numero de lot
                                    aPosLot = arBufClef1(ai).IndexOf("_" & aCentaireVar & "42_")
                                    ' Same fixed four-character offset after the 42_ match as in
                                    ' GetCadastreFrt.
                                    ligne = arBufClef1(ai).Substring(aPosLot + 4, aPosFin - aPosLot - 4)

                                    If aNbLot = 0 Then
                                        ReDim Preserve arBufClefLot(aNbLot)
                                        arBufClefLot(aNbLot) = ligne
                                        aNbLot = aNbLot + 1
                                    Else
                                        If Array.IndexOf(arBufClefLot, ligne) < 0 Then
                                            ReDim Preserve arBufClefLot(aNbLot)
                                            arBufClefLot(aNbLot) = ligne
                                            aNbLot = aNbLot + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                '-- Rechercher les surface totale de chaque lot
                aNbVarNonVide = 0
                aNbSurfHa = 0
                For aj = 0 To aNbLot - 1
                    Dim AjoutHa As Integer = 0
                    Dim AjoutAr As Integer = 0
                    Dim AjoutCa As Integer = 0
                    For ak = 0 To arBufClef1.Length - 1
                        If arBufClef1(ak).IndexOf(aRacineVar) > -1 Then
                            aPosFin = arBufClef1(ak).IndexOf("_" & arBufClefLot(aj) & aFinVar)
                            If aPosFin > -1 Then
                                '-----------
                                ReDim Preserve arNumLigneVarNonVide(aNbVarNonVide)
                                ReDim Preserve arBufClefVarNonVide2(aNbVarNonVide)
                                ReDim Preserve arBufValVarNonVide(aNbVarNonVide)
                                arNumLigneVarNonVide(aNbVarNonVide) = arBufClef1(ak)
                                arBufClefVarNonVide2(aNbVarNonVide) = arBufClef2(ak)
                                arBufValVarNonVide(aNbVarNonVide) = arBufVal(ak)
                                aNbVarNonVide = aNbVarNonVide + 1

                                '-- On récupère la surface
                                If arBufClef1(ak).IndexOf("_" & aCentaireVar & "48_") > -1 And AjoutHa = 0 Then
                                    AjoutHa = 1
                                    If arBufVal(ak) <> "" Then
                                        aNbSurfHa = aNbSurfHa + (CInt(arBufVal(ak)) * 10000)
                                    End If
                                End If
                                If arBufClef1(ak).IndexOf("_" & aCentaireVar & "49_") > -1 And AjoutAr = 0 Then
                                    AjoutAr = 1
                                    If arBufVal(ak) <> "" Then
                                        aNbSurfHa = aNbSurfHa + (CInt(arBufVal(ak)) * 100)
                                    End If
                                End If
                                If arBufClef1(ak).IndexOf("_" & aCentaireVar & "50_") > -1 And AjoutCa = 0 Then
                                    AjoutCa = 1
                                    If arBufVal(ak) <> "" Then
                                        aNbSurfHa = aNbSurfHa + CInt(arBufVal(ak))
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

                If aNbVarNonVide > 0 Then
                    ReDim Preserve arNumLigneVarNonVide(aNbVarNonVide + 2)
                    ReDim Preserve arBufClefVarNonVide2(aNbVarNonVide + 2)
                    ReDim Preserve arBufValVarNonVide(aNbVarNonVide + 2)

                    arNumLigneVarNonVide(aNbVarNonVide) = aRacineVar & aCentaireVar & "51" & aFinVar
                    arBufClefVarNonVide2(aNbVarNonVide) = ""
                    arBufValVarNonVide(aNbVarNonVide) = Int(aNbSurfHa / 10000)
                    aNbSurfHa = aNbSurfHa - (Int(aNbSurfHa / 10000) * 10000)

                    arNumLigneVarNonVide(aNbVarNonVide + 1) = aRacineVar & aCentaireVar & "52" & aFinVar
                    arBufClefVarNonVide2(aNbVarNonVide + 1) = ""
                    arBufValVarNonVide(aNbVarNonVide + 1) = Int(aNbSurfHa / 100)
                    aNbSurfHa = aNbSurfHa - (Int(aNbSurfHa / 100) * 100)

                    arNumLigneVarNonVide(aNbVarNonVide + 2) = aRacineVar & aCentaireVar & "53" & aFinVar
                    arBufClefVarNonVide2(aNbVarNonVide + 2) = ""
                    arBufValVarNonVide(aNbVarNonVide + 2) = aNbSurfHa
                    aNbVarNonVide = aNbVarNonVide + 3

                    aTexteTab = GetOneCadastre(arNumLigneVarNonVide, arBufClefVarNonVide2, arBufValVarNonVide, aRacineVar, aCentaireVar, aFinVar)
                    ' Combined heading for volumes that hold the same parcels, then the first
                    ' volume's table and Exit For, as in GetCadastreFrt.
                    If aMemeLotDansTousLesVolumes = True Then
                        aTexte = aTexte & "}\pard \ql \li0\ri0\widctlpar\aspalpha\aspnum\faauto\adjustright\rin0\lin0\itap0 {\cf2\insrsid8149094 \par Pour les volumes num\'e9ro "
                        For ai = 1 To aNbVol - 3
                            aTexte = aTexte & aLigneVol(ai) & ", "
                        Next
                        aTexte = aTexte & aLigneVol(aNbVol - 2) & " et " & aLigneVol(aNbVol - 1)
                        ' Table texts are spliced at fixed positions: their first five characters
                        ' are dropped here, and a heading is inserted at offset 6 when a volume
                        ' table comes first. The opening of the template files must keep a fixed
                        ' length for these splices to fall in the right place.
                        aTexte = aTexte & "\par " & aTexteTab.Substring(5)
                        Exit For
                    Else
                        If aTexte = "" Then
                            ' When this is the first text, the volume heading is inserted inside
                            ' the table text at offset 6 instead of being put in front of it.
                            aTexte = aTexteTab.Insert(6, "\pard \ql \li0\ri0\widctlpar\aspalpha\aspnum\faauto\adjustright\rin0\lin0\itap0\pararsid1852504 {\cf2\insrsid1852504\charrsid2251489 Dans le volume n\'b0 " & aLigneVol(o) & "\par }")
                        Else
                            aTexte = aTexte & "}\pard \ql \li0\ri0\widctlpar\aspalpha\aspnum\faauto\adjustright\rin0\lin0\itap0 {\cf2\insrsid8149094 \par Dans le volume n\'b0 " & aLigneVol(o) & "\par " & aTexteTab.Substring(5)
                        End If
                    End If
                End If
            Next
        Next m

        '-- S'il n'y a pas de cadastre, ou alors que section, comme le cas n'a pas été géré le cas précédent, on les met ici
        If aTexte = "" Then
            ' Fallback over every row, with the state "4" entries left for GetOneCadastre to
            ' filter.
            aTexte = GetOneCadastre(arVBATabMotClef1, arVBATabMotClef2, arVBATabMotClef3, aRacineVar, aCentaireVar, aFinVar)
        End If

        ' ModTele's table is initialised right before the test. When VarIsTele returns 1 for the
        ' 41 row variable, every "cf2" and "cf1" in the text is replaced by what GetStrCf6
        ' returns, as a plain text replacement over the whole string.
        ModTele.InitTabVarTele()
        If ModTele.VarIsTele(aRacineVar & aCentaireVar & "41" & aFinVar) = 1 Then
            aTexte = aTexte.Replace("cf2", GetStrCf6())
            aTexte = aTexte.Replace("cf1", GetStrCf6())
        End If
        Return aTexte
    End Function

    ''' <summary>
    ''' Returns one cadastre table as RTF text: a start template, one filled row template per
    ''' distinct row key, and an end template holding the total. Row keys and the nature flag are
    ''' collected as in GetOneCadastreFrt, and the arrays follow the same rules.
    ''' </summary>
    Public Function GetOneCadastre(ByVal aVBATabNomVar() As String, ByRef aVBATabEtatVar() As String, ByRef aVBATabValVar() As String, _
                                ByVal aRacineVar As String, ByVal aCentaireVar As String, ByVal aFinVar As String) As String


        '---- Variables locales 
        Dim aLecteurDeb As System.IO.StreamReader, aLecteurFin As System.IO.StreamReader, aLecteurLigne As System.IO.StreamReader, aLecteurSolidaire As System.IO.StreamReader
        Dim aTxtDeb As String, aTxtFin As String, aTxtLigne As String, aTxtLigneSolidaire As String, aTxtLigneCour As String, aResultat As String, ligne As String
        Dim o As Integer, x As Integer, y As Integer, aIdxVar As Integer, aPos As Integer
        Dim aIdxHa As Integer, aIdxAr As Integer, aIdxCa As Integer, aLigneRemplie As Integer, aSurf As Integer
        Dim aSurfTxt As String, aValHa As String, aValAr As String, aValCa As String
        Dim aPosRacine As Integer, aPosFin As Integer, aPosSep As Integer, aNumLigne As String

        Dim aIndexDeb As Integer = 0
        Dim arVBATabMotClef10() As String

        '------ Compter combien de balise mot clef 4 il y a 
        Dim aNbBalise4 As Integer

        '---- Recherche des variables numeros de lot dans la ligne
        For o = 0 To aVBATabNomVar.Length - 1
            If aVBATabEtatVar(o) <> "4" Then
                aPosRacine = aVBATabNomVar(o).IndexOf(aRacineVar)
                If aPosRacine > -1 Then
                    aPosFin = aVBATabNomVar(o).IndexOf(aFinVar)
                    If aPosFin > -1 Then
                        aPosSep = aVBATabNomVar(o).IndexOf("_", aPosRacine + aRacineVar.Length)
                        If aPosSep > -1 Then
                            aNumLigne = aVBATabNomVar(o).Substring(aPosSep + 1, aPosFin - aPosSep - 1)
                            If aIndexDeb = 0 Then
                                ReDim Preserve arVBATabMotClef10(aIndexDeb)
                                arVBATabMotClef10(aIndexDeb) = aNumLigne
                                aIndexDeb = aIndexDeb + 1
                            Else
                                If Array.IndexOf(arVBATabMotClef10, aNumLigne) < 0 Then
                                    ReDim Preserve arVBATabMotClef10(aIndexDeb)
                                    arVBATabMotClef10(aIndexDeb) = aNumLigne
                                    aIndexDeb = aIndexDeb + 1
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' aNbBalise4 selects the template family that has the nature column, under the same test
        ' as GetOneCadastreFrt.
        aNbBalise4 = 0
        For o = 0 To aIndexDeb - 1
            x = CInt(arVBATabMotClef10(o)) - 1

            If aCentaireVar = "" Then
                aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "117_" & Format(x + 1, "") & aFinVar)
            Else
                aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "17_" & Format(x + 1, "") & aFinVar)
            End If
            If aIdxVar >= 0 Then
                aNbBalise4 = 1
                Exit For
            End If
        Next

        ' Four templates are opened from one of four fixed sets. The compact set is used when the
        ' option file exists and gCmdArgs(0) equals the fixed value, the normal set otherwise, and
        ' each set has a nature variant and a plain variant.
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Options\AVSPCadastreCompacte.txt") And gCmdArgs(0) = "SPROD" Then
            If aNbBalise4 = 1 Then
                aLecteurDeb = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\DebTabNew_Nature_Comp.rtf", System.Text.Encoding.ASCII)
                aLecteurFin = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\FinTabNew_Nature_Comp.rtf", System.Text.Encoding.ASCII)
                aLecteurLigne = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\LigneTabNew_Nature_Comp.rtf", System.Text.Encoding.ASCII)
                aLecteurSolidaire = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\LigneTabNewSolidaire_Nature_Comp.rtf", System.Text.Encoding.ASCII)
            Else
                aLecteurDeb = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\DebTabNew_Comp.rtf", System.Text.Encoding.ASCII)
                aLecteurFin = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\FinTabNew_Comp.rtf", System.Text.Encoding.ASCII)
                aLecteurLigne = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\LigneTabNew_Comp.rtf", System.Text.Encoding.ASCII)
                aLecteurSolidaire = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\LigneTabNewSolidaire_Comp.rtf", System.Text.Encoding.ASCII)
            End If
        Else
            If aNbBalise4 = 1 Then
                aLecteurDeb = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\DebTabNew_Nature.rtf", System.Text.Encoding.ASCII)
                aLecteurFin = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\FinTabNew_Nature.rtf", System.Text.Encoding.ASCII)
                aLecteurLigne = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\LigneTabNew_Nature.rtf", System.Text.Encoding.ASCII)
                aLecteurSolidaire = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\LigneTabNewSolidaire_Nature.rtf", System.Text.Encoding.ASCII)
            Else
                aLecteurDeb = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\DebTabNew.rtf", System.Text.Encoding.ASCII)
                aLecteurFin = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\FinTabNew.rtf", System.Text.Encoding.ASCII)
                aLecteurLigne = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\LigneTabNew.rtf", System.Text.Encoding.ASCII)
                aLecteurSolidaire = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\LigneTabNewSolidaire.rtf", System.Text.Encoding.ASCII)
            End If
        End If

        '-- Chargement texte rtf début (debut tableau + entete)
        aTxtDeb = aLecteurDeb.ReadToEnd()
        ' Templates are read whole as ASCII, and the start, end and row templates must exist.
        aLecteurDeb.Close()

        '-- Chargement texte rtf fin (fin tableau)
        aTxtFin = aLecteurFin.ReadToEnd()
        aLecteurFin.Close()

        '-- Chargement texte rtf ligne (Tableau une ligne données)
        aTxtLigne = aLecteurLigne.ReadToEnd()
        aLecteurLigne.Close()

        '-- Chargement texte rtf ligne (Tableau une ligne données avec aération de ligne)
        Try
            ' Only the reading of the second row template is in a Try; if it throws, the plain row
            ' template is used instead.
            aTxtLigneSolidaire = aLecteurSolidaire.ReadToEnd()
            aLecteurSolidaire.Close()
        Catch ex As Exception
            aTxtLigneSolidaire = aTxtLigne
        End Try

        aResultat = aTxtDeb

        For y = 0 To aIndexDeb - 1
            x = CInt(arVBATabMotClef10(y)) - 1
            aLigneRemplie = 0

            aTxtLigneCour = aTxtLigne
            ' The plain row template serves every row but the last two, which take the second
            ' template. Example: with 5 rows, rows 0 to 2 are plain and rows 3 and 4 use the
            ' second; with a single row, y = 0 is not below -1, so it uses the second.
            If y < aIndexDeb - 2 Then
                aTxtLigneCour = aTxtLigne
            Else
                aTxtLigneCour = aTxtLigneSolidaire
            End If


            '-- Remplissage préfixe (dpt)
            aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "45_" & Format(x + 1, "") & aFinVar)
            ' Each placeholder is removed and the value inserted at its position, and only the
            ' first occurrence is handled. The row template must contain PPP, SSS, NNN, AAA, CCC
            ' and, in the nature layout, ZZZ, because Remove throws when IndexOf returns -1.
            aPos = aTxtLigneCour.IndexOf("PPP")
            aTxtLigneCour = aTxtLigneCour.Remove(aPos, 3)
            If aIdxVar >= 0 Then
                aLigneRemplie = 1
                aTxtLigneCour = aTxtLigneCour.Insert(aPos, aVBATabValVar(aIdxVar))
            End If

            '-- Remplissage section
            aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "46_" & Format(x + 1, "") & aFinVar)
            aPos = aTxtLigneCour.IndexOf("SSS")
            aTxtLigneCour = aTxtLigneCour.Remove(aPos, 3)
            If aIdxVar >= 0 Then
                aLigneRemplie = 1
                aTxtLigneCour = aTxtLigneCour.Insert(aPos, aVBATabValVar(aIdxVar))
            End If

            '-- Remplissage n°
            aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "47_" & Format(x + 1, "") & aFinVar)
            aPos = aTxtLigneCour.IndexOf("NNN")
            aTxtLigneCour = aTxtLigneCour.Remove(aPos, 3)
            If aIdxVar >= 0 Then
                aLigneRemplie = 1
                aTxtLigneCour = aTxtLigneCour.Insert(aPos, aVBATabValVar(aIdxVar))
            End If

            '-- Remplissage adresse
            aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "44_" & Format(x + 1, "") & aFinVar)
            aPos = aTxtLigneCour.IndexOf("AAA")
            aTxtLigneCour = aTxtLigneCour.Remove(aPos, 3)
            If aIdxVar >= 0 Then
                aLigneRemplie = 1
                aTxtLigneCour = aTxtLigneCour.Insert(aPos, aVBATabValVar(aIdxVar))
            End If

            '-- Remplissage nature
            If aNbBalise4 = 1 Then
                ' ZZZ is looked for only in the nature layout, so the plain templates need not
                ' contain it.
                If aCentaireVar = "" Then
                    aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "117_" & Format(x + 1, "") & aFinVar)
                Else
                    aIdxVar = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "17_" & Format(x + 1, "") & aFinVar)
                End If
                aPos = aTxtLigneCour.IndexOf("ZZZ")
                aTxtLigneCour = aTxtLigneCour.Remove(aPos, 3)
                If aIdxVar >= 0 Then
                    aLigneRemplie = 1
                    aTxtLigneCour = aTxtLigneCour.Insert(aPos, aVBATabValVar(aIdxVar))
                End If
            End If

            '-- Remplissage surface
            aIdxHa = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "48_" & Format(x + 1, "") & aFinVar)
            aIdxAr = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "49_" & Format(x + 1, "") & aFinVar)
            aIdxCa = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "50_" & Format(x + 1, "") & aFinVar)
            aPos = aTxtLigneCour.IndexOf("CCC")
            aTxtLigneCour = aTxtLigneCour.Remove(aPos, 3)
            If aIdxHa >= 0 Or aIdxAr >= 0 Or aIdxCa >= 0 Then
                '-------
                aLigneRemplie = 1
                aValHa = ""
                aValAr = ""
                aValCa = ""
                If aIdxHa >= 0 Then aValHa = aVBATabValVar(aIdxHa)
                If aIdxAr >= 0 Then aValAr = aVBATabValVar(aIdxAr)
                If aIdxCa >= 0 Then aValCa = aVBATabValVar(aIdxCa)
                ligne = ""
                aSurf = 0
                ' The area text follows the same rules as in GetOneCadastreFrt: hectares without
                ' "." and shown only above zero, ares when above zero or after hectares, centiares
                ' always, all at least two digits.
                If aValHa <> "" Then aSurf = CInt(aValHa.Replace(".", ""))
                If aSurf > 0 Then
                    '-- Premiere partie la surface en ha
                    If aSurf > 99 Then
                        aSurfTxt = Format(aSurf, "")
                    Else
                        aSurfTxt = Format(aSurf, "00")
                    End If
                    ligne = aSurfTxt & " ha "
                End If

                aSurf = 0
                If aValAr <> "" Then aSurf = CInt(aValAr)
                If aSurf > 0 Or ligne <> "" Then
                    '-- Premiere partie la surface en ar
                    aSurfTxt = Format(aSurf, "00")
                    ligne = ligne & aSurfTxt & " a "
                End If

                aSurf = 0
                If aValCa <> "" Then aSurf = CInt(aValCa)
                aSurfTxt = Format(aSurf, "00")
                ligne = ligne & aSurfTxt & " ca"
                '-- Remplissage de la surface
                aTxtLigneCour = aTxtLigneCour.Insert(aPos, ligne)
            End If

            ' A row is kept only if at least one of its fields was found; otherwise its filled
            ' template is dropped.
            If aLigneRemplie = 1 Then
                aResultat = aResultat & aTxtLigneCour
            End If
        Next

        '-- Remplissage Contenance totale
        aIdxHa = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "51" & aFinVar)
        aIdxAr = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "52" & aFinVar)
        aIdxCa = Array.IndexOf(aVBATabNomVar, aRacineVar & aCentaireVar & "53" & aFinVar)
        ' The end template must contain TTT. It receives the total from the 51, 52 and 53 entries,
        ' with the hectare text converted as it is, and is left empty where no total entry exists.
        aPos = aTxtFin.IndexOf("TTT")
        aTxtFin = aTxtFin.Remove(aPos, 3)
        If aIdxHa >= 0 Or aIdxAr >= 0 Or aIdxCa >= 0 Then
            '-------
            aValHa = ""
            aValAr = ""
            aValCa = ""
            If aIdxHa >= 0 Then aValHa = aVBATabValVar(aIdxHa)
            If aIdxAr >= 0 Then aValAr = aVBATabValVar(aIdxAr)
            If aIdxCa >= 0 Then aValCa = aVBATabValVar(aIdxCa)
            ligne = ""
            aSurf = 0
            If aValHa <> "" Then aSurf = CInt(aValHa)
            If aSurf > 0 Then
                '-- Premiere partie la surface en ha
                If aSurf > 99 Then
                    aSurfTxt = Format(aSurf, "")
                Else
                    aSurfTxt = Format(aSurf, "00")
                End If
                ligne = aSurfTxt & " ha "
            End If

            aSurf = 0
            If aValAr <> "" Then aSurf = CInt(aValAr)
            If aSurf > 0 Or ligne <> "" Then
                '-- Premiere partie la surface en ar
                aSurfTxt = Format(aSurf, "00")
                ligne = ligne & aSurfTxt & " a "
            End If

            aSurf = 0
            If aValCa <> "" Then aSurf = CInt(aValCa)
            aSurfTxt = Format(aSurf, "00")
            ligne = ligne & aSurfTxt & " ca"
            '-- Remplissage de la surface
            aTxtFin = aTxtFin.Insert(aPos, ligne)
        End If
        ' The result is the start template, the kept rows and the end template, joined in that
        ' order.
        aResultat = aResultat & aTxtFin
        Return aResultat

    End Function


    '------------------------------------------------------
    '-- PERMET DE RECUPERER LES VARIABLES DE CALCUL ------
    '------------------------------------------------------
    Public Sub ChargeFicCalcul()

        '---- Variables locales 
        Dim aLecteur As System.IO.StreamReader, aLigne As String, j As Integer

        '-- Ouverture du fichier des calculs
        aLecteur = New System.IO.StreamReader("C:\Pelvimex\Authentic\Fichiers\CALCUL" & gVersionBibleHisto, System.Text.Encoding.ASCII)
        ' The file name ends with gVersionBibleHisto. Any error while reading stops the loading
        ' with a message box and keeps what was loaded so far, and the reader is closed after the
        ' Try either way.
        Try
            ' gNbCalcul restarts at -1 and grows by one for each calculation line. The four arrays
            ' are resized to it together, so they keep the same length.
            gNbCalcul = -1

            '-- Chargement des lignes
            Do While aLecteur.Peek() > -1
                aLigne = aLecteur.ReadLine
                ' Only lines that start with "<CALCUL-" are calculations; other lines are ignored.
                If aLigne.IndexOf("<CALCUL-") = 0 Then
                    gNbCalcul = gNbCalcul + 1
                    ReDim Preserve gTabNumCalcul(gNbCalcul)
                    ReDim Preserve gTabVarCalcul(gNbCalcul)
                    ReDim Preserve gTabVarCalculIdx(gNbCalcul)
                    ReDim Preserve gTabVarCalculVar(gNbCalcul)

                    ' Example: "<CALCUL-12>TOTAL = (A+B)*2</CALCUL-12>" gives number "12", taken
                    ' from position 8 (after the eight characters of "<CALCUL-") up to the first
                    ' ">". It also gives name "$$$TOTAL" and operand list "A;B;".
                    gTabNumCalcul(gNbCalcul) = aLigne.Substring(8, aLigne.IndexOf(">") - 8)
                    gTabVarCalcul(gNbCalcul) = "$$$" & aLigne.Substring(aLigne.IndexOf(">") + 1, aLigne.IndexOf("=") - aLigne.IndexOf(">") - 1).Trim
                    gTabVarCalculIdx(gNbCalcul) = ""
                    Try
                        ' The expression is the text after the first "=" up to the first "</". A
                        ' line without "</" makes Substring throw and leaves an empty operand
                        ' list.
                        gTabVarCalculVar(gNbCalcul) = aLigne.Substring(aLigne.IndexOf("=") + 1)
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Substring(0, gTabVarCalculVar(gNbCalcul).IndexOf("</"))
                        ' Brackets, operators, "\", "<", "!" and "$" become spaces so that only
                        ' operand tokens remain. Trace for the example: " (A+B)*2" becomes "  A B
                        ' 2", and the double-space pass turns it into " A B 2".
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("(", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace(")", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("+", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("-", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("*", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("/", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("\", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("<", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("!", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("$", " ")
                        gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul).Replace("  ", " ")

                    Catch ex As Exception
                        gTabVarCalculVar(gNbCalcul) = ""
                    End Try

                    ' Tokens are split on spaces and empty ones are skipped. Whole integers are
                    ' dropped as constants, so "2" goes but "1.5" would be kept as an operand.
                    Dim aTabTemp() As String = Authentic.Utile.StringEx.Split(gTabVarCalculVar(gNbCalcul), " ", StringSplitOptions.None)
                    gTabVarCalculVar(gNbCalcul) = ""
                    For j = 0 To aTabTemp.Length - 1
                        If aTabTemp(j) <> "" Then
                            Try
                                '-- Test si c'est une variable ou une constante
                                Dim var As String = aTabTemp(j)
                                Dim i_var As Integer = 0
                                If Integer.TryParse(var, i_var) = True Then
                                    aTabTemp(j) = ""
                                End If
                            Catch ex As Exception

                            End Try
                            If aTabTemp(j) <> "" Then
                                ' Each kept operand is followed by ";", so the list ends with a
                                ' separator and splitting it yields a final empty element.
                                gTabVarCalculVar(gNbCalcul) = gTabVarCalculVar(gNbCalcul) & aTabTemp(j) & ";"
                            End If
                        End If
                    Next
                End If
            Loop

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        '-- Fermeture
        aLecteur.Close()

    End Sub

    ''' <summary>
    ''' Returns 1 when the reduced variable name is an operand of a loaded calculation whose name
    ''' does not start with "$$$", and 0 otherwise. It reads the tables that ChargeFicCalcul fills.
    ''' </summary>
    Public Function IsVarFromCalcul(ByVal aNomVar As String) As Integer

        '-- On enlève la partie C de la portion pour la comparer aux variables de calcul
        aNomVar = aNomVar.Replace("*C", "")
        ' Everything from the first "." on is dropped, and a name without "." makes Substring
        ' throw and is kept whole. Example: "ABC*C.7" becomes "ABC.7" and then "ABC".
        Try
            '-- On enlève ce qui est après le . ( PAC-00002-xxxxxx_12880_41_091_13.C87 )
            aNomVar = aNomVar.Substring(0, aNomVar.IndexOf("."))
        Catch ex As Exception

        End Try

        Dim aTab() As String
        Dim i As Integer, j As Integer
        For i = 0 To gNbCalcul
            ' Entries whose name carries the "$$$" prefix are not searched.
            If gTabVarCalcul(i).StartsWith("$$$") = False Then
                ' Splitting on ";" leaves a final empty element from the trailing separator, so an
                ' empty reduced name matches any searched entry.
                aTab = Authentic.Utile.StringEx.Split(gTabVarCalculVar(i), ";", StringSplitOptions.None)
                For j = 0 To aTab.Length - 1
                    '-- On vérifie si la valeur se trouve dans le tableau du calcul en cours
                    If aNomVar = aTab(j) Then
                        Return 1
                    End If
                Next
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' CONVGEOMETRE: the surveyor's parcels (Geometre.txt in the deed's sub-folder, one parcel a
    ''' line "property;prefix;section;number;place;ha;a;ca", property being its occurrence among the
    ''' deed's properties of class 1) become those properties' cadastre rows in the properties' file
    ''' (Fparam.txt type 15), in place of the rows they had, with the fields GetCadastre reads:
    ''' 1B_45_r.n the prefix, 1B_46_r.n the section, 1B_47_r.n the number, 1B_44_r.n the place,
    ''' 1B_48_r.n to 1B_50_r.n the area in ha, a and ca, and 1B_41_r.n (section and number) the row
    ''' itself, r counting the property's parcels from 1. The file is sent back. 0 once done, 1 when
    ''' the surveyor's file is missing or holds no parcel.
    ''' </summary>
    Public Function ConvGeometre() As Integer
        Dim lImmeubles As String = ""
        Const cGeometre As String = "C:\Pelvimex\Authentic\Fichiers\Geometre.txt"

        ' Order matters: the parameters are loaded, the properties fetched and their local file
        ' name obtained before the surveyor's file is replaced and read.
        LitParam(gpxGlo, 1)
        ImmeubleRecupFtp()
        VBGetNameLocal(lImmeubles, gpxGlo, A0PT_IMMEUBLE)
        ' The previous surveyor file is deleted before the fetch, so the parcels read below cannot
        ' come from an earlier copy.
        KillSecure(cGeometre)
        SDosFileRecupFtp("Geometre.txt")

        ' The whole properties' file is held as one string and edited in memory. It is written
        ' back once at the end, and only when at least one parcel was read.
        Dim lFiche As String = ModFile.GetFic(lImmeubles)
        Dim lRangs As New Dictionary(Of String, Integer)
        ' CR characters are removed and lines are split on LF, so CRLF and LF files read alike;
        ' fields are separated by ";".
        For Each lLigne As String In ModFile.GetFic(cGeometre).Replace(vbCr, "").Split(CChar(vbLf))
            Dim lChamps() As String = lLigne.Split(";"c)
            ' Lines with fewer than eight fields or an empty property are skipped, which covers
            ' blank lines and a trailing newline.
            If lChamps.Length < 8 OrElse lChamps(0).Trim() = "" Then Continue For
            Dim n As String = lChamps(0).Trim()
            ' The first parcel of a property removes all of that property's existing rows once;
            ' later parcels of the same property only add rows.
            If Not lRangs.ContainsKey(n) Then
                lRangs(n) = 0
                ' The pattern matches a whole tagged entry named 1B_ plus a code from 41 to 49, 50
                ' or 117, "_", digits, "." and the property, with its line end. The back-reference
                ' makes the closing tag repeat the same name. Example: for property "2",
                ' "<1B_46_3.2>AB</1B_46_3.2>" is removed but "<1B_46_3.12>" is not, and nature
                ' rows (117) are removed without being written back.
                lFiche = System.Text.RegularExpressions.Regex.Replace(lFiche, "<(1B_(4[1-9]|50|117)_\d+\." & n & ")>.*?</\1>(\r?\n)?", "", System.Text.RegularExpressions.RegexOptions.Singleline)
            End If
            ' lRangs counts the parcels met so far for each property, so the r in the suffixes
            ' runs 1, 2, 3 in file order per property. Example: the second line for property 2
            ' gives suffix "_2.2".
            lRangs(n) += 1
            Dim lSuffixe As String = "_" & lRangs(n) & "." & n
            ' The values line up with lCodes: 41 takes section and number joined by a space and
            ' trimmed, 44 the place, 45 the prefix, 46 the section, 47 the number, and 48 to 50
            ' the area fields. Example: "2;;AB;123;Les Prés;1;20;35" gives 41 "AB 123", 44 "Les
            ' Prés", 45 empty, 48 "1", 49 "20" and 50 "35".
            Dim lValeurs() As String = {(lChamps(2).Trim() & " " & lChamps(3).Trim()).Trim(), lChamps(4), lChamps(1), lChamps(2), lChamps(3), lChamps(5), lChamps(6), lChamps(7)}
            Dim lCodes() As String = {"41", "44", "45", "46", "47", "48", "49", "50"}
            For i As Integer = 0 To lCodes.Length - 1
                ' New rows are appended at the end of the file text, one tagged line per code
                ' ending in CRLF, with each value trimmed.
                lFiche &= "<1B_" & lCodes(i) & lSuffixe & ">" & lValeurs(i).Trim() & "</1B_" & lCodes(i) & lSuffixe & ">" & vbCrLf
            Next
        Next
        ' With no valid parcel line, the properties' file is neither rewritten nor sent.
        If lRangs.Count = 0 Then
            MsgBoxTrace("Aucune parcelle du géomètre pour cet acte.")
            Return 1
        End If
        ' The edited text replaces the local file before that file is sent back.
        ModFile.SetFic(lImmeubles, lFiche)
        FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_IMMEUBLE)
        Return 0
    End Function
End Module
