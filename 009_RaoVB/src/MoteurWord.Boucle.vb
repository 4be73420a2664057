Partial Public Class MoteurWord

    ''' <summary>
    ''' Stays with Word until the document is closed (ModWord.BoucleDocuments). Each time Word
    ''' writes it (the user saved it, or closed it saving), SauvegardeDocument hands it to the
    ''' SaveDocument handlers, unless the document was opened read-only.
    ''' </summary>
    Private Sub BoucleEvenement()
        ModWord.BoucleDocuments(New List(Of String) From {fichier.FullName},
                                If(lectureSeule, Nothing, New Action(Of String)(Sub(f) SauvegardeDocument(nomDocument))))
    End Sub

End Class
