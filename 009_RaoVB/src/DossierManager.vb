Imports System.IO
Imports Asp.ModAsp
Imports Authentic.IO
Imports Authentic.IO.FtpRedact
Imports Authentic.Notariat.Actes
Imports Authentic.Notariat.Fichier
Imports Authentic.Portail
Imports Authentic.Portail.Data
Imports Authentic.Portail.Services
Imports Authentic.Utile
Imports Authentic.Windows
Imports Common.Logging
Imports System.Runtime.CompilerServices

''' <summary>
''' Fonctions déclenchées par le navigateur portail
''' </summary>
Public Class DossierManager

    Private log As ILog = LogManager.GetLogger(GetType(DossierManager))

#Region "Fields"
    Private wsPortailActe As IActeService
    Private wsPortailDossier As IDossierService
    Private ftpredactFileProvider As FtpRedactFileProvider
    ''' <summary>
    ''' Set by each of OuvreElement, OuvreMail, OuvreNoteDossier and OuvrePieceJointe, and read by
    ''' SaveNoteDossier, so a note save uploads under whichever id this instance opened last.
    ''' </summary>
    Private id As String
    ''' <summary>
    ''' Local copy of the document opened last; SaveOriEff derives the server file name from it, so
    ''' it must still point at the ORI or EFF file when Word raises a save.
    ''' </summary>
    Private fichier As FileInfo
    ''' <summary>
    ''' Server path set by OuvreDescriptifVolume and read by SaveDescriptifVolume; OuvreOriEff uses
    ''' a local variable of the same name and leaves this field unchanged.
    ''' </summary>
    Private fichierServeur As String
    ''' <summary>
    ''' Set by OuvreOriEff and read by SaveOriEff to rebuild the upload path from
    ''' CheminCompletSousDossier.
    ''' </summary>
    Private acte As Authentic.Notariat.Actes.Acte
#End Region

    ''' <summary>
    ''' Both REST services share the same token; the FTP provider is rooted at the configured
    ''' working directory and is later wrapped by ActeFileProvider in OuvreOriEff.
    ''' </summary>
    Public Sub New(token As AuthenticToken)
        wsPortailActe = New Rest.ActeService(token)
        wsPortailDossier = New Rest.DossierService(token)

        ftpredactFileProvider = New FtpRedactFileProvider(New System.IO.DirectoryInfo(Authentic.Outils.ConfigurationManager.Configuration.RepertoireTravail))

        'Si Asp est instancié 2 fois, il n'y a pas moyen d'accéder à nos 2 fichiers d'identifiant ASP (un Stock in out et un Deposant) avec la même instance ASP
        If gAsp Is Nothing Then
            InitAsp()
        End If
        ' The provider is rebuilt on every construction, even when the shared gAsp instance is
        ' reused.
        gRaoFileProvider = RaoFileProvider.Create(gAsp)
    End Sub

#Region "Ouvertures de documents"

    ''' <summary>
    ''' Ouvre le descriptif de volume du dosssier dans WORD
    ''' </summary>
    ''' <remarks>
    ''' Pas de contrôle d'acte ouvert (un descriptif peut êtres modifié indépendemment 
    ''' </remarks>
    Public Function OuvreDescriptifVolume(pCheminServeur As String, pNomFichier As String) As Boolean
        ' Downloads the volume description from the server, opens it in Word and uploads each save
        ' back through SaveDescriptifVolume; no open-acte check is made.
        log.Info("OuvreDescriptifVolume")

        Try

            gFenThermo.ShowMe("Ouverture du document", 100)
            ' Progress runs on a 10-step scale, of which this method advances six.
            gFenThermo.MaxProgress = 10
            gFenThermo.Avancer(1)

            gFenThermo.Avancer(1)
            ' Only the local name is cleaned; the server path on the next step uses the raw
            ' pNomFichier, so both names differ when CleanFileName alters characters.
            fichier = New FileInfo("C:\Pelvimex\Authentic\Fichiers\" & FileHelper.CleanFileName(pNomFichier))
            gFenThermo.Avancer(1)

            fichierServeur = pCheminServeur & pNomFichier

            ' A failed download is only logged; Word still opens whatever local file exists at
            ' that path.
            If Not gAsp.GetFile(fichierServeur, fichier.FullName, E_ASP_ZONE.E_ASP_STOCK_IN, gIdAsp, True) Then
                log.Info("Document non présent sur le serveur.")
            End If
            gFenThermo.Avancer(1)

            ' The second argument is False here, whereas OuvreOriEff passes whether the acte has a
            ' signature date.
            Dim w As New MoteurWord(fichier, False)
            w.ReactiverDocument()

            gFenThermo.Avancer(1)

            ' SaveDescriptifVolume uploads to the fichierServeur field set above, so later opens
            ' on the same instance change where this handler writes.
            AddHandler w.SaveDocument, AddressOf SaveDescriptifVolume


            gFenThermo.Avancer(1)

            log.Info("w.Demarrer")

            w.Demarrer()

            log.Info("fin w.Demarrer")

        Catch ex As Exception
            ' Any failure in the sequence ends with a generic message; details go only to the log.
            log.Error("Echec de l'ouverture du descriptif de volume :", ex)
            MsgRao.ShowOk("Echec de l'ouverture du document.")
        Finally
            log.Info("Finally w.Demarrer")

        End Try

    End Function

    ''' <summary>
    ''' Sauvegarde le fichier après l'ouverture du descriptif
    ''' </summary>
    Public Sub SaveDescriptifVolume(fichierSav As FileInfo)
        log.Info("SaveDescriptifVolume")

        ' Uploads into the same ASP zone and with the same identifier used for the download.
        gAsp.PutFile(fichierServeur, fichierSav.FullName, E_ASP_ZONE.E_ASP_STOCK_IN, gIdAsp, True)
    End Sub


    ''' <summary>
    ''' Ouvre l'origine ou l'éffective dans WORD
    ''' </summary>
    ''' <remarks>
    ''' Contrôle que l'acte n'est pas déjà ouvert
    ''' </remarks>
    Public Function OuvreOriEff(pOriEff As String, pActeId As String, pImmId As String, pClasseImm As String, pIndexImm As String) As Boolean
        ' Rebuilds the acte and its dossier from the portal, then picks the ORI or EFF file. It
        ' refuses to open the file when the acte is already open in Word; otherwise it downloads
        ' the file, opens it and saves back through SaveOriEff.
        log.Info("OuvreOriEff")

        Try

            gFenThermo.ShowMe("Ouverture du document", 100)
            gFenThermo.MaxProgress = 10
            gFenThermo.Avancer(1)

            ' == On met à jour l'objet F="AC_Notariat" ==
            Dim portailManager As New Authentic.Portail.DossierManager()
            ' The acte's dossierId is converted to a string so the dossier can be fetched with the
            ' second service.
            Dim acteP As ActePortail = wsPortailActe.GetActe(pActeId)
            Dim acte As Authentic.Notariat.Actes.Acte = portailManager.ChargerActePortail(acteP)
            Dim dossierP As DossierPortail = wsPortailDossier.GetDossier(CStr(acteP.dossierId))
            Dim dos As Authentic.Notariat.Dossier = portailManager.ChargerDossierPortail(dossierP)

            ' Attaches the acte's sous-dossier to the loaded dossier before the acte's paths are
            ' used.
            dos.AddSousDossier(acte.SousDossier)

            ' Stored in the field so SaveOriEff can rebuild the server path later.
            Me.acte = acte

            gFenThermo.Avancer(1)

            Dim actefs As New ActeFileProvider(Me.ftpredactFileProvider, pActeId)

            ' The comparison is exact and case-sensitive; any value other than "EFF" or "ORI"
            ' leaves fichier as set by a previous open.
            If pOriEff = "EFF" Then
                fichier = actefs.GetEff(pImmId, pClasseImm, pIndexImm, Nothing).FileInfo
            ElseIf pOriEff = "ORI" Then
                fichier = actefs.GetOri(pImmId, pClasseImm, pIndexImm, Nothing).FileInfo
            End If


            gFenThermo.Avancer(1)

            ' Plain concatenation, so CheminCompletSousDossier must end with a separator: for
            ' example "Dos\Acte\" plus "ori.doc" gives "Dos\Acte\ori.doc". SaveOriEff computes the
            ' same value.
            Dim fichierServeur = acte.CheminCompletSousDossier & fichier.GetFileName().Name

            ' -- On contrôle que l'acte n'est pas déjà ouvert --
            If (ControleActeOuvert(pActeId) = True) Then
                MsgRao.ShowOk("L'acte est ouvert." & vbCrLf & "Veuillez effectuer les modifications dans votre acte.")

                Return True
            Else

                gFenThermo.Avancer(1)

                ' The flag is True only when DateSignature has a value other than
                ' DateTime.MinValue.
                Dim w As New MoteurWord(fichier, (acte.DateSignature.HasValue AndAlso acte.DateSignature.Value <> DateTime.MinValue))
                w.ReactiverDocument()

                gFenThermo.Avancer(1)

                ' Unlike OuvreDescriptifVolume, the download happens after MoteurWord is
                ' constructed on the local file.
                If Not gAsp.GetFile(fichierServeur, fichier.FullName, E_ASP_ZONE.E_ASP_STOCK_IN, gIdAsp, True) Then
                    log.Info("Document non présent sur le serveur.")
                End If

                AddHandler w.SaveDocument, AddressOf SaveOriEff

                gFenThermo.Avancer(1)

                log.Info("w.Demarrer")

                w.Demarrer()

                log.Info("fin w.Demarrer")

            End If


        Catch ex As Exception
            log.Error("Echec de louverture de l'ORI ou l'EFF :", ex)

            MsgRao.ShowOk("Echec de l'ouverture du document.")
        Finally
            log.Info("Finally w.Demarrer")
        End Try
    End Function


    ''' <summary>
    ''' Contrôle si l'acte est déjà ouvert
    ''' </summary>
    Private Function ControleActeOuvert(idActe As String) As Boolean
        ' Builds the expected local path AC_<id>.doc and asks NewGetObject for a running instance
        ' holding it. A returned object means open; any exception counts as not open.
        log.Info("ControleActeOuvert")

        Try
            ' For an id of "123", the path ends in "\AC_123.doc"; it does not depend on the ORI or
            ' EFF file chosen by the caller.
            Dim fichierActe As String = "C:\Pelvimex\Authentic\Fichiers\" & "AC_" & idActe & ".doc"
            Dim wordObj As Object = NewGetObject(fichierActe)
            If Not wordObj Is Nothing Then
                Return True 'ACTE OUVERT
            End If
        Catch ex As Exception
            Return False
        End Try

        Return False 'ACTE NON OUVERT
    End Function


    ''' <summary>
    ''' Ouvre le document associé à un élément
    ''' </summary>
    ''' <remarks>
    ''' Renseigne les variables globales: fichier, id correspondant au fichier à ouvrir et à sauvegarder
    ''' </remarks>
    Public Function OuvreElement(pId As String, pNomFichier As String, pModeOuverture As String) As Boolean
        log.Info("OuvreElement")

        ' The id field is kept for later saves, and fichier is built from the cleaned name so it
        ' matches the path OuvreDocument computes.
        id = pId
        pNomFichier = FileHelper.CleanFileName(pNomFichier)
        fichier = New FileInfo(My.MySettings.Default.RepertoireTravail & pNomFichier)

        OuvreDocument("element", pId, pNomFichier, pModeOuverture)

    End Function

    ''' <summary>
    ''' Ouvre le document associé à un mail
    ''' </summary>
    ''' <remarks>
    ''' Renseigne les variables globales: fichier, id correspondant au fichier à ouvrir et à sauvegarder
    ''' </remarks>
    Public Function OuvreMail(pId As String, pNomFichier As String, pModeOuverture As String) As Boolean
        log.Info("OuvreMail")

        ' The path is built the same way as in OuvreElement, with the "mail" type passed to the
        ' shared routine.
        id = pId
        pNomFichier = FileHelper.CleanFileName(pNomFichier)
        fichier = New FileInfo(My.MySettings.Default.RepertoireTravail & pNomFichier)

        OuvreDocument("mail", pId, pNomFichier, pModeOuverture)

    End Function

    ''' <summary>
    ''' Ouvre le document associé à une note de dossier
    ''' </summary>
    ''' <remarks>
    ''' Renseigne les variables globales: fichier, id correspondant au fichier à ouvrir et à sauvegarder
    ''' </remarks>
    Public Function OuvreNoteDossier(pId As String, pNomFichier As String, pModeOuverture As String) As Integer
        ' Unlike the other openers, this one does not go through OuvreDocument. It opens the note
        ' in Word and uploads saves through SaveNoteDossier, and pModeOuverture is not used.
        log.Info("OuvreNoteDossier")

        id = pId
        pNomFichier = FileHelper.CleanFileName(pNomFichier)
        fichier = New FileInfo(My.MySettings.Default.RepertoireTravail & pNomFichier)

        gFenThermo.ShowMe("Ouverture du document", 100)
        gFenThermo.MaxProgress = 10
        gFenThermo.Avancer(2)

        Dim w As New MoteurWord(fichier, False)
        w.ReactiverDocument()

        gFenThermo.Avancer(2)

        ' The return value of the download is ignored, so Word starts even if the note was not
        ' fetched.
        wsPortailActe.GetNoteDossier(pId, fichier)

        gFenThermo.Avancer(2)

        AddHandler w.SaveDocument, AddressOf SaveNoteDossier

        w.Demarrer()


    End Function

    ''' <summary>
    ''' Ouvre le document associé à une pièce jointe de la liste des PJ 
    ''' </summary>
    ''' <remarks>
    ''' Renseigne les variables globales: fichier, id correspondant au fichier à ouvrir et à sauvegarder
    ''' </remarks>
    Public Function OuvrePieceJointe(pId As String, pNomFichier As String, pModeOuverture As String) As Boolean
        log.Info("OuvrePieceJointe")

        ' The path is built the same way as in OuvreElement, with the "pj" type passed to the
        ' shared routine.
        id = pId
        pNomFichier = FileHelper.CleanFileName(pNomFichier)
        fichier = New FileInfo(My.MySettings.Default.RepertoireTravail & pNomFichier)

        OuvreDocument("pj", pId, pNomFichier, pModeOuverture)

    End Function

#End Region

#Region "Save"
    ''' <summary>
    ''' Sauvegarde une note de dossier depuis la fenêtre explorerMain
    ''' </summary>
    Public Sub SaveNoteDossier(fichierSav As FileInfo)
        log.Info("SaveNoteDossier")

        ' Uploads under the id field, which is the id of the last document opened by this
        ' instance.
        wsPortailActe.PutNoteDossier(id, fichierSav)
    End Sub

    Public Sub SaveOriEff(fichierSav As FileInfo)
        ' Recomputes the same path as OuvreOriEff from the acte and fichier fields, so both must
        ' still describe the document being edited.
        log.Info("SaveOriEff")

        Dim fichierServeur = acte.CheminCompletSousDossier & fichier.GetFileName().Name

        gAsp.PutFile(fichierServeur, fichierSav.FullName, E_ASP_ZONE.E_ASP_STOCK_IN, gIdAsp, True)
    End Sub

