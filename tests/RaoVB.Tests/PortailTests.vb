Imports System.Threading

''' <summary>
''' Les pièces du portail et les fichiers du serveur : pièce jointe et note de dossier
''' (OUVREPIECEJOINTE, NOTEDOSSIER), origine de propriété et effet relatif (OUVRE_ORI, OUVRE_EFF),
''' ASPGETFILE, FTPGETFILE, SELECTFICHIER et BIBLE. Les tests posent leur acte, le 1818, dans le
''' dossier 18 du portail (container1\dossier18\Sous8 du serveur de fichiers).
''' </summary>
Public Class PortailTests

    ''' <summary>
    ''' This is the local working folder where fetched files arrive and from which uploads are
    ''' checked.
    ''' </summary>
    Private Const Fichiers As String = Local & "Fichiers\"
    ''' <summary>
    ''' This is the URL prefix ASPGETFILE receives, with backslashes. Its container1\dossier18 part
    ''' is resolved to Dossier on the file server.
    ''' </summary>
    Private Const Mails As String = "http:\\127.0.0.1:18080\Pelvimex\Mails\"
    ''' <summary>
    ''' This is the folder behind the portal: actes.txt maps acts to folders, and piecejointe and
    ''' note hold documents named by their numeric id.
    ''' </summary>
    Private ReadOnly Acte As String = Path.Combine(Serveur, "rest_acte")
    Private ReadOnly Dossier As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "dossier18")
    ''' <summary>
    ''' ORI and EFF clauses of act 1818 are read from and written back to this folder.
    ''' </summary>
    Private ReadOnly StockIn As String = Path.Combine(Serveur, "fichiers", "E_ASP_STOCK_IN", "container1", "dossier18", "Sous8")
    ''' <summary>
    ''' External programs write their start lines here. The constructor deletes the file, so its
    ''' absence means nothing was launched.
    ''' </summary>
    Private ReadOnly Programmes As String = Path.Combine(Run, "programmes.log")

    Public Sub New()
        PoserExemple()
        Directory.SetCurrentDirectory(Run)
        ' Every folder the commands use is created up front, so tests vary only by the files they
        ' place.
        For Each lDossier In {Fichiers, Dossier, StockIn, Path.Combine(Acte, "piecejointe"), Path.Combine(Acte, "note"), Path.Combine(Serveur, "rest_dossier")}
            Directory.CreateDirectory(lDossier)
        Next
        ' Act 1818 belongs to file 18, subfolder Sous8. Together with dossiers.txt (file 18 in
        ' container1, folder dossier18), this resolves to StockIn.
        File.WriteAllText(Path.Combine(Acte, "actes.txt"), "1818|18|Sous8|")
        File.WriteAllText(Path.Combine(Serveur, "rest_dossier", "dossiers.txt"), "18|container1|dossier18")
        File.Delete(Programmes)
    End Sub

    ''' <summary>L'utilisateur dans Word : dès que RaoVB montre pNom, il y ajoute pTexte et le ferme en l'enregistrant.</summary>
    Private Shared Function Modifier(ByVal pNom As String, ByVal pTexte As String) As Boolean
        Dim lDoc = DocWord(pNom)
        ' Nothing means the document is not available in Word yet, and False reports that to the
        ' caller.
        If lDoc Is Nothing Then Return False
        lDoc.Content.InsertAfter(pTexte)
        ' Close(True) saves the edit, so the file RaoVB sends back contains the inserted text.
        lDoc.Close(True)
        Return True
    End Function

    ''' <summary>L'utilisateur dans le Word lancé à part : un moment après, il récrit le document de la ligne de commande.</summary>
    Private Const WordRecrit As String = "sleep 1; printf '%s' '{\rtf1 Version revue\par}' > ""$2"""

    <Fact>
    Public Sub UneNoteDeDossierChangeeDansWordRevientAuPortail()
        File.WriteAllText(Path.Combine(Acte, "note", "41"), "{\rtf1 Note du dossier\par}")

        ' Modifier plays the user's edit in Word while the NOTEDOSSIER command runs on note 41.
        Assert.Equal(0, LancerBureautique(New Pilote(), "NOTEDOSSIER|41|Note 41.doc|2", Function() Modifier("Note 41.doc", "Rendez-vous pris.")))

        Dim lNote As String = File.ReadAllText(Path.Combine(Acte, "note", "41"))
        Assert.Contains("Note du dossier", lNote)
        Assert.Contains("Rendez-vous pris.", lNote)
        ' No SAV_ backup of the note is left in Fichiers after the upload.
        Assert.False(File.Exists(Fichiers & "SAV_Note 41.doc"))
    End Sub

    <Fact>
    Public Sub UnePieceJointeChangeeDansSonProgrammeRevientAuPortailSurOui()
        File.WriteAllText(Path.Combine(Acte, "piecejointe", "52"), "{\rtf1 Premier jet\par}")

        ' The script replaces winword.exe: after one second it overwrites the file passed as its
        ' second argument. Btn1 of Fen2Boutons is the Yes answer that sends the file back.
        AvecProgramme("winword.exe", WordRecrit,
                      Sub() Assert.Equal(0, New Pilote().Quand(Of RaoVB.Fen2Boutons)(Sub(f) Cliquer(f.Btn1)).Lancer("OUVREPIECEJOINTE|52|Courrier.doc|2")))

        Assert.Equal("{\rtf1 Version revue\par}", File.ReadAllText(Path.Combine(Acte, "piecejointe", "52")))
        ' The local copy is removed once the upload is done.
        Assert.False(File.Exists(Fichiers & "Courrier.doc"))
    End Sub

    ''' <summary>Une pièce jointe qui n'est ni un document ni un classeur s'ouvre par le shell, avec son programme.</summary>
    <Fact>
    Public Sub UnePieceJointeDUnAutreGenreSOuvreParLeShell()
        File.WriteAllText(Path.Combine(Acte, "piecejointe", "53"), "%PDF-1.4")

        Assert.Equal(0, New Pilote().Lancer("OUVREPIECEJOINTE|53|Plan.pdf|1"))

        ' The expected path sits under the run folder, with C: as an ordinary directory name, and
        ' explorer is the program that opens it.
        Assert.Equal({"explorer" & vbTab & Path.Combine(Run, "C:", "Pelvimex", "Authentic", "Fichiers", "Plan.pdf")}, File.ReadAllLines(Programmes))
    End Sub

    <Fact>
    Public Sub UnePieceOuUnActeInconnusDuPortailFinissentSurLeMessageDuCode()
        Dim lPilote = New Pilote().Message()
        ' An unknown attachment still returns 0. The failure is only reported by the message.
        Assert.Equal(0, lPilote.Lancer("OUVREPIECEJOINTE|999|Absente.doc|1"))
        Assert.Equal({"La pièce jointe n'a pas été trouvée."}, lPilote.Messages)

        Dim lMessages As New List(Of String)
        ' Act 9999 is not listed in actes.txt, so no clause path can be built.
        Assert.Equal(0, MsgRao(New Pilote(), lMessages).Lancer("OUVRE_ORI|9999|7|A|1"))
        Assert.Equal({"Echec de l'ouverture du document."}, lMessages)
        ' No program was launched for either failure.
        Assert.False(File.Exists(Programmes))
    End Sub

    <Theory>
    <InlineData("ORI")>
    <InlineData("EFF")>
    Public Sub LaClauseDeLImmeubleChangeeDansWordVaAuStockIn(ByVal pGenre As String)
        ' The file name is built from the command: kind, act, the next two fields and the last
        ' one, e.g. EFF_1818_7_A_1.doc.
        Dim lNom As String = pGenre & "_1818_7_A_1.doc"
        ' The local copy is deleted so the clause has to come from StockIn.
        File.Delete(Fichiers & lNom)
        File.WriteAllText(Path.Combine(StockIn, lNom), "{\rtf1 Acquis par donation.\par}")

        Assert.Equal(0, LancerBureautique(New Pilote(), "OUVRE_" & pGenre & "|1818|7|A|1", Function() Modifier(lNom, "Publiee au service de la publicite fonciere.")))

        Dim lClause As String = File.ReadAllText(Path.Combine(StockIn, lNom))
        Assert.Contains("Acquis par donation.", lClause)
        Assert.Contains("Publiee au service de la publicite fonciere.", lClause)
    End Sub

    <Fact>
    Public Sub LEffetRelatifEstRefuseTantQueLActeEstOuvertDansWord()
        ' The file is deleted so that its absence afterwards shows nothing was written to StockIn.
        File.Delete(Path.Combine(StockIn, "EFF_1818_7_A_1.doc"))
        File.WriteAllText(Fichiers & "AC_1818.doc", "{\rtf1 Acte de vente\par}")
        ' A real Word instance keeps AC_1818.doc, the act of 1818, open while the command runs.
        Dim lWord As New Microsoft.Office.Interop.Word.Application With {.Visible = True}
        lWord.Documents.Open(Fichiers & "AC_1818.doc")
        Dim lMessages As New List(Of String)
        Try
            Assert.Equal(0, MsgRao(New Pilote(), lMessages).Lancer("OUVRE_EFF|1818|7|A|1"))
        Finally
            ' Word is quit in Finally so that a failed assertion cannot leave it holding the act
            ' open.
            lWord.Quit()
        End Try

        Assert.Equal({"L'acte est ouvert." & vbCrLf & "Veuillez effectuer les modifications dans votre acte."}, lMessages)
        Assert.False(File.Exists(Path.Combine(StockIn, "EFF_1818_7_A_1.doc")))
    End Sub

    <Fact>
    Public Sub AspGetFilePoseLeFichierDansFichiersSansLOuvrir()
        File.WriteAllText(Path.Combine(Dossier, "Releve.txt"), "relevé de compte")
        File.Delete(Fichiers & "releve.txt")

        ' The local name comes out lower-cased (releve.txt). The last field, 0, only fetches the
        ' file, so no program is started.
        Assert.Equal(0, New Pilote().Lancer("ASPGETFILE|" & Mails & "container1\dossier18\|Releve.txt|CONTAINER|0"))

        Assert.Equal("relevé de compte", File.ReadAllText(Fichiers & "releve.txt"))
        Assert.False(File.Exists(Programmes))
    End Sub

    <Fact>
    Public Sub AspGetFileRenvoieAuServeurLeFichierChangeDansWordSurOui()
        File.WriteAllText(Path.Combine(Dossier, "Courrier.doc"), "{\rtf1 Premier jet\par}")

        ' Mode 2 opens the document in Word, and Yes sends the version the script rewrote back to
        ' Dossier.
        AvecProgramme("winword.exe", WordRecrit,
                      Sub() Assert.Equal(0, New Pilote().Quand(Of RaoVB.Fen2Boutons)(Sub(f) Cliquer(f.Btn1)).Lancer("ASPGETFILE|" & Mails & "container1\dossier18\|Courrier.doc|CONTAINER|2")))

        Assert.Equal("{\rtf1 Version revue\par}", File.ReadAllText(Path.Combine(Dossier, "Courrier.doc")))
        ' The lower-cased local copy is removed after the upload.
        Assert.False(File.Exists(Fichiers & "courrier.doc"))
    End Sub

    <Fact>
    Public Sub AspGetFileRefuseUnFichierHorsDeFichiers()
        ' This file lies outside dossier18 but is reachable from it through ..\..\exe.
        Dim lIntrus As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "exe", "Intrus.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(lIntrus))
        File.WriteAllText(lIntrus, "hors de Fichiers")
        File.Delete(Local & "exe\intrus.txt")

        Dim lPilote = New Pilote().Message()
        ' A name climbing out with .. is refused with the opening error, and nothing is written to
        ' Local\exe.
        Assert.Equal(0, lPilote.Lancer("ASPGETFILE|" & Mails & "container1\dossier18\|..\..\exe\Intrus.txt|CONTAINER|0"))

        Assert.Equal({"Erreur à l'ouverture du fichier." & vbCrLf & "Le fichier est peut-être déjà ouvert ou inexistant."}, lPilote.Messages)
        Assert.False(File.Exists(Local & "exe\intrus.txt"))
    End Sub

    <Fact>
    Public Sub FtpGetFilePrendLeFichierDuDossierDansSonContainer()
        File.WriteAllText(Path.Combine(Dossier, "Plan.txt"), "plan cadastral")
        File.Delete(Fichiers & "Plan.txt")

        ' The remote path under /racine/Pelvimex/Dossiers/container1/dossier18 maps to Dossier. A
        ' found file returns 0 and a missing one returns -1.
        Assert.Equal(0, New Pilote().Lancer("FTPGETFILE|/racine|||" & Fichiers & "Plan.txt|/racine/Pelvimex/Dossiers/container1/dossier18/Plan.txt"))

        Assert.Equal("plan cadastral", File.ReadAllText(Fichiers & "Plan.txt"))
        Assert.Equal(-1, New Pilote().Lancer("FTPGETFILE|/racine|||" & Fichiers & "Absent.txt|/racine/Pelvimex/Dossiers/container1/dossier18/Absent.txt"))
    End Sub

    <Fact>
    Public Sub SelectFichierEnvoieLaListeDesFichiersChoisis()
        Dim lChoix = {Path.Combine(Run, "choix-1.pdf"), Path.Combine(Run, "choix-2.pdf")}
        For Each lFichier In lChoix
            File.WriteAllText(lFichier, "pièce")
        Next
        Dim lListe As String = Path.Combine(Dossier, "ListeFichiers.txt")
        File.Delete(lListe)
        ' Le bureau de l'utilisateur, où la boîte de dialogue de Mono commence.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        Dim lPilote As New Pilote()
        ' One dialog handler is queued for each file, in order. Each handler types a full path
        ' into the name box and accepts, so the list keeps the order of the dialogs.
        For Each lFichier In lChoix
            lPilote.Dialogue(Sub(f)
                                 ' The only editable DropDown combo box is the file-name field;
                                 ' Single fails if there is none or more than one.
                                 Dim lNom As ComboBox = Controles(f).OfType(Of ComboBox)().Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                 lNom.Text = lFichier
                                 Cliquer(CType(f.AcceptButton, Button))
                             End Sub)
        Next

        ' The list path under \Pelvimex\Dossiers resolves to Dossier, where the list is written
        ' and not left in Fichiers.
        Assert.Equal(0, lPilote.Lancer("SELECTFICHIER|1|||\Pelvimex\Dossiers\container1\dossier18\ListeFichiers.txt|2"))

        ' The list has one line per chosen file, in the order the files were picked.
        Assert.Equal(lChoix, File.ReadAllLines(lListe))
        Assert.False(File.Exists(Fichiers & "ListeFichiers.txt"))
    End Sub

    ''' <summary>Les contrôles de la fenêtre, à toute profondeur.</summary>
    Private Shared Function Controles(ByVal pParent As Control) As IEnumerable(Of Control)
        ' Each control is followed by all of its descendants, depth first, so nested boxes are
        ' found too.
        Return pParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controles(c)))
    End Function

    <Fact>
    Public Sub BibleLanceSonProgrammeApresAvoirPrisSesFichiers()
        Dim lModeles As String = Path.Combine(Serveur, "fichiers", "_1_modele", "Model")
        Directory.CreateDirectory(Path.Combine(lModeles, "Clauses", "V", "VID"))
        ' The line VID:GARANTIE_s declares one personal clause of category VID, stored under
        ' Clauses\V\VID.
        File.WriteAllText(Path.Combine(lModeles, "ClausesPerso.txt"), "VID:GARANTIE_s" & vbCrLf)
        File.WriteAllText(Path.Combine(lModeles, "Clauses", "V", "VID", "GARANTIE_s.rtf"), "{\rtf1 Garantie de l'étude\par}")
        ' The local copies are deleted so that their presence afterwards proves BIBLE fetched
        ' them.
        For Each lFichier In {"VID.txt", "ClausesPerso.txt", "ClausesPerso\V\VID\GARANTIE_s.rtf"}
            File.Delete(Fichiers & lFichier)
        Next

        Assert.Equal(0, New Pilote().Lancer("BIBLE|1818|0|RAO|VID"))

        ' VID.txt is copied from ZONE_PROGRAMME\Arbor, and the personal clause is copied into
        ' ClausesPerso\V\VID.
        Assert.Equal(File.ReadAllText(Path.Combine(Serveur, "fichiers", "ZONE_PROGRAMME", "Arbor", "VID.txt")), File.ReadAllText(Fichiers & "VID.txt"))
        Assert.Equal("{\rtf1 Garantie de l'étude\par}", File.ReadAllText(Fichiers & "ClausesPerso\V\VID\GARANTIE_s.rtf"))
        ' BiblePersonnaliser tourne à côté de RaoVB : sa ligne arrive dans le journal quand il démarre.
        For i As Integer = 1 To 300
            ' Waits up to about 30 seconds for the log to appear.
            If File.Exists(Programmes) Then Exit For
            Thread.Sleep(100)
        Next
        ' BiblePersonnaliser receives the whole command line unchanged as its argument.
        Assert.Equal({"BiblePersonnaliser" & vbTab & "BIBLE|1818|0|RAO|VID"}, File.ReadAllLines(Programmes))
    End Sub

End Class
