' Builds an acte object graph from values fetched by key through VBGetTabVarFromC, writes it as
' XML, and provides XmlSerializer helpers that read and write such objects in Latin-1 or UTF-8.
' ExportPervalXml first loads parameters and then fills the notary block. It then walks the
' per-quality party counts and the per-category property counts, making one key-array fetch per
' group, and finally writes the whole graph with SerializeObject. Keys follow the pattern of a ':'
' prefix, a field number, then '.' and the 1-based occurrence, so each field list is reused for
' every occurrence j. The deserialize helpers return Nothing when the file is absent.
Imports System.IO
Imports Authentic.Outils.OutilsException
Imports Authentic.Utile
Imports System.Xml.Serialization
Imports Authentic.XmlNotaires.Acte
Imports Authentic.Utile.StringEx

Partial Module ModXml
    ''' <summary>
    ''' LitParam and InitGlo run before any VBGetTabVarFromC fetch. Each array in the acte graph is
    ''' sized with ReDim or ReDim Preserve just before its slot is assigned, and most of them hold
    ''' exactly one element.
    ''' </summary>
    Public Sub ExportPervalXml()
        Dim _acte As New acte

        Dim i As Integer

        ' The four arrays of a group are filled by position: the key list goes in first, and the
        ' value for key n comes back at index n of the third argument. tsVar1 holds 11 keys (0 to
        ' 10) and tsVar2 holds 18.
        Dim tsVar1(10), tsVal1(10), tsCtrlSaisie1(10), tsSelectCase1(10) As String
        Dim tsVar2(17), tsVal2(17), tsCtrlSaisie2(17), tsSelectCase2(17) As String

        Dim j As Integer
        Dim k As Integer

        Dim lieu As String = ""
        Dim m As Integer

        Dim z As Integer

        Dim tsEchant As String
        Dim tsAdresse() As String

        ' The same variable i is reused below as a loop counter, so its value here only matters
        ' for the two setup calls.
        i = 1 '  Macro de création depuis l'onglet ( 1 ou 3 )
        LitParam(gpxGlo, i)
        InitGlo(i)

        ' The opaque header carries a fixed organisation string and version, and no fetched value
        ' reaches it.
        ReDim _acte.opaque(0)
        _acte.opaque(0) = New acteOpaque
        _acte.opaque(0).organisation = "PELVIMEX"
        _acte.opaque(0).version = "3"

        ReDim _acte.notaires(0)
        _acte.notaires(0) = New notairesType
        _acte.notaires(0).qualite = notairesTypeQualite.participant
        _acte.notaires(0).minute = [bool].oui

        ' Index 10 was appended after the other notary keys, which is why GetXmlAdresse receives
        ' tsVal1(10) as its second argument instead of in index order.
        tsVar1(0) = ":S_4.1"
        tsVar1(1) = ":D_8.1"
        tsVar1(2) = ":S_3.1"
        tsVar1(3) = ":S_19.1"
        tsVar1(4) = ":S_20.1"
        tsVar1(5) = ":S_12.1"
        tsVar1(6) = ":S_14.1"
        tsVar1(7) = ":S_15.1"
        tsVar1(8) = ":S_17.1"
        tsVar1(9) = ":S_18.1"
        tsVar1(10) = ":S_13.1"

        VBGetTabVarFromC(tsVar1, tsCtrlSaisie1, tsVal1, tsSelectCase1, 1, 1)

        ReDim _acte.notaires(0).notaire(0)
        _acte.notaires(0).notaire(0) = New notaireType
        _acte.notaires(0).notaire(0).crpcen = tsVal1(0)
        _acte.notaires(0).notaire(0).nom = tsVal1(1)
        _acte.notaires(0).notaire(0).raisonsociale = tsVal1(2)
        _acte.notaires(0).notaire(0).telephone = tsVal1(3)
        _acte.notaires(0).notaire(0).fax = tsVal1(4)
        _acte.notaires(0).notaire(0).adresse = GetXmlAdresse(tsVal1(5), tsVal1(10), tsVal1(6), tsVal1(7), tsVal1(8), tsVal1(9))

        '   Propriétaires ( vendeur / acquéreur / prêteur / héritiers )

        tsVar2(0) = ":V_11.1"
        tsVar2(1) = ":V_12.1"
        tsVar2(2) = ":V_13.1"
        tsVar2(3) = ":V_14.1"
        tsVar2(4) = ":V_15.1"
        tsVar2(5) = ":V_16.1"
        tsVar2(6) = ":V_17.1"
        tsVar2(7) = ":V_18.1"
        tsVar2(8) = ":V_19.1"

        tsVar2(9) = ":V_21.1"
        tsVar2(10) = ":V_22.1"
        tsVar2(11) = ":V_23.1"
        tsVar2(12) = ":V_24.1"
        tsVar2(13) = ":V_25.1"
        tsVar2(14) = ":V_26.1"
        tsVar2(15) = ":V_27.1"
        tsVar2(16) = ":V_28.1"
        tsVar2(17) = ":V_29.1"

        ' Indices 0 to 8 receive per-quality party counts (keys V_11 to V_19) and indices 9 to 17
        ' receive per-category property counts (V_21 to V_29). The two loops below rely on this
        ' split, using i and i + 9.
        VBGetTabVarFromC(tsVar2, tsCtrlSaisie2, tsVal2, tsSelectCase2, 1, 1)

        ' AhP starts at -1, so the first quality with a positive count lands at partie(0), and a
        ' zero count adds no partie. Example: counts "2","0","1" give partie(0) vendeur with two
        ' clefapp and partie(1) préteur with one.
        Dim AhP As Integer = -1 ' Total des vendeurs et acquéreur
        For i = 0 To 8
            ' Each count must parse as a number, because CDbl is applied here and CInt later sets
            ' the j loop bound.
            If CDbl(tsVal2(i)) > 0 Then
                AhP = AhP + 1

                ' Réallouer les tableaux
                ReDim Preserve _acte.partie(AhP)
                _acte.partie(AhP) = New partieType

                ' Renseigner
                Dim tsQualite As String
                ' Lsub is declared inside the loop body with an initializer, so it restarts at 0
                ' for each quality and clefapp numbering begins at 1 within every partie.
                Dim Lsub As Integer = 0 ' total de clefs par partie
                ' Indices 0 to 4 map to a quality letter and enum value; tsQualite is passed on to
                ' GetNewIntervPP and GetNewIntervPM.
                Select Case i
                    Case 0
                        tsQualite = "V"
                        _acte.partie(AhP).qualite = partieTypeQualite.vendeur
                    Case 1
                        tsQualite = "A"
                        _acte.partie(AhP).qualite = partieTypeQualite.acquéreur
                    Case 2
                        tsQualite = "P"
                        _acte.partie(AhP).qualite = partieTypeQualite.préteur
                    Case 3
                        tsQualite = "D"
                        _acte.partie(AhP).qualite = partieTypeQualite.donateur
                    Case 4
                        tsQualite = "H"
                        _acte.partie(AhP).qualite = partieTypeQualite.héritierréservataire
                End Select
                For j = 1 To CInt(tsVal2(i))
                    ' The arrays are declared with 20 slots but are cut to two at once, so the
                    ' first fetch asks only for the C_1 and C_2 keys of occurrence j. For example,
                    ' i = 0 and j = 2 give ":1C_1.2" and ":1C_2.2".
                    Dim tsAxImp0(19), tsVar(19), tsVal(19), tsCtrlSaisie(19) As String
                    ' tsMorale starts at 0 for each occurrence; the second block below runs only
                    ' if it equals 1 after GetNewIntervPP returns.
                    Dim tsMorale As Integer = 0

                    ReDim tsAxImp0(1)
                    ReDim tsVar(1)
                    ReDim tsVal(1)
                    ReDim tsCtrlSaisie(1)
                    tsAxImp0(0) = ":" & CStr(i + 1) & "C_1." & CStr(j)
                    tsAxImp0(1) = ":" & CStr(i + 1) & "C_2." & CStr(j)
                    VBGetTabVarFromC(tsAxImp0, tsVar, tsVal, tsCtrlSaisie, 1, 1)

                    Dim tsM As Integer = 0
                    ' Only an exact "M" selects the GetNewIntervPM branch; any other value,
                    ' including an empty one, takes the other route.
                    If tsVal(0) = "M" Then tsM = 1 ' personne morale

                    Lsub = Lsub + 1

                    ' clefapp grows by one per occurrence, and its numero equals Lsub, its 1-based
                    ' position.
                    ReDim Preserve _acte.partie(AhP).clefapp(Lsub - 1)
                    _acte.partie(AhP).clefapp(Lsub - 1) = New partieTypeClefapp
                    _acte.partie(AhP).clefapp(Lsub - 1).numero = Lsub
                    If tsM = 0 Then
                        ' A C_2 value of "1" or "3" selects the H key prefix and "2" selects F.
                        ' For i = 1 and "2" the prefix is ":2F", giving keys like ":2F_1.1".
                        Select Case tsVal(1)
                            Case "1", "3" ' personne physique
                                tsEchant = ":" & CStr(i + 1) & "H"
                            Case "2"
                                tsEchant = ":" & CStr(i + 1) & "F"
                        End Select
                        ' ReDim Preserve keeps entries 0 and 1, so the second fetch re-reads the
                        ' two C keys along with the 19 keys at 2 to 20.
                        ReDim Preserve tsAxImp0(20)
                        ReDim Preserve tsVar(20)
                        ReDim Preserve tsVal(20)
                        ReDim Preserve tsCtrlSaisie(20)
                        tsAxImp0(2) = tsEchant & "_1." & CStr(j)
                        tsAxImp0(3) = tsEchant & "_3." & CStr(j)
                        tsAxImp0(4) = tsEchant & "_4." & CStr(j)
                        tsAxImp0(5) = tsEchant & "_5." & CStr(j)
                        tsAxImp0(6) = tsEchant & "_7." & CStr(j)
                        tsAxImp0(7) = tsEchant & "_9." & CStr(j)
                        tsAxImp0(8) = tsEchant & "_12." & CStr(j)
                        tsAxImp0(9) = tsEchant & "_23." & CStr(j)
                        tsAxImp0(10) = tsEchant & "_25." & CStr(j)
                        tsAxImp0(11) = tsEchant & "_26." & CStr(j)
                        tsAxImp0(12) = tsEchant & "_28." & CStr(j)
                        tsAxImp0(13) = tsEchant & "_30." & CStr(j)
                        tsAxImp0(14) = tsEchant & "_41." & CStr(j)
                        tsAxImp0(15) = tsEchant & "_14." & CStr(j)
                        tsAxImp0(16) = tsEchant & "_44." & CStr(j)
                        tsAxImp0(17) = tsEchant & "_45." & CStr(j)
                        tsAxImp0(18) = tsEchant & "_46." & CStr(j)
                        tsAxImp0(19) = tsEchant & "_53." & CStr(j)
                        tsAxImp0(20) = tsEchant & "_24." & CStr(j)

                        VBGetTabVarFromC(tsAxImp0, tsVar, tsVal, tsCtrlSaisie, 1, 1)

                        ' tsVal(5) holds the _7 field. It is split on single spaces with empty
                        ' pieces kept, so a double space yields an empty element in tsAdresse.
                        tsAdresse = StringEx.Split(tsVal(5), " ", System.StringSplitOptions.None)

                        ReDim Preserve _acte.partie(AhP).clefapp(Lsub - 1).Items(Lsub - 1)
                        ' The last argument is Lsub + 1 here but Lsub - 1 in the second block
                        ' below; both calls receive the same tsVal layout.
                        _acte.partie(AhP).clefapp(Lsub - 1).Items(Lsub - 1) = GetNewIntervPP(tsMorale, tsQualite, Lsub, tsVal, tsAdresse, Lsub + 1)

                        ' When tsMorale is 1, a second clefapp is added for the same occurrence,
                        ' read under the F prefix with the same field list, so one occurrence can
                        ' take two numero values.
                        If tsMorale = 1 Then
                            Lsub = Lsub + 1
                            ReDim Preserve _acte.partie(AhP).clefapp(Lsub - 1)
                            _acte.partie(AhP).clefapp(Lsub - 1) = New partieTypeClefapp
                            _acte.partie(AhP).clefapp(Lsub - 1).numero = Lsub
                            tsEchant = ":" & CStr(i + 1) & "F" ' personne morale
                            ReDim Preserve tsAxImp0(20)
                            ReDim Preserve tsVar(20)
                            ReDim Preserve tsVal(20)
                            ReDim Preserve tsCtrlSaisie(20)
                            tsAxImp0(2) = tsEchant & "_1." & CStr(j)
                            tsAxImp0(3) = tsEchant & "_3." & CStr(j)
                            tsAxImp0(4) = tsEchant & "_4." & CStr(j)
                            tsAxImp0(5) = tsEchant & "_5." & CStr(j)
                            tsAxImp0(6) = tsEchant & "_7." & CStr(j)
                            tsAxImp0(7) = tsEchant & "_9." & CStr(j)
                            tsAxImp0(8) = tsEchant & "_12." & CStr(j)
                            tsAxImp0(9) = tsEchant & "_23." & CStr(j)
                            tsAxImp0(10) = tsEchant & "_25." & CStr(j)
                            tsAxImp0(11) = tsEchant & "_26." & CStr(j)
                            tsAxImp0(12) = tsEchant & "_28." & CStr(j)
                            tsAxImp0(13) = tsEchant & "_30." & CStr(j)
                            tsAxImp0(14) = tsEchant & "_41." & CStr(j)
                            tsAxImp0(15) = tsEchant & "_14." & CStr(j)
                            tsAxImp0(16) = tsEchant & "_44." & CStr(j)
                            tsAxImp0(17) = tsEchant & "_45." & CStr(j)
                            tsAxImp0(18) = tsEchant & "_46." & CStr(j)
                            tsAxImp0(19) = tsEchant & "_53." & CStr(j)
                            tsAxImp0(20) = tsEchant & "_24." & CStr(j)
                            VBGetTabVarFromC(tsAxImp0, tsVar, tsVal, tsCtrlSaisie, 1, 1)
                            tsAdresse = StringEx.Split(tsVal(5), " ", System.StringSplitOptions.None)

                            ReDim Preserve _acte.partie(AhP).clefapp(Lsub - 1).Items(Lsub - 1)
                            _acte.partie(AhP).clefapp(Lsub - 1).Items(Lsub - 1) = GetNewIntervPP(tsMorale, tsQualite, Lsub, tsVal, tsAdresse, Lsub - 1)
                        End If
                    Else ' Personne morale
                        ' This branch is built entirely by GetNewIntervPM from the quality index,
                        ' occurrence number, quality letter and Lsub, without the 19 extra keys
                        ' fetched in the other branch.
                        ReDim Preserve _acte.partie(AhP).clefapp(Lsub - 1).Items(Lsub - 1)
                        _acte.partie(AhP).clefapp(Lsub - 1).Items(Lsub - 1) = GetNewIntervPM(CInt(i), CInt(j), tsQualite, Lsub)
                    End If
                Next j
            End If
        Next i
        '   Immeuble
        Dim u As Integer = -1
        ' u starts at -1 and advances once per fetched property, so immeuble stays dense; v fixes
        ' the upper bound of the copro lot array.
        Dim v As Integer
        ' tsVal2(i + 9) is the property count for category i, fetched under prefix ":{i+1}B". For
        ' example, i = 2 with a count of "3" fetches ":3B_1.1" through ":3B_108.3" over three
        ' passes.
        For i = 0 To 8
            If CDbl(tsVal2(i + 9)) > 0 Then
                m = CInt(tsVal2(i + 9))
                For j = 1 To m
                    ' Later code reads tsValB by position: 2 name, 3 description, 4 to 9 address,
                    ' 10 cadastre count, 11 and 12 department and INSEE codes, 13 servitude, 14
                    ' effet relatif, 16 to 22 syndic name and address, and 23 règlement.
                    Dim tsAxImp2(23), tsVarB(23), tsValB(23), tsCtrlSaisieB(23) As String
                    lieu = ":" & CStr(i + 1) & "B"
                    tsAxImp2(0) = lieu & "_1." & CStr(j)
                    tsAxImp2(1) = lieu & "_54." & CStr(j)
                    tsAxImp2(2) = lieu & "_2." & CStr(j)
                    tsAxImp2(3) = lieu & "_3." & CStr(j)
                    tsAxImp2(4) = lieu & "_23." & CStr(j)
                    tsAxImp2(5) = lieu & "_24." & CStr(j)
                    tsAxImp2(6) = lieu & "_25." & CStr(j)
                    tsAxImp2(7) = lieu & "_26." & CStr(j)
                    tsAxImp2(8) = lieu & "_28." & CStr(j)
                    tsAxImp2(9) = lieu & "_30." & CStr(j)
                    tsAxImp2(10) = lieu & "_39." & CStr(j)
                    tsAxImp2(11) = lieu & "_31." & CStr(j)
                    tsAxImp2(12) = lieu & "_29." & CStr(j)
                    tsAxImp2(13) = lieu & "_5." & CStr(j)
                    tsAxImp2(14) = lieu & "_900." & CStr(j)
                    tsAxImp2(15) = lieu & "_110." & CStr(j)
                    tsAxImp2(16) = lieu & "_64." & CStr(j)
                    tsAxImp2(17) = lieu & "_68." & CStr(j)
                    tsAxImp2(18) = lieu & "_69." & CStr(j)
                    tsAxImp2(19) = lieu & "_70." & CStr(j)
                    tsAxImp2(20) = lieu & "_71." & CStr(j)
                    tsAxImp2(21) = lieu & "_75." & CStr(j)
                    tsAxImp2(22) = lieu & "_76." & CStr(j)
                    tsAxImp2(23) = lieu & "_108." & CStr(j)
                    VBGetTabVarFromC(tsAxImp2, tsVarB, tsValB, tsCtrlSaisieB, 1, 1)
                    ' The slot is reserved before the type is known, so every branch can assign
                    ' _acte.immeuble(u).
                    u = u + 1
                    ReDim Preserve _acte.immeuble(u)
                    ' "O" at index 1 (key _54) makes a lotissement whatever the type code;
                    ' otherwise index 0 (key _1) picks the type, and an entry with any other
                    ' code is left out of the export.
                    Select Case tsValB(1)
                        Case "O"
                            _acte.immeuble(u) = New immeubleLotissement
                        Case Else
                            Select Case tsValB(0)
                                Case "1", "2", "5", "6", "8"
                                    _acte.immeuble(u) = New immeubleBati
                                Case "4", "7" ' non bati
                                    _acte.immeuble(u) = New immeubleNonBati
                                Case "3" ' bati copro
                                    Dim tsImmCopro As immeubleCopro = New immeubleCopro
                                    _acte.immeuble(u) = tsImmCopro
                                    ' v = 0 gives exactly one lot, read with k = 0, so its keys
                                    ' end in "_113_0.j". Lot keys are 0-based, whereas the
                                    ' cadastre keys below start at 1.
                                    v = 0
                                    ReDim tsImmCopro.lot(v)
                                    For k = 0 To v
                                        Dim tsAxImp4(4), tsVar4(4), tsVal4(4), tsCtrlSaisie4(4) As String
                                        tsAxImp4(0) = lieu & "_113_" & CStr(k) & "." & CStr(j)
                                        tsAxImp4(1) = lieu & "_115_" & CStr(k) & "." & CStr(j)
                                        tsAxImp4(2) = lieu & "_120_" & CStr(k) & "." & CStr(j)
                                        tsAxImp4(3) = lieu & "_119_" & CStr(k) & "." & CStr(j)
                                        tsAxImp4(4) = lieu & "_114_" & CStr(k) & "." & CStr(j)
                                        VBGetTabVarFromC(tsAxImp4, tsVar4, tsVal4, tsCtrlSaisie4, 1, 1)
                                        tsImmCopro.lot(k) = New lotCopro()
                                        tsImmCopro.lot(k).numero = tsVal4(0)
                                        tsImmCopro.lot(k).nature = tsVal4(1)
                                        ' An empty surface becomes 0 instead of going through
                                        ' CDec, which would reject an empty string.
                                        If tsVal4(2) <> "" Then
                                            tsImmCopro.lot(k).surface = CDec(tsVal4(2))
                                        Else
                                            tsImmCopro.lot(k).surface = 0
                                        End If
                                        tsImmCopro.lot(k).nbtantieme = tsVal4(3) 'Valeur à la place de nombre
                                        tsImmCopro.lot(k).description = tsVal4(4)
                                    Next k
                                    tsImmCopro.syndic = New syndicType
                                    tsImmCopro.syndic.nom = tsValB(16)
                                    tsImmCopro.syndic.adresse = GetXmlAdresse(tsValB(17), tsValB(18), tsValB(19), tsValB(20), tsValB(21), tsValB(22))
                                    tsImmCopro.reglement = tsValB(23)
                                Case Else
                                    ' Shrinking the array undoes the reservation made above; when
                                    ' this is the first property, u returns to -1 and the array
                                    ' becomes empty. Continue For moves to the next j and skips
                                    ' the common fields.
                                    u = u - 1
                                    ReDim Preserve _acte.immeuble(u)
                                    Continue For
                            End Select
                    End Select
                    _acte.immeuble(u).nom = tsValB(2)
                    _acte.immeuble(u).description = tsValB(3)
                    _acte.immeuble(u).adresse = GetXmlAdresse(tsValB(4), tsValB(5), tsValB(6), tsValB(7), tsValB(8), tsValB(9))

                    ReDim _acte.immeuble(u).volume(0)
                    _acte.immeuble(u).volume(0) = New volumeType

                    ' The cadastre array is sized from the _39 count. A count of 0 gives an empty
                    ' array and the loop does nothing, while a non-numeric value makes CInt throw.
                    ReDim _acte.immeuble(u).volume(0).cadastre(CInt(tsValB(10)) - 1)
                    For k = 1 To CInt(tsValB(10))
                        Dim tsAxImp3(6), tsVar3(6), tsVal3(6), tsCtrlSaisie3(6) As String
                        tsAxImp3(0) = lieu & "_43_" & CStr(k) & "." & CStr(j)
                        tsAxImp3(1) = lieu & "_45_" & CStr(k) & "." & CStr(j)
                        tsAxImp3(2) = lieu & "_46_" & CStr(k) & "." & CStr(j)
                        tsAxImp3(3) = lieu & "_47_" & CStr(k) & "." & CStr(j)
                        tsAxImp3(4) = lieu & "_48_" & CStr(k) & "." & CStr(j)
                        tsAxImp3(5) = lieu & "_49_" & CStr(k) & "." & CStr(j)
                        tsAxImp3(6) = lieu & "_50_" & CStr(k) & "." & CStr(j)

                        VBGetTabVarFromC(tsAxImp3, tsVar3, tsVal3, tsCtrlSaisie3, 1, 1)
                        _acte.immeuble(u).volume(0).cadastre(k - 1) = New cadastreType
                        _acte.immeuble(u).volume(0).cadastre(k - 1).commune = tsVal3(0)
                        _acte.immeuble(u).volume(0).cadastre(k - 1).prefixe = tsVal3(1)
                        _acte.immeuble(u).volume(0).cadastre(k - 1).section = tsVal3(2)
                        _acte.immeuble(u).volume(0).cadastre(k - 1).numero = tsVal3(3)
                        ' The department and INSEE codes come from the property-level values, so
                        ' every cadastre row of one property shares them.
                        _acte.immeuble(u).volume(0).cadastre(k - 1).codedepartement = tsValB(11)
                        _acte.immeuble(u).volume(0).cadastre(k - 1).codecommuneinsee = tsValB(12)
                        _acte.immeuble(u).volume(0).cadastre(k - 1).contenanceha = tsVal3(4)
                        _acte.immeuble(u).volume(0).cadastre(k - 1).contenanceares = tsVal3(5)
                        _acte.immeuble(u).volume(0).cadastre(k - 1).contenanceca = tsVal3(6)
                    Next k ' || Fin cadastre
                    ' servitude is created only when the _5 value is non-empty; otherwise it stays
                    ' unset and XmlSerializer leaves it out of the output.
                    If tsValB(13) <> "" Then
                        ReDim _acte.immeuble(u).servitude(0)
                        _acte.immeuble(u).servitude(0) = tsValB(13)
                    End If
                    ReDim _acte.immeuble(u).vente(0)
                    _acte.immeuble(u).vente(0) = New venteType
                    ReDim _acte.immeuble(u).vente(0).proprio(0)
                    _acte.immeuble(u).vente(0).proprio(0) = New venteTypeProprio
                    ' The vente and achat blocks use fixed numbers and strings; only effetrelatif
                    ' (key _900) comes from the fetched values.
                    _acte.immeuble(u).vente(0).proprio(0).quoteparttype = 10
                    _acte.immeuble(u).vente(0).proprio(0).totaltype = 100
                    ReDim _acte.immeuble(u).vente(0).proprio(0).effetrelatif(0)
                    _acte.immeuble(u).vente(0).proprio(0).effetrelatif(0) = tsValB(14)
                    _acte.immeuble(u).vente(0).proprio(0).typepropriete = proprioTypeTypepropriete.pleine
                    ReDim _acte.immeuble(u).achat(0)
                    _acte.immeuble(u).achat(0) = New achatType
                    _acte.immeuble(u).achat(0).prixglobal = 10000
                    _acte.immeuble(u).achat(0).prixht = 9999
                    _acte.immeuble(u).achat(0).priximmeuble = 1000
                    _acte.immeuble(u).achat(0).prixmeuble = 87654
                    _acte.immeuble(u).achat(0).tva = achatTypeTva.sans
                    ReDim _acte.immeuble(u).achat(0).proprio(0)
                    _acte.immeuble(u).achat(0).proprio(0) = New proprioType
                    _acte.immeuble(u).achat(0).proprio(0).id = "A1"
                    _acte.immeuble(u).achat(0).proprio(0).totaltype = 100
                    _acte.immeuble(u).achat(0).proprio(0).quoteparttype = 50
                    ReDim _acte.immeuble(u).achat(0).destination(0)
                    _acte.immeuble(u).achat(0).destination(0) = "usage habitation"
                Next j
            End If
        Next i
        ' || Fin immeuble
        '   Caractéristique de l'acte et du monde associé
        ReDim _acte.datesign(0)
        ' The signature block and its six present entries, with idcli "0" to "5", are fixed and do
        ' not depend on the parties built above.
        _acte.datesign(0) = New acteDatesign
        _acte.datesign(0).datesign = CDate("1900-01-01")
        _acte.datesign(0).clerchabilite = ""
        _acte.datesign(0).lieu = ""
        ReDim _acte.datesign(0).present(5)
        For z = 0 To 5
            _acte.datesign(0).present(z) = New presentType
            _acte.datesign(0).present(z).idcli = CStr(z)
        Next
        ' The duty data is fixed as well.
        ReDim _acte.droits(0)
        _acte.droits(0) = New taxeType
        _acte.droits(0).assiette = 10
        _acte.droits(0).numalinea = "1"
        _acte.droits(0).numarticlecgi = "2"
        _acte.droits(0).numparagraphecgi = "3"
        ' Written with SerializeObject, so the file is Latin-1 encoded and overwritten if it
        ' already exists.
        SerializeObject("C:\Pelvimex\Authentic\Fichiers\Acte+.xml", _acte)

    End Sub  ' || Fin Macros de création d'un fichier Acte+

    ' || Fin macro de création XML
    Public Function DeSerializeObject(filename As String, aType As System.Type) As Object
        ' A missing file returns Nothing instead of throwing, so callers must check the result
        ' before casting it to aType.
        If Not System.IO.File.Exists(filename) Then Return Nothing
        ' A new XmlSerializer is built for aType on each call. aType must match the root element
        ' of the stored document, or Deserialize throws InvalidOperationException.
        Dim tsSerial As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(aType)
        ' Code page 28591 is ISO-8859-1, the same encoding SerializeObject and SerializeObjectIso
        ' write.
        Dim tsReader As New System.IO.StreamReader(filename, System.Text.Encoding.GetEncoding(28591))
        DeSerializeObject = tsSerial.Deserialize(tsReader)
        tsReader.Close()
    End Function

    Public Function DeSerializeObjectUtf8(filename As String, aType As System.Type) As Object
        If Not System.IO.File.Exists(filename) Then Return Nothing
        Dim tsSerial As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(aType)
        ' Reading as UTF8 pairs with SerializeObjectUtf8. This StreamReader constructor also
        ' detects byte order marks, so the BOM that method writes is consumed.
        Dim tsReader As New System.IO.StreamReader(filename, System.Text.Encoding.UTF8)
        DeSerializeObjectUtf8 = tsSerial.Deserialize(tsReader)
        tsReader.Close()
    End Function

    ''' <summary>
    ''' aStr is already decoded text, so no byte encoding is applied here, and the encoding
    ''' attribute of any XML declaration is not used to decode it.
    ''' </summary>
    Public Function DeSerializeStrUtf8(aStr As String, aType As System.Type) As Object
        Dim tsSerial As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(aType)
        DeSerializeStrUtf8 =
            tsSerial.Deserialize(New System.IO.StringReader(aStr))
    End Function

    Public Sub SerializeObject(filename As String, aObject As Object)
        ' The serializer type comes from the runtime type of aObject, so a Nothing argument fails
        ' before any file is opened.
        Dim tsSerial As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(aObject.GetType)
        ' append is False, so an existing file is overwritten, and the XML declaration states this
        ' writer's Latin-1 encoding.
        Dim tsWriter As New System.IO.StreamWriter(filename, False, System.Text.Encoding.GetEncoding(28591))
        tsSerial.Serialize(tsWriter, aObject)
        tsWriter.Close()
    End Sub

    Public Sub SerializeObjectUtf8(filename As String, aObject As Object)
        Dim tsSerial As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(aObject.GetType)
        ' Encoding.UTF8 writes a byte order mark at the start of the file.
        Dim tsWriter As New System.IO.StreamWriter(filename, False, System.Text.Encoding.UTF8)
        tsSerial.Serialize(tsWriter, aObject)
        tsWriter.Close()
    End Sub

    Public Sub SerializeObjectIso(filename As String, aObject As Object)
        Dim tsSerial As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(aObject.GetType)
        ' The output encoding is the same as SerializeObject's, named by its web name instead of
        ' code page 28591.
        Dim tsWriter As New System.IO.StreamWriter(filename, False, System.Text.Encoding.GetEncoding("ISO-8859-1"))
        tsSerial.Serialize(tsWriter, aObject)
        tsWriter.Close()
    End Sub
End Module
