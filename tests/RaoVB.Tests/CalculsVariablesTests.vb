Imports System.Threading

''' <summary>
''' Les calculateurs (DIV2, DS), les réponses et les variables de l'acte (ANAREP, VISUREP, EDITVAR,
''' VARACTE), le cadastre du géomètre (CONVGEOMETRE) et le contrôle des variables (VALIDVARXML),
''' sur l'acte 1234 de l'exemple.
''' </summary>
Public Class CalculsVariablesTests
    Implements IDisposable

    ''' <summary>
    ''' This is the local Fichiers folder under the emulated C: tree, separate from the server
    ''' folders below.
    ''' </summary>
    Private Const Fichiers As String = Local & "Fichiers\"
    ''' <summary>
    ''' Sous3 is the server folder of deed 1234. Tests write their inputs there, and Dispose deletes
    ''' the files they add.
    ''' </summary>
    Private ReadOnly Sous3 As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "dossier12", "Sous3")
    Private ReadOnly Immeubles As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "dossier12", "Immeubles.txt")
    Private ReadOnly VarActe As String = Path.Combine(Sous3, "VarActe_1234.txt")
    ''' <summary>
    ''' Programs RaoVB launches are logged here, one line each as name, tab, arguments. New deletes
    ''' the log so Lance only sees this test's launches.
    ''' </summary>
    Private ReadOnly Programmes As String = Path.Combine(Run, "programmes.log")
    ' Les fichiers du serveur que les verbes changent, remis comme l'exemple les donne après chaque test.
    Private ReadOnly mExemple As New Dictionary(Of String, Byte())

    ''' <summary>
    ''' PoserExemple copies the example server files back before each test, since other test
    ''' assemblies empty the file server.
    ''' </summary>
    Public Sub New()
        PoserExemple()
        ' Le dossier d'exécution comme ./start le donne : RaoVB y trouve les programmes qu'il lance par leur seul nom (cmd.exe).
        Directory.SetCurrentDirectory(Run)
        ' The Evt folder is created so files written into it, such as BloqueDIV.txt, have
        ' somewhere to go.
        Directory.CreateDirectory(Local & "exe\Evt")
        ' Fparam.txt is copied from the install tree and overwritten each time, so a changed copy
        ' cannot carry over between tests.
        File.Copy(Path.Combine(Run, "..", "009_RaoVB", "install", "Pelvimex", "Authentic", "Fichiers", "Fparam.txt"), Fichiers & "Fparam.txt", True)
        File.Delete(Programmes)
        ' Only these two server files are snapshotted; Dispose writes back their original bytes
        ' whatever the verb did to them.
        For Each f In {Immeubles, VarActe}
            mExemple(f) = File.ReadAllBytes(f)
        Next
        ' The shared signed flag is reset so a signed state set in one test does not reach the
        ' next.
        RaoVB.ModCtrl.gIsActeSigne = 0
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each test. The snapshots are restored and the files the tests
    ''' create in Sous3 are deleted; File.Delete ignores any that do not exist.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In mExemple
            File.WriteAllBytes(f.Key, f.Value)
        Next
        For Each f In {"DtRep.txt", "INT_SUC.rtf", "AC_1234.doc", "Geometre.txt", "ROA_1234_DtVar.txt"}
            File.Delete(Path.Combine(Sous3, f))
        Next
    End Sub

    ''' <summary>La ligne du journal des programmes lancés qui commence par ce nom (ils ne sont pas attendus).</summary>
    Private Function Lance(ByVal pProgramme As String) As String
        ' Launched programs are not waited for, so the log is polled up to 100 times at 100 ms,
        ' about ten seconds. Nothing means no such launch appeared.
        For i As Integer = 1 To 100
            If File.Exists(Programmes) Then
                Dim lLigne = File.ReadAllLines(Programmes).FirstOrDefault(Function(l) l.StartsWith(pProgramme & vbTab))
                ' The name and its tab are cut off, leaving the arguments: a line CalculDivorce,
                ' tab, a|b yields a|b.
                If lLigne IsNot Nothing Then Return lLigne.Substring(pProgramme.Length + 1)
            End If
            Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    Private Shared Function Controle(Of T As Control)(ByVal pFenetre As Control, ByVal pNom As String) As T
        ' Find searches nested controls too and the first match is taken. A missing name throws
        ' IndexOutOfRangeException rather than returning Nothing.
        Return DirectCast(pFenetre.Controls.Find(pNom, True)(0), T)
    End Function

    <Fact>
    Public Sub Div2LanceLeCalculateurEnAutoEtBloqueLeDivorce()
        ' The block file is removed first, so its presence afterwards shows that DIV2 created it.
        File.Delete(Local & "exe\Evt\BloqueDIV.txt")

        Assert.Equal(0, New Pilote().Lancer("DIV2|12/03/2024"))

        ' The arguments are pipe-joined: the deed's DS folder, the program's Bible folder, the
        ' deed folder with a trailing slash, the date passed to DIV2, and AUTO for the automatic
        ' mode.
        Assert.Equal("/Pelvimex/Dossiers/container1/dossier12/DS|/Pelvimex/Programme/Bible|/Pelvimex/Dossiers/container1/dossier12/Sous3/|12/03/2024|AUTO", Lance("CalculDivorce"))
        Assert.True(File.Exists(Local & "exe\Evt\BloqueDIV.txt"))
        ' Variables_1234.txt holds the deed variables as Latin-1 tags, such as 1H_4.1.
        Assert.Contains("<1H_4.1>DUPONT</1H_4.1>", File.ReadAllText(Fichiers & "Variables_1234.txt", Latin1))
    End Sub

    <Fact>
    Public Sub DsRecupereIntSucEtLanceLaDeclaration()
        ' INT_SUC.rtf on the server is the source. The stale local copy is deleted so the
        ' assertion can only pass on a fresh copy.
        File.WriteAllText(Path.Combine(Sous3, "INT_SUC.rtf"), "{\rtf1 Succession DUPONT}", Latin1)
        File.Delete(Fichiers & "INT_SUC1234.rtf")

        Assert.Equal(0, New Pilote().Lancer("DS|12/03/2024"))

        ' L'acte s'appelle AC_1234.doc : la copie locale prend son nom, INT_SUC1234.rtf.
        Assert.Equal("{\rtf1 Succession DUPONT}", File.ReadAllText(Fichiers & "INT_SUC1234.rtf", Latin1))
        ' The arguments follow the same layout as for DIV2, without the mode field.
        Assert.Equal("/Pelvimex/Dossiers/container1/dossier12/DS|/Pelvimex/Programme/Bible|/Pelvimex/Dossiers/container1/dossier12/Sous3/|12/03/2024", Lance("DeclaraSuccess"))
    End Sub

    <Fact>
    Public Sub AnaRepEnregistreLaReponseChangee()
        ' The second answer spans two lines. The expected file shows that a multi-line value
        ' survives the save unchanged.
        File.WriteAllText(Path.Combine(Sous3, "DtRep.txt"), "<V_1.1>250 000,00 EUR</V_1.1>" & vbCrLf & "<V_2.1>Crédit" & vbCrLf & "Lyonnais</V_2.1>" & vbCrLf, Latin1)
        Dim lPilote = New Pilote().Quand(Of Form)(Sub(f)
                                                       Dim lListe = Controle(Of DataGridView)(f, "dgvReponses")
                                                       ' Cell 1 is the value column. The new text goes into
                                                       ' the EditingControl that BeginEdit creates, and
                                                       ' clicking btEnregistrer saves it.
                                                       lListe.CurrentCell = lListe.Rows(0).Cells(1)
                                                       lListe.BeginEdit(True)
                                                       lListe.EditingControl.Text = "280 000,00 EUR"
                                                       Cliquer(Controle(Of Button)(f, "btEnregistrer"))
                                                   End Sub)

        Assert.Equal(0, lPilote.Lancer("ANAREP"))

        ' Only the first value changes; order, line breaks and the multi-line value stay as they
        ' were.
        Assert.Equal("<V_1.1>280 000,00 EUR</V_1.1>" & vbCrLf & "<V_2.1>Crédit" & vbCrLf & "Lyonnais</V_2.1>" & vbCrLf, File.ReadAllText(Path.Combine(Sous3, "DtRep.txt"), Latin1))
    End Sub

    <Fact>
    Public Sub VisuRepMontreLesReponsesSansLesChanger()
        File.WriteAllText(Path.Combine(Sous3, "DtRep.txt"), "<V_1.1>250 000,00 EUR</V_1.1>" & vbCrLf & "<V_2.1>Crédit Lyonnais</V_2.1>" & vbCrLf, Latin1)
        Dim lLignes As New List(Of String)
        Dim lLectureSeule, lEnregistrer As Boolean
        Dim lPilote = New Pilote().Quand(Of Form)(Sub(f)
                                                       Dim lListe = Controle(Of DataGridView)(f, "dgvReponses")
                                                       ' Rows are read as name=value, and the name column
                                                       ' carries the variable with its leading colon.
                                                       lLignes.AddRange(lListe.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value) & "=" & CStr(r.Cells(1).Value)))
                                                       ' The view-only mode is checked two ways: the value
                                                       ' column is read-only and the save button is hidden.
                                                       lLectureSeule = lListe.Columns(1).ReadOnly
                                                       lEnregistrer = Controle(Of Button)(f, "btEnregistrer").Visible
                                                       Cliquer(Controle(Of Button)(f, "btFermer"))
                                                   End Sub)

        Assert.Equal(0, lPilote.Lancer("VISUREP"))

        Assert.Equal({":V_1.1=250 000,00 EUR", ":V_2.1=Crédit Lyonnais"}, lLignes)
        Assert.True(lLectureSeule)
        Assert.False(lEnregistrer)
    End Sub

    ''' <summary>L'acte 1234 sur le serveur : le prix, variable :V_1.1 dont le DtRep tient la valeur.</summary>
    Private Sub ActeAvecPrix()
        ' The price appears as a hyperlink field whose shown result is the value, placed between
        ' hidden [:V_1.1] markers. EDITVAR has to rewrite that result.
        File.WriteAllText(Path.Combine(Sous3, "AC_1234.doc"), "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\pard Prix : {\v [:V_1.1]}{\field{\*\fldinst HYPERLINK "":V_1.1""}{\fldrslt 250 000,00 EUR}}{\v [:V_1.1]}.\par}", Latin1)
        File.WriteAllText(Path.Combine(Sous3, "DtRep.txt"), "<V_1.1>250 000,00 EUR</V_1.1>" & vbCrLf, Latin1)
        ' Local copies left by earlier runs are deleted so the verb fetches the server deed
        ' afresh.
        For Each f In {"AC_1234.doc", "AC_1234_infos.txt", "DtRep_12_3.txt"}
            File.Delete(Fichiers & f)
        Next
    End Sub

    ''' <summary>La fenêtre des variables s'ouvre sur la première : y taper cette valeur, la valider et fermer.</summary>
    Private Function SaisirPrix(ByVal pValeur As String) As Pilote
        ' The step types the value into the variable tab, validates it and closes the window so
        ' that Main can return.
        Return New Pilote().Quand(Of RaoVB.FenSaisieVar)(Sub(f)
                                                              Dim lOnglet = f.ongletSaisieVar
                                                              lOnglet.tbTexteVariable.Text = pValeur
                                                              Cliquer(lOnglet.btnValider)
                                                              f.Close()
                                                          End Sub)
    End Function

    <Fact>
    Public Sub EditVarEnregistreLaValeurDansLActeEtSesVariables()
        ActeAvecPrix()

        ' With no date argument, both the deed and DtRep must get the new price and lose the old
        ' one.
        SaisirPrix("300 000,00 EUR").Lancer("EDITVAR")

        Dim lActe As String = File.ReadAllText(Path.Combine(Sous3, "AC_1234.doc"), Latin1)
        Assert.Contains("300 000,00 EUR", lActe)
        Assert.DoesNotContain("250 000,00 EUR", lActe)
        Assert.Contains("<V_1.1>300 000,00 EUR</V_1.1>", File.ReadAllText(Path.Combine(Sous3, "DtRep.txt"), Latin1))
    End Sub

    <Fact>
    Public Sub EditVarSurUnActeSigneNEnvoieRien()
        ActeAvecPrix()

        ' With a date argument nothing is sent back: both server files keep 250 000,00 EUR byte
        ' for byte.
        SaisirPrix("300 000,00 EUR").Lancer("EDITVAR|12/03/2024")

        Assert.Contains("250 000,00 EUR", File.ReadAllText(Path.Combine(Sous3, "AC_1234.doc"), Latin1))
        Assert.Equal("<V_1.1>250 000,00 EUR</V_1.1>" & vbCrLf, File.ReadAllText(Path.Combine(Sous3, "DtRep.txt"), Latin1))
    End Sub

    <Fact>
    Public Sub VarActeExporteLesVariablesDeLActeAvecLesValeursSaisies()
        ' La dernière rédaction connaissait le prix, une autre banque que l'export précédent et le
        ' notaire (DtVar) ; le prix a été retapé dans l'acte (DtRep).
        File.WriteAllText(Path.Combine(Sous3, "ROA_1234_DtVar.txt"), "<V_1.1>200 000,00 EUR</V_1.1>" & vbCrLf & "<V_2.1>BNP</V_2.1>" & vbCrLf &
                          "<V_3.1>Maître Durand</V_3.1>" & vbCrLf & "<1H_4.1>DUPONT</1H_4.1>" & vbCrLf, Latin1)
        ' DtRep wins over DtVar: the price comes from DtRep and the bank from DtVar. The notary
        ' variable, absent from the export, is added at the end.
        File.WriteAllText(Path.Combine(Sous3, "DtRep.txt"), "<V_1.1>275 000,00 EUR</V_1.1>" & vbCrLf, Latin1)
        ' The expected file is the example export with the price and bank values replaced, plus
        ' the V_3.1 line appended.
        Dim lAttendu = File.ReadAllLines(VarActe, Latin1).Select(Function(l) l.Replace("250 000,00 EUR", "275 000,00 EUR").Replace("Crédit Lyonnais", "BNP")).
                       Concat({"<V_3.1>Maître Durand</V_3.1>"}).ToArray()

        Assert.Equal(0, New Pilote().Lancer("VARACTE"))

        Assert.Equal(lAttendu, File.ReadAllLines(VarActe, Latin1))
    End Sub

    <Fact>
    Public Sub ConvGeometreRemplaceLeCadastreDuBien()
        File.WriteAllText(Path.Combine(Sous3, "Geometre.txt"), "1;;AB;125;Les Lilas;0;4;80" & vbCrLf & "1;012;AC;7;Le Bourg;1;2;3" & vbCrLf, Latin1)

        Assert.Equal(0, New Pilote().Lancer("CONVGEOMETRE"))

        Dim lFiche As String = File.ReadAllText(Immeubles, Latin1)
        ' The former parcel AB 123 and every 1B_42_ tag must be gone, while the property
        ' description 1B_1.1 is kept.
        Assert.DoesNotContain("AB 123", lFiche)
        Assert.DoesNotContain("1B_42_", lFiche)
        Assert.Contains("<1B_1.1>Une maison d'habitation à Lyon (69003), 8 rue des Lilas</1B_1.1>", lFiche)
        For Each lLigne In {"<1B_41_1.1>AB 125</1B_41_1.1>", "<1B_46_1.1>AB</1B_46_1.1>", "<1B_47_1.1>125</1B_47_1.1>", "<1B_44_1.1>Les Lilas</1B_44_1.1>",
                            "<1B_49_1.1>4</1B_49_1.1>", "<1B_50_1.1>80</1B_50_1.1>", "<1B_45_2.1>012</1B_45_2.1>", "<1B_46_2.1>AC</1B_46_2.1>",
                            "<1B_47_2.1>7</1B_47_2.1>", "<1B_48_2.1>1</1B_48_2.1>"}
            Assert.Contains(lLigne, lFiche)
        Next
    End Sub

    <Fact>
    Public Sub ConvGeometreSansFichierDuGeometreNeChangeRien()
        Dim lMessages As New List(Of String)

        ' Without Geometre.txt the verb shows one MsgRao message and returns 1. The property file
        ' must still match its snapshot byte for byte.
        Assert.Equal(1, MsgRao(New Pilote(), lMessages).Lancer("CONVGEOMETRE"))

        Assert.Equal({"Aucune parcelle du géomètre pour cet acte."}, lMessages)
        Assert.Equal(mExemple(Immeubles), File.ReadAllBytes(Immeubles))
    End Sub

    <Fact>
    Public Sub ValidVarXmlListeLesVariablesQuiNeCorrespondentPas()
        ' DtRep_12_3.txt is the reference file the deed's docvar points to. V_1.1 matches it,
        ' V_2.1 differs and V_9.1 is missing from it.
        File.WriteAllText(Fichiers & "DtRep_12_3.txt", "<V_1.1>250 000,00 EUR</V_1.1>" & vbCrLf & "<V_2.1>Crédit Lyonnais</V_2.1>" & vbCrLf, Latin1)
        ' The second field's instruction has extra &type and &code parameters, yet it must still
        ' be read as :V_2.1.
        File.WriteAllText(Fichiers & "AC_123456.doc", "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}{\*\docvar {DtRep}{DtRep_12_3.txt}}\pard " &
                          "{\field{\*\fldinst HYPERLINK "":V_1.1""}{\fldrslt 250 000,00 EUR}} {\field{\*\fldinst HYPERLINK "":V_2.1&type=B&code=X""}{\fldrslt BNP}} " &
                          "{\field{\*\fldinst HYPERLINK "":V_9.1""}{\fldrslt Paris}}\par}", Latin1)

        Assert.Equal(0, New Pilote().Lancer("VALIDVARXML"))

        ' Each mismatch gives one tab-separated line: the variable, the reference value or
        ' (absente) when it is missing, then the value in the deed. V_1.1 matches, so it is not
        ' listed.
        Assert.Equal({":V_2.1" & vbTab & "Crédit Lyonnais" & vbTab & "BNP", ":V_9.1" & vbTab & "(absente)" & vbTab & "Paris"},
                     File.ReadAllLines(Fichiers & "ValidVarXml.txt", Latin1))
    End Sub

End Class
