' Moves Outlook mails and their office attachments to a remote document server, linking them to a
' client, dossier or acte chosen in the DialMail dialog. preparationMail reads an XML transfer
' file and flattens it into an infoFichierJoint array: one row per mail, followed by one row per
' non-image attachment, with all rows of a mail sharing indiceMail. integrerMailPJ lets the user
' review that array, then runs integrerMail and/or integrerPJ. Those fetch each Outlook item by
' EntryId, ask the server for a target directory, upload through TransfertHTTP, post the metadata
' and mark the item's subject. rechercher, clientToDossier and dossierToActes fill the three list
' boxes whose selections every later post reads, so a selection must exist before integration. Two
' further entry points push one mail's attachments to a fixed upload folder.
Imports System.Text
Imports Asp.AccesAsp
Imports System.Xml
Imports System.IO
Imports Asp
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices
Imports Authentic.Portail

Module ModReceptionMail

#Region "Déclaration de variables"

    ''' <summary>
    ''' Shared dialog instance. The functions below read its ListBox1 (clients), ListBox2
    ''' (dossiers), ListBox3 (actes) and CheckBox1 through this field, so it must be set before any
    ''' of them runs.
    ''' </summary>
    Public MonDialMail As DialMail
    Public sender As String
    Public dest As String
    ''' <summary>
    ''' Message texts shown in message boxes or written to the trace. CST_ALERT_MESS_EXIST is also
    ''' the message used when no target directory was obtained.
    ''' </summary>
    Private Const CST_ALERT_INITIALES As String = "Aucun nom trouvé"
    Private Const CST_ALERT_SERVEUR As String = "Un problème est survenu lors " + _
    "de la connexion au serveur"
    Private Const CST_ALERT_DOSSIER As String = "Aucun dossier trouvé pour ce client"
    Private Const CST_ALERT_ACTE As String = "Aucun acte trouvé pour ce dossier"
    Private Const CST_ALERT_TRANSACTION As String = "Erreur lors de la transaction"
    Private Const CST_ALERT_CREAT_FIC As String = "Erreur lors du transfert du fichier"
    Private Const CST_ALERT_MESS_EXIST As String = "Ce mail est déjà présent sous cette référence"
    Private Const CST_ALERT_SELECTION As String = "Aucun résultat"
    Private Const CST_SAV_OK As String = "La sauvegarde AUTHENTIC a abouti"
    Private Const CST_TITRE_MSG As String = "Sauvegarde du mail"
    Private Declare Function CopyFileA Lib "kernel32" (ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal bFailIfExists As Long) As Long
    Public tailleMax As Integer = 80
    ''' <summary>
    ''' Progress forms shared by the whole module. gRaoTermo2 follows preparationMail, integrerMail
    ''' and integrerPJ. gRaoTermo follows the two attachment-push entry points, which dispose it
    ''' when they finish.
    ''' </summary>
    Public gRaoTermo2 As FormTermo2 = New FormTermo2
    Public gRaoTermo As FormTermo = New FormTermo
    ''' <summary>
    ''' Written only by majDonneesIntegrationPJ.
    ''' </summary>
    Private integrationFichierLibelle As String = ""

#End Region

    ''' <summary>
    ''' Point d'entrée
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReceptionMail(ByVal gCmdArgs() As String)

        ' The dialog is stored in the module field before it is shown because the other functions
        ' of the module reach its controls through MonDialMail.
        MonDialMail = New DialMail
        MonDialMail.chargementProfile()

        ' ShowDialog blocks until the dialog closes; integrerPJ closes it at the end of its run.
        MonDialMail.ShowDialog()

        MonDialMail.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the rows for the review list from the XML transfer file. With iChoix 0 or 2, each
    ''' mail gives a mail row with an empty attachment name, then one row per attachment whose
    ''' Contenu does not start with "image". With iChoix 1, each mail gives only the mail row. The
    ''' array stays Nothing when the file is missing or an error occurs before the first row.
    ''' </summary>
    Public Function preparationMail(ByVal iChoix As Integer) As infoFichierJoint()
        Dim fich() As infoFichierJoint
        ' The active Outlook instance is then replaced by a new Application object. Its
        ' ActiveExplorer selection is only used for its Count, which picks the title and sizes the
        ' progress steps. The mails themselves come from the XML file.
        Dim theMailApp As Microsoft.Office.Interop.Outlook.Application = Marshal.GetActiveObject("Outlook.Application")
        Dim maSelect As Microsoft.Office.Interop.Outlook.Selection
        Dim i As Integer = 0

        theMailApp = New Microsoft.Office.Interop.Outlook.Application()
        maSelect = theMailApp.ActiveExplorer.Selection

        If maSelect.Count = 1 Then
            gRaoTermo2.ShowMe("Lecture du mail")
        Else
            gRaoTermo2.ShowMe("Lecture des mails")
        End If

        Try
            ' Integer progress step per selected mail. With 3 selected, 1/3*100 = 33.3 is stored
            ' as 33. Each mail then adds pasbar/2 twice, and 16.5 rounds to even, so each step
            ' adds 16.
            Dim pasbar As Integer = 1 / maSelect.Count * 100

            If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\outlookTransfertFichier.xml") Then
                Dim listPJ As infoTransfert = Deserialiser("C:\Pelvimex\Authentic\Fichiers\outlookTransfertFichier.xml", GetType(infoTransfert))
                Dim compt As Integer = 0

                ' compt numbers the mails from 1 in file order. It becomes indiceMail, the key
                ' that integrerMail, integrerPJ and suppressionEmail use to act once per mail.
                For Each mail As Email In listPJ.Emails

                    gRaoTermo2.ProgressBar1.Increment(pasbar / 2)

                    compt = compt + 1
                    If iChoix = 0 Or iChoix = 2 Then
                        Dim fichJ As infoFichierJoint
                        fichJ = New infoFichierJoint
                        fichJ.indiceMail = compt
                        fichJ.objet = mail.Objet
                        fichJ.sender = mail.sender
                        fichJ.EntryId = mail.EntryId
                        fichJ.vers = mail.vers
                        fichJ.nbPieceJointe = mail.nbPiece
                        ' mail.time is read by fixed positions. Characters 6–9, 3–4 and 0–1 form
                        ' an 8-digit yyyyMMdd date, so a day/month/year layout is expected. The
                        ' time comes from positions 11–12, 14–15 and 17–18.
                        fichJ.dateRecue = mail.time.Substring(6, 4) + mail.time.Substring(3, 2) + mail.time.Substring(0, 2)
                        Dim hRecue As String
                        ' A time string too short for the hour part falls back to 120000 instead
                        ' of aborting the whole list.
                        Try
                            hRecue = mail.time.Substring(11, 2) + mail.time.Substring(14, 2) + mail.time.Substring(17, 2)
                        Catch
                            hRecue = "120000"
                        End Try

                        fichJ.heureRecue = hRecue

                        ' The mail row carries no attachment name and is never selected.
                        ' integrerPJ therefore skips it, while integrerMail still meets its
                        ' indiceMail first.
                        fichJ.nomPieceJointe = ""
                        fichJ.aPrendreEnCompte = False

                        ' ReDim Preserve grows the array by one for each row and keeps the earlier
                        ' rows; i is always the next free index.
                        ReDim Preserve fich(i)
                        fich(i) = fichJ
                        i = i + 1
                        For Each PJ As PieceJointe In mail.PiecesJointes

                            ' Attachments whose Contenu begins with "image" get no row at all, so
                            ' they are neither listed nor uploaded.
                            If Not PJ.Contenu.StartsWith("image") Then
                                fichJ = New infoFichierJoint
                                fichJ.indiceMail = compt
                                fichJ.objet = mail.Objet
                                fichJ.sender = mail.sender
                                fichJ.EntryId = mail.EntryId
                                fichJ.vers = mail.vers
                                fichJ.nbPieceJointe = mail.nbPiece

                                fichJ.dateRecue = mail.time.Substring(6, 4) + mail.time.Substring(3, 2) + mail.time.Substring(0, 2)
                                Dim heuRecue As String
                                Try
                                    heuRecue = mail.time.Substring(11, 2) + mail.time.Substring(14, 2) + mail.time.Substring(17, 2)
                                Catch
                                    heuRecue = "120000"
                                End Try

                                fichJ.heureRecue = heuRecue
                                fichJ.nomPieceJointe = PJ.Contenu
                                ' Only names ending, in any case, in .pdf, .xls, .xlsx, .doc or
                                ' .docx are preselected. This also guarantees a dot in the name,
                                ' which integrerPJ uses to take the extension.
                                If fichJ.nomPieceJointe.ToLower.EndsWith(".pdf") Or fichJ.nomPieceJointe.ToLower.EndsWith(".xls") Or fichJ.nomPieceJointe.ToLower.EndsWith(".xlsx") Or fichJ.nomPieceJointe.ToLower.EndsWith(".doc") Or fichJ.nomPieceJointe.ToLower.EndsWith(".docx") Then
                                    fichJ.aPrendreEnCompte = True
                                Else
                                    fichJ.aPrendreEnCompte = False
                                End If
                                ReDim Preserve fich(i)
                                fich(i) = fichJ
                                i = i + 1
                            End If
                        Next
                    Else
                        ' Mail-only choice: no attachment rows are produced, just one row per mail
                        ' built the same way.
                        Dim fichJ As infoFichierJoint
                        fichJ = New infoFichierJoint
                        fichJ.indiceMail = compt
                        fichJ.objet = mail.Objet
                        fichJ.sender = mail.sender
                        fichJ.EntryId = mail.EntryId
                        fichJ.vers = mail.vers
                        fichJ.nbPieceJointe = mail.nbPiece

                        fichJ.dateRecue = mail.time.Substring(6, 4) + mail.time.Substring(3, 2) + mail.time.Substring(0, 2)
                        Dim heuRecue As String
                        Try
                            heuRecue = mail.time.Substring(11, 2) + mail.time.Substring(14, 2) + mail.time.Substring(17, 2)
                        Catch
                            heuRecue = "120000"
                        End Try

                        fichJ.heureRecue = heuRecue
                        fichJ.nomPieceJointe = ""
                        fichJ.aPrendreEnCompte = False
                        ReDim Preserve fich(i)
                        fich(i) = fichJ
                        i = i + 1
                    End If

                    gRaoTermo2.ProgressBar1.Increment(pasbar / 2)
                Next

            Else
                ' A missing transfer file is only traced, and the function returns Nothing.
                WriteTrace("Fichier C:\Pelvimex\Authentic\Fichiers\outlookTransfertFichier.xml introuvable")
            End If

        Catch
            ' Any exception stops the loop; rows already appended are still returned to the
            ' caller.
            WriteTrace("Problème pour constituer la liste des fichiers joints au mails")
        Finally
            ' The progress form is hidden and finished whether or not the loop succeeded.
            gRaoTermo2.HideMe()
            gRaoTermo2.Fin()
        End Try
        Return fich
    End Function

    ''' <summary>
    ''' Shows the rows in FenListePieceJointe, then runs the chosen integration. iChoix 0 uploads
    ''' the mails and then their attachments, 1 only the mails, and 2 only the attachments. When
    ''' gSortieSSRienFaire is True the user left without acting, so nothing is sent or deleted.
    ''' </summary>
    Public Sub integrerMailPJ(ByVal fich() As infoFichierJoint, ByVal iChoix As Integer)
        Dim bSortie As Boolean = True

        Dim frmBox As FenListePieceJointe = New FenListePieceJointe(fich, iChoix)
        frmBox.preparationListe()
        frmBox.ShowDialog()
        bSortie = frmBox.gSortieSSRienFaire
        frmBox.Dispose()

        ' Called before any Outlook item is touched, and also when the user leaves the list
        ' without acting.
        desactiverPopupConfidentialiteOutlook()

        If bSortie = False Then
            Select Case iChoix
                Case 0
                    ' Mails are sent before attachments; integrerPJ closes MonDialMail when it
                    ' finishes.
                    integrerMail(fich)
                    integrerPJ(fich)
                Case 1
                    integrerMail(fich)
                Case 2
                    integrerPJ(fich)
            End Select

            ' With CheckBox1 unchecked, the mails are deleted from Outlook. This comes after
            ' integration because the integration steps look each item up by its EntryId.
            If MonDialMail.CheckBox1.Checked = False Then
                suppressionEmail(fich)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes each mail once, keyed on indiceMail: later rows of the same mail are skipped while
    ''' dernierMail matches. A failed lookup or delete shows a message and leaves dernierMail
    ''' unchanged, so the next row of that mail tries again.
    ''' </summary>
    Private Sub suppressionEmail(ByVal fich() As infoFichierJoint)
        Dim theMailApp As Microsoft.Office.Interop.Outlook.Application = Marshal.GetActiveObject("Outlook.Application")
        Dim myMailItem As Object = Nothing
        Dim dernierMail As Integer = -1


        For Each pj As infoFichierJoint In fich
            If Not dernierMail = pj.indiceMail Then
                Try
                    myMailItem = theMailApp.Session.GetItemFromID(pj.EntryId)
                    myMailItem.Delete()
                Catch ex As Exception
                    WriteTrace(ex.Message())
                    myMailItem = Nothing
                End Try
            End If

            If myMailItem Is Nothing Then
                MsgBox("Impossible de retrouver le mail")
            Else
                dernierMail = pj.indiceMail
            End If
        Next

    End Sub
    ''' <summary>
    ''' Uploads each mail once as a .msg file and records it on the server. Rows are grouped through
    ''' dernierMail, so only the first row of each mail is handled. dernierMail is set only after a
    ''' successful lookup, so after the GoTo for a missing item the next row of that mail retries
    ''' the lookup.
    ''' </summary>
    Public Sub integrerMail(ByVal fich() As infoFichierJoint)
        Dim theMailApp As Microsoft.Office.Interop.Outlook.Application = Marshal.GetActiveObject("Outlook.Application")
        Dim myMailItem As Object = Nothing
        Dim idEnregistrement As String
        Dim repertoire As String = ""
        Dim premier As Boolean = True
        Dim dernierMail As Integer = -1

        Try
            For Each pj As infoFichierJoint In fich
                If Not pj.indiceMail = dernierMail Then
                    ' The total shown is the indiceMail of the last row, which equals the number
                    ' of mails because preparationMail numbers them 1 to n in order.
                    gRaoTermo2.ShowMe("Sauvegarde Email dans Authentic " & pj.indiceMail & "/" & fich(fich.Length - 1).indiceMail)
                    ' The server file name comes from the receipt timestamp: yyyyMMdd plus HHmmss
                    ' gives Email followed by 14 digits and .msg. Two mails received in the same
                    ' second therefore get the same name.
                    idEnregistrement = pj.dateRecue & pj.heureRecue
                    Dim nomFichier As String = "Email" + idEnregistrement + ".msg"
                    If Not dernierMail = pj.indiceMail Then
                        Try
                            myMailItem = theMailApp.Session.GetItemFromID(pj.EntryId)
                        Catch ex As Exception
                            WriteTrace(ex.Message())
                            myMailItem = Nothing
                        End Try
                    End If

                    If myMailItem Is Nothing Then
                        MsgBox("Impossible de retrouver le mail")
                        GoTo suivant
                    Else
                        gRaoTermo2.ProgressBar1.Increment(20)

                        ' The target directory is requested once, with the first found mail's file
                        ' name, and reused for every later mail in the batch.
                        If premier Then
                            repertoire = getRepertoire(nomFichier)
                            premier = False
                        End If
                        gRaoTermo2.ProgressBar1.Increment(20)

                        ' In Visual Basic, a Nothing string compares equal to "". A Nothing from
                        ' getRepertoire therefore also skips the upload and shows
                        ' CST_ALERT_MESS_EXIST.
                        If Not repertoire = "" Then
                            Dim paramaterstream As Stream
                            Dim fichierDest As String = repertoire + nomFichier

                            ' The local source is mailTmp_ plus indiceMail plus .msg in the tmp
                            ' folder. A False result from TransfertHTTP shows CST_ALERT_CREAT_FIC
                            ' and sends no metadata for this mail.
                            If TransfertHTTP(repertoire, nomFichier, "C:\Pelvimex\Authentic\tmp\mailTmp_" + pj.indiceMail + ".msg") Then
                                gRaoTermo2.ProgressBar1.Increment(20)
                                Dim pRqServeurFinal As Net.HttpWebRequest = gAsp.CreateWebRequest("/servlet/com.pelvimex.eredact.dossier.module.CdmMail?jeveu=AJO")

                                pRqServeurFinal.Method = "POST"
                                pRqServeurFinal.ContentType = "application/x-www-form-urlencoded"
                                Dim ParamURLFinal As String

                                ParamURLFinal = ""
                                ParamURLFinal = "MAILDATE=" + pj.dateRecue
                                ParamURLFinal = ParamURLFinal + "&MAILHEURE=" + pj.heureRecue
                                ' A recipient or sender longer than 80 characters is cut to its
                                ' first 79 before encoding; a 95-character sender is sent as 79
                                ' characters.
                                If pj.vers.Length > 80 Then
                                    pj.vers = pj.vers.Substring(0, 79)
                                End If

                                ' encoderChamp escapes % & = +, so the recipient, sender and
                                ' subject cannot add or split form fields.
                                ParamURLFinal = ParamURLFinal + "&MAILDEST=" + encoderChamp(pj.vers)
                                If pj.sender.Length > 80 Then
                                    pj.sender = pj.sender.Substring(0, 79)
                                End If

                                ParamURLFinal = ParamURLFinal + "&MAILEXP=" + encoderChamp(pj.sender)
                                ParamURLFinal = ParamURLFinal + "&MAILMES=" + nomFichier

                                ' Target precedence: a selected dossier in ListBox2 wins,
                                ' optionally refined by an acte from ListBox3. The client in
                                ' ListBox1 is used only when no dossier is selected. List values
                                ' are "id|kind" strings split on "|", so "123|persMorale" sends
                                ' MAILNUMPMO=123.
                                If Not MonDialMail.ListBox2.SelectedValue = "" Then
                                    ParamURLFinal = ParamURLFinal + "&MAILNUMDOS=" + Split(MonDialMail.ListBox2.SelectedValue, "|")(0)

                                    If Not MonDialMail.ListBox3.SelectedValue = "" Then
                                        ParamURLFinal = ParamURLFinal + "&MAILNUMACT=" + Split(MonDialMail.ListBox3.SelectedValue, "|")(0)
                                    End If
                                Else
                                    ' The client value needs a second "|" part. Without it, index
                                    ' 1 is out of range and the outer catch traces the error,
                                    ' ending the batch.
                                    If Split(MonDialMail.ListBox1.SelectedValue, "|")(1) = "persPhysique" Then
                                        ParamURLFinal = ParamURLFinal + "&MAILNUMPPH=" + Split(MonDialMail.ListBox1.SelectedValue, "|")(0)
                                    End If
                                    If Split(MonDialMail.ListBox1.SelectedValue, "|")(1) = "persMorale" Then
                                        ParamURLFinal = ParamURLFinal + "&MAILNUMPMO=" + Split(MonDialMail.ListBox1.SelectedValue, "|")(0)
                                    End If
                                End If

                                ParamURLFinal = ParamURLFinal + "&MAILOBJ=" + encoderChamp(pj.objetModifie)
                                ParamURLFinal = ParamURLFinal + "&MAILREP=" + repertoire
                                ParamURLFinal = ParamURLFinal + "&MAILTYPE=R"
                                WriteTrace("Parametres : " + ParamURLFinal)

                                ' The body is encoded with code page 28591. ContentLength is taken
                                ' from the byte count and must be set before GetRequestStream is
                                ' called.
                                Dim btternSyncv As Byte() = System.Text.Encoding.GetEncoding(28591).GetBytes(ParamURLFinal)
                                pRqServeurFinal.ContentLength = btternSyncv.Length
                                paramaterstream = pRqServeurFinal.GetRequestStream()
                                gRaoTermo2.ProgressBar1.Increment(20)
                                paramaterstream.Write(btternSyncv, 0, btternSyncv.Length)
                                paramaterstream.Close()

                                ' The response body is not read: reaching this point without an
                                ' exception counts as success. An HTTP error status throws into
                                ' the outer catch and ends the whole batch.
                                Dim repServeurFinal As Net.HttpWebResponse = pRqServeurFinal.GetResponse()
                                repServeurFinal.Close()
                                Try
                                    ' The subject marker is added only when it is absent, so
                                    ' rerunning on the same mail does not repeat it. The blue flag
                                    ' is skipped when DisableOutlookFlag.txt exists in the exe
                                    ' folder. Failures in this block are ignored, so the upload
                                    ' still stands.
                                    If pj.objet.IndexOf("--Intégré dans AUTHENTIC--") < 0 Then
                                        myMailItem.Subject = pj.objet & " --Intégré dans AUTHENTIC--"
                                    End If
                                    If Not File.Exists("C:\Pelvimex\Authentic\exe\DisableOutlookFlag.txt") Then
                                        myMailItem.FlagIcon = Outlook.OlFlagIcon.olBlueFlagIcon
                                        myMailItem.FlagStatus = Outlook.OlFlagStatus.olFlagMarked
                                    End If
                                    myMailItem.Save()
                                Catch
                                End Try
                            Else
                                MsgBox(CST_ALERT_CREAT_FIC)
                            End If

                        Else
                            MsgBox(CST_ALERT_MESS_EXIST)
                        End If

                        gRaoTermo2.ProgressBar1.Increment(20)
                        gRaoTermo2.HideMe()
                    End If
                End If

                ' dernierMail is updated both for a handled mail and for the later rows of that
                ' mail, which skip the block above.
                gRaoTermo2.ProgressBar1.Increment(20)
                dernierMail = pj.indiceMail
suivant:
            Next

        Catch e As Exception
            WriteTrace("ERREUR lors de la sauvegarde du mail : ")
            WriteTraceException(e)
        Finally
            ' Fin runs even after an exception. HideMe is called per mail inside the loop.
            gRaoTermo2.Fin()
        End Try

    End Sub

    ''' <summary>
    ''' Uploads every row that is flagged aPrendreEnCompte and has an attachment name, then posts
    ''' its metadata. PasEtape numbers the attachments of the current mail for the progress title.
    ''' It resets to 1 on any skipped row, including each mail's leading row. Only ExternalException
    ''' is caught and turned into False; other exceptions reach the caller.
    ''' </summary>
    Public Function integrerPJ(ByVal fich() As infoFichierJoint) As Boolean
        Dim success As Boolean
        Dim theMailApp As Microsoft.Office.Interop.Outlook.Application = Marshal.GetActiveObject("Outlook.Application")
        Dim mailObject As Object = Nothing
        Dim pj As Outlook.Attachment

        ' As in preparationMail, a new Application object replaces the active instance found just
        ' above. Items are fetched through its Session by EntryId.
        theMailApp = New Microsoft.Office.Interop.Outlook.Application()

        Try
            Dim repertoire As String = ""
            Dim premier As Boolean = True
            Dim PasEtape As Integer
            Dim dernierMail As Integer = -1
            Dim newName As String
            Dim correctName As String

            PasEtape = 1


            For Each mail As infoFichierJoint In fich
                If mail.aPrendreEnCompte AndAlso mail.nomPieceJointe.Equals("") = False Then
                    gRaoTermo2.ShowMe("Sauvegarde pièce jointe " & CStr(PasEtape) & "/" & mail.nbPieceJointe)
                    correctName = mail.nomPieceJointe
                    'Get the message
                    If Not dernierMail = mail.indiceMail Then
                        Try
                            mailObject = theMailApp.Session.GetItemFromID(mail.EntryId)
                        Catch ex As Exception
                            WriteTrace(ex.Message())
                            mailObject = Nothing
                        End Try
                    End If

                    If mailObject Is Nothing Then
                        MsgBox("Impossible de retrouver le mail")
                        GoTo suivant
                    Else
                        gRaoTermo2.ProgressBar1.Increment(20)


                        ' The directory is requested once per batch, using the first uploaded
                        ' attachment's name. A Nothing result becomes "", so the IndexOf and
                        ' comparisons below work on a string.
                        If premier Then
                            repertoire = getRepertoirePJ(correctName)
                            If repertoire Is Nothing Then repertoire = ""

                            ' A directory that contains "cloud-" after its first character has
                            ' http: changed to https:.
                            If repertoire.IndexOf("cloud-") > 0 Then
                                repertoire = repertoire.Replace("http:", "https:")
                            End If

                            WriteTrace("[" & repertoire & "]")
                            premier = False
                        End If

                        If Not repertoire = "" Then

                            ' Every attachment of the item whose FileName equals the row's name is
                            ' saved locally under its nomFichierSimple form, so only the last path
                            ' segment of the name is used in the Fichiers folder.
                            For Each pj In mailObject.Attachments
                                If pj.FileName.Equals(correctName) Then
                                    pj.SaveAsFile("C:\Pelvimex\Authentic\Fichiers\" & nomFichierSimple(correctName))
                                End If
                            Next
                            gRaoTermo2.ProgressBar1.Increment(20)

                            'renommer le fichier
                            newName = mail.nomPieceJointeModifie.Replace("'", " ").Replace("  ", " ") & correctName.Substring(correctName.LastIndexOf("."))

                            ' newName, built just above, is nomPieceJointeModifie with apostrophes
                            ' turned into spaces and one pass of double-space collapsing, plus the
                            ' extension after the last dot of the original name. For example,
                            ' "Devis d'achat" with "scan.pdf" gives "Devis d achat.pdf".
                            If TransfertHTTP(repertoire, newName, "C:\Pelvimex\Authentic\Fichiers\" + nomFichierSimple(correctName)) Then

                                gRaoTermo2.ProgressBar1.Increment(20)
                                Dim pRqServeurFinal As Net.HttpWebRequest = gAsp.CreateWebRequest("/servlet/com.pelvimex.eredact.piecesJointes.module.CdmPiecesJointes?jeveu=AJOPJMAILS")

                                pRqServeurFinal.Method = "POST"
                                pRqServeurFinal.ContentType = "application/x-www-form-urlencoded"
                                Dim ParamURLFinal As String
                                Dim btternSyncv As Byte()
                                Dim bContenu As System.IO.Stream

                                ParamURLFinal = ""
                                ParamURLFinal = "PJDATE=" + mail.dateRecue
                                ParamURLFinal = ParamURLFinal + "&PJHEURE=" + mail.heureRecue

                                ParamURLFinal = ParamURLFinal + "&PJMES=" + mail.nomPieceJointeModifie & correctName.Substring(correctName.LastIndexOf("."))

                                ' The same dossier/acte/client precedence as in integrerMail, with
                                ' PJ-prefixed field names.
                                If Not MonDialMail.ListBox2.SelectedValue = "" Then
                                    ParamURLFinal = ParamURLFinal + "&PJNUMDOS=" + Split(MonDialMail.ListBox2.SelectedValue, "|")(0)

                                    If Not MonDialMail.ListBox3.SelectedValue = "" Then
                                        ParamURLFinal = ParamURLFinal + "&PJNUMACT=" + Split(MonDialMail.ListBox3.SelectedValue, "|")(0)
                                    End If
                                Else
                                    If Split(MonDialMail.ListBox1.SelectedValue, "|")(1) = "persPhysique" Then
                                        ParamURLFinal = ParamURLFinal + "&PJNUMPPH=" + Split(MonDialMail.ListBox1.SelectedValue, "|")(0)
                                    End If
                                    If Split(MonDialMail.ListBox1.SelectedValue, "|")(1) = "persMorale" Then
                                        ParamURLFinal = ParamURLFinal + "&PJNUMPMO=" + Split(MonDialMail.ListBox1.SelectedValue, "|")(0)
                                    End If
                                End If

                                ParamURLFinal = ParamURLFinal + "&PJOBJ=" + mail.nomPieceJointeModifie

                                ParamURLFinal = ParamURLFinal + "&PJREP=" + repertoire
                                ParamURLFinal = ParamURLFinal + "&PJTYPE=R"
                                WriteTrace("Parametres : " + ParamURLFinal)

                                btternSyncv = System.Text.Encoding.GetEncoding(28591).GetBytes(ParamURLFinal)
                                pRqServeurFinal.ContentLength = btternSyncv.Length
                                bContenu = pRqServeurFinal.GetRequestStream()
                                bContenu.Write(btternSyncv, 0, btternSyncv.Length)
                                bContenu.Close()

                                ' Only an exception marks failure; the response body is ignored.
                                Dim repServeurFinal As Net.HttpWebResponse = pRqServeurFinal.GetResponse()
                                repServeurFinal.Close()
                                gRaoTermo2.ProgressBar1.Increment(20)
                            Else
                                WriteTrace(CST_ALERT_CREAT_FIC)
                            End If


                        Else
                            ' Reached when no directory was obtained. The bar still advances by
                            ' the 40 that the upload steps would have added.
                            If repertoire.Equals("") Then
                                WriteTrace(CST_ALERT_MESS_EXIST)
                            End If
                            gRaoTermo2.ProgressBar1.Increment(40)
                        End If
                        gRaoTermo2.ProgressBar1.Increment(20)
                        ' The subject marker and flag are applied once per mail, on its first
                        ' handled attachment row, before dernierMail is updated.
                        If Not dernierMail = mail.indiceMail Then
                            Try
                                If mail.objet.IndexOf("--PJ Intégrées dans AUTHENTIC--") < 0 Then
                                    mailObject.Subject = mail.objet & " --PJ Intégrées dans AUTHENTIC--"
                                End If
                                If Not File.Exists("C:\Pelvimex\Authentic\exe\DisableOutlookFlag.txt") Then

                                    mailObject.FlagIcon = Outlook.OlFlagIcon.olBlueFlagIcon
                                    mailObject.FlagStatus = Outlook.OlFlagStatus.olFlagMarked
                                End If
                                mailObject.Save()
                            Catch
                            End Try
                        End If
                        dernierMail = mail.indiceMail

                        PasEtape = PasEtape + 1

                    End If
                Else
                    PasEtape = 1
                End If
suivant:
            Next


            ' Closing MonDialMail ends the ShowDialog call in ReceptionMail.
            MonDialMail.Close()
            gRaoTermo2.HideMe()
            gRaoTermo2.Fin()

            success = True

        Catch ex As System.Runtime.InteropServices.ExternalException
            gRaoTermo2.HideMe()
            gRaoTermo2.Fin()
            WriteTrace(ex.Message)
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Searches clients or dossiers and fills the dialog. If the first child of the response root
    ''' is a Dossier element, all children are read as dossiers into ListBox2 and ListBox1 is
    ''' disabled. Otherwise all children are read as clients into ListBox1.
    ''' </summary>
    Public Sub rechercher(ByVal nom As String, ByVal prenom As String, ByVal nDoss1 As String, ByVal nDoss2 As String, ByVal nDoss3 As String, ByVal libDos As String)
        Dim pRqServeurFinal As Net.HttpWebRequest = gAsp.CreateWebRequest("/servlet/com.pelvimex.eredact.dossier.module.CdmMail?jeveu=RECHERCHE")

        pRqServeurFinal.Method = "POST"
        pRqServeurFinal.ContentType = "application/x-www-form-urlencoded"
        Dim ParamURLFinal As String

        ' % wildcards in the name and label fields are sent as *, and NDOSS2 loses its trailing
        ' spaces.
        ParamURLFinal = "NOM=" + nom.Replace("%", "*") + _
                        "&PRENOM=" + prenom.Replace("%", "*") + _
                        "&NDOSS1=" + nDoss1 + _
                        "&NDOSS2=" + nDoss2.TrimEnd + _
                        "&NDOSS3=" + nDoss3 + _
                        "&LIBDOS=" + libDos.Replace("%", "*")


        Dim btternSyncv As Byte() = System.Text.Encoding.GetEncoding(28591).GetBytes(ParamURLFinal)
        pRqServeurFinal.ContentLength = btternSyncv.Length
        Dim paramaterstream As Stream

        Try
            paramaterstream = pRqServeurFinal.GetRequestStream()
            paramaterstream.Write(btternSyncv, 0, btternSyncv.Length)
            paramaterstream.Close()

            Dim repServeurFinal As Net.WebResponse = pRqServeurFinal.GetResponse()
            Dim repServeurFinalStream As Stream = repServeurFinal.GetResponseStream()
            Dim xtextrepServeurFinal As XmlTextReader = New XmlTextReader(repServeurFinalStream)
            ' With XmlResolver set to Nothing, the reader does not fetch external resources
            ' referenced by the response.
            xtextrepServeurFinal.XmlResolver = Nothing
            Dim xdocrepServeurFinal As XmlDocument = New XmlDocument
            xdocrepServeurFinal.Load(xtextrepServeurFinal)
            repServeurFinal.Close()


            Dim xnodeCourantFinal As XmlNode
            Dim xnodeCourant2Final As XmlNode

            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")

            ' An Erreur child ends the call: a non-empty one shows CST_ALERT_TRANSACTION, and an
            ' empty one returns silently. A missing root makes this line throw, and the catch
            ' reports that as a server problem.
            xnodeCourant2Final = xnodeCourantFinal.SelectSingleNode("Erreur")
            If Not xnodeCourant2Final Is Nothing Then
                If xnodeCourant2Final.HasChildNodes Then
                    MsgBox(CST_ALERT_TRANSACTION)
                End If
                Return
            End If

            Dim maListe As ArrayList = New ArrayList
            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")


            Dim xnodeCourantFinal2 As XmlNode
            Dim xnodeCourant2Final2 As XmlNode
            Dim xnodeCourant2Final3 As XmlNode
            Dim xnodeCourantFinal3 As XmlNode
            Dim xnodeCourantFinal4 As XmlNode
            Dim bDossier As Boolean = False

            If Not xnodeCourantFinal Is Nothing Then
                If xnodeCourantFinal.HasChildNodes Then
                    If xnodeCourantFinal.FirstChild.Name.Equals("Dossier") Then
                        xnodeCourantFinal4 = xnodeCourantFinal.FirstChild
                        Do Until IsNothing(xnodeCourantFinal4)
                            xnodeCourant2Final3 = xnodeCourantFinal4.SelectSingleNode("idDossier")
                            xnodeCourantFinal3 = xnodeCourantFinal4.SelectSingleNode("libDossier")
                            ' Each Couple keeps the id as valeur and the label as libelle; the
                            ' list boxes bind to these property names below.
                            maListe.Add(New Couple(xnodeCourant2Final3.InnerText, xnodeCourantFinal3.InnerText))

                            xnodeCourantFinal4 = xnodeCourantFinal4.NextSibling
                            bDossier = True
                        Loop
                        MonDialMail.ListBox2.Focus()
                    Else
                        xnodeCourantFinal2 = xnodeCourantFinal.FirstChild
                        Do Until IsNothing(xnodeCourantFinal2)
                            xnodeCourant2Final2 = xnodeCourantFinal2.SelectSingleNode("idClient")
                            xnodeCourantFinal3 = xnodeCourantFinal2.SelectSingleNode("libClient")
                            maListe.Add(New Couple(xnodeCourant2Final2.InnerText, xnodeCourantFinal3.InnerText))

                            xnodeCourantFinal2 = xnodeCourantFinal2.NextSibling
                            MonDialMail.ListBox1.Focus()
                        Loop
                    End If
                End If
            End If


            ' An empty result leaves the list boxes as they were and shows CST_ALERT_SELECTION.
            If bDossier Then
                If maListe.Count > 0 Then
                    MonDialMail.ListBox1.Enabled = False
                    MonDialMail.ListBox2.DataSource = maListe
                    MonDialMail.ListBox2.DisplayMember = "libelle"
                    MonDialMail.ListBox2.ValueMember = "valeur"
                Else
                    MsgBox(CST_ALERT_SELECTION)
                End If
            Else
                If maListe.Count > 0 Then
                    MonDialMail.ListBox1.DataSource = maListe
                    MonDialMail.ListBox1.DisplayMember = "libelle"
                    MonDialMail.ListBox1.ValueMember = "valeur"
                Else
                    MsgBox(CST_ALERT_SELECTION)
                End If
            End If

        Catch
            ' Any failure, whether network, HTTP status, malformed XML or a missing child element,
            ' shows the same server alert.
            MsgBox(CST_ALERT_SERVEUR)
        End Try

    End Sub

    ''' <summary>
    ''' Lists the dossiers of one client into ListBox2, reading idDossier and libDossier from each
    ''' child. Unlike most posts here, the body is ASCII-encoded, so non-ASCII characters in
    ''' codeClient are sent as "?".
    ''' </summary>
    Public Sub clientToDossier(ByVal codeClient As String)
        Dim pRqServeurFinal As Net.HttpWebRequest = gAsp.CreateWebRequest("/servlet/com.pelvimex.eredact.dossier.module.CdmMail?jeveu=CLIENTTODOSSIERS")

        pRqServeurFinal.Method = "POST"
        pRqServeurFinal.ContentType = "application/x-www-form-urlencoded"
        Dim ParamURLFinal As String

        ParamURLFinal = "NOCLIENT=" + codeClient

        Dim btternSyncv As Byte() = System.Text.Encoding.ASCII.GetBytes(ParamURLFinal)
        pRqServeurFinal.ContentLength = btternSyncv.Length
        Dim paramaterstream As Stream

        Try
            paramaterstream = pRqServeurFinal.GetRequestStream()
            paramaterstream.Write(btternSyncv, 0, btternSyncv.Length)
            paramaterstream.Close()

            Dim repServeurFinal As Net.WebResponse = pRqServeurFinal.GetResponse()
            Dim repServeurFinalStream As Stream = repServeurFinal.GetResponseStream()
            Dim xtextrepServeurFinal As XmlTextReader = New XmlTextReader(repServeurFinalStream)
            xtextrepServeurFinal.XmlResolver = Nothing
            Dim xdocrepServeurFinal As XmlDocument = New XmlDocument
            xdocrepServeurFinal.Load(xtextrepServeurFinal)
            repServeurFinal.Close()


            Dim xnodeCourantFinal As XmlNode
            Dim xnodeCourant2Final As XmlNode

            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")

            xnodeCourant2Final = xnodeCourantFinal.SelectSingleNode("Erreur")
            If Not xnodeCourant2Final Is Nothing Then
                If xnodeCourant2Final.HasChildNodes Then
                    MsgBox(CST_ALERT_TRANSACTION)
                End If
                Return
            End If

            Dim maListe As ArrayList = New ArrayList
            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")

            Dim xnodeCourantFinal2 As XmlNode
            Dim xnodeCourant2Final2 As XmlNode
            Dim xnodeCourant2Final3 As XmlNode

            If Not xnodeCourantFinal Is Nothing Then
                If xnodeCourantFinal.HasChildNodes Then
                    xnodeCourantFinal2 = xnodeCourantFinal.FirstChild
                    Do Until IsNothing(xnodeCourantFinal2)
                        xnodeCourant2Final2 = xnodeCourantFinal2.SelectSingleNode("idDossier")
                        xnodeCourant2Final3 = xnodeCourantFinal2.SelectSingleNode("libDossier")
                        maListe.Add(New Couple(xnodeCourant2Final2.InnerText, xnodeCourant2Final3.InnerText))

                        xnodeCourantFinal2 = xnodeCourantFinal2.NextSibling
                    Loop
                End If
                MonDialMail.ListBox2.Focus()
            End If

            ' No dossier leaves ListBox2 unchanged and shows CST_ALERT_DOSSIER.
            If maListe.Count > 0 Then
                MonDialMail.ListBox2.DataSource = maListe
                MonDialMail.ListBox2.DisplayMember = "libelle"
                MonDialMail.ListBox2.ValueMember = "valeur"
            Else
                MsgBox(CST_ALERT_DOSSIER)
            End If
        Catch
            MsgBox(CST_ALERT_SERVEUR)
        End Try

    End Sub

    ''' <summary>
    ''' The same exchange as clientToDossier, for the actes of a dossier: ListBox3 is filled from
    ''' idActe and libActe. getRepertoire and getRepertoirePJ later read the second "|" part of the
    ''' chosen value as the sub-dossier number.
    ''' </summary>
    Public Sub dossierToActes(ByVal codeDossier As String)
        Dim pRqServeurFinal As Net.HttpWebRequest = gAsp.CreateWebRequest("/servlet/com.pelvimex.eredact.dossier.module.CdmMail?jeveu=DOSSIERTOACTES")

        pRqServeurFinal.Method = "POST"
        pRqServeurFinal.ContentType = "application/x-www-form-urlencoded"
        Dim ParamURLFinal As String

        ParamURLFinal = "NODOSSIER=" + codeDossier

        Dim btternSyncv As Byte() = System.Text.Encoding.ASCII.GetBytes(ParamURLFinal)
        pRqServeurFinal.ContentLength = btternSyncv.Length
        Dim paramaterstream As Stream

        Try
            paramaterstream = pRqServeurFinal.GetRequestStream()
            paramaterstream.Write(btternSyncv, 0, btternSyncv.Length)
            paramaterstream.Close()

            Dim repServeurFinal As Net.WebResponse = pRqServeurFinal.GetResponse()
            Dim repServeurFinalStream As Stream = repServeurFinal.GetResponseStream()
            Dim xtextrepServeurFinal As XmlTextReader = New XmlTextReader(repServeurFinalStream)
            xtextrepServeurFinal.XmlResolver = Nothing
            Dim xdocrepServeurFinal As XmlDocument = New XmlDocument
            xdocrepServeurFinal.Load(xtextrepServeurFinal)
            repServeurFinal.Close()


            Dim xnodeCourantFinal As XmlNode
            Dim xnodeCourant2Final As XmlNode

            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")

            xnodeCourant2Final = xnodeCourantFinal.SelectSingleNode("Erreur")
            If Not xnodeCourant2Final Is Nothing Then
                If xnodeCourant2Final.HasChildNodes Then
                    MsgBox(CST_ALERT_TRANSACTION)
                End If
                Return
            End If

            Dim maListe As ArrayList = New ArrayList
            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")

            Dim xnodeCourantFinal2 As XmlNode
            Dim xnodeCourant2Final2 As XmlNode
            Dim xnodeCourant2Final3 As XmlNode

            If Not xnodeCourantFinal Is Nothing Then
                If xnodeCourantFinal.HasChildNodes Then
                    xnodeCourantFinal2 = xnodeCourantFinal.FirstChild
                    Do Until IsNothing(xnodeCourantFinal2)
                        xnodeCourant2Final2 = xnodeCourantFinal2.SelectSingleNode("idActe")
                        xnodeCourant2Final3 = xnodeCourantFinal2.SelectSingleNode("libActe")
                        maListe.Add(New Couple(xnodeCourant2Final2.InnerText, xnodeCourant2Final3.InnerText))

                        xnodeCourantFinal2 = xnodeCourantFinal2.NextSibling
                    Loop
                End If
                MonDialMail.ListBox3.Focus()
            End If

            If maListe.Count > 0 Then
                MonDialMail.ListBox3.DataSource = maListe
                MonDialMail.ListBox3.DisplayMember = "libelle"
                MonDialMail.ListBox3.ValueMember = "valeur"
            Else
                MsgBox(CST_ALERT_ACTE)
            End If
        Catch
            MsgBox(CST_ALERT_SERVEUR)
        End Try

    End Sub


    ''' <summary>
    ''' Asks the server where a mail file should be stored for the current selection and returns the
    ''' libRepertoire text of the last response child. It returns Nothing after an Erreur element or
    ''' any failure. A response with no children leaves xnodeRepertoire unset, so the InnerText read
    ''' throws into the catch.
    ''' </summary>
    Function getRepertoire(ByVal nomFichier As String) As String
        Dim pRqServeurFinal As Net.HttpWebRequest = gAsp.CreateWebRequest("/servlet/com.pelvimex.eredact.dossier.module.CdmMail?jeveu=GETREPERTOIRE")

        pRqServeurFinal.Method = "POST"
        pRqServeurFinal.ContentType = "application/x-www-form-urlencoded"

        Dim ParamURLFinal As String

        ' Every field is appended with a leading "&", so the body starts with one.
        ParamURLFinal = ""
        If Not MonDialMail.ListBox2.SelectedValue = "" Then
            ParamURLFinal = ParamURLFinal + "&MAILNUMDOS=" + Split(MonDialMail.ListBox2.SelectedValue, "|")(0)
            If Not MonDialMail.ListBox3.SelectedValue = "" Then
                ParamURLFinal = ParamURLFinal + "&MAILNUMACT=" + Split(MonDialMail.ListBox3.SelectedValue, "|")(0)
                ' The sub-dossier number is the second "|" part of the acte value: "45|7" sends
                ' MAILNUMACT=45 and MAILNUMSOUSDOS=7.
                ParamURLFinal = ParamURLFinal + "&MAILNUMSOUSDOS=" + Split(MonDialMail.ListBox3.SelectedValue, "|")(1)
            End If
        Else
            If Split(MonDialMail.ListBox1.SelectedValue, "|")(1) = "persPhysique" Then
                ParamURLFinal = ParamURLFinal + "&MAILNUMPPH=" + Split(MonDialMail.ListBox1.SelectedValue, "|")(0)
            End If
            If Split(MonDialMail.ListBox1.SelectedValue, "|")(1) = "persMorale" Then
                ParamURLFinal = ParamURLFinal + "&MAILNUMPMO=" + Split(MonDialMail.ListBox1.SelectedValue, "|")(0)
            End If
        End If
        ParamURLFinal = ParamURLFinal + "&NOMFIC=" + nomFichier
        WriteTrace("Parametres : " + ParamURLFinal)

        Dim btternSyncv As Byte() = System.Text.Encoding.GetEncoding(28591).GetBytes(ParamURLFinal)
        pRqServeurFinal.ContentLength = btternSyncv.Length
        Dim paramaterstream As Stream

        Try
            paramaterstream = pRqServeurFinal.GetRequestStream()
            paramaterstream.Write(btternSyncv, 0, btternSyncv.Length)
            paramaterstream.Close()

            Dim repServeurFinal As Net.WebResponse = pRqServeurFinal.GetResponse()
            Dim repServeurFinalStream As Stream = repServeurFinal.GetResponseStream()
            Dim xtextrepServeurFinal As XmlTextReader = New XmlTextReader(repServeurFinalStream)
            xtextrepServeurFinal.XmlResolver = Nothing
            Dim xdocrepServeurFinal As XmlDocument = New XmlDocument
            xdocrepServeurFinal.Load(xtextrepServeurFinal)
            repServeurFinal.Close()

            Dim xnodeCourantFinal As XmlNode
            Dim xnodeCourant2Final As XmlNode

            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")

            xnodeCourant2Final = xnodeCourantFinal.SelectSingleNode("Erreur")
            If Not xnodeCourant2Final Is Nothing Then
                If xnodeCourant2Final.HasChildNodes Then
                    MsgBox(CST_ALERT_TRANSACTION)
                End If
                Return Nothing
            End If

            Dim maListe As ArrayList = New ArrayList
            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")

            Dim xnodeCourantFinal2, xnodeRepertoire As XmlNode
            Dim xnodeCourant2Final2 As XmlNode
            Dim xnodeCourant2Final3 As XmlNode

            If Not xnodeCourantFinal Is Nothing Then
                If xnodeCourantFinal.HasChildNodes Then
                    xnodeCourantFinal2 = xnodeCourantFinal.FirstChild
                    ' Each child overwrites xnodeRepertoire, so only the last child counts. A last
                    ' child without libRepertoire leaves Nothing, and the InnerText read then
                    ' lands in the catch.
                    Do Until IsNothing(xnodeCourantFinal2)
                        xnodeRepertoire = xnodeCourantFinal2.SelectSingleNode("libRepertoire")


                        xnodeCourantFinal2 = xnodeCourantFinal2.NextSibling
                    Loop
                End If
            End If
            Return xnodeRepertoire.InnerText

        Catch
            MsgBox(CST_ALERT_SERVEUR)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Attachment counterpart of getRepertoire, posted to the attachment module with the same
    ''' MAILNUM fields. It also closes the response stream and the response in Finally, which runs
    ''' on the early returns too.
    ''' </summary>
    Function getRepertoirePJ(ByVal nomFichier As String) As String
        Dim pRqServeurFinal As Net.HttpWebRequest = gAsp.CreateWebRequest("/servlet/com.pelvimex.eredact.piecesJointes.module.CdmPiecesJointes?jeveu=GETREPERTOIREPJ")

        pRqServeurFinal.Method = "POST"
        pRqServeurFinal.ContentType = "application/x-www-form-urlencoded"

        Dim ParamURLFinal As String

        ParamURLFinal = ""
        If Not MonDialMail.ListBox2.SelectedValue = "" Then
            ParamURLFinal = ParamURLFinal + "&MAILNUMDOS=" + Split(MonDialMail.ListBox2.SelectedValue, "|")(0)
            If Not MonDialMail.ListBox3.SelectedValue = "" Then
                ParamURLFinal = ParamURLFinal + "&MAILNUMACT=" + Split(MonDialMail.ListBox3.SelectedValue, "|")(0)
                ParamURLFinal = ParamURLFinal + "&MAILNUMSOUSDOS=" + Split(MonDialMail.ListBox3.SelectedValue, "|")(1)
            End If
        Else
            If Split(MonDialMail.ListBox1.SelectedValue, "|")(1) = "persPhysique" Then
                ParamURLFinal = ParamURLFinal + "&MAILNUMPPH=" + Split(MonDialMail.ListBox1.SelectedValue, "|")(0)
            End If
            If Split(MonDialMail.ListBox1.SelectedValue, "|")(1) = "persMorale" Then
                ParamURLFinal = ParamURLFinal + "&MAILNUMPMO=" + Split(MonDialMail.ListBox1.SelectedValue, "|")(0)
            End If
        End If
        ParamURLFinal = ParamURLFinal + "&NOMFIC=" + nomFichier
        WriteTrace("Parametres : " + ParamURLFinal)

        Dim btternSyncv As Byte() = System.Text.Encoding.GetEncoding(28591).GetBytes(ParamURLFinal)
        pRqServeurFinal.ContentLength = btternSyncv.Length
        Dim paramaterstream As Stream = Nothing
        Dim repServeurFinal As System.Net.WebResponse = Nothing
        Dim repServeurFinalStream As Stream = Nothing

        Try

            paramaterstream = pRqServeurFinal.GetRequestStream()
            paramaterstream.Write(btternSyncv, 0, btternSyncv.Length)
            paramaterstream.Close()

            repServeurFinal = pRqServeurFinal.GetResponse()
            repServeurFinalStream = repServeurFinal.GetResponseStream()

            Dim xtextrepServeurFinal As XmlTextReader = New XmlTextReader(repServeurFinalStream)
            xtextrepServeurFinal.XmlResolver = Nothing
            Dim xdocrepServeurFinal As XmlDocument = New XmlDocument
            xdocrepServeurFinal.Load(xtextrepServeurFinal)

            Dim xnodeCourantFinal As XmlNode
            Dim xnodeCourant2Final As XmlNode

            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")

            xnodeCourant2Final = xnodeCourantFinal.SelectSingleNode("Erreur")
            If Not xnodeCourant2Final Is Nothing Then
                If xnodeCourant2Final.HasChildNodes Then
                    MsgBox(CST_ALERT_TRANSACTION)
                End If
                Return Nothing
            End If

            Dim maListe As ArrayList = New ArrayList
            xnodeCourantFinal = xdocrepServeurFinal.SelectSingleNode("//reponseAuthentic")

            Dim xnodeCourantFinal2, xnodeRepertoire As XmlNode
            Dim xnodeCourant2Final2 As XmlNode
            Dim xnodeCourant2Final3 As XmlNode

            If Not xnodeCourantFinal Is Nothing Then
                If xnodeCourantFinal.HasChildNodes Then
                    xnodeCourantFinal2 = xnodeCourantFinal.FirstChild
                    Do Until IsNothing(xnodeCourantFinal2)
                        xnodeRepertoire = xnodeCourantFinal2.SelectSingleNode("libRepertoire")

                        xnodeCourantFinal2 = xnodeCourantFinal2.NextSibling
                    Loop
                End If
            End If
            Return xnodeRepertoire.InnerText

        Catch ex As Exception
            MsgBox(CST_ALERT_SERVEUR)
        Finally
            If Not repServeurFinalStream Is Nothing Then
                repServeurFinalStream.Close()
            End If

            If Not repServeurFinal Is Nothing Then
                repServeurFinal.Close()
            End If
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Uploads the local file aMessage to the server directory aSrvPath under aFileName. It returns
    ''' False for an empty directory or when PutFile throws; otherwise success means PutFile did not
    ''' throw.
    ''' </summary>
    Function TransfertHTTP(ByVal aSrvPath As String, _
                           ByVal aFileName As String, _
                           ByVal aMessage As String) As Boolean

        If aSrvPath = "" Then Return False
        ' Backslashes become forward slashes so the name fits the server's slash-separated path.
        aFileName = aFileName.Replace("\", "/")


        ' DoEvents lets the progress form repaint before the blocking upload.
        Application.DoEvents()
        ' The remote path is aSrvPath with ":443" removed and with the server base from the helper
        ' call plus its fixed folder segment stripped. aFileName is appended directly, with no
        ' separator added in between.
        Try
            '                                                           _ Inutile car n'existe pas pour authentique V2
            gAsp.PutFile(aSrvPath.Replace(":443", "").Replace(GetServeurAuthenticV2() & "/Pelvimex", "") & aFileName, aMessage, 4, gIdAsp, True)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps the given label in integrationFichierLibelle for the module.
    ''' </summary>
    Sub majDonneesIntegrationPJ(ByVal paramIntegrationFichierLibelle As String)
        integrationFichierLibelle = paramIntegrationFichierLibelle
    End Sub

    ''' <summary>
    ''' Pushes every attachment of the single selected mail to the MODELE1_ATRAITER folder on the
    ''' server, saving each one locally first. The subject is prefixed with a marker only when all
    ''' uploads succeeded. A single PutFile returning False leaves the subject alone and shows
    ''' CST_ALERT_CREAT_FIC.
    ''' </summary>
    Sub integrerModele1(ByVal gCmdArgs() As String)
        Dim theMailApp As Microsoft.Office.Interop.Outlook.Application = New Microsoft.Office.Interop.Outlook.Application()
        Dim item As Microsoft.Office.Interop.Outlook.MailItem
        Dim attachment As Microsoft.Office.Interop.Outlook.Attachment
        Dim selection As Microsoft.Office.Interop.Outlook.Selection = theMailApp.ActiveExplorer.Selection

        ' Exactly one selected item is required, so the For Each below runs once.
        If selection.Count <> 1 Then
            MsgBox("merci de sélectionner un et un seul mail")
        Else
            For Each item In selection
                Dim i As Integer = 0

                ' A mail without attachments stops before the progress form is shown.
                If item.Attachments.Count = 0 Then
                    MsgBox("Option impossible, pas de pièce jointe !")
                    Return
                End If

                gRaoTermo.ShowMe("Récupération du modèle 1 en cours...")
                Dim messageAAjouterModele1 As String
                messageAAjouterModele1 = "--MODELE 1 intégré manuellement dans Authentic--"
                For Each attachment In item.Attachments
                    Dim attachmentFileName As String
                    gRaoTermo.ProgressBar1.Increment(50)
                    ' Sleep and DoEvents give the progress form time to repaint between
                    ' attachments; each attachment adds 50 to the bar.
                    Sleep(100)
                    Application.DoEvents()
                    attachmentFileName = nomFichierSimple(attachment.FileName)

                    ' The local copy and the server copy both use only the last path segment of
                    ' the attachment name.
                    attachment.SaveAsFile("C:\Pelvimex\Authentic\Fichiers\" & attachmentFileName)

                    If Not gAsp.PutFile("./Pelvimex/MODELE1_ATRAITER/" & attachmentFileName, "C:\Pelvimex\Authentic\Fichiers\" & attachmentFileName, 1, gIdAsp, False) Then
                        i = 1
                    End If
                Next

                Try
                    ' i acts as a failure flag; it stays 0 only if every PutFile returned True.
                    If i = 0 Then
                        item.Subject = messageAAjouterModele1 & item.Subject
                        item.Save()
                    Else
                        MsgBox(CST_ALERT_CREAT_FIC)
                    End If
                Catch
                End Try

                ' The shared gRaoTermo form is hidden and disposed once this mail is done.
                gRaoTermo.Hide()
                gRaoTermo.Dispose()

            Next
        End If
    End Sub

    ''' <summary>
    ''' Variant for a mail given by its EntryID in gCmdArgs(1) instead of the Outlook selection. It
    ''' writes a different marker, and it traces upload and subject-save failures instead of showing
    ''' them; only the no-attachment case still shows a message box.
    ''' </summary>
    Sub integrerModele1Auto(ByVal gCmdArgs() As String)
        Dim theMailApp As Microsoft.Office.Interop.Outlook.Application = New Microsoft.Office.Interop.Outlook.Application()
        Dim item As Microsoft.Office.Interop.Outlook.MailItem
        Dim attachment As Microsoft.Office.Interop.Outlook.Attachment
        Dim itemID As Object = gCmdArgs(1)


        Dim i As Integer = 0
        item = theMailApp.Session.GetItemFromID(itemID)

        If item.Attachments.Count = 0 Then
            MsgBox("Option impossible, pas de pièce jointe !")
            Return
        End If

        gRaoTermo.ShowMe("Récupération du modèle 1 en cours...")
        Dim messageAAjouterModele1 As String
        messageAAjouterModele1 = "--MODELE 1 intégré auto dans Authentic--"
        For Each attachment In item.Attachments

            Dim attachmentFileName As String
            gRaoTermo.ProgressBar1.Increment(50)
            Sleep(100)
            Application.DoEvents()
            attachmentFileName = nomFichierSimple(attachment.FileName)

            attachment.SaveAsFile("C:\Pelvimex\Authentic\Fichiers\" & attachmentFileName)

            If Not gAsp.PutFile("./Pelvimex/MODELE1_ATRAITER/" & attachmentFileName, "C:\Pelvimex\Authentic\Fichiers\" & attachmentFileName, 1, gIdAsp, False) Then
                i = 1
            End If
        Next

        Try
            If i = 0 Then
                item.Subject = messageAAjouterModele1 & item.Subject
                item.Save()
            Else
                WriteTrace(CST_ALERT_CREAT_FIC)
            End If
        Catch ex As Exception
            WriteTrace("Erreur lors de la maj du sujet du mail")
            WriteTraceException(ex)
        End Try

        gRaoTermo.Hide()
        gRaoTermo.Dispose()

    End Sub

    ''' <summary>
    ''' Keeps only the text after the last \, / or :, so "C:\tmp\scan.pdf" gives "scan.pdf" and
    ''' "a/b:c.doc" gives "c.doc". A result of "." or ".." becomes "_", and Nothing is returned
    ''' unchanged.
    ''' </summary>
    Private Function nomFichierSimple(ByVal nom As String) As String
        If nom Is Nothing Then Return nom
        Dim pos As Integer = nom.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c})
        If pos >= 0 Then
            nom = nom.Substring(pos + 1)
        End If
        If nom = "." Or nom = ".." Then
            nom = "_"
        End If
        Return nom
    End Function

    ''' <summary>
    ''' Escapes the form delimiter characters of a value sent in a form body.
    ''' </summary>
    Private Function encoderChamp(ByVal valeur As String) As String
        If valeur Is Nothing Then Return valeur
        ' % is replaced first so that the % signs added by the later replacements are not escaped
        ' again: "a&b=c%" gives "a%26b%3Dc%25".
        Return valeur.Replace("%", "%25").Replace("&", "%26").Replace("=", "%3D").Replace("+", "%2B")
    End Function

    ''' <summary>
    ''' Id/label pair bound to the dialog list boxes. DisplayMember "libelle" and ValueMember
    ''' "valeur" name these properties, so renaming either property breaks that binding.
    ''' </summary>
    Public Class Couple
        Private myValeur As String
        Private myLibelle As String

        Public Sub New(ByVal valeur As String, ByVal libelle As String)
            myValeur = valeur
            myLibelle = libelle
        End Sub

        Public Overrides Function ToString() As _
           String
            Return valeur + " !! " + libelle
        End Function

        Public ReadOnly Property valeur() As String
            Get
                Return myValeur
            End Get
        End Property

        Public ReadOnly Property libelle() As String
            Get
                Return myLibelle
            End Get
        End Property
    End Class

End Module
