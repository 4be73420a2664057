''' <summary>
''' Les pièces du portail et les fichiers du serveur : pièce jointe, mail, élément et note de dossier
''' (OUVREPIECEJOINTE, OUVREMAIL, OUVREELEMENT, NOTEDOSSIER), origine de propriété et effet relatif
''' (OUVRE_ORI, OUVRE_EFF), ASPGETFILE, FTPGETFILE, SELECTFICHIER et BIBLE.
''' </summary>
Public Class PortailTests

    Private ReadOnly Acte As String = Path.Combine(Serveur, "rest_acte")

    Public Sub New()
        Directory.SetCurrentDirectory(Run)
        Directory.CreateDirectory(Local & "exe\Evt")
        Directory.CreateDirectory(Local & "Fichiers")
    End Sub

    <Fact>
    Public Sub UneNoteDeDossierChangeeDansWordRevientAuPortail()
        Directory.CreateDirectory(Path.Combine(Acte, "note"))
        File.WriteAllText(Path.Combine(Acte, "note", "41"), "{\rtf1 Note du dossier\par}")

        Call New Pilote().LancerDansWord("NOTEDOSSIER|41|Note 41.doc|2", Sub(d)
                                                                         d.Content.InsertAfter("Rendez-vous pris.")
                                                                         d.Close(True)
                                                                     End Sub)

        Dim lNote As String = File.ReadAllText(Path.Combine(Acte, "note", "41"))
        Assert.Contains("Note du dossier", lNote)
        Assert.Contains("Rendez-vous pris.", lNote)
        Assert.False(File.Exists(Local & "Fichiers\SAV_Note 41.doc"))
    End Sub

End Class