#End Region

#Region "Sous-Routines privés"

    ''' <summary>
    ''' Ouvre et met à jour un document associé à un élément
    ''' </summary>
    Private Function OuvreDocument(typeDocument As String, id As String, nomFichier As String, modeOuverture As String) As Integer

        ' Downloads the document by type and opens it in an external program, waiting for that
        ' program to exit. Depending on the open mode, it then offers to upload changes detected
        ' by last-write time, and finally deletes the local copy.
        ModTrace.WriteTrace("  OuvreDocument")

        Dim fichierComplet As String = My.MySettings.Default.RepertoireTravail & nomFichier
        Dim fichierTemp As New FileInfo(fichierComplet)

        Dim retourWS As Boolean = False

        ' An unknown type leaves retourWS False and ends in the not-found message.
        If typeDocument = "pj" Then
            retourWS = wsPortailActe.GetPieceJointe(id, fichierTemp)
        ElseIf typeDocument = "mail" Then
            retourWS = wsPortailActe.GetMail(id, fichierTemp)
        ElseIf typeDocument = "note" Then
            retourWS = wsPortailActe.GetNoteDossier(id, fichierTemp)
        ElseIf typeDocument = "element" Then
            retourWS = wsPortailActe.GetElement(id, fichierTemp)
        End If

        If retourWS = True Then

            ' modeOuverture is compared as a number: "0" only downloads, "1" opens and waits, and
            ' "2" or more also offers the upload.
            If modeOuverture > 0 Then
                Try
                    fichierTemp = New FileInfo(fichierComplet)
                    ' The timestamp is captured before the program starts so edits made during the
                    ' session can be detected.
                    Dim dateModFichier As Date = fichierTemp.LastWriteTime

                    Dim p As New Process()

                    ' The extension test is case-sensitive; "X.DOC" falls to the last branch and
                    ' is launched by file name.
                    If fichierComplet.EndsWith(".doc") Or fichierComplet.EndsWith(".docx") Or fichierComplet.EndsWith(".cr") Or fichierComplet.EndsWith(".rtf") Then
                        p.StartInfo.FileName = "winword.exe"
                        p.StartInfo.Arguments = "/w """ & fichierComplet & """"
                    ElseIf fichierComplet.EndsWith(".xls") Or fichierComplet.EndsWith(".xlsx") Or fichierComplet.EndsWith(".csv") Then
                        p.StartInfo.FileName = "excel.exe"
                        p.StartInfo.Arguments = "/x """ & fichierComplet & """"
                    Else
                        p.StartInfo.FileName = fichierComplet
                    End If

                    p.Start()
                    ' Blocks until the launched process ends, so the following timestamp check
                    ' sees its edits.
                    p.WaitForExit()
                    p.Dispose()

                    'Si ouverture avec modif...

                    If modeOuverture > 1 Then

                        fichierTemp = New FileInfo(fichierComplet)
                        If dateModFichier <> fichierTemp.LastWriteTime Then

                            Dim fenDecision = New Fen2Boutons("Voulez-vous enregistrer vos modifications sur le serveur ?", "Oui", "Non")
                            fenDecision.ShowDialog()
                            ' A return value of 1 is treated as acceptance; any other choice skips
                            ' the upload.
                            If fenDecision.returnValue = 1 Then
                                If typeDocument = "pj" Then
                                    retourWS = wsPortailActe.PutPieceJointe(id, fichierTemp)
                                ElseIf typeDocument = "mail" Then
                                    retourWS = wsPortailActe.PutMail(id, fichierTemp)
                                ElseIf typeDocument = "note" Then
                                    retourWS = wsPortailActe.PutNoteDossier(id, fichierTemp)
                                ElseIf typeDocument = "element" Then
                                    retourWS = wsPortailActe.PutElement(id, fichierTemp)
                                End If
                                ' A failed upload leaves retourWS False, which also skips the
                                ' deletion below, so the modified file stays on disk.
                                If Not retourWS Then
                                    MsgBox("L'enregistrement sur le serveur a échoué. Le fichier modifié est conservé : " & fichierComplet)
                                End If
                            End If
                            fenDecision.Dispose()
                        End If
                    End If


                    Try
                        ' Extensions are lowercased here. For example, after a successful download
                        ' of "a.docx", the file is deleted in mode 1 or 2, while "a.PDF" is always
                        ' kept.
                        If retourWS AndAlso Not (fichierComplet.ToLower.EndsWith(".jpg") OrElse fichierComplet.ToLower.EndsWith(".png") OrElse fichierComplet.ToLower.EndsWith(".msg") OrElse fichierComplet.ToLower.EndsWith(".pdf") OrElse fichierComplet.ToLower.EndsWith(".zip")) Then
                            File.Delete(fichierComplet)
                        End If
                    Catch ex As Exception
                        ' A deletion failure is only traced and does not reach the user.
                        ModTrace.WriteTrace("Erreur Suppression fichier : " & fichierComplet)
                        ModTrace.WriteTraceException(ex)
                    End Try


                Catch ex As Exception

                    ' Launch failures are traced only; no message is shown.
                    ModTrace.WriteTrace("Erreur Ouverture fichier : " & fichierComplet)
                    ModTrace.WriteTraceException(ex)
                End Try


            End If

        Else
            ' The same message is shown for every document type whose download fails.
            MsgBox("La pièce jointe n'a pas été trouvée.")
            ModTrace.WriteTrace("La pièce jointe n'a pas été trouvée : " & nomFichier)
        End If


    End Function

#End Region

End Class
