' Builds the inputs and outputs of a deed's electronic filing. One routine reads the special
' clauses list file into five section lists. Helpers turn variable arrays into address and natural
' or legal person client records. Other routines export the deed as serialised XML, write its
' marginal mentions file and compare a document's displayed variables with the deed's variable
' file. The nested LecteurBalises class walks the RTF deed once, keeping a stack of group states,
' to produce the tagged text that the XML builders read and to list the document's fields.
Imports System
Imports System.Xml
Imports System.IO
Imports Authentic.Rao
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

Partial Module ModXml

    ''' <summary>
    ''' The five clause lists are each filled by LireFichierClausesParticulieres from one bracketed
    ''' section of the clauses file, and each is set to an empty list when that file cannot be read.
    ''' </summary>
    Private gTabClausesParticulieresDOMELU As ArrayList
    Private gTabClausesParticulieresPVI As ArrayList
    Private gTabClausesParticulieresTFCTC As ArrayList
    Private gTabClausesParticulieresTCTNRC As ArrayList
    Private gTabClausesParticulieresMULTIDISPOSITION As ArrayList
    Public gNbTableExport As Integer = -1
    Public gTailleXml As Integer = 0
    Public gPoliceXml As String = ""
    Public gStrIdx As String
    Public gIndex As Integer
    Public gTabIdxTFCTC() As String
    Public gTabIdxPVI() As String
    Public gTabIdxTCTNRC() As String
    ''' <summary>
    ''' A run of dots, kept as a fill string.
    ''' </summary>
    Private PtSuite As String = "................................................................................................."
    Public gPart2 As Integer = 0
    Public gSousPart2 As Integer = 0
    Public gMentionLegalePVI As Integer = 0
    Public gMentionLegaleTFCTC As Integer = 0
    Public gMentionLegaleTCTNRC As Integer = 0
    Public gMultidisposition As Integer = 0
    ''' <summary>
    ''' Declared with upper bound 0, so this and gTabTFCTC start as one-element arrays holding
    ''' Nothing. gTabPVI starts with no elements. WriteMention copes with all three.
    ''' </summary>
    Public gTabTCTNRC(0) As String
    Public gTabTFCTC(0) As String
    Public gTabPVI() As String = New String() {}
    Public gOldPart2 As Integer = 0

    ''' <summary>
    ''' Logger for this module, built from the module's type.
    ''' </summary>
    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModXml))

    Public Sub LireFichierClausesParticulieres()
        Dim StreamReader As StreamReader
        Dim _dstream As Stream
        Dim StrFile As String
        Try
            ' The provider's item is opened read-only with ReadWrite sharing, so the file can
            ' still be read while another process has it open for writing.
            Dim ar = ModMain.gRaoFileProvider.EtudeProvider.GetListeClausesParticulieres(True)
            _dstream = ar.Open(System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            StreamReader = New StreamReader(_dstream)
            StrFile = StreamReader.ReadToEnd()
            ' Each CRLF becomes ";", so sections and entries can be cut from one flat string. For
            ' example, "[DOMELU]", "a", "b" on three lines read as "[DOMELU];a;b;".
            StrFile = StrFile.Replace(ControlChars.CrLf, ";")
        Catch ex As Exception
            ' On failure every list is reset to an empty ArrayList and the method exits, so later
            ' readers never meet a list left over from an earlier read.
            ModTrace.WriteTrace("ECHEC Lecture ListeclausesParticulieres.txt : " & ex.Message)
            gTabClausesParticulieresMULTIDISPOSITION = New ArrayList()
            gTabClausesParticulieresDOMELU = New ArrayList()
            gTabClausesParticulieresPVI = New ArrayList()
            gTabClausesParticulieresTFCTC = New ArrayList()
            gTabClausesParticulieresTCTNRC = New ArrayList()
            Exit Sub

        Finally
            If StreamReader IsNot Nothing Then StreamReader.Close()
        End Try
        Dim DebMULTIDISPOSITION As Integer
        Dim DebDOMELU As Integer
        Dim DebPVI As Integer
        Dim DebTFCTC As Integer
        Dim DebTCTNRC As Integer
        Dim StrTemp As String
        ' Each section runs from its own tag to the next tag. The file must therefore hold the
        ' tags in this order: MULTIDISPO, DOMELU, PVI, TFCTC, TCTNRC. Only the MULTIDISPO tag is
        ' optional.
        DebMULTIDISPOSITION = StrFile.IndexOf("[MULTIDISPO]")
        DebDOMELU = StrFile.IndexOf("[DOMELU]")
        DebPVI = StrFile.IndexOf("[PVI]")
        DebTFCTC = StrFile.IndexOf("[TFCTC]")
        DebTCTNRC = StrFile.IndexOf("[TCTNRC]")
        If DebMULTIDISPOSITION >= 0 Then
            StrTemp = StrFile.Substring(DebMULTIDISPOSITION, DebDOMELU - DebMULTIDISPOSITION)
            ' Splitting "[MULTIDISPO];x;y;" gives "[MULTIDISPO]", "x", "y" and "". The two Remove
            ' calls then leave "x" and "y". ArrayList.Remove drops only the first equal element.
            gTabClausesParticulieresMULTIDISPOSITION = New ArrayList(StrTemp.Split(";"c))
            gTabClausesParticulieresMULTIDISPOSITION.Remove("[MULTIDISPO]")
            gTabClausesParticulieresMULTIDISPOSITION.Remove("")
        Else
            gTabClausesParticulieresMULTIDISPOSITION = New ArrayList()
        End If

        StrTemp = StrFile.Substring(DebDOMELU, DebPVI - DebDOMELU)
        gTabClausesParticulieresDOMELU = New ArrayList(StrTemp.Split(";"c))
        gTabClausesParticulieresDOMELU.Remove("[DOMELU]")
        gTabClausesParticulieresDOMELU.Remove("")

        StrTemp = StrFile.Substring(DebPVI, DebTFCTC - DebPVI)
        gTabClausesParticulieresPVI = New ArrayList(StrTemp.Split(";"c))
        gTabClausesParticulieresPVI.Remove("[PVI]")
        gTabClausesParticulieresPVI.Remove("")

        StrTemp = StrFile.Substring(DebTFCTC, DebTCTNRC - DebTFCTC)
        gTabClausesParticulieresTFCTC = New ArrayList(StrTemp.Split(";"c))
        gTabClausesParticulieresTFCTC.Remove("[TFCTC]")
        gTabClausesParticulieresTFCTC.Remove("")

        ' The last section has no following tag, so it takes everything up to the end of the file.
        StrTemp = StrFile.Substring(DebTCTNRC)
        gTabClausesParticulieresTCTNRC = New ArrayList(StrTemp.Split(";"c))
        gTabClausesParticulieresTCTNRC.Remove("[TCTNRC]")
        gTabClausesParticulieresTCTNRC.Remove("")

    End Sub

    ''' <summary>
    ''' Finds the first French month name, checked in calendar order, in the upper-cased text. It
    ''' returns the text after the month, then the month number without a leading zero, then the
    ''' text before the month, joined by "-". For example, "A MARS B" gives "B-3-A". It returns ""
    ''' when no month name occurs.
    ''' </summary>
    Public Function BonneDate(ByVal aDate As String) As String

        Dim Mois_Fr() As String = {"JANVIER", "FEVRIER", "MARS", "AVRIL", "MAI", "JUIN", "JUILLET", _
                                   "AOUT", "SEPTEMBRE", "OCTOBRE", "NOVEMBRE", "DECEMBRE"}
        Dim i As Integer
        Dim Index As Integer
        Dim JourA, AnneeA As String
        For i = 0 To Mois_Fr.Length - 1

            Index = aDate.ToUpper.IndexOf(Mois_Fr(i))
            If Index >= 0 Then
                AnneeA = aDate.Substring(0, Index)
                JourA = aDate.Substring(Index + Mois_Fr(i).Length)

                Return JourA.Trim(" "c) & "-" & (i + 1) & "-" & AnneeA.Trim(" "c)
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' A CRLF followed by aNbTab tab characters. With 0 it is just the line break.
    ''' </summary>
    Public Function VbCrLfTab(ByVal aNbTab As Integer) As String
        Return ControlChars.CrLf & StrDup(aNbTab, vbTab)
    End Function

    ''' <summary>
    ''' Wraps the text in double quotes as given. Quotes already inside aStr are left as they are.
    ''' </summary>
    Public Function DbQuote(ByVal aStr As String) As String
        Return """" & aStr & """"
    End Function

    ''' <summary>
    ''' Copies the six address parts into a new adresseType, one field each. No country is set here.
    ''' </summary>
    Public Function GetXmlAdresse _
       (ByVal VoieNum As String, _
        ByVal VoieExt As String, _
        ByVal VoieType As String, _
        ByVal Voie As String, _
        ByVal Cp As String, _
        ByVal Ville As String) As adresseType
        Dim xadr As New adresseType
        xadr.voienumero = VoieNum
        xadr.voieextension = VoieExt
        xadr.voietype = VoieType
        xadr.voie = Voie
        xadr.cdpostal = Cp
        xadr.localite = Ville
        Return xadr
    End Function

    'Xml section  INTERVENANTS
    Public Function XmlAdresse _
        (ByVal VoieNum As String, _
         ByVal VoieExt As String, _
         ByVal VoieType As String, _
         ByVal Voie As String, _
         ByVal Cp As String, _
         ByVal Ville As String) As String
        Dim StrXml As String = "<adresse"
        StrXml = StrXml & " voie-numero=" & VoieNum
        StrXml = StrXml & " voie-extension=" & VoieExt
        StrXml = StrXml & " voie-type=" & VoieType
        StrXml = StrXml & " voie=" & Voie
        StrXml = StrXml & " cdpostal=" & Cp
        StrXml = StrXml & " localite=" & Ville
        StrXml = StrXml & " pays=" & DbQuote("France")
        StrXml = StrXml & "/>"
        Return StrXml
    End Function

    ''' <summary>
    ''' Maps one intervening person's value array, read by fixed position, to a clientppType.
    ''' Position 15 is the marital status, 2 the title, 3 and 4 the surname and usual first name, 6
    ''' the birth date, and 9 to 13 plus 20 the address. FlgConjVend is ByRef.
    ''' </summary>
    Public Function GetNewIntervPP(ByRef FlgConjVend As Integer, _
                        ByVal LettreId As String, _
                        ByVal NumCleapp As Integer, _
                        ByVal VBATabIntervValVar() As String, _
                        ByVal TabPren() As String, _
                        ByVal NumLien As Integer) As clientppType

        Dim i As Integer
        Dim x As New clientppType
        x.id = LettreId & NumCleapp
        x.profession = VBATabIntervValVar(14)
        Select Case VBATabIntervValVar(15)
            Case "M"
                x.statutmatri = clientppTypeStatutmatri.marié
                ' A married person whose value at position 1 is "3" raises the caller's flag. The
                ' flag is only ever set, never cleared, so a 1 carried in from an earlier call
                ' also adds the spouse link below.
                If VBATabIntervValVar(1) = "3" Then
                    FlgConjVend = 1
                End If
            Case "C"
                x.statutmatri = clientppTypeStatutmatri.célibataire
            Case "D"
                x.statutmatri = clientppTypeStatutmatri.divorcé
            Case "V"
                x.statutmatri = clientppTypeStatutmatri.veuf
            Case "P"
                x.statutmatri = clientppTypeStatutmatri.pacsé
        End Select
        x.adresse = GetXmlAdresse _
            (VBATabIntervValVar(9), _
             VBATabIntervValVar(20), _
             VBATabIntervValVar(10), _
             VBATabIntervValVar(11), _
             VBATabIntervValVar(12), _
             VBATabIntervValVar(13))
        x.etatcivil = New clientppTypeEtatcivil
        Select Case VBATabIntervValVar(2)
            Case "1"
                x.etatcivil.civilite = etatcivilTypeCivilite.monsieur
            Case "2"
                x.etatcivil.civilite = etatcivilTypeCivilite.madame
            Case "3"
                x.etatcivil.civilite = etatcivilTypeCivilite.mademoiselle
        End Select
        x.etatcivil.nom = VBATabIntervValVar(3)
        x.etatcivil.prenomusuel = VBATabIntervValVar(4)
        x.etatcivil.dtnaissance = BonneDate(VBATabIntervValVar(6))
        x.etatcivil.communenaissance = VBATabIntervValVar(7)
        x.etatcivil.nationalite = VBATabIntervValVar(8)
        ' ReDim to TabPren.Length gives one more slot than there are extra first names. Slot 0
        ' holds the usual first name numbered 1, and slot i+1 holds TabPren(i) numbered i+2. For
        ' example, two extra names give three entries numbered 1, 2 and 3.
        ReDim x.etatcivil.prenom(TabPren.Length)
        x.etatcivil.prenom(0) = New prenomType
        x.etatcivil.prenom(0).numero = 1
        x.etatcivil.prenom(0).prenom = VBATabIntervValVar(4)
        For i = 0 To TabPren.Length - 1
            x.etatcivil.prenom(i + 1) = New prenomType
            x.etatcivil.prenom(i + 1).numero = i + 2
            x.etatcivil.prenom(i + 1).prenom = TabPren(i)
        Next

        ' The marriage regime is filled only for status "M". Codes 1 to 3 map to the community of
        ' movables and acquests, 5 and 6 to separation, 7 to participation, 4 to universal
        ' community and 8 to other. Any other code leaves the default regime. The place is written
        ' as "position 18 (position 17)".
        If VBATabIntervValVar(15) = "M" Then
            x.regimemat = New regimematType
            Select Case VBATabIntervValVar(19)
                Case "1", "2", "3"
                    x.regimemat.regime = regimematTypeRegime.communautebiensmeublesacquets
                Case "5"
                    x.regimemat.regime = regimematTypeRegime.separationpuresimple
                Case "6"
                    x.regimemat.regime = regimematTypeRegime.separationpuresimple
                Case "7"
                    x.regimemat.regime = regimematTypeRegime.participationacquets
                Case "4"
                    x.regimemat.regime = regimematTypeRegime.communauteuniverselle
                Case "8"
                    x.regimemat.regime = regimematTypeRegime.autre
            End Select
            x.regimemat.date = BonneDate(VBATabIntervValVar(16))
            x.regimemat.lieu = VBATabIntervValVar(18) & " (" & VBATabIntervValVar(17) & ")"
        End If

        ' The spouse link points to the id built from the same letter and NumLien, the same way
        ' this person's own id is built.
        If FlgConjVend = 1 Then
            x.lienclient = New lienclientType
            x.lienclient.nature = lienclientTypeNature.conjoint
            x.lienclient.id = LettreId & NumLien
        End If
        Return x

    End Function

    ''' <summary>
    ''' Builds a legal person client from the i-th company block. Its thirteen variable names are
    ''' ":{i+1}M_{field}.{j}"; for example, i=0 and j=2 give ":1M_1.2" for the category. The values
    ''' returned in StrVBATab are then read by the same positions as the names.
    ''' </summary>
    Public Function GetNewIntervPM(ByVal i As Integer, _
                                    ByVal j As Integer, _
                                    ByVal LettreId As String, _
                                    ByVal NumCleapp As Integer) As clientpmType
        Dim x As New clientpmType
        Dim StrVBAV1 As String = ":" & (i + 1) & "M"
        Dim StrVBAVar(12) As String, StrVBATyp(12) As String, StrVBATab(12) As String, strVBAVbl(12) As String
        StrVBAVar(0) = StrVBAV1 & "_1." & j
        StrVBAVar(1) = StrVBAV1 & "_15." & j
        StrVBAVar(2) = StrVBAV1 & "_5." & j
        StrVBAVar(3) = StrVBAV1 & "_8." & j
        StrVBAVar(4) = StrVBAV1 & "_2." & j
        StrVBAVar(5) = StrVBAV1 & "_16." & j
        StrVBAVar(6) = StrVBAV1 & "_17." & j
        StrVBAVar(7) = StrVBAV1 & "_23." & j
        StrVBAVar(8) = StrVBAV1 & "_24." & j
        StrVBAVar(9) = StrVBAV1 & "_25." & j
        StrVBAVar(10) = StrVBAV1 & "_26." & j
        StrVBAVar(11) = StrVBAV1 & "_28." & j
        StrVBAVar(12) = StrVBAV1 & "_29." & j
        VBGetTabVarFromC(StrVBAVar, StrVBATyp, StrVBATab, strVBAVbl, 1, 1)

        x.id = LettreId & NumCleapp
        ' The category stays "autre" unless the code is 1 to 4.
        x.categorie = clientpmTypeCategorie.autre
        Select Case StrVBATab(0)
            Case "1"
                x.categorie = clientpmTypeCategorie.societe
            Case "2"
                x.categorie = clientpmTypeCategorie.collectivitepublique
            Case "3"
                x.categorie = clientpmTypeCategorie.association
            Case "4"
                x.categorie = clientpmTypeCategorie.societeetrangere
        End Select

        x.situationRCS = clientpmTypeSituationRCS.C
        x.immatriculation = StrVBATab(1)
        x.raisonsociale = StrVBATab(2)
        x.capital = StrVBATab(3)
        ' The registry situation and the capital currency are fixed values. They are not read from
        ' the variables.
        x.devisecap = "EUR"
        x.formejuridique = StrVBATab(4)
        ' The filing date is set only when it has a value, so an empty date is not written.
        If StrVBATab(5) <> "" Then x.datedepotstatuts = StrVBATab(5)
        x.lieudepotstatuts = StrVBATab(6)
        x.adresse = GetXmlAdresse _
       (StrVBATab(7), StrVBATab(8), StrVBATab(9), StrVBATab(10), StrVBATab(11), StrVBATab(12))

        Return x
    End Function

    ''' <summary>
    ''' ENVOITELE: the deed's e-filing XML. The deed (Fparam.txt type 25) is read as tagged text
    ''' (GetBlocActe) and built by the 2009 builder of its nature: INS inscription, RAD radiation,
    ''' RADS simplified radiation, ATT attestation after death, SERV and CERDF servitude, REN
    ''' renewal, ATTR/BORR/ACTR the three regularisations, any other nature the deed text
    ''' (GetActeTexteActe2009, which picks its own parameter file). The XML (AC_n.xml, ISO-8859-1)
    ''' is written beside the deed and sent to its sub-folder, with the mentions (WriteMention).
    ''' </summary>
    Public Sub ExportTAActeXml()
        ' With no deed file found, nothing is built or sent.
        Dim lActe As String = GetFichierActe()
        If lActe = "" Then Exit Sub

        Dim Margl As String = "", Margr As String = "", Margt As String = "", Margb As String = ""
        ' The four margins are filled ByRef by GetBlocActe and passed unchanged to whichever
        ' builder runs.
        Dim lBloc As String = GetBlocActe(lActe, Margl, Margr, Margt, Margb)
        Dim lNom As String = Path.GetFileName(lActe)
        ' Object, because each nature's builder returns its own serialisable type.
        Dim lTexte As Object

        gRaoTermo.ShowMe("Préparation du télé@cte...")
        Select Case GetNatureFparam()
            Case "INS"
                lTexte = GetProdTexteInscription2009(lBloc, lNom, Margl, Margr, Margt, Margb)
            Case "RAD"
                lTexte = GetProdTexteRadiation2009(lBloc, lNom, Margl, Margr, Margt, Margb)
            Case "RADS"
                lTexte = GetProdTexteRadiationSimple2009(lBloc, lNom, Margl, Margr, Margt, Margb)
            Case "ATT"
                lTexte = GetProdTexteAttestation2009(lBloc, lNom, Margl, Margr, Margt, Margb)
            Case "SERV", "CERDF"
                lTexte = GetProdTexteServitude2009(lBloc, lNom, Margl, Margr, Margt, Margb)
            Case "REN"
                lTexte = GetProdTexteRenouvellement2009(lBloc, lNom, Margl, Margr, Margt, Margb)
            Case "ATTR"
                lTexte = GetProdTexteRegularisationATTR2009(lBloc, lNom, Margl, Margr, Margt, Margb)
            Case "BORR"
                ' Only the BORR builder also takes the signing date, read from the parameter file.
                lTexte = GetProdTexteRegularisationBORR2009(LireFparam("DateSignature"), lBloc, lNom, Margl, Margr, Margt, Margb)
            Case "ACTR"
                lTexte = GetProdTexteRegularisationACTR2009(lBloc, lNom, Margl, Margr, Margt, Margb)
            Case Else
                lTexte = GetActeTexteActe2009(lBloc, lNom, Margl, Margr, Margt, Margb)
        End Select
        gRaoTermo.HideMe()

        ' The XML keeps the deed's base name with a .xml extension. It is serialised first and
        ' sent only afterwards.
        Dim lXml As String = Path.GetFileNameWithoutExtension(lActe) & ".xml"
        SerializeObject("C:\Pelvimex\Authentic\Fichiers\" & lXml, lTexte)
        SDosFileSendFtp(lXml)
    End Sub

    ''' <summary>The trimmed value of the first &lt;pBalise&gt;...&lt;/pBalise&gt; of Fparam.txt; "" without it.</summary>
    Private Function LireFparam(ByVal pBalise As String) As String
        ' The lazy group stops at the first closing tag. Without the Singleline option "." never
        ' crosses a line break, so the value must sit on one line. pBalise goes into the pattern
        ' as it is.
        Dim m As Match = Regex.Match(ModFile.GetFic("C:\Pelvimex\Authentic\Fichiers\Fparam.txt"), "<" & pBalise & ">(.*?)</" & pBalise & ">")
        Return If(m.Success, m.Groups(1).Value.Trim(), "")
    End Function

    ''' <summary>Adds the paragraph at the end of the section, which is created when it has none.</summary>
    Public Sub AffectSection(ByRef aSection() As Paragraphe, ByRef aPar As Paragraphe)
        ' The ByRef array is grown by one slot on each call, which copies it with ReDim Preserve,
        ' and then takes aPar in its last slot.
        If aSection Is Nothing Then
            ReDim aSection(0)
        Else
            ReDim Preserve aSection(aSection.Length)
        End If
        aSection(aSection.Length - 1) = aPar
    End Sub

    ''' <summary>
    ''' The marginal mentions the deed's text gave (gTabPVI, the capital gains exemption of each
    ''' seller, which EDITMENTION also sets; gTabTFCTC and gTabTCTNRC, the building plot mentions):
    ''' one "&lt;KIND.i&gt;text&lt;/KIND.i&gt;" line for each occurrence i, in AC_n_Mentions.txt beside
    ''' the deed, sent to its sub-folder for the e-filing.
    ''' </summary>
    Public Sub WriteMention()
        Dim lActe As String = ""
        ' The deed name comes back ByRef from VBGetNameLocal. The mentions file takes its base
        ' name plus "_Mentions.txt".
        VBGetNameLocal(lActe, gpxGlo, A0PT_DTACTE)
        Dim lNom As String = Path.GetFileNameWithoutExtension(lActe) & "_Mentions.txt"
        Dim lTexte As New System.Text.StringBuilder
        Dim lGenres() As String = {"PVI", "TFCTC", "TCTNRC"}
        ' The jagged array pairs each global mention list with its kind in lGenres, by position.
        Dim lMentions()() As String = {gTabPVI, gTabTFCTC, gTabTCTNRC}
        For g As Integer = 0 To lGenres.Length - 1
            If lMentions(g) Is Nothing Then Continue For
            For i As Integer = 0 To lMentions(g).Length - 1
                ' Empty or Nothing entries are skipped, but the number still follows the entry's
                ' position. For example, PVI entries "a", "" and "b" give PVI.1 and PVI.3.
                If Not String.IsNullOrEmpty(lMentions(g)(i)) Then
                    lTexte.Append("<" & lGenres(g) & "." & (i + 1) & ">" & lMentions(g)(i) & "</" & lGenres(g) & "." & (i + 1) & ">" & vbCrLf)
                End If
            Next
        Next
        ' The file is written even when it has no lines, and then sent.
        ModFile.SetFic("C:\Pelvimex\Authentic\Fichiers\" & lNom, lTexte.ToString())
        SDosFileSendFtp(lNom)
    End Sub

    ''' <summary>
    ''' TEST: the deed's values exported as Acte+.xml (ExportPervalXml) must read back through the
    ''' serialiser's classes: 0 when they do, 1 when the export or the reading fails (traced).
    ''' </summary>
    Public Function Test() As Integer
        Try
            ExportPervalXml()
            Return If(DeSerializeObject("C:\Pelvimex\Authentic\Fichiers\Acte+.xml", GetType(acte)) Is Nothing, 1, 0)
        Catch ex As Exception
            WriteTrace("ECHEC ModXml.Test : " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' VALIDVARXML: compares each variable of the document pDocument (an HYPERLINK field
    ''' ":NAME.i&amp;...", whose result is the value shown) with the deed's variable file pVariables,
    ''' "&lt;NAME.i&gt;value&lt;/NAME.i&gt;" lines ("": the DtRep file that the document's variable DtRep
    ''' names). Each value that differs, or that the file lacks, is a line of Fichiers\ValidVarXml.txt.
    ''' Returns the number of such lines.
    ''' </summary>
    Public Function ValidVarXml(ByVal pVariables As String, ByVal pDocument As String) As Integer
        Dim lRtf As String = ModFile.GetFic(pDocument)
        If pVariables = "" Then
            ' Matches an RTF document variable group named DtRep and takes its value as the
            ' variable file name.
            Dim lDtRep As Match = Regex.Match(lRtf, "\{\\\*\\docvar \{DtRep\}\{([^{}]*)\}\}")
            If lDtRep.Success Then pVariables = "C:\Pelvimex\Authentic\Fichiers\" & lDtRep.Groups(1).Value
        End If
        Dim lValeurs As New Dictionary(Of String, String)
        ' The backreference makes the closing tag match the opening one. Singleline lets a value
        ' span lines. When a name appears twice, the later value wins.
        For Each m As Match In Regex.Matches(ModFile.GetFic(pVariables), "<([^<>/]+)>(.*?)</\1>", RegexOptions.Singleline)
            ' The key gets a leading ":" so it matches the variable names taken from the HYPERLINK
            ' codes, which start with ":".
            lValeurs(":" & m.Groups(1).Value) = m.Groups(2).Value
        Next

        Dim lRapport As New System.Text.StringBuilder
        Dim lEcarts As Integer = 0
        ' Champs gives each field's code with the text of its result, which is what the document
        ' shows.
        For Each lChamp As KeyValuePair(Of String, String) In New LecteurBalises().Champs(lRtf)
            ' The name runs from the opening quote up to "&" or the closing quote. For example,
            ' HYPERLINK ":NOM.1&x" gives ":NOM.1". Fields of any other kind are passed over.
            Dim lNomVar As Match = Regex.Match(lChamp.Key, "^HYPERLINK\s+""(:[^""&]+)")
            If Not lNomVar.Success Then Continue For
            Dim lValeur As String = Nothing
            If Not lValeurs.TryGetValue(lNomVar.Groups(1).Value, lValeur) Then
                lRapport.Append(lNomVar.Groups(1).Value & vbTab & "(absente)" & vbTab & lChamp.Value & vbCrLf)
                lEcarts += 1
            ElseIf lValeur <> lChamp.Value Then
                ' Each report line holds the name, the file's value and the document's value,
                ' separated by tabs.
                lRapport.Append(lNomVar.Groups(1).Value & vbTab & lValeur & vbTab & lChamp.Value & vbCrLf)
                lEcarts += 1
            End If
        Next
        ModFile.SetFic("C:\Pelvimex\Authentic\Fichiers\ValidVarXml.txt", lRapport.ToString())
        WriteTrace("  ValidVarXml " & pDocument & " : " & lEcarts & " écart(s)")
        Return lEcarts
    End Function

    ''' <summary>
    ''' The deed document aFichier (RTF) as the tagged text that the e-filing builders and ModPdf
    ''' read: "&lt;$P$&gt;" opens each page; a paragraph starts with its alignment (&lt;$L$&gt;,
    ''' &lt;$C$&gt;, &lt;$R$&gt;, &lt;$J$&gt;) and ends with a line break; &lt;$B$&gt;/&lt;$A$&gt; put bold
    ''' on and off, &lt;$I$&gt;/&lt;$H$&gt; italics, &lt;$U$&gt;/&lt;$T$&gt; underlining, &lt;$Sn$&gt; a size
    ''' of n points and &lt;$W$&gt; the body size again; a clause's ADDIN field gives &lt;$X n$&gt; (its
    ''' occurrence n, one blank after the X) and its hidden tag {FOLDER:NAME} &lt;$DFOLDER:NAME$&gt;; a table row is
    ''' &lt;$FDEBTABn;x1;...;xn$&gt; (its n cells' right edges) cell &lt;$FCELL$&gt; cell ...
    ''' &lt;$FTAB$&gt;, &lt;$FTABLAST$&gt; for a table's last row. Field codes, other hidden text,
    ''' pictures and header groups are left out. The page margins (twips) come back in Margl..Margb.
    ''' </summary>
    Public Function GetBlocActe(ByVal aFichier As String, ByRef Margl As String, ByRef Margr As String, ByRef Margt As String, ByRef Margb As String) As String
        ' A new reader is built on each call, because it keeps the parse state and the margins.
        Dim lLecteur As New LecteurBalises
        Dim lBloc As String = lLecteur.Lire(ModFile.GetFic(aFichier))
        ' Margins the RTF does not set keep the reader's defaults: 1800 twips left and right, 1440
        ' twips top and bottom.
        Margl = lLecteur.Marges(0)
        Margr = lLecteur.Marges(1)
        Margt = lLecteur.Marges(2)
        Margb = lLecteur.Marges(3)
        Return lBloc
    End Function

    ''' <summary>The character formatting of an RTF group, and what its text is for.</summary>
    Private Class EtatRtf
        Public Gras, Italique, Souligne, Masque As Boolean
        ''' <summary>
        ''' RTF sizes are in half-points, so 24 is 12 points, the size used as the body size.
        ''' </summary>
        Public Taille As Integer = 24
        ''' <summary>A destination left out (font table, picture...), a field code, a "\*" group.</summary>
        Public Ignore, Instruction, Etoile As Boolean
        ''' <summary>The result of the field whose text this group shows, if any.</summary>
        Public Resultat As System.Text.StringBuilder
        ''' <summary>
        ''' A shallow copy. A nested group shares its parent's Resultat builder, so text in nested
        ''' groups of a field result still adds to that same result.
        ''' </summary>
        Public Function Copie() As EtatRtf
            Return DirectCast(MemberwiseClone(), EtatRtf)
        End Function
    End Class

    ''' <summary>Reads an RTF text into GetBlocActe's tagged text (Lire) or lists its fields (Champs).</summary>
    Private Class LecteurBalises
        Private Shared ReadOnly cIgnores As String() = {"fonttbl", "colortbl", "stylesheet", "info", "pict", "object", "header", "headerl", "headerr",
            "headerf", "footer", "footerl", "footerr", "footerf", "footnote", "annotation", "listtable", "listoverridetable", "rsidtbl", "generator",
            "xmlnstbl", "themedata", "colorschememapping", "datastore", "latentstyles", "shp", "nonshppict"}
        ''' <summary>
        ''' Defaults are kept until \margl, \margr, \margt or \margb is read. The order is left,
        ''' right, top, bottom.
        ''' </summary>
        Public Marges() As String = {"1800", "1800", "1440", "1440"}
        ''' <summary>
        ''' Output starts with the first page's tag.
        ''' </summary>
        Private ReadOnly mSortie As New System.Text.StringBuilder("<$P$>")
        Private ReadOnly mPile As New Stack(Of EtatRtf)
        Private mEtat As New EtatRtf
        ''' <summary>
        ''' The formatting last written to the output. Tags are emitted only where the current
        ''' group's state differs from these.
        ''' </summary>
        Private mGras, mItalique, mSouligne As Boolean
        Private mTaille As Integer = 24
        Private mAlign As String = "L"
        ''' <summary>
        ''' mIntbl means the paragraph is in a table. mDansLigne means a row tag has been written.
        ''' mCelluleEnAttente means a cell ended and its separator waits for the next cell.
        ''' </summary>
        Private mIntbl, mDansLigne, mCelluleEnAttente As Boolean
        Private mDebutPar As Boolean = True
        Private ReadOnly mCellx As New List(Of Integer)
        ''' <summary>
        ''' The output position of the last row's "&lt;$FTAB$&gt;" while it may still become the
        ''' table's last row. It is -1 otherwise.
        ''' </summary>
        Private mFinTableau As Integer = -1
        ''' <summary>
        ''' Hidden text is collected here until something visible, a paragraph end or a cell end
        ''' flushes it as clause tags.
        ''' </summary>
        Private ReadOnly mMasque As New System.Text.StringBuilder
        Private ReadOnly mInstruction As New System.Text.StringBuilder
        Private ReadOnly mChamps As New List(Of KeyValuePair(Of String, System.Text.StringBuilder))

        Public Function Lire(ByVal pRtf As String) As String
            Parcourir(pRtf)
            ' Trailing hidden text is flushed, an open paragraph gets its line break, and a table
            ' still open at the end is closed.
            ViderMasque()
            If Not mDebutPar Then mSortie.Append(vbCrLf)
            MarquerFinTableau()
            Return mSortie.ToString()
        End Function

        ''' <summary>Each field of the text: its code, and the text of its result.</summary>
        Public Function Champs(ByVal pRtf As String) As List(Of KeyValuePair(Of String, String))
            ' Reads the whole text only to collect the fields. Calling it on a reader that has
            ' already read text would also return the earlier fields.
            Parcourir(pRtf)
            Return mChamps.Select(Function(c) New KeyValuePair(Of String, String)(c.Key, c.Value.ToString())).ToList()
        End Function

        Private Sub Parcourir(ByVal pRtf As String)
            Dim i As Integer = 0
            Dim lUc As Integer = 1
            While i < pRtf.Length
                Select Case pRtf(i)
                    Case "{"c
                        ' Opening a group saves the current state and continues with a copy.
                        ' Formatting set inside the group is undone when it closes.
                        mPile.Push(mEtat)
                        mEtat = mEtat.Copie()
                        i += 1
                    Case "}"c
                        i += 1
                        ' A closing brace with no open group is passed over.
                        If mPile.Count > 0 Then
                            Dim lFin As EtatRtf = mEtat
                            mEtat = mPile.Pop()
                            ' A field code is complete only when its outermost instruction group
                            ' closes. Nested groups inside the code do not end it.
                            If lFin.Instruction AndAlso Not mEtat.Instruction Then FinInstruction()
                        End If
                    Case "\"c
                        i = MotCle(pRtf, i + 1, lUc)
                    ' Line breaks in the RTF source are not text.
                    Case ControlChars.Cr, ControlChars.Lf
                        i += 1
                    Case Else
                        Texte(pRtf(i))
                        i += 1
                End Select
            End While
        End Sub

        ''' <summary>Handles the control word or symbol at pDebut (after its "\"); gives the position after it.</summary>
        Private Function MotCle(ByVal pRtf As String, ByVal pDebut As Integer, ByRef pUc As Integer) As Integer
            If pDebut >= pRtf.Length Then Return pDebut
            Dim c As Char = pRtf(pDebut)
            If Not Char.IsLetter(c) Then
                Select Case c
                    Case "'"c
                        ' \'hh is one byte in code page 1252. For example, \'e9 gives é. The two
                        ' hex digits are consumed.
                        Texte(System.Text.Encoding.GetEncoding(1252).GetString({Convert.ToByte(pRtf.Substring(pDebut + 1, 2), 16)}))
                        Return pDebut + 3
                    Case "\"c, "{"c, "}"c
                        Texte(c)
                    Case "~"c
                        Texte(" ")
                    Case "_"c
                        Texte("-")
                    Case "*"c
                        ' "\*" marks the next destination as optional. The next control word
                        ' decides whether it is kept or dropped.
                        mEtat.Etoile = True
                End Select
                Return pDebut + 1
            End If

            Dim j As Integer = pDebut
            While j < pRtf.Length AndAlso Char.IsLetter(pRtf(j))
                j += 1
            End While
            Dim lMot As String = pRtf.Substring(pDebut, j - pDebut)
            Dim lDebutNombre As Integer = j
            ' An optional "-" and then digits form the parameter.
            If j < pRtf.Length AndAlso pRtf(j) = "-"c Then j += 1
            While j < pRtf.Length AndAlso Char.IsDigit(pRtf(j))
                j += 1
            End While
            ' A word without its number (\b) means 1 (on).
            Dim lParam As Integer = 1
            ' A lone "-" is not a number, so the parameter stays 1. For example, "\fs28" gives 28
            ' and "\b0" gives 0.
            If j > lDebutNombre + 1 OrElse (j > lDebutNombre AndAlso pRtf(lDebutNombre) <> "-"c) Then lParam = CInt(pRtf.Substring(lDebutNombre, j - lDebutNombre))
            ' One space after a control word is its delimiter and is not text.
            If j < pRtf.Length AndAlso pRtf(j) = " "c Then j += 1

            If mEtat.Etoile Then
                mEtat.Etoile = False
                ' Of the starred destinations only a field code is kept. Every other one is
                ' dropped with its whole group.
                If lMot = "fldinst" Then mEtat.Instruction = True Else mEtat.Ignore = True
                Return j
            End If
            Select Case lMot
                Case "par"
                    FinParagraphe()
                Case "pard"
                    mAlign = "L"
                    ' \pard resets the alignment and the table flag. Character formatting stays as
                    ' it is.
                    mIntbl = False
                Case "ql"
                    mAlign = "L"
                Case "qc"
                    mAlign = "C"
                Case "qr"
                    mAlign = "R"
                Case "qj"
                    mAlign = "J"
                Case "intbl"
                    mIntbl = True
                Case "trowd"
                    mCellx.Clear()
                Case "cellx"
                    mCellx.Add(lParam)
                Case "cell"
                    FinCellule()
                Case "row"
                    FinLigne()
                Case "page", "sect"
                    NouvellePage()
                Case "line"
                    Texte(vbCrLf)
                Case "tab"
                    Texte(vbTab)
                Case "b"
                    mEtat.Gras = lParam <> 0
                Case "i"
                    mEtat.Italique = lParam <> 0
                Case "ul"
                    mEtat.Souligne = lParam <> 0
                Case "ulnone"
                    mEtat.Souligne = False
                Case "v"
                    mEtat.Masque = lParam <> 0
                Case "fs"
                    mEtat.Taille = lParam
                Case "plain"
                    mEtat.Gras = False
                    mEtat.Italique = False
                    mEtat.Souligne = False
                    mEtat.Masque = False
                    mEtat.Taille = 24
                Case "margl"
                    Marges(0) = CStr(lParam)
                Case "margr"
                    Marges(1) = CStr(lParam)
                Case "margt"
                    Marges(2) = CStr(lParam)
                Case "margb"
                    Marges(3) = CStr(lParam)
                Case "fldinst"
                    mEtat.Instruction = True
                Case "fldrslt"
                    ' The result group takes the builder of the field just recorded by
                    ' FinInstruction, so the text it shows is also stored for Champs.
                    If mChamps.Count > 0 Then mEtat.Resultat = mChamps(mChamps.Count - 1).Value
                Case "uc"
                    pUc = lParam
                Case "u"
                    Texte(ChrW(If(lParam < 0, lParam + 65536, lParam)))
                    ' The replacement characters that follow \uN are skipped.
                    For k As Integer = 1 To pUc
                        ' A replacement character is either "\'hh", four characters, or one plain
                        ' character. A group brace or a control word ends the skipping early.
                        If j + 3 < pRtf.Length AndAlso pRtf(j) = "\"c AndAlso pRtf(j + 1) = "'"c Then
                            j += 4
                        ElseIf j < pRtf.Length AndAlso pRtf(j) <> "\"c AndAlso pRtf(j) <> "{"c AndAlso pRtf(j) <> "}"c Then
                            j += 1
                        End If
                    Next
                Case "emdash"
                    Texte(ChrW(&H2014))
                Case "endash"
                    Texte(ChrW(&H2013))
                Case "bullet"
                    Texte(ChrW(&H2022))
                Case "lquote"
                    Texte(ChrW(&H2018))
                Case "rquote"
                    Texte(ChrW(&H2019))
                Case "ldblquote"
                    Texte(ChrW(&H201C))
                Case "rdblquote"
                    Texte(ChrW(&H201D))
                Case Else
                    ' Any other control word is ignored, except destinations listed in cIgnores,
                    ' whose groups are dropped.
                    If Array.IndexOf(cIgnores, lMot) >= 0 Then mEtat.Ignore = True
            End Select
            Return j
        End Function

        Private Sub Texte(ByVal pTexte As String)
            ' The order matters. Dropped destinations give nothing. Field code text goes only to
            ' the code. Result text is both recorded and shown. Hidden text is buffered.
            If mEtat.Ignore Then Exit Sub
            If mEtat.Instruction Then
                mInstruction.Append(pTexte)
                Exit Sub
            End If
            If mEtat.Resultat IsNot Nothing Then mEtat.Resultat.Append(pTexte)
            If mEtat.Masque Then
                mMasque.Append(pTexte)
                Exit Sub
            End If
            ' Clause tags from hidden text that came before this text are written ahead of it.
            ViderMasque()
            DebutContenu()
            If mEtat.Gras <> mGras Then mSortie.Append(If(mEtat.Gras, "<$B$>", "<$A$>"))
            If mEtat.Italique <> mItalique Then mSortie.Append(If(mEtat.Italique, "<$I$>", "<$H$>"))
            If mEtat.Souligne <> mSouligne Then mSortie.Append(If(mEtat.Souligne, "<$U$>", "<$T$>"))
            ' For example, \fs28 gives "<$S14$>", and going back to 24 gives "<$W$>" rather than
            ' "<$S12$>".
            If mEtat.Taille <> mTaille Then mSortie.Append(If(mEtat.Taille = 24, "<$W$>", "<$S" & mEtat.Taille \ 2 & "$>"))
            mGras = mEtat.Gras
            mItalique = mEtat.Italique
            mSouligne = mEtat.Souligne
            mTaille = mEtat.Taille
            mSortie.Append(pTexte)
        End Sub

        ''' <summary>What opens before a paragraph's first text: the row, the pending cell, the alignment.</summary>
        Private Sub DebutContenu()
            ' The first text of a paragraph outside a table ends any table just written, so its
            ' last row becomes FTABLAST.
            If mDebutPar AndAlso Not mIntbl Then MarquerFinTableau()
            DebutLigne()
            ' The separator of the previous cell is written only when the next cell has content or
            ' ends. For example, A\cell B\cell\row gives A<$FCELL$>...B<$FTAB$>, with no separator
            ' after the last cell.
            If mCelluleEnAttente Then
                mSortie.Append("<$FCELL$>")
                mCelluleEnAttente = False
            End If
            If mDebutPar Then
                mSortie.Append("<$" & mAlign & "$>")
                mDebutPar = False
            End If
        End Sub

        Private Sub DebutLigne()
            If mIntbl AndAlso Not mDansLigne Then
                ' The row tag is written lazily, at its first content or cell end, with the widths
                ' from \cellx. For example, 3000 and 6000 give "<$FDEBTAB2;3000;6000$>", and no
                ' \cellx gives "<$FDEBTAB1;9000$>".
                mSortie.Append("<$FDEBTAB" & Math.Max(1, mCellx.Count) & ";" & If(mCellx.Count = 0, "9000", String.Join(";", mCellx)) & "$>")
                mDansLigne = True
                ' A new row starts, so the previous row is no longer the table's last.
                mFinTableau = -1
            End If
        End Sub

        Private Sub FinParagraphe()
            ViderMasque()
            If mDebutPar AndAlso Not mIntbl Then MarquerFinTableau()
            DebutLigne()
            ' An empty paragraph still gives a line break but no alignment tag, because
            ' DebutContenu is not called.
            mSortie.Append(vbCrLf)
            mDebutPar = True
        End Sub

        Private Sub FinCellule()
            ViderMasque()
            DebutLigne()
            ' For an empty cell the previous separator is written here, so A\cell\cell B keeps one
            ' separator for each cell.
            If mCelluleEnAttente Then mSortie.Append("<$FCELL$>")
            mCelluleEnAttente = True
            mDebutPar = True
        End Sub

        Private Sub FinLigne()
            ViderMasque()
            DebutLigne()
            mCelluleEnAttente = False
            ' The position is taken before the append, so MarquerFinTableau replaces exactly this
            ' tag.
            mFinTableau = mSortie.Length
            mSortie.Append("<$FTAB$>" & vbCrLf)
            mDansLigne = False
            mDebutPar = True
        End Sub

        ''' <summary>The last row written closes its table when no row follows it.</summary>
        Private Sub MarquerFinTableau()
            If mFinTableau >= 0 Then
                ' The 8 removed characters are exactly "<$FTAB$>".
                mSortie.Remove(mFinTableau, 8).Insert(mFinTableau, "<$FTABLAST$>")
                mFinTableau = -1
            End If
        End Sub

        Private Sub NouvellePage()
            ViderMasque()
            ' Closes an open paragraph's line, and a table, before the page tag.
            If Not mDebutPar Then mSortie.Append(vbCrLf)
            MarquerFinTableau()
            mSortie.Append("<$P$>")
            mDebutPar = True
        End Sub

        ''' <summary>Hidden text gives a tag only for the clause tags "{FOLDER:NAME}" it holds.</summary>
        Private Sub ViderMasque()
            If mMasque.Length = 0 Then Exit Sub
            ' Only "{X:Y}" groups with no blanks or braces give tags. For example, hidden
            ' "{CLAUSES:VENTE}" gives "<$DCLAUSES:VENTE$>". The rest of the hidden text is
            ' discarded.
            For Each m As Match In Regex.Matches(mMasque.ToString(), "\{([^{}\s]+:[^{}\s]+)\}")
                mSortie.Append("<$D" & m.Groups(1).Value & "$>")
            Next
            mMasque.Clear()
        End Sub

        ''' <summary>A field's code is complete: a clause's ADDIN field ("ADDIN MENU-n-\PATH\NAME") gives its occurrence.</summary>
        Private Sub FinInstruction()
            Dim lCode As String = mInstruction.ToString().Trim()
            mInstruction.Clear()
            ' Every field code is recorded, ADDIN or not, with an empty builder that its result
            ' group fills.
            mChamps.Add(New KeyValuePair(Of String, System.Text.StringBuilder)(lCode, New System.Text.StringBuilder))
            ' The lazy part stops at the first "-digits-". For example, "ADDIN MENU-3-\X\Y" gives
            ' "<$X 3$>". Hidden text buffered before it is written first, so any clause tag comes
            ' before the occurrence tag.
            Dim m As Match = Regex.Match(lCode, "^ADDIN\s+\S*?-(\d+)-", RegexOptions.IgnoreCase)
            If m.Success Then
                ViderMasque()
                mSortie.Append("<$X " & m.Groups(1).Value & "$>")
            End If
        End Sub
    End Class

End Module
