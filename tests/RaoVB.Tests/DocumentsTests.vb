Imports Microsoft.Office.Interop

''' <summary>
''' Les documents ouverts dans Word ou Excel : l'acte en lecture (VISUACTEUI, VISUACTE), un document
''' du serveur (WORD), un classeur (EXCEL), les états (ETATS, ETATSCLOSE) et les courriers (CORRES,
''' EDIRELANCE, MULTICORRES, OUVRE_CORRES). Le test joue l'utilisateur dans Word ou Excel.
''' </summary>
Public Class DocumentsTests

    ''' <summary>
    ''' This runs once per test, because xUnit creates a fresh instance for each test method.
    ''' </summary>
    Public Sub New()
        PoserExemple()
        ' Un processus RaoVB par verbe : les données qu'il met au presse-papiers partent vides.
        RaoVB.ModMain.gDataObjOut = New System.Windows.Forms.DataObject()
    End Sub

    ''' <summary>
    ''' This is the local working folder. Several tests assert that the downloaded copy is gone from
    ''' it once the verb returns.
    ''' </summary>
    Private Const Fichiers As String = Local & "Fichiers\"
    ''' <summary>
    ''' This is a minimal one-paragraph RTF. Tests compare the server file to it exactly, to prove
    ''' nothing was sent back.
    ''' </summary>
    Private Const Rtf As String = "{\rtf1\ansi Premier paragraphe\par}"

    ''' <summary>Le fichier du serveur, dans sa zone, avec ce contenu.</summary>
    Private Shared Function SurServeur(ByVal pChemin As String, ByVal pContenu As String) As String
        ' Directories are created first, so any depth of relative path works. The content is
        ' written in Latin1, which is also the encoding the assertions read with, so an unchanged
        ' file compares equal.
        Dim lFichier As String = Path.Combine(Serveur, pChemin)
        Directory.CreateDirectory(Path.GetDirectoryName(lFichier))
        File.WriteAllText(lFichier, pContenu, Latin1)
        Return lFichier
    End Function

    ''' <summary>L'utilisateur écrit au bout du document, l'enregistre et le ferme.</summary>
    Private Shared Function Modifier(ByVal pNom As String, Optional ByVal pDernier As String = Nothing) As Func(Of Boolean)
        ' This returns a callback instead of acting at once. While DocWord finds no document by
        ' that name, it touches nothing and returns False. Save comes before Close, so the user's
        ' text is on disk before the document is released.
        Return Function()
                   Dim lDoc As Word.Document = DocWord(pNom, pDernier)
                   If lDoc Is Nothing Then Return False
                   lDoc.Content.InsertAfter("Ajout de l'utilisateur")
                   lDoc.Save()
                   lDoc.Close()
                   Return True
               End Function
    End Function

    ''' <summary>L'utilisateur écrit dans le document en lecture seule, puis le ferme.</summary>
    Private Shared Function Lire(ByVal pNom As String) As Func(Of Boolean)
        Return Function()
                   Dim lDoc As Word.Document = DocWord(pNom)
                   If lDoc Is Nothing Then Return False
                   ' The document must have opened read-only. The insert then changes only the
                   ' copy in Word, and Close without Save leaves the file as it was.
                   Assert.True(lDoc.ReadOnly)
                   lDoc.Content.InsertAfter("Ajout de l'utilisateur")
                   lDoc.Close()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Le Fparam.txt de l'acte d'exemple, avec le modèle de courrier (type 11) et le courrier
    ''' CO_1234.doc comme document (type 25) ; le modèle, sur le serveur, porte deux variables du
    ''' dossier et une que le moteur ne connaît pas.
    ''' </summary>
    Private Shared Sub Courrier()
        ' Lines starting with <F25> are dropped from the example, so the F25 line appended below
        ' is the only one.
        Dim lExemple As String = Path.Combine(Run, "..", "009_RaoVB", "install", "Pelvimex", "Authentic", "Fichiers", "Fparam.txt")
        Dim lLignes = File.ReadAllLines(lExemple, Latin1).Where(Function(l) Not l.StartsWith("<F25>")).ToList()
        lLignes.Add("<F11>|||\Pelvimex\Programme\Modeles\Courrier.doc|</F11>")
        lLignes.Add("<F25>|||\Pelvimex\Dossiers\container1\dossier12\Sous3\CO_1234.doc|</F25>")
        File.WriteAllLines(Fichiers & "Fparam.txt", lLignes, Latin1)
        ' The model holds [1H_4.1] and [D_8.1], which the CORRES test expects to be filled from
        ' the dossier. It also holds [X_1.1], which must stay as written.
        SurServeur("fichiers\ZONE_PROGRAMME\Pelvimex\Programme\Modeles\Courrier.doc", "{\rtf1\ansi Cher Monsieur [1H_4.1],\par Dossier [D_8.1] [X_1.1]\par}")
        ' The courrier is deleted so the test proves the verb builds it from the model instead of
        ' finding an old file.
        File.Delete(Path.Combine(Serveur, "fichiers\CONTAINER\container1\dossier12\Sous3\CO_1234.doc"))
    End Sub

    <Fact>
    Public Sub VisuActeUIOuvreLActeDuPortailSansRienRenvoyer()
        ' The served path rest_acte\document\1234\2 matches the two fields of VISUACTEUI|1234|2.
        Dim lServeur As String = SurServeur("rest_acte\document\1234\2", Rtf)

        Assert.Equal(0, LancerBureautique(New Pilote(), "VISUACTEUI|1234|2",
                                          Function()
                                              ' This callback does not close the document. It
                                              ' quits the whole Word instance held in gMonWord.
                                              If DocWord("AC_1234_2.doc") Is Nothing Then Return False
                                              RaoVB.ModMain.gMonWord.Quit()
                                              Return True
                                          End Function))

        ' VISUACTEUI sends nothing back. The server file keeps its original RTF, and the local
        ' AC_1234_2.doc is gone.
        Assert.Equal(Rtf, File.ReadAllText(lServeur, Latin1))
        Assert.False(File.Exists(Fichiers & "AC_1234_2.doc"))
    End Sub

    <Fact>
    Public Sub VisuActeOuvreLActeDeLaZoneTemporaire()
        Dim lServeur As String = SurServeur("fichiers\TEMP\Visu\AC_77.doc", Rtf)

        ' Counting the verb as field 0, field 4 holds the folder Visu/ and field 5 the file name.
        ' The file is served from the TEMP\Visu zone.
        Assert.Equal(0, LancerBureautique(New Pilote(), "VISUACTE||||Visu/|AC_77.doc", Lire("AC_77.doc")))

        Assert.Equal(Rtf, File.ReadAllText(lServeur, Latin1))
        Assert.False(File.Exists(Fichiers & "AC_77.doc"))
    End Sub

    <Fact>
    Public Sub WordRenvoieLeDocumentModifie()
        Dim lServeur As String = SurServeur("fichiers\E_ASP_ZONE_AUTRES\Notes\Note.rtf", Rtf)

        Assert.Equal(0, LancerBureautique(New Pilote(), "WORD|||Notes/|Note.rtf", Modifier("Note.rtf")))

        Assert.Contains("Ajout de l'utilisateur", File.ReadAllText(lServeur, Latin1))
        Assert.False(File.Exists(Fichiers & "Note.rtf"))
    End Sub

    <Fact>
    Public Sub WordEnLectureSeuleNeRenvoieRien()
        Dim lServeur As String = SurServeur("fichiers\E_ASP_ZONE_AUTRES\Notes\Lue.rtf", Rtf)

        ' With the second field filled, as here, the document must open read-only (Lire asserts
        ' it), so the server copy stays unchanged.
        Assert.Equal(0, LancerBureautique(New Pilote(), "WORD|12/03/2024||Notes/|Lue.rtf", Lire("Lue.rtf")))

        Assert.Equal(Rtf, File.ReadAllText(lServeur, Latin1))
    End Sub

    <Fact>
    Public Sub WordPrendLeDocumentDUnAutreCheminEtLeRenvoieSousSonNom()
        SurServeur("fichiers\E_ASP_ZONE_AUTRES\Modeles\Base.rtf", Rtf)
        Dim lServeur As String = Path.Combine(Serveur, "fichiers\E_ASP_ZONE_AUTRES\Notes\Copie.rtf")
        File.Delete(lServeur)

        ' Counting the verb as field 0, fields 3 and 4 name the target and fields 7 and 8 the
        ' source. The target is deleted beforehand, so its final content must be Base.rtf's
        ' paragraph plus the user's addition.
        Assert.Equal(0, LancerBureautique(New Pilote(), "WORD|||Notes/|Copie.rtf|||Modeles/|Base.rtf", Modifier("Copie.rtf")))

        Assert.Contains("Premier paragraphe", File.ReadAllText(lServeur, Latin1))
        Assert.Contains("Ajout de l'utilisateur", File.ReadAllText(lServeur, Latin1))
    End Sub

    <Fact>
    Public Sub WordMetUnTexteDansLeModeleActeEtRenvoieLeRtf()
        Dim lTexte As String = SurServeur("fichiers\E_ASP_ZONE_AUTRES\Notes\Releve.txt", "Relevé de compte")
        SurServeur("fichiers\E_ASP_ZONE_ETATS\Pelvimex\Etats\Acte.rtf", "{\rtf1\ansi\par}")

        ' The .txt text goes into the Acte.rtf model from the states zone and opens as Releve.rtf.
        ' On the server the result is a .rtf next to it, where é is escaped as \'e9, and the .txt
        ' is removed.
        Assert.Equal(0, LancerBureautique(New Pilote(), "WORD|||Notes/|Releve.txt", Modifier("Releve.rtf")))

        Dim lRtf As String = File.ReadAllText(Path.ChangeExtension(lTexte, ".rtf"), Latin1)
        Assert.Contains("Relev\'e9 de compte", lRtf)
        Assert.Contains("Ajout de l'utilisateur", lRtf)
        Assert.False(File.Exists(lTexte))
    End Sub

    <Fact>
    Public Sub ExcelRenvoieLeClasseurModifie()
        Dim lServeur As String = SurServeur("fichiers\DATA\Tableaux\Frais.xls", "Frais" & vbTab & "10")

        Assert.Equal(0, LancerBureautique(New Pilote(), "EXCEL|||Tableaux/|Frais.xls",
                                          Function()
                                              ' The Excel callback reads gMonDocExcel and gDocName
                                              ' directly. It returns False while no workbook is
                                              ' open or another one is.
                                              Dim lClasseur As Excel.Workbook = RaoVB.ModMain.gMonDocExcel
                                              If lClasseur Is Nothing OrElse RaoVB.ModMain.gDocName <> "Frais.xls" Then Return False
                                              ' Cell (1, 2) holds the value after the tab in the
                                              ' tab-separated file. Saving keeps that layout, so
                                              ' the server gets "Frais", a tab, then "25".
                                              lClasseur.ActiveSheet.Cells(1, 2).Value = "25"
                                              lClasseur.Save()
                                              lClasseur.Close()
                                              Return True
                                          End Function))

        Assert.Equal("Frais" & vbTab & "25", File.ReadAllText(lServeur, Latin1))
    End Sub

    <Fact>
    Public Sub ExcelEnLectureSeuleNeRenvoieRien()
        Dim lServeur As String = SurServeur("fichiers\DATA\Tableaux\Taux.xls", "Taux" & vbTab & "3")

        ' "1" in field 1 opens the workbook read-only. Save must throw a COMException, and the
        ' server file keeps "Taux", a tab, then "3".
        Assert.Equal(0, LancerBureautique(New Pilote(), "EXCEL|1||Tableaux/|Taux.xls",
                                          Function()
                                              Dim lClasseur As Excel.Workbook = RaoVB.ModMain.gMonDocExcel
                                              If lClasseur Is Nothing OrElse RaoVB.ModMain.gDocName <> "Taux.xls" Then Return False
                                              lClasseur.ActiveSheet.Cells(1, 2).Value = "4"
                                              Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() lClasseur.Save())
                                              lClasseur.Close()
                                              Return True
                                          End Function))

        Assert.Equal("Taux" & vbTab & "3", File.ReadAllText(lServeur, Latin1))
    End Sub

    <Fact>
    Public Sub EtatsRenvoieLEtatModifie()
        Dim lServeur As String = SurServeur("fichiers\E_ASP_ZONE_ETATS\Etats\Repertoire.rtf", Rtf)

        Assert.Equal(0, LancerBureautique(New Pilote(), "ETATS|||Etats/|Repertoire.rtf", Modifier("Repertoire.rtf")))

        ' ETATS uploads the edited state, while ETATSCLOSE below leaves the server file unchanged.
        Assert.Contains("Ajout de l'utilisateur", File.ReadAllText(lServeur, Latin1))
    End Sub

    <Fact>
    Public Sub EtatsCloseNeRenvoieRien()
        Dim lServeur As String = SurServeur("fichiers\E_ASP_ZONE_ETATS\Etats\Balance.rtf", Rtf)

        Assert.Equal(0, LancerBureautique(New Pilote(), "ETATSCLOSE|||Etats/|Balance.rtf", Lire("Balance.rtf")))

        Assert.Equal(Rtf, File.ReadAllText(lServeur, Latin1))
    End Sub

    <Fact>
    Public Sub UnEtatAbsentDuServeurFinitSurLeMessage()
        ' The missing state still gives exit code 0, with exactly one not-found message naming the
        ' file.
        File.Delete(Path.Combine(Serveur, "fichiers\E_ASP_ZONE_ETATS\Etats\Absent.rtf"))
        Dim lMessages As New List(Of String)

        Assert.Equal(0, MsgRao(New Pilote(), lMessages).Lancer("ETATS|||Etats/|Absent.rtf"))

        Assert.Equal({"Le document Absent.rtf est introuvable sur le serveur."}, lMessages)
    End Sub

    <Fact>
    Public Sub CorresConstruitLeCourrierAvecLesValeursDuDossier()
        Courrier()

        ' CORRES takes no fields. Everything comes from the Fparam.txt written by Courrier.
        Assert.Equal(0, LancerBureautique(New Pilote(), "CORRES", Modifier("CO_1234.doc")))

        Dim lTexte As String = File.ReadAllText(Path.Combine(Serveur, "fichiers\CONTAINER\container1\dossier12\Sous3\CO_1234.doc"), Latin1)
        Assert.Contains("Cher Monsieur DUPONT,", lTexte)
        ' [D_8.1] is replaced by the dossier number, while the unknown [X_1.1] stays literal.
        Assert.Contains("Dossier 2024-0042 [X_1.1]", lTexte)
        Assert.Contains("Ajout de l'utilisateur", lTexte)
    End Sub

    <Fact>
    Public Sub MultiCorresOuvreChaqueCourrierEtFinitAuDernier()
        Courrier()
        Dim lExistant As String = SurServeur("fichiers\CONTAINER\container1\dossier12\Sous3\CO_A.doc", Rtf)
        Dim lNouveau As String = Path.Combine(Serveur, "fichiers\CONTAINER\container1\dossier12\Sous3\CO_B.doc")
        File.Delete(lNouveau)

        ' Counting the verb as field 0, fields 8 and 9 list the courriers. The first callback
        ' edits CO_A.doc (with CO_B.doc passed as pDernier). The second waits until the addition
        ' reaches the server, then closes CO_B.doc through gMonWord. CO_B.doc was deleted
        ' beforehand, so its content must come from the model.
        Assert.Equal(0, LancerBureautique(New Pilote(), "MULTICORRES||||||||CO_A.doc|CO_B.doc",
                                          Modifier("CO_A.doc", "CO_B.doc"),
                                          Function()
                                              If Not File.ReadAllText(lExistant, Latin1).Contains("Ajout de l'utilisateur") Then Return False
                                              RaoVB.ModMain.gMonWord.Documents("CO_B.doc").Close()
                                              Return True
                                          End Function))

        Assert.Contains("Cher Monsieur DUPONT,", File.ReadAllText(lNouveau, Latin1))
    End Sub

    <Fact>
    Public Sub OuvreCorresRenvoieLeCourrierModifie()
        Dim lServeur As String = SurServeur("fichiers\CONTAINER\container1\dossier12\Sous3\Lettre.doc", Rtf)

        ' The fields are the file name, the server path of its folder, and the zone name, which
        ' selects the CONTAINER folder holding Lettre.doc.
        Assert.Equal(0, LancerBureautique(New Pilote(), "OUVRE_CORRES|Lettre.doc|\Pelvimex\Dossiers\container1\dossier12\Sous3\|CONTAINER", Modifier("Lettre.doc")))

        Assert.Contains("Ajout de l'utilisateur", File.ReadAllText(lServeur, Latin1))
    End Sub

End Class
