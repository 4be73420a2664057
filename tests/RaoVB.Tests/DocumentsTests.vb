Imports Microsoft.Office.Interop

''' <summary>
''' Les documents ouverts dans Word ou Excel : l'acte en lecture (VISUACTEUI, VISUACTE), un document
''' du serveur (WORD), un classeur (EXCEL), les états (ETATS, ETATSCLOSE) et les courriers (CORRES,
''' EDIRELANCE, MULTICORRES, OUVRE_CORRES). Le test joue l'utilisateur dans Word ou Excel.
''' </summary>
Public Class DocumentsTests

    Private Const Fichiers As String = Local & "Fichiers\"
    Private Const Rtf As String = "{\rtf1\ansi Premier paragraphe\par}"

    ''' <summary>Le fichier du serveur, dans sa zone, avec ce contenu.</summary>
    Private Shared Function SurServeur(ByVal pChemin As String, ByVal pContenu As String) As String
        Dim lFichier As String = Path.Combine(Serveur, pChemin)
        Directory.CreateDirectory(Path.GetDirectoryName(lFichier))
        File.WriteAllText(lFichier, pContenu, Latin1)
        Return lFichier
    End Function

    ''' <summary>L'utilisateur écrit au bout du document, l'enregistre et le ferme.</summary>
    Private Shared Function Modifier(ByVal pNom As String, Optional ByVal pDernier As String = Nothing) As Func(Of Boolean)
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
                   Assert.True(lDoc.ReadOnly)
                   lDoc.Content.InsertAfter("Ajout de l'utilisateur")
                   lDoc.Close()
                   Return True
               End Function
    End Function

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

        Assert.Equal(0, LancerBureautique(New Pilote(), "WORD|12/03/2024||Notes/|Lue.rtf", Lire("Lue.rtf")))

        Assert.Equal(Rtf, File.ReadAllText(lServeur, Latin1))
    End Sub

    <Fact>
    Public Sub ExcelRenvoieLeClasseurModifie()
        Dim lServeur As String = SurServeur("fichiers\DATA\Tableaux\Frais.xls", "Frais" & vbTab & "10")

        Assert.Equal(0, LancerBureautique(New Pilote(), "EXCEL|||Tableaux/|Frais.xls",
                                          Function()
                                              Dim lClasseur As Excel.Workbook = RaoVB.ModMain.gMonDocExcel
                                              If lClasseur Is Nothing OrElse RaoVB.ModMain.gDocName <> "Frais.xls" Then Return False
                                              lClasseur.ActiveSheet.Cells(1, 2).Value = "25"
                                              lClasseur.Save()
                                              lClasseur.Close()
                                              Return True
                                          End Function))

        Assert.Equal("Frais" & vbTab & "25", File.ReadAllText(lServeur, Latin1))
    End Sub

End Class
