' Drives one deed's session in Word. OuvrirActeRao opens the document and starts the macros'
' cancel-save mode. DoLoopRao then polls for Word's requests, file changes and the close, and
' TraiteRao runs the drafting engine event by event. A close arrives as gWordEvt 2 and goes to
' GereFermetureActe, which sets gRetBeforeClose to 2 (keep working), 6 (save, send and close) or 7
' (close without saving). All of this state lives in shared globals such as gActe0Doc, gWordEvt
' and gRetBeforeClose, so OuvrirActeRao must run before DoLoopRao, which ends only on 6 or 7.
Imports System.IO
Imports Common.Logging
Imports Authentic.Rao.Aglae
Imports Authentic.Windows.Forms
Imports Authentic.Windows.Forms.DevExpress.Rao.Data.Aglae
Imports Authentic.Rao.Data.IO
Imports Authentic.Rao.Aglae.Data.IO

Module ModRao
    Dim log As ILog = LogManager.GetLogger(GetType(ModRao))

    '------------------------------------------------------------------------
    'Evènement Word, flag clic sur fermer
    '------------------------------------------------------------------------
    Sub GereFermetureActe()

        ' 1 means no decision yet; the paths below move it to 2, 6 or 7, the same numbers as
        ' MsgBoxResult Cancel, Yes and No, and DoLoopRao leaves its loop only on 6 or 7.
        gRetBeforeClose = 1
        ' A close of any other Word document only clears the request in the final Else branch, and
        ' the deed stays open.
        If gCurrentDoc.Name = gActe0Doc.Name Then
            WriteTrace("Fermeture Word")
            ' While a ClauseSpecifique process runs, the close is ignored and the request is
            ' cleared.
            Dim p() As Process = Process.GetProcessesByName("ClauseSpecifique")
            If p.Length = 0 Then
                If gActeIsReadOnly = 0 Then
                    ' An image only warns; declining to continue cancels the close (2) before the
                    ' save question is ever asked.
                    Dim repimg As Boolean = ModCtrl.ControlerImages(gActe0Doc)
                    If repimg = True Then
                        If Not MsgRao.ShowOuiNon("Une image est présente dans l'acte." & vbCrLf & "Cela peut poser des problèmes de compatibilité avec Authentic et n'est pas valide pour téléacte." & vbCrLf & vbCrLf & "Souhaitez-vous malgré tout continuer ?") Then
                            gRetBeforeClose = 2
                        End If
                    End If
                    If gRetBeforeClose <> 2 Then
                        Dim m As New MsgRao
                        With m
                            .TextMsg = "Désirez-vous enregistrer les modifications" & vbCrLf & _
                                        "apportées au document ?"
                            ' The answer is read back from gRetBeforeClose once this dialog has
                            ' been shown and disposed.
                            .ShowDialog()
                            .Dispose()
                        End With
                        If gRetBeforeClose = 7 Then
                            Dim m2 As New MsgRao
                            With m2
                                .TextMsg = "Attention vous allez quitter l'application sans sauvegarder votre travail." & vbCrLf & _
                                    "Confirmez-vous cette action ?"
                                .AsBtAnnul = 0
                                .ShowDialog()
                                .Dispose()
                            End With
                            ' Refusing to save needs this second confirmation, shown with
                            ' AsBtAnnul 0: a 7 here means the user did not confirm, so the close
                            ' is cancelled (2); any other answer becomes a close without saving
                            ' (7).
                            If gRetBeforeClose = 7 Then
                                gRetBeforeClose = 2
                            Else
                                gRetBeforeClose = 7
                            End If
                        End If
                        ' Unless the close was cancelled, the read-only marker file is removed.
                        If gRetBeforeClose <> 2 Then
                            File.Delete("C:\Pelvimex\Authentic\Fichiers\ACReadOnly.txt")
                        End If
                    End If
                Else
                    '25/04/2013 : 35707
                    'Acte en lecture seule : on ferme l'acte sans enregistrer et on revient au dossier.
                    gRetBeforeClose = 7
                End If
                ' A cancelled close rebuilds the hidden user window only when this is the deed's
                ' last Word window, and it clears the request so that the loop goes on.
                If gRetBeforeClose = 2 Then
                    If gNewUserWindowActive Then
                        '35530 ne fermer le masque que si c'est la derniere fenetre ouverte word
                        If gActe0Doc.Windows.Count < 2 Then
                            ModHiddenWin.gNewUserWindow = Nothing
                            ModHiddenWin.NewActiveHiddenWindow()
                        End If
                    End If
                    gWordEvt = 0
                End If

                '23/01/2013 Pas de sauvegarde si readonly
                If gRetBeforeClose = 6 Then
                    ' Saving path: event 10000 is set first, then the deed and its data are saved
                    ' and sent before Word closes the document.
                    gRaoTermo.ShowMe("Fermeture en cours...")
                    MemoSwitchAff(True)

                    '28/02/2013 63351
                    'Transfert de l'acte en cours de mise à jour.
                    'Latence du transfert : le transfert Ftp peut continuer pendant les évènements suivants.
                    gPxRao.VBCEvent.iSetEvtCode(10000)
                    WriteTrace("WordStopCancelSave")
                    WriteTrace("transfert de l'acte avant traitement")

                    Try
                        'il faut le faire avant le SaveAs au cas ou l'affichage doc soit notre doc
                        enregistrerNbPage()

                        ' A deed renamed during the session is saved back under gDocNameOri, the
                        ' name kept at opening, so the copy and transfer below use that name.
                        If gActe0Doc.Name <> gDocNameOri Then
                            gActe0Doc.SaveAs("C:\Pelvimex\Authentic\Fichiers\" & gDocNameOri)

                        End If

                        '21/01/2013 : 29764 Gestion des Readonly dans savesecure
                        If gActe0Doc.Saved = False Then
                            ContentSaveSecure(gActe0Doc)
                        End If

                        ' The transfer goes through a SAV_ copy: for example, Acte.doc is copied
                        ' to SAV_Acte.doc, which is passed with Acte.doc to SDosFileSendRenameFtp,
                        ' and the local copy is deleted afterwards.
                        ModFile.CopyFic("C:\Pelvimex\Authentic\Fichiers\" & gDocNameOri, "C:\Pelvimex\Authentic\Fichiers\SAV_" & gDocNameOri)
                        SDosFileSendRenameFtp("SAV_" & gDocNameOri, gDocNameOri)

                        ' Example: with gDocName "Acte.doc" the path is
                        ' C:\Pelvimex\Authentic\Fichiers\Acte_infos.txt.
                        Dim fpathinfosActe As String = "C:\Pelvimex\Authentic\Fichiers\" & Path.GetFileNameWithoutExtension(gDocName) & "_infos.txt"
                        GenererFichierInfosActe(fpathinfosActe, gDocName)

                        ' Each local cleanup has its own Try, so a failed deletion of one file
                        ' neither stops the other nor aborts the close; a failure of the whole
                        ' transfer is only traced.
                        Try
                            If File.Exists("C:\Pelvimex\Authentic\Fichiers\SAV_" + gDocNameOri) Then
                                KillFileSecure("C:\Pelvimex\Authentic\Fichiers\SAV_" + gDocNameOri)
                            End If
                        Catch Ex As Exception
                            WriteTrace("Echec Suppression : SAV_" & gDocNameOri & " " & Ex.Message)
                        End Try
                        Try
                            If File.Exists(fpathinfosActe) Then
                                KillFileSecure(fpathinfosActe)
                            End If
                        Catch Ex1 As Exception
                            WriteTrace("Echec Supression : " & fpathinfosActe & " " & Ex1.Message)
                        End Try

                    Catch Ex As Exception
                        WriteTrace("Echec transfert de l'acte avant traitement" & Ex.Message)

                    End Try

                    '35294 apres send ftp des proprietes de l'acte pour libération par Automate
                    WriteTrace("deblocage de l'acte")
                    ' Taken after any SaveAs above, so this is the original name; the same value
                    ' later goes to GenererDtRepActe.
                    Dim nomenvCour As String = gActe0Doc.Name
                    DeBlocageActe(nomenvCour)
                    ' Or evaluates all three operands, so DoRepairDtVar is called even when one of
                    ' the flags is already 1; a failed export is only traced.
                    If gMajDtVar = 1 Or gRepairMonteFic = 1 Or DoRepairDtVar() Then
                        Try
                            WriteTrace("VBCExportDtVar")

                            VBCExportDtVar(gpxGlo)
                        Catch Ex As Exception
                            '23632 exportDtVar continue la sauvegarde de l'acte
                            WriteTrace("Echec VBCExportDtVar")
                        End Try
                    End If
                    WriteTrace("transfert des choix juridique avant traitement")
                    DtChoixSendFtp()
                    DtFlagSendFtp()
                    DtIndexaSendFtp()
                    DtVarSendFtp()
                    ClaSendFtp()
                    MenuSendFtp()
                    WriteTrace("prétransfert du DtRep")
                    Dim NroNoRep As Integer = 1
                    ' The server's previous DtRep.txt is set aside as DtRep.ori, which is deleted
                    ' again only after a DtRep that passes its first check has been sent.
                    SDosFileDeleteFtp("DtRep.ori")

                    SDosFileRenameFtp("DtRep.txt", "DtRep.ori")

                    If Fen6emeSensVisible() Then HideFen6emeSens()

                    gRaoTermo.ProgressBar1.Increment(10)
                    gRaoTermo.Update()
                    gRaoTermo.Refresh()
                    WriteTrace("Execution Macro : InitDocumentAuthentic")
                    ' The macro's result decides every later gIsAuthenticDoc step, including
                    ' VBCleanPoste at the end.
                    gIsAuthenticDoc = gMonWord.Run("InitDocumentAuthentic")
                    If gIsAuthenticDoc = 1 Then
                        WriteTrace("Execution Macro : DocumentAuthentic")
                        gMonWord.Run("DocumentAuthentic", 0)
                    End If

                    gRaoTermo.ProgressBar1.Increment(10)
                    gRaoTermo.Update()
                    gRaoTermo.Refresh()

                    'Enregistrement du doc actif pendant l'export des dtvar
                    If gActe0Doc.Name <> gDocNameOri Then
                        WriteTrace("   gActe0Doc.SaveAs(KConst.KFDirFic + gDocNameOri)")
                        gActe0Doc.SaveAs("C:\Pelvimex\Authentic\Fichiers\" + gDocNameOri)
                    End If

                    If gActe0Doc.Saved = False Then
                        WriteTrace("   gActe0Doc.Save()")

                        '02/10/2012 : 58064 Gestion des Readonly dans savesecure
                        ContentSaveSecure(gActe0Doc)
                    End If
                    WriteTrace("   gActe0Doc.Save terminé")
                    gRaoTermo.ProgressBar1.Increment(10)
                    gRaoTermo.Update()
                    gRaoTermo.Refresh()

                    If gIsAuthenticDoc = 1 Then
                        Try
                            gMonWord.Run("FiltreGenapi")
                            gRaoTermo.ProgressBar1.Increment(10)
                            gRaoTermo.Update()
                            gRaoTermo.Refresh()
                            WriteTrace("ExportFicIntOriEffRep")
                            ExportFicIntOriEffRep(gActe0Doc)
                            gRaoTermo.ProgressBar1.Increment(10)
                            gRaoTermo.Update()
                            gRaoTermo.Refresh()
                            gMonWord.Run("DocumentAuthentic", 0)


                            gRaoTermo.ProgressBar1.Increment(10)
                            gRaoTermo.Update()
                            gRaoTermo.Refresh()
                            '10/03/2011 : 31659 sauvegarde acte pour d'eventuelles variables supprimées.
                            '   le document modifié par l'automate est sauvegardé.
                            ContentSaveSecure(gActe0Doc)
                            Try
                                '05/11/2010 11752
                                gRaoTermo.ProgressBar1.Increment(10)
                                gRaoTermo.Update()
                                gRaoTermo.Refresh()

                                ModVar.GenererDtRepActe(nomenvCour)
                            Catch Ex As Exception
                            End Try
                        Catch Ex As Exception
                            ' Any failure in this branch sets gIsAuthenticDoc to 0, which also
                            ' skips VBCleanPoste, and the close still goes on; a failure of
                            ' GenererDtRepActe alone is caught by the inner Try and changes
                            ' nothing.
                            WriteTraceException(Ex)
                            ' Ajout d'un message à l'utilisateur lors de la fermeture d'un acte non authentique suite à un bug.
                            MsgBoxTrace("Un problème est survenu lors du traitement du document Authentic. " & vbCr &
                                "Certaines fonctionnalités vont être désactivées pour tenter de prendre " & vbCr &
                                "en charge votre document. ",
                                MsgBoxStyle.OkOnly, "Rédaction interactive")
                            gIsAuthenticDoc = 0
                            WriteTrace(Ex.Message)
                        End Try
                    Else
                        ' 40 equals the four increments of 10 in the other branch, so the bar ends
                        ' at the same point either way: 3×10 before, 40 here, then 10 after the
                        ' close, 10 after DtRep and 10 at the end make 100 when no step fails.
                        gRaoTermo.ProgressBar1.Increment(40)
                        gRaoTermo.Update()
                        gRaoTermo.Refresh()
                    End If
                    Try
                        ' WordStopCancelSave gets the same document name and process id that
                        ' OuvrirActeRao passed to WordStartCancelSave; DoEvents lets pending
                        ' messages be processed before the deed is closed.
                        gMonWord.Run("WordStopCancelSave", gActe0Doc.Name, Process.GetCurrentProcess.Id)
                        System.Windows.Forms.Application.DoEvents()
                        gActe0Doc.Close()

                    Catch Ex As Exception
                        WriteTrace("Echec WordStopCancelSave" & Ex.Message)
                    End Try
                    gRaoTermo.ProgressBar1.Increment(10)
                    gRaoTermo.Update()
                    gRaoTermo.Refresh()
                    System.Windows.Forms.Application.DoEvents()

                    TmpToClauseNoUsed()
                    SupprTmpClauseNoUsed()

                    WriteTrace("Send DTrep FTP")

                    ' A DtRep that fails CtrlDtRep is rewritten from the gNewNbVarRep,
                    ' gNewTabNomVarRep and gNewTabValVarRep arrays and checked once more. The
                    ' server's DtRep.ori is deleted only when the first check passes, so after a
                    ' rewrite it stays there.
                    If CtrlDtRep() = 1 Then
                        DtRepSendFtp()

                        SDosFileDeleteFtp("DtRep.ori")

                        gRaoTermo.ProgressBar1.Increment(10)
                        gRaoTermo.Update()
                        gRaoTermo.Refresh()
                    Else
                        Dim NewPathRep0 As String = ""
                        Dim NewNomRep0 As String = ""
                        ModVar.WriteVarToRep(NewPathRep0, NewNomRep0, ModVar.gNewNbVarRep, ModVar.gNewTabNomVarRep, ModVar.gNewTabValVarRep)
                        If CtrlDtRep() = 1 Then
                            DtRepSendFtp()
                        End If
                        gRaoTermo.ProgressBar1.Increment(10)
                        gRaoTermo.Update()
                        gRaoTermo.Refresh()

                    End If
                    VBGloCleanPoste()
                    If gIsAuthenticDoc = 1 Then
                        VBCleanPoste()
                    End If

                    MemoSwitchAff(False)

                    gRaoTermo.ProgressBar1.Increment(10)
                    gRaoTermo.Update()
                    gRaoTermo.Refresh()
                    gRaoTermo.HideMe()

                End If

                'sortie sans annulation par le bouton X Word
                If gRetBeforeClose = 7 Then
                    ' Closing without saving: event 10000 is set first, as on the saving path.
                    gPxRao.VBCEvent.iSetEvtCode(10000)

                    ' An empty gLastVersionBibleHisto leaves the deed's version as it is;
                    ' otherwise the version is reset to it through HistoSetNumVersionActe.
                    If gLastVersionBibleHisto <> "" Then 'historique
                        WriteTrace("****** HistoBible ****** REINITIALISATION DE LA VERSION DU DOSSIER EN  """ & gLastVersionBibleHisto & """ ************")
                        gVersionBibleHisto = gLastVersionBibleHisto
                        HistoSetNumVersionActe(gAjourBibleHisto, gVersionBibleHisto)
                    End If

                    ' With gMicen set, the deed's name is written to micenko.txt in the event
                    ' folder.
                    If gMicen Then
                        SetFic("C:\Pelvimex\Authentic\exe\Evt\micenko.txt", gActe0Doc.Name)
                    End If
                    gMonWord.Run("WordStopCancelSave", gActe0Doc.Name, Process.GetCurrentProcess.Id)
                    ModHiddenWin.CloseHiddenWindow()

                    ' The deed is only marked as saved: written, the discarded changes would come
                    ' back at the next opening, which keeps a local deed newer than the server's.
                    If gActeIsReadOnly = 0 Then
                        Try
                            gActe0Doc.Saved = True
                        Catch ex As Exception
                            WriteTrace("Echec gActe0Doc.Saved" & ex.Message)
                        End Try
                    End If

                    ' The name is kept before the backup SaveAs, because SaveAs gives the open
                    ' document the backup's name, and the unlocking needs the deed's own name.
                    Dim NomActeEnCours As String
                    NomActeEnCours = gActe0Doc.Name
                    If ModCtrl.gIsActeSigne <> 1 Then
                        ' An unsigned deed is also saved as a copy in the backup folder, named
                        ' from the deed's name, the current time in yyyyMMdd_HHmmss form and
                        ' _NotSaved; a signed one (gIsActeSigne 1) is not.
                        gActe0Doc.SaveAs("C:\Pelvimex\Authentic\Sauvegarde\" + Path.GetFileNameWithoutExtension(NomActeEnCours) + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + "_NotSaved")
                    End If
                    ' False closes the document without a save prompt.
                    gActe0Doc.Close(False)

                    'Gestion des verrous
                    DeBlocageActe(NomActeEnCours)
                    SupprTmpClauseNoUsed()
                    VBGloCleanPoste()
                    VBCleanPoste()

                End If   'If gRetBeforeClose = 7 Then
            Else
                gWordEvt = 0
            End If  ' If p.Length = 0 Then
        Else
            gWordEvt = 0
        End If  ' If gCurrentDoc.Name = gActe0Doc.Name Then
    End Sub

    ''' <summary>
    ''' Opens the deed in a new Word, names its DtRep and Bible version in it (unless read-only),
    ''' tells the add-in RaoVB handles its saving, and builds the AGLAE provider on it.
    ''' </summary>
    Friend Sub OuvrirActeRao()
        Dim lFichier As String = ""
        ' Fills lFichier with the local path of the deed file (A0PT_DTACTE).
        VBGetNameLocal(lFichier, gpxGlo, A0PT_DTACTE)
        CreateApplicationWord()
        ' gActeIsReadOnly 1 opens the document read-only; every handle set below points at this
        ' document, and GereFermetureActe compares gCurrentDoc with it on each close.
        gActe0Doc = OpenDocSecure(gMonWord, lFichier, gActeIsReadOnly = 1)
        gActe0DocManager = gMonWordManager.GetOrAddDocument(gActe0Doc)
        gActe0Win = gActe0Doc.ActiveWindow
        gDocName = gActe0Doc.Name
        ' gDocNameOri keeps the opening name, and GereFermetureActe saves back under it if the
        ' document was renamed.
        gDocNameOri = gDocName
        gCurrentDoc = gActe0Doc
        gActe0Doc.Activate()
        DisableRevisionsSecure(gActe0Doc)
        ' A read-only deed gets no DtRep or version variables, matching the close path that never
        ' saves it.
        If gActeIsReadOnly = 0 Then
            AddVarDtRepInDoc()
            AddVarVersionBibleHistoInDoc(0)
        End If
        gMonWord.Run("FiltreGenapi")
        gIsAuthenticDoc = gMonWord.Run("InitDocumentAuthentic")
        If gIsAuthenticDoc = 1 Then gMonWord.Run("DocumentAuthentic", 0)
        ' This is paired with WordStopCancelSave on both close paths of GereFermetureActe, which
        ' pass the same name and process id.
        gMonWord.Run("WordStartCancelSave", gDocName, Process.GetCurrentProcess.Id)

        ' ModDalvanex is built first because the provider takes it, together with the same
        ' document manager.
        gModDalvanex = New Authentic.Rao.Word.ModDalvanex.ModDalvanex(gActe0DocManager)
        gRaoAglaeProvider = New RaoAglaeProvider(gVersionBibleHistoEx, gMonWordManager, gActe0DocManager, gModDalvanex)
        VBGetActeRebalise()
        LireDateSignature()

    End Sub

    ''' <summary>
    ''' Word's requests for the deed, from exe\Evt\WordToRao.txt (GereEvt handles most), and its
    ''' close, until GereFermetureActe has saved (6) or given up (7) the deed.
    ''' </summary>
    Friend Sub DoLoopRao()
        Dim lFileStr As String = ""
        Dim lNameStr As String = ""
        Dim lArgs() As String = Nothing
        ' Only writes to WordToRao.txt in the event folder raise OnChanged; the filter ignores the
        ' other files there.
        Dim lWordFS As New FileSystemWatcher("C:\Pelvimex\Authentic\exe\Evt\", "WordToRao.txt")
        lWordFS.NotifyFilter = NotifyFilters.LastWrite
        AddHandler lWordFS.Changed, AddressOf OnChanged
        lWordFS.EnableRaisingEvents = True
        ' DtRep, which Word's variable macros rewrite, goes back to the engine (OnDtRepChanged).
        Dim lDtRep As String = ""
        VBGetNameLocal(lDtRep, gpxGlo, A0PT_DTREP)
        Dim lDtRepFS As FileSystemWatcher = Nothing
        Try
            ' The path is split at its last backslash: D:\w\DtRep.txt gives the folder D:\w\ and
            ' the filter DtRep.txt. A path with no backslash gives an empty folder, which the
            ' watcher rejects, and the Catch then also skips the ActeWatcher setup.
            lDtRepFS = New FileSystemWatcher(lDtRep.Substring(0, lDtRep.LastIndexOf("\") + 1), lDtRep.Substring(lDtRep.LastIndexOf("\") + 1))
            lDtRepFS.NotifyFilter = NotifyFilters.LastWrite
            AddHandler lDtRepFS.Changed, AddressOf OnDtRepChanged
            lDtRepFS.EnableRaisingEvents = True
            ' Word's owner file of the deed ("~$" and its name from the third character).
            ActeWatcher.Path = gActe0Doc.Path
            ' Example: Acte1.doc is watched as ~$te1.doc; a name shorter than two characters
            ' throws here and is caught below.
            ActeWatcher.Filter = "~$" & gActe0Doc.Name.Substring(2)
            AddHandler ActeWatcher.Deleted, AddressOf OnChangedActe
            ActeWatcher.EnableRaisingEvents = True
        Catch ex As Exception
            WriteTrace("Rao : surveillance des fichiers " & ex.Message)
        End Try
        gWordEvt = 0
        Try
            Do
                ' DoEvents keeps the message queue served between polls, and the sleep limits how
                ' often the flags are read.
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(KConst.KTIMETOSLEEP)

                ' A gMonteFicEvt of 2 is dropped; a 1 is cleared before FicChanged runs, so a
                ' change flagged during FicChanged is seen on a later pass.
                If gMonteFicEvt = 2 Then gMonteFicEvt = 0
                If gMonteFicEvt = 1 Then
                    gMonteFicEvt = 0
                    FicChanged()
                End If

                ' GereEvt fills the request text, name and arguments; only gWordEvt 1 leaves a
                ' start request for TraiterDemandeRao.
                GereEvt(lFileStr, lNameStr, lArgs)
                If gWordEvt = 1 Then TraiterDemandeRao(lFileStr)
                ' Another product of this Word closing is none of the deed's business.
                If gWordEvt = -1 Then gWordEvt = 0

                If gWordEvt = 2 Then
                    ' The owner-file watcher is off during the close, since Word removes that file
                    ' when the deed closes; it is turned back on only when the close was
                    ' cancelled.
                    ActeWatcher.EnableRaisingEvents = False
                    GereFermetureActe()
                    If gRetBeforeClose = 6 OrElse gRetBeforeClose = 7 Then Exit Do
                    gWordEvt = 0
                    ActeWatcher.EnableRaisingEvents = True
                End If

                ' The automatic save check runs on every pass for a writable deed.
                If gActeIsReadOnly = 0 Then ControleSauvegardeAutomatique()
            Loop
        Finally
            ' Finally detaches and disposes both watchers created here even if the loop throws;
            ' ActeWatcher is only disabled and unhooked, not disposed.
            lWordFS.EnableRaisingEvents = False
            RemoveHandler lWordFS.Changed, AddressOf OnChanged
            lWordFS.Dispose()
            If lDtRepFS IsNot Nothing Then
                lDtRepFS.EnableRaisingEvents = False
                RemoveHandler lDtRepFS.Changed, AddressOf OnDtRepChanged
                lDtRepFS.Dispose()
            End If
            ActeWatcher.EnableRaisingEvents = False
            RemoveHandler ActeWatcher.Deleted, AddressOf OnChangedActe
        End Try
    End Sub

    ''' <summary>
    ''' The start requests GereEvt leaves pending (gWordEvt 1). DEMARRAGERAO starts or resumes the
    ''' drafting; FORCEDEMARRAGERAO had GereEvt write DEMARRAGERAO again, which the next pass reads;
    ''' SUITEDP, SUITEDV and SUITEDIV hand the deed over to the donation or divorce program, unless
    ''' its lock file (Bloque*.txt) is already there.
    ''' </summary>
    Private Sub TraiterDemandeRao(ByVal aFileStr As String)
        Select Case aFileStr
            Case "FORCEDEMARRAGERAO"
                ' Exit Sub skips the reset at the end, leaving gWordEvt as GereEvt set it.
                Exit Sub
            Case "DEMARRAGERAO"
                If gIsActeSigne = 0 Then
                    ' Whatever Word asked during the drafting stays pending for this loop.
                    TraiteRao()
                    Exit Sub
                End If
                ' A signed deed (gIsActeSigne not 0) only goes through VBCtrlRao, and then the
                ' request is cleared.
                VBCtrlRao()
            Case "SUITEDP"
                EtatDP = ""
                ' gWordEvt is read again after each CtrlBloque* call, so its value then decides
                ' whether the hand-over runs; the divorce case also needs IsDivorceBloque to be
                ' False.
                CtrlBloqueDP()
                If gWordEvt <> 0 Then DP()
            Case "SUITEDV"
                EtatDP = ""
                CtrlBloqueDV()
                If gWordEvt <> 0 Then DV()
            Case "SUITEDIV"
                EtatDP = ""
                CtrlBloqueDiv()
                If gWordEvt <> 0 AndAlso Not IsDivorceBloque() Then Div()
        End Select
        ' Every case that reaches this line clears the request.
        gWordEvt = 0
    End Sub

    ''' <summary>
    ''' The drafting: checks what changed since the last access (NewVBCtrlEntreeRao), then runs the
    ''' engine from its start (event 4, answers recorded replayed): each event is handled
    ''' (NewTraiteEvent), then the task the engine leaves (NewTraiteTache), which asks the user or
    ''' raises the next event, until Word's request or close (9999) or the end of the session
    ''' (10000) interrupts it.
    ''' </summary>
    Private Sub TraiteRao()
        NewVBCtrlEntreeRao(gNewSumRao)
        ' NewVBCtrlEntreeRao decides through gWordEvt whether drafting starts, and 0 returns at
        ' once. The flag is then cleared, so only a new request during drafting makes it nonzero
        ' again.
        If gWordEvt = 0 Then Exit Sub
        gWordEvt = 0
        gRedactionEnCours = True
        gRaoTermo.ShowMe("Rédaction en cours...")
        ' Starting at KINITIALISER makes the engine run from its start.
        gpxRao.VBCEvent.iSetEvtCode(KConst.KINITIALISER)
        Do
            NewTraiteEvent()
            Dim lCode As Integer = gpxRao.VBCEvent.iGetEvtCode()
            ' Only KQUITTER or KUNLOAD end the loop; any other code goes on to the task step.
            If lCode = KConst.KQUITTER OrElse lCode = KConst.KUNLOAD Then Exit Do
            ' A new task is fetched when the engine asks for one or after KBALISERIDXF; otherwise
            ' NewTraiteTache acts on the current VBCWhatToDo.
            If gpxRao.VBCWhatToDo = KConst.KGETNEXTTACHE OrElse lCode = KConst.KBALISERIDXF Then GetTache(gpxRao, gpxGlo)
            NewTraiteTache(gpxRao.VBCWhatToDo)
        Loop
        gRaoTermo.HideMe()
        gRedactionEnCours = False
    End Sub
End Module
