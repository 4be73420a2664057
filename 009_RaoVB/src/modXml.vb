Imports System
Imports System.Xml
Imports System.IO
Imports Authentic.Rao
Imports System.Collections.Generic
Imports System.Windows.Forms

Partial Module ModXml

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
    Private PtSuite As String = "................................................................................................."
    Public gPart2 As Integer = 0
    Public gSousPart2 As Integer = 0
    Public gMentionLegalePVI As Integer = 0
    Public gMentionLegaleTFCTC As Integer = 0
    Public gMentionLegaleTCTNRC As Integer = 0
    Public gMultidisposition As Integer = 0
    Public gTabTCTNRC(0) As String
    Public gTabTFCTC(0) As String
    Public gTabPVI() As String = New String() {}
    Public gOldPart2 As Integer = 0

    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModXml))

    Public Sub LireFichierClausesParticulieres()
        Dim StreamReader As StreamReader
        Dim _dstream As Stream
        Dim StrFile As String
        Try
            Dim ar = ModMain.gRaoFileProvider.EtudeProvider.GetListeClausesParticulieres(True)
            ' ReadWrite sharing lets the file be opened even while another process has it open for
            ' writing.
            _dstream = ar.Open(System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            StreamReader = New StreamReader(_dstream)
            StrFile = StreamReader.ReadToEnd()
            ' Each line of the file becomes one ';'-separated entry, so a section marker ends up
            ' as an entry of its own.
            StrFile = StrFile.Replace(ControlChars.CrLf, ";")
        Catch ex As Exception
            ModTrace.WriteTrace("ECHEC Lecture ListeclausesParticulieres.txt : " & ex.Message)

        Finally
            If StreamReader IsNot Nothing Then StreamReader.Close()
        End Try
        Dim DebMULTIDISPOSITION As Integer
        Dim DebDOMELU As Integer
        Dim DebPVI As Integer
        Dim DebTFCTC As Integer
        Dim DebTCTNRC As Integer
        Dim StrTemp As String
        ' The section markers must appear in the order MULTIDISPO, DOMELU, PVI, TFCTC, TCTNRC.
        ' Each Substring length is the distance to the next marker, so a marker out of order gives
        ' a negative length. Only MULTIDISPO may be absent.
        DebMULTIDISPOSITION = StrFile.IndexOf("[MULTIDISPO]")
        DebDOMELU = StrFile.IndexOf("[DOMELU]")
        DebPVI = StrFile.IndexOf("[PVI]")
        DebTFCTC = StrFile.IndexOf("[TFCTC]")
        DebTCTNRC = StrFile.IndexOf("[TCTNRC]")
        If DebMULTIDISPOSITION >= 0 Then
            StrTemp = StrFile.Substring(DebMULTIDISPOSITION, DebDOMELU - DebMULTIDISPOSITION)
            gTabClausesParticulieresMULTIDISPOSITION = New ArrayList(StrTemp.Split(";"c))
            ' ArrayList.Remove drops only the first match, so a section with several blank lines
            ' keeps the later empty entries.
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

        ' The last section runs to the end of the file.
        StrTemp = StrFile.Substring(DebTCTNRC)
        gTabClausesParticulieresTCTNRC = New ArrayList(StrTemp.Split(";"c))
        gTabClausesParticulieresTCTNRC.Remove("[TCTNRC]")
        gTabClausesParticulieresTCTNRC.Remove("")

    End Sub

    ''' <summary>
    ''' Text before the month goes in AnneeA and text after it in JourA, and the result is
    ''' JourA-month-AnneeA. So "15 mars 2020" gives "2020-3-15". The month is not zero-padded, and
    ''' "" is returned when no month name is found.
    ''' </summary>
    Public Function BonneDate(ByVal aDate As String) As String

        Dim Mois_Fr() As String = {"JANVIER", "FEVRIER", "MARS", "AVRIL", "MAI", "JUIN", "JUILLET", _
                                   "AOUT", "SEPTEMBRE", "OCTOBRE", "NOVEMBRE", "DECEMBRE"}
        Dim i As Integer
        Dim Index As Integer
        Dim JourA, AnneeA As String
        For i = 0 To Mois_Fr.Length - 1

            ' The match ignores case, but only unaccented spellings match: "février" upper-cases
            ' to "FÉVRIER", which is not in the list.
            Index = aDate.ToUpper.IndexOf(Mois_Fr(i))
            If Index >= 0 Then
                AnneeA = aDate.Substring(0, Index)
                JourA = aDate.Substring(Index + Mois_Fr(i).Length)

                Return JourA.Trim(" "c) & "-" & (i + 1) & "-" & AnneeA.Trim(" "c)
            End If
        Next

        Return ""
    End Function

    Public Function VbCrLfTab(ByVal aNbTab As Integer) As String
        ' StrDup needs aNbTab >= 0; with 0 only the line break is returned.
        Return ControlChars.CrLf & StrDup(aNbTab, vbTab)
    End Function

    Public Function DbQuote(ByVal aStr As String) As String
        Return """" & aStr & """"
    End Function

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
        ' Values are inserted as given, so callers must pass them already quoted, for example
        ' through DbQuote. The country is always France.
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

    Public Function GetNewIntervPP(ByRef FlgConjVend As Integer, _
                        ByVal LettreId As String, _
                        ByVal NumCleapp As Integer, _
                        ByVal VBATabIntervValVar() As String, _
                        ByVal TabPren() As String, _
                        ByVal NumLien As Integer) As clientppType

        Dim i As Integer
        Dim x As New clientppType
        ' The id is the letter followed by the number, e.g. "A" and 3 give "A3".
        x.id = LettreId & NumCleapp
        x.profession = VBATabIntervValVar(14)
        Select Case VBATabIntervValVar(15)
            Case "M"
                x.statutmatri = clientppTypeStatutmatri.marié
                If VBATabIntervValVar(1) = "3" Then
                    ' FlgConjVend is only ever set to 1 here, never reset. A value of 1 coming
                    ' from the caller still produces the spouse link below.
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
        x.etatcivil.communenaissance = VBATabIntervValVar(9)
        x.etatcivil.nationalite = VBATabIntervValVar(8)
        ' ReDim gives TabPren.Length + 1 slots. Slot 0 holds the usual first name as number 1, and
        ' TabPren(i) follows as number i + 2. Two extra first names give three entries numbered 1,
        ' 2, 3.
        ReDim x.etatcivil.prenom(TabPren.Length)
        x.etatcivil.prenom(0) = New prenomType
        x.etatcivil.prenom(0).numero = 1
        x.etatcivil.prenom(0).prenom = VBATabIntervValVar(4)
        For i = 0 To TabPren.Length - 1
            x.etatcivil.prenom(i + 1) = New prenomType
            x.etatcivil.prenom(i + 1).numero = i + 2
            x.etatcivil.prenom(i + 1).prenom = TabPren(i)
        Next

        If VBATabIntervValVar(15) = "M" Then
            x.regimemat = New regimematType
            Select Case VBATabIntervValVar(19)
                ' Codes 5 and 6 both map to separation. Any other code leaves the regime at its
                ' default value.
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

        If FlgConjVend = 1 Then
            x.lienclient = New lienclientType
            x.lienclient.nature = lienclientTypeNature.conjoint
            x.lienclient.id = LettreId & NumLien
        End If
        Return x

    End Function

    Public Function GetNewIntervPM(ByVal i As Integer, _
                                    ByVal j As Integer, _
                                    ByVal LettreId As String, _
                                    ByVal NumCleapp As Integer) As clientpmType
        Dim x As New clientpmType
        ' Each name has the form ":" & (i + 1) & "M_" & field & "." & j. For i = 0, j = 2 and
        ' field 15 this gives ":1M_15.2". StrVBATab is filled in the same order as StrVBAVar, so
        ' each index below matches the field listed here.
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
        ' autre stays the category for any code other than 1 to 4.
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

        ' The RCS situation and the capital currency are fixed values and are not read from the
        ' variables.
        x.situationRCS = clientpmTypeSituationRCS.C
        x.immatriculation = StrVBATab(1)
        x.raisonsociale = StrVBATab(2)
        x.capital = StrVBATab(3)
        x.devisecap = "EUR"
        x.formejuridique = StrVBATab(4)
        ' The filing date is assigned only when the field is non-empty.
        If StrVBATab(5) <> "" Then x.datedepotstatuts = StrVBATab(5)
        x.lieudepotstatuts = StrVBATab(6)
        x.adresse = GetXmlAdresse _
       (StrVBATab(7), StrVBATab(8), StrVBATab(9), StrVBATab(10), StrVBATab(11), StrVBATab(12))

        Return x
    End Function

End Module
