Imports System.IO
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word

Partial Module ModActe

    ''' <summary>
    ''' The read-only view of the deed (VISUACTE, VISUACTEUI): stays with Word until the document
    ''' gDocName is closed, or Word with it. Nothing is sent back.
    ''' </summary>
    Public Sub DoLoopVisuActe()
        ModWord.BoucleDocuments(New List(Of String) From {gDocName}, Nothing)
    End Sub

    ''' <summary>
    ''' The deed's document as Fparam.txt names it (type 25), fetched from the server into Fichiers;
    ''' "" when the server does not hold it.
    ''' </summary>
    Public Function GetFichierActe() As String
        Dim lFichier As String = ""
        LitParam(gpxGlo, 1)
        VBGetNameLocal(lFichier, gpxGlo, A0PT_DTACTE)
        FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTACTE)
        If lFichier = "" OrElse Not File.Exists(lFichier) Then
            MsgBoxTrace("L'acte est introuvable sur le serveur.")
            Return ""
        End If
        Return lFichier
    End Function

    ''' <summary>
    ''' EXPORTACTETXT: the deed's text (its tagged text without the tags, ModXml.GetBlocActe, a
    ''' table's cells separated by a tab), in ISO-8859-1 beside the deed (AC_n.txt) in its
    ''' sub-folder on the server. 0 once sent, 1 when there is no deed.
    ''' </summary>
    Public Function ExportActeTxt() As Integer
        Dim lActe As String = GetFichierActe()
        If lActe = "" Then Return 1

        Dim lMarge As String = ""
        Dim lTexte As String = Regex.Replace(ModXml.GetBlocActe(lActe, lMarge, lMarge, lMarge, lMarge).Replace("<$FCELL$>", vbTab), "<\$.*?\$>", "")
        Dim lNom As String = Path.GetFileNameWithoutExtension(lActe) & ".txt"
        ModFile.SetFic("C:\Pelvimex\Authentic\Fichiers\" & lNom, lTexte)
        SDosFileSendFtp(lNom)
        Return 0
    End Function

    ''' <summary>
    ''' ANAREP: the deed's answers (DtRep, the values typed in the document) in a
    ''' list where each value can be changed; the changed values are written back and sent.
    ''' </summary>
    Public Sub EditAnaRep()
        AnaRep(False)
    End Sub

    ''' <summary>VISUREP: the deed's answers (DtRep) in the same list, read-only.</summary>
    Public Sub VisuAnaRep()
        AnaRep(True)
    End Sub

    ''' <summary>
    ''' Shows the DtRep file's variables (one "&lt;NAME.i&gt;value&lt;/NAME.i&gt;" each) in the window
    ''' FenAnaRep. On Enregistrer the changed values replace the old ones in the file, whose other
    ''' lines stay as they are, and DtRepSendFtp sends it.
    ''' </summary>
    Private Sub AnaRep(ByVal pLectureSeule As Boolean)
        Dim lDtRep As String = ""

        LitParam(gpxGlo, 1)
        DtRepRecupFtp()
        VBGetNameLocal(lDtRep, gpxGlo, A0PT_DTREP)
        Dim lTexte As String = ModFile.GetFic(lDtRep)
        Dim lVariables As MatchCollection = Regex.Matches(lTexte, "<([^<>/]+)>(.*?)</\1>", RegexOptions.Singleline)

        Dim lFen As New Form With {.Name = "FenAnaRep", .Text = If(pLectureSeule, "Réponses de l'acte", "Modifier les réponses de l'acte"),
                                   .Size = New Size(640, 480), .StartPosition = FormStartPosition.CenterScreen}
        Dim lListe As New DataGridView With {.Name = "dgvReponses", .Dock = DockStyle.Fill, .AllowUserToAddRows = False,
                                             .AllowUserToDeleteRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        lListe.Columns.Add("Variable", "Variable")
        lListe.Columns.Add("Valeur", "Valeur")
        lListe.Columns(0).ReadOnly = True
        lListe.Columns(1).ReadOnly = pLectureSeule
        For Each m As Match In lVariables
            lListe.Rows.Add(":" & m.Groups(1).Value, m.Groups(2).Value)
        Next
        Dim lBoutons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        Dim lFermer As New Button With {.Name = "btFermer", .Text = "Fermer", .DialogResult = DialogResult.Cancel}
        Dim lEnregistrer As New Button With {.Name = "btEnregistrer", .Text = "Enregistrer", .DialogResult = DialogResult.OK, .Visible = Not pLectureSeule}
        lBoutons.Controls.Add(lFermer)
        lBoutons.Controls.Add(lEnregistrer)
        lFen.Controls.Add(lListe)
        lFen.Controls.Add(lBoutons)
        lFen.CancelButton = lFermer

        If lFen.ShowDialog() = DialogResult.OK AndAlso Not pLectureSeule Then
            lListe.EndEdit()
            Dim lChange As Boolean = False
            ' From the last variable to the first, so that each replacement leaves the positions of
            ' the ones still to do.
            For i As Integer = lVariables.Count - 1 To 0 Step -1
                Dim lValeur As String = CStr(If(lListe.Rows(i).Cells(1).Value, ""))
                If lValeur <> lVariables(i).Groups(2).Value Then
                    lTexte = lTexte.Remove(lVariables(i).Groups(2).Index, lVariables(i).Groups(2).Length).Insert(lVariables(i).Groups(2).Index, lValeur)
                    lChange = True
                End If
            Next
            If lChange Then
                ModFile.SetFic(lDtRep, lTexte)
                DtRepSendFtp()
            End If
        End If
        lFen.Dispose()
    End Sub

    ''' <summary>
    ''' INTEGRESCEAU: the seal image pImage (a local file) goes at the end of the document pDocument
    ''' (a local file), in Word, which saves it.
    ''' </summary>
    Public Sub IntegreSceau(ByVal pImage As String, ByVal pDocument As String)
        InsererSceau(pImage, pDocument)
    End Sub

    ''' <summary>
    ''' INTEGRESCEAUV2: the seal image pImage goes at the end of the deed that Fparam.txt names, which
    ''' is then sent back to the server.
    ''' </summary>
    Public Sub IntegreSceauV2(ByVal pImage As String)
        Dim lActe As String = GetFichierActe()
        If lActe = "" Then Exit Sub
        If InsererSceau(pImage, lActe) Then FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTACTE)
    End Sub

    ''' <summary>
    ''' Opens the document in Word, inserts the image (as a PNG picture of an RTF inserted with
    ''' InsertFile) after its last paragraph, saves and closes it. False, after a message, when the
    ''' image or the document is missing.
    ''' </summary>
    Private Function InsererSceau(ByVal pImage As String, ByVal pDocument As String) As Boolean
        If Not File.Exists(pImage) OrElse Not File.Exists(pDocument) Then
            MsgBoxTrace("Le sceau ou le document est introuvable : " & pImage & " " & pDocument)
            Return False
        End If

        Dim lPng As Byte()
        Dim lLargeur, lHauteur As Integer
        Using lImage As System.Drawing.Image = System.Drawing.Image.FromFile(pImage), lFlux As New MemoryStream()
            lImage.Save(lFlux, System.Drawing.Imaging.ImageFormat.Png)
            lPng = lFlux.ToArray()
            lLargeur = lImage.Width
            lHauteur = lImage.Height
        End Using
        ' 15 twips a pixel: the picture keeps its size at 96 dpi.
        Dim lRtf As String = "{\rtf1\ansi{\pict\pngblip\picw" & lLargeur & "\pich" & lHauteur & "\picwgoal" & lLargeur * 15 & "\pichgoal" & lHauteur * 15 & " " &
                             BitConverter.ToString(lPng).Replace("-", "") & "}\par}"
        Dim lSceau As String = "C:\Pelvimex\Authentic\Fichiers\Sceau.rtf"
        ModFile.SetFic(lSceau, lRtf)

        CreateApplicationWord()
        Dim lDoc As Word.Document = OpenDocSecure(gMonWord, pDocument)
        Dim lFin As Word.Range = lDoc.Content
        lFin.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
        lFin.InsertFile(lSceau)
        ContentSaveSecure(lDoc)
        CloseDocSecure(lDoc, False)
        KillSecure(lSceau)
        If gMonWord.Documents.Count = 0 Then gMonWord.Quit(False)
        Return True
    End Function

End Module
