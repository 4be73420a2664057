Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports Asp
Imports Asp.ModAsp
Imports Common.Logging
Imports Authentic.Data.Rao
Imports Authentic.Rao.Data.IO

Partial Friend Module ModSProd
    Private log As ILog = LogManager.GetLogger(GetType(ModSProd))

    Public gTabDoc() As Microsoft.Office.Interop.Word.Document
    Public gTabDocName() As String

    Public gNbDoc As Integer = 0

    Private gTabSSave() As Integer
    Private gTabSType() As String
    Private gTabSFonc() As String
    Private gTabSProd() As String
    Private gTabSModel() As String
    Private gTabSActe() As String
    Private gTabNomProd() As String
    Private gTabIdContact() As String
    Public gTabMajDtVar() As Integer

    Private gTabDocType() As String

    Public gWordTabApp() As Process

    Public gSProdList As String
    Public gDialBloqueEvt As FrBloqueEvt

    Private gPvi2016 As Boolean = False

#Region "appel"
    Private gGenerePdf As Boolean = False          ' Génération de pdf ou non suivant utilité
    Private gGenerePdfSansOuvrir As Boolean = False  ' Génération de pdf sans afficher le fichier Word
    Public gFermetureSprod As Boolean = False

    Public Function SProd() As Integer
        Dim intNbDocOuDownload As Integer = 0

        If GetAuthenticConfig("Retrait") = "1" Then gRetrait = 1 Else gRetrait = 0
        If GetAuthenticConfig("Police") = "1" Then gPolice = 1 Else gPolice = 0

        ' Génération de PDF dans tous les cas ?
        If (gCmdNbArgs >= 3) Then
            If (gCmdArgs(2) = "PVI2016") Then
                gPvi2016 = True
            End If
            If gCmdArgs(2).StartsWith("PDF") Then
                gWordTabApp = Process.GetProcessesByName("WINWORD")
                gGenerePdf = True
                If gCmdArgs(2).StartsWith("PDFCACHE") Then gGenerePdfSansOuvrir = True
                gRaoTermo.ShowMe("Génération du pdf en cours...")
                gRaoTermo.ProgressBar1.Increment(20)
            End If
        End If

        If (gCmdNbArgs >= 3) Then
            If (gCmdArgs(2) = "" And gCmdArgs(2) = "") Then
                gRaoTermo.ShowMe("Ouverture en cours...")
                gRaoTermo.ProgressBar1.Increment(10)
            End If
        End If

        LitParam(gpxGlo, 3)
        InitGlo(0)
        InitRaoDataProvider()
        HistoGetNumVersion(0, gVersionBibleHisto)

        VBInitRtf()
        '**************************
        ' Récupération dtrep
        '**************************
        Dim lNomDtrep As String
        VBGetNameLocal(lNomDtrep, gpxGlo, 24)
        If File.Exists(lNomDtrep) Then
            'quand l'agent de sauvegarde travaille il est possible de tomber sur un fichier partiel
            ' l'agent génère un fichier cmd_infos.txt avec une ligne contenant à minima la date de sauvegarde
            WriteTrace("dtrep Existe en local...")

            'on va chercher le fichier sur le ftp
            SDosFileRecupFtp(Path.GetFileNameWithoutExtension(lNomDtrep) & "_infos.txt")

            'on considère l'existance du fichier infos = sauvegarde du fichier de commande
            ' s'il n'existe pas, on reste en HS1
            Dim lDateSauvegardeFTP As DateTime = DateTime.Now.AddDays(-2)
            Dim lDateDtrepLocal As DateTime = New IO.FileInfo(lNomDtrep).LastWriteTime
            ' If the infos file is missing or its first line does not parse, the save date stays
            ' at two days ago, so the local dtrep is replaced only when it was last written more
            ' than two days ago.
            Try
                ' ReadWrite sharing lets the file be opened even while another process still has
                ' it open for writing.
                Using lFicInfos As Stream = File.Open("C:\Pelvimex\Authentic\Fichiers\" & Path.GetFileNameWithoutExtension(lNomDtrep) & "_infos.txt", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim lLecteurFicInfos As New StreamReader(lFicInfos)

                'première ligne du fichier:   "dd/MM/yyyy HH:mm:ss"
                lDateSauvegardeFTP = DateTime.ParseExact(lLecteurFicInfos.ReadLine(), "dd\/MM\/yyyy HH:mm:ss", Nothing)

                lLecteurFicInfos.Close()
                End Using
                ' Removed after reading, so a later run whose download fails falls back to the
                ' two-day default instead of this save date.
                File.Delete("C:\Pelvimex\Authentic\Fichiers\" & Path.GetFileNameWithoutExtension(lNomDtrep) & "_infos.txt")
            Catch ex As Exception
                WriteTrace("  Pb lors de la récupération du fichier infos" & ex.Message)
            End Try

            WriteTrace("lDateSauvegardeFTP : " & lDateSauvegardeFTP)
            WriteTrace("lDateDtrepLocal : " & lDateDtrepLocal)


            'récupération dtrep sur ftp uniquement dans un cas:
            ' - cmd sauvegardée après la dernière modification du dtrep local
            If (lDateSauvegardeFTP > lDateDtrepLocal) Then
                WriteTrace("récupération dtrep sur ftp...")
                DtRepRecupFtp()
            Else
                WriteTrace("conservation dtrep local...")
            End If

        Else
            ' No local dtrep, so the server copy is always fetched.
            DtRepRecupFtp()
        End If
        VBCGetDtRep(gpxGlo)

        gRaoTermo.ProgressBar1.Increment(10)

        '**************************
        ' Initialisation des tables de clauses personnalisées
        '**************************
        InitTabClausePerso()

        '**************************
        ' Récupération des fichiers d'INT
        '**************************
        If File.Exists("C:\Pelvimex\Authentic\Fichiers\INT_SUC.rtf") = True Then KillSecure("C:\Pelvimex\Authentic\Fichiers\INT_SUC.rtf")
        ' The local copy was deleted first, so a failed download cannot leave an older INT_SUC.rtf
        ' in use.
        SDosFileRecupFtp("INT_SUC.rtf")

        '**************************
        ' Récupération des fichiers de calcul
        '**************************
        CalculFiscRecupFtp()
        ' Must follow the download so the calculation files just fetched are the ones loaded.
        ChargeFicCalcul()

        AVSPRecupFtp()
        ' Fills the parallel product tables; one index refers to the same product in every table,
        ' and the later loops rely on equal lengths.
        ChargeTabCmd("C:\Pelvimex\Authentic\Fichiers\AVSP.txt", gTabSType, gTabSFonc, gTabSProd, _
                     gTabSModel, gTabSActe, gTabNomProd, gTabIdContact)
        SProdRecupFtp(gTabSType, gTabSFonc, gTabSProd, gTabSModel)

        gRaoTermo.ProgressBar1.Increment(10)

        '**************************
        ' Boucle de traitement des produits
        ' en fonction leurs fonctions
        '**************************
        DoSProd(gTabSType, gTabSFonc, gTabSProd, gTabSModel, gTabSActe, gTabNomProd, gTabIdContact)

        gRaoTermo.ProgressBar1.Increment(10)

        '**************************
        ' MAJ Doc : pour ouvrir les fichiers dans Word
        ' et lancer le cas échéant les macros
        '**************************
        gMajDocToDo = 0

        ' With no prepared document, Word is not brought forward, the document loop is skipped and
        ' 0 is returned.
        If gNbDoc > 0 Then
            Dim lResWin As Long
            lResWin = CLng(gMonWord.Run("GetHwnd"))
            ClassWin32Api.SetForegroundWindow(CInt(lResWin))
            ClassWin32Api.BringWindowToTop(CInt(lResWin))

            ' Failures while setting Word options are ignored so the document loop still runs.
            Try
                gMonWord.Application.DefaultSaveFormat = "Doc"
                gMonWord.Options.BackgroundSave = False
                gMonWord.Options.UpdateLinksAtPrint = False
                gMonWord.Options.UpdateFieldsAtPrint = False
                gMonWord.Options.StoreRSIDOnSave = True
                gMonWord.Activate()
                gMonWord.WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateNormal
            Catch ex As Exception
            End Try
            gRaoTermo.ProgressBar1.Increment(10)
            gRaoTermo.HideMe()
            intNbDocOuDownload = DoLoopSProd()
        End If

        ' Runs whether or not any document was prepared.
        GereFermetureSprod()

        Return intNbDocOuDownload
    End Function
#End Region

    Public Sub SProdClean(ByRef aTabSType() As String, ByRef aTabSFonc() As String, _
                          ByRef aTabSProd() As String, ByRef aTabSModel() As String)
        Dim I As Integer
        Dim lRsg As Integer
        Try
            KillSecure("C:\Pelvimex\Authentic\Fichiers\AVSP.txt")
            SDosFileDeleteFtp("AVSP.txt")
        Catch ex As Exception
        End Try
        ' Effacement des modèles
        For I = 0 To aTabSModel.Length - 1
            KillSecure("C:\Pelvimex\Authentic\Fichiers\" & aTabSModel(I))
        Next
        ' Effacement des produits
        For I = 0 To aTabSProd.Length - 1
            ' The product name must end with "_" and an integer, e.g. "ACTE_12" gives Bloc_12.txt.
            lRsg = CInt(aTabSProd(I).Substring(aTabSProd(I).LastIndexOf("_") + 1))
            KillSecure("C:\Pelvimex\Authentic\Fichiers\Bloc_" & lRsg & ".txt")
            KillSecure("C:\Pelvimex\Authentic\Fichiers\" & aTabSProd(I))
            KillSecure("C:\Pelvimex\Authentic\Fichiers\" & aTabSProd(I) & ".doc")
            ' Only created products of type D, F or R are deleted from the server; VISU products
            ' keep their server copy.
            If aTabSFonc(I) = "CREE" Then
                If aTabSType(I) = "D" Or aTabSType(I) = "F" Or aTabSType(I) = "R" Then
                    SDosFileDeleteFtp(aTabSProd(I))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Supprime le document de la tabulation 
    ''' </summary>
    Public Sub RemoveProdFromTab(ByVal pNomDoc As String)
        For I As Integer = 0 To gTabDocName.Length - 1
            ' An unset entry is Nothing and fails this test; matches are blanked rather than
            ' removed so indexes stay aligned with gTabDoc.
            If (TypeOf gTabDocName(I) Is Object) Then
                If gTabDocName(I) = pNomDoc Then
                    gTabDocName(I) = ""
                    gTabDoc(I) = Nothing
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' supprimer le fichier d'adresse sur le serveur (fp13/adresse.txt)
    ''' ouvrir le site de recherche de contact
    ''' lorsque le site se ferme
    ''' récupérer le fichier d'adresse sur le serveur
    ''' lancer macro ExecuteModifierAdresse
    ''' </summary>
    Private Sub ExecuteEvtRaoModifAdresse()
        Try
            ' supprimer toujours l'ancien fichier
            Try
                ' Deleting first means an address file left by an earlier change is never applied
                ' if the user closes the page without choosing; a failed delete is ignored.
                gAsp.DeleteFile(AspGetServerDirFromFParam(13) & "adresse.txt", E_ASP_ZONE.A0, gIdAsp, False)
            Catch ex As Exception
            End Try

            ' ouvrir la popup web permettant de choisir le contact
            If ExecuterMonteeFiche() = True Then
                ' récupérer le fichier adresse.txt
                FichierAdresseRecupFtp()

                Const FIC_ADRESSE As String = "C:\Pelvimex\Authentic\Fichiers\\adresse.txt"
                Dim lStrContenuFichier As String
                If File.Exists(FIC_ADRESSE) Then
                    Dim lStream As Stream = File.Open(FIC_ADRESSE, FileMode.Open)
                    ' Read with the system ANSI code page.
                    Dim lStreamReader As New StreamReader(lStream, System.Text.Encoding.Default)
                    lStrContenuFichier = lStreamReader.ReadToEnd()
                    lStreamReader.Close()

                    'appel de la macro en passant directement le contenu du fichier
                    gMonWord.Run("ExecuteModifierAdresse", lStrContenuFichier)

                    ' Deleted after the macro runs so the next change starts without a local
                    ' address file.
                    File.Delete(FIC_ADRESSE)
                End If
            End If
        Catch ex As Exception
            MsgBox("Erreur dans la récupération de l'adresse. Veuillez rééssayer.")
        End Try
    End Sub

    Private Function getVarFichierPlat(pContenuFichier As String, pNomVar As String) As String
        Dim lIntDebutBalise As Integer = pContenuFichier.IndexOf("<" & pNomVar & ">")
        Dim lIntFinBalise As Integer = pContenuFichier.IndexOf("</" & pNomVar & ">")

        ' Missing tags, or a closing tag before the opening one, show a message and give an empty
        ' string.
        If lIntDebutBalise = -1 Or lIntFinBalise = -1 Or lIntDebutBalise > lIntFinBalise Then
            MsgBox("Erreur de formatage du fichier d'adresse.")
            Return ""
        Else
            ' Skips "<", the name and ">": for "<Ville>Lyon</Ville>" and "Ville", 0 + 2 + 5 = 7,
            ' so "Lyon" is returned.
            lIntDebutBalise += 2 + pNomVar.Length
            Return pContenuFichier.Substring(lIntDebutBalise, lIntFinBalise - lIntDebutBalise)
        End If
    End Function

    ''' <summary>
    ''' Returns True in every path, so the caller always tries to fetch adresse.txt.
    ''' </summary>
    Private Function ExecuterMonteeFiche() As Boolean
        Dim lNomPrenom As String = ""
        VBGetA0SecFiche(lNomPrenom, gpxGlo, 0)
        Dim lVoie As String = ""
        VBGetA0SecFiche(lVoie, gpxGlo, 1)
        Dim lVille As String = ""
        VBGetA0SecFiche(lVille, gpxGlo, 2)
        Dim lIdDossier As String
        Dim lMdp As String
        Dim lCrypte As String
        Dim lActe As String
        VBGetParamsFtp(lIdDossier, lMdp, lCrypte, lActe, gpxGlo, 17)

        Dim lNotepad As New Process
        ' The marker file is deleted before launch so a leftover one cannot end the wait at once.
        Dim lNotepadFini As Boolean = False
        ' supprimer le fichier de retour s'il existe
        File.Delete("C:\Pelvimex\Authentic\exe\Evt\MonteFicOk.txt")

        ' lancer Firefox en profil dédié pour avoir 2 instances possibles (CAV2 et MonteeFiche)
        ' firefox -no-remote -profile <path>
        lNotepad.StartInfo.FileName = "C:\Pelvimex\Authentic\exe\navigateur\Firefox\firefox.exe"
        ' -new-window fonctionne s'il y déjà une instance de FF avec un profil par défaut c:\Documents and Settings\...\Roaming\mozilla\firefox\<chaine>.default
        lNotepad.StartInfo.Arguments = "-no-Remote -profile c:\Pelvimex\Authentic\exe\navigateur\Firefox\profils\MonteFic -width 815 -height 830 -new-window " & AccesAsp.GetServeurAuthenticV2() & "/jsf/popups/rechercheContact.xhtml?session=" & AccesAsp.GetIdSessionAuthV2() & "&type=C&acte=" & lActe
        lNotepad.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
        lNotepad.Start()
        ' Gives the browser time to create its main window before its handle is used; 1 is
        ' SW_SHOWNORMAL.
        Threading.Thread.Sleep(2500)
        System.Windows.Forms.Application.DoEvents()

        ' pour récup l'affichage depuis barre des tâches
        ClassWin32Api.ShowWindow(lNotepad.MainWindowHandle, 1)

        ' Polls once a second with no time limit, keeping the form responsive, until the browser
        ' exits or the marker file appears.
        While Not (lNotepad.WaitForExit(1000)) And Not (lNotepadFini)
            System.Windows.Forms.Application.DoEvents()
            If File.Exists("C:\Pelvimex\Authentic\exe\Evt\MonteFicOk.txt") Then
                lNotepadFini = True
            End If
        End While
        File.Delete("C:\Pelvimex\Authentic\exe\Evt\MonteFicOk.txt")
        ' The window is closed only when the marker ended the wait; otherwise the browser has
        ' already exited.
        If (lNotepadFini) Then
            lNotepad.CloseMainWindow()
        End If
        lNotepad.Dispose()
        Threading.Thread.Sleep(1500)
        Return True
    End Function

    Public Sub AVSPRecupFtp()
        gAsp.GetFile(AspGetServerDirFromFParam(13) & "AVSP.txt", "C:\Pelvimex\Authentic\Fichiers\AVSP.txt", E_ASP_ZONE.A0, gIdAsp, False)
    End Sub

    Public Sub FichierAdresseRecupFtp()
        gAsp.GetFile(AspGetServerDirFromFParam(13) & "adresse.txt", "C:\Pelvimex\Authentic\Fichiers\adresse.txt", E_ASP_ZONE.A0, gIdAsp, False)
    End Sub

    Public Sub SProdRecupFtp(ByRef aTabSType() As String, _
                             ByRef aTabSFonc() As String, _
                             ByRef aTabSProd() As String, _
                             ByRef aTabSModel() As String)
        Dim I As Integer
        CreateDirectorySecure("C:\Pelvimex\Authentic\Fichiers\")

        ' Récupérer les nouvelles versions de modèles si besoin
        For I = 0 To aTabSModel.Length - 1
            ' The loop is bounded by the model table but indexes the other tables too. A nonzero
            ' ReactiveDoc result marks the entry ABORT and nothing is downloaded for it.
            If ReactiveDoc("C:\Pelvimex\Authentic\Fichiers\" + aTabSProd(I) + ".doc") = 0 Then
                Select Case aTabSFonc(I)
                    Case "CREE"
                        gRaoFileProvider.EtudeProvider.GetSmodel(aTabSModel(I), True)
                        ' CREE fetches the product file without extension; VISU fetches its .doc.
                        gAsp.GetFile(AspGetServerDirFromFParam(13) + aTabSProd(I), "C:\Pelvimex\Authentic\Fichiers\" + aTabSProd(I), E_ASP_ZONE.A0, gIdAsp, False)
                    Case "VISU"
                        gAsp.GetFile(AspGetServerDirFromFParam(13) + aTabSProd(I) + ".doc", "C:\Pelvimex\Authentic\Fichiers\" + aTabSProd(I) + ".doc", E_ASP_ZONE.A0, gIdAsp, False)
                End Select
            Else
                aTabSFonc(I) = "ABORT"
            End If
            System.Windows.Forms.Application.DoEvents()
        Next
    End Sub

    Public Sub SProdSendFtp(ByRef aTabSType() As String, _
                            ByRef aTabSFonc() As String, _
                            ByRef aTabSProd() As String, _
                            ByRef aTabSModel() As String)
        Dim I As Integer
        Dim lSav As Integer = 0
        For I = 0 To aTabSProd.Length - 1
            ' gTabSSave is indexed like the product table; the dtrep is sent once, before the
            ' first saved document, and not at all if none is saved.
            If gTabSSave(I) = 1 Then
                If lSav = 0 Then
                    DtRepSendFtp()
                    lSav = 1
                End If
                gAsp.PutFile(AspGetServerDirFromFParam(13) + aTabSProd(I) + ".doc", "C:\Pelvimex\Authentic\Fichiers\" + aTabSProd(I) + ".doc", E_ASP_ZONE.A0, gIdAsp, False)
            End If
        Next
    End Sub

    Public Sub ChargeTabSProdVar(ByVal aFicProdName As String, _
                                 ByRef TabSProdNomVar() As String, _
                                 ByRef TabSProdValVar() As String)
        Dim lLig As String
        Dim lSDebValVar As String
        Dim lValVar As String
        Dim lNomVar As String
        Dim lDebValVar As Integer
        Dim lFinValVar As Integer
        Dim lFin As Boolean

        Try
            ' Each entry starts with "<name>" and ends at the first line containing "</"; lines in
            ' between are joined with CR. A Nothing array starts fresh, an existing one is
            ' appended to. Any exception stops reading silently, keeping the entries already read.
            Using EXCseq As New IO.FileStream(aFicProdName, FileMode.Open, _
                       FileAccess.Read)
            Dim EXCreader As New IO.StreamReader(EXCseq, System.Text.Encoding.UTF8)

            EXCreader.BaseStream.Seek(0, SeekOrigin.Begin)

            While EXCreader.Peek() > -1
                lLig = ""
                lFin = False
                Do
                    lSDebValVar = EXCreader.ReadLine
                    If lSDebValVar.IndexOf("</") < 0 Then
                        lLig += lSDebValVar & vbCrLf
                    Else
                        lLig += lSDebValVar
                        lFin = True
                    End If
                Loop Until lFin = True
                lDebValVar = lLig.IndexOf(">")
                lFinValVar = lLig.IndexOf("</")
                ' The name runs from the second character to the first ">", so each entry must
                ' begin with "<".
                lNomVar = lLig.Substring(1, lDebValVar - 1)
                lValVar = lLig.Substring(lDebValVar + 1, lFinValVar - lDebValVar - 1).Replace(vbCrLf, vbCr)

                ' si besoin on retransforme les points en virgule
                If Not lNomVar.IndexOf("*C") < 0 Then
                    If lValVar.Length > 3 Then
                        If lValVar(lValVar.Length - 3) = "." Then
                            lValVar = lValVar.Substring(0, lValVar.Length - 3) & "," & lValVar.Substring(lValVar.Length - 2, 2)
                        End If
                    End If
                End If
                If TabSProdNomVar Is Nothing Then
                    ReDim Preserve TabSProdNomVar(0)
                    ReDim Preserve TabSProdValVar(0)
                Else
                    ' Grows each table by one slot for the entry just read.
                    ReDim Preserve TabSProdNomVar(TabSProdNomVar.Length)
                    ReDim Preserve TabSProdValVar(TabSProdValVar.Length)
                End If

                TabSProdNomVar(TabSProdNomVar.Length - 1) = lNomVar
                TabSProdValVar(TabSProdValVar.Length - 1) = lValVar
            End While
            EXCreader.Close()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds or opens the products of AVSP.txt in the order of the file, in a Word of their own and,
    ''' with the new interface, the products window: CREE builds one from its model by type
    ''' (CreateSProd), VISU opens the document saved, ABORT takes the one already open. With argument 2
    ''' "PDF..." each document is also exported as PDF and sent to the dossier, Word staying hidden
    ''' for "PDFCACHE".
    ''' </summary>
    Public Sub DoSProd(ByRef aTabSType() As String, ByRef aTabSFonc() As String, ByRef aTabSProd() As String,
                       ByRef aTabSModel() As String, ByRef aTabSActe() As String, ByRef aTabNomProd() As String,
                       ByRef aTabIdContact() As String)
        WriteTrace("DoSProd")
        gNewInterfaceType = "PROD"
        gNbDoc = 0
        gSProdList = ""
        If aTabSProd Is Nothing Then Exit Sub

        CreateApplicationWord()
        If gGenerePdfSansOuvrir Then gMonWord.Visible = False
        If ModNewRao.gNewInterfaceProd AndAlso Not gGenerePdf Then gwNewRao.Show()

        Dim lNbProd As Integer = aTabSProd.Length
        For i As Integer = 0 To lNbProd - 1
            Dim lNbDocAvant As Integer = gNbDoc
            Select Case aTabSFonc(i)
                Case "CREE"
                    CreateSProd(aTabSType(i), aTabSProd(i), aTabSModel(i), aTabSActe(i), aTabNomProd(i), aTabIdContact(i), i + 1, lNbProd)
                Case "VISU"
                    VisuSProd(aTabSProd(i), aTabNomProd(i), i + 1, lNbProd, aTabSType(i))
                Case "ABORT"
                    AbortSProd(aTabSProd(i), i + 1, lNbProd, aTabSType(i))
            End Select
            If gGenerePdf AndAlso gNbDoc > lNbDocAvant Then ExporterPdfSProd(gTabDoc(gNbDoc - 1), aTabSProd(i))
            System.Windows.Forms.Application.DoEvents()
        Next
        ' The list drawn again highlights and shows its first product.
        If ModNewRao.gNewInterfaceProd AndAlso Not gGenerePdf AndAlso ListeRaoProd.ListeProduits.Count > 0 Then ListeRaoProd.RafficherProduits()
    End Sub

    ''' <summary>
    ''' Exports the product as Fichiers\aSProd.pdf and sends it to the dossier.
    ''' </summary>
    Private Sub ExporterPdfSProd(ByVal aDoc As Microsoft.Office.Interop.Word.Document, ByVal aSProd As String)
        Dim lPdf As String = aSProd & ".pdf"
        Try
            aDoc.ExportAsFixedFormat(OutputFileName:="C:\Pelvimex\Authentic\Fichiers\" & lPdf,
                                     ExportFormat:=Microsoft.Office.Interop.Word.WdExportFormat.wdExportFormatPDF)
            SDosFileSendFtp(lPdf)
            KillSecure("C:\Pelvimex\Authentic\Fichiers\" & lPdf)
        Catch ex As Exception
            WriteTraceException(ex)
            MsgBoxTrace("Erreur lors de la génération du pdf """ & lPdf & """.", MsgBoxStyle.OkOnly, "Authen.Tic")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the products open until the user has closed them all, from the products window or in
    ''' Word: follows fiche changes (FicToRao.txt), saves a product on Word's ENREGISTREMENT, changes
    ''' an address on MODIFADRESSE, and marks a product closed in Word to be sent. In PDF mode the
    ''' products are closed at once. Returns the number of products handled.
    ''' </summary>
    Public Function DoLoopSProd() As Integer
        WriteTrace("DoLoopSProd")
        If gGenerePdf Then
            For i As Integer = 0 To gNbDoc - 1
                If gTabDoc(i) IsNot Nothing Then
                    gMonWord.Run("WordStopCancelSave", gTabDocName(i), Process.GetCurrentProcess.Id)
                    FermerDocSProd(gTabDoc(i))
                End If
            Next
            Return gNbDoc
        End If

        Dim lWordFS As New FileSystemWatcher("C:\Pelvimex\Authentic\exe\Evt\", "WordToRao.txt")
        lWordFS.NotifyFilter = NotifyFilters.LastWrite
        AddHandler lWordFS.Changed, AddressOf OnChanged
        lWordFS.EnableRaisingEvents = True
        ' The flags are kept: a product closed, or a fiche changed, while the products were built is handled here.
        Try
            While gTabDocName IsNot Nothing AndAlso gTabDocName.Any(Function(n) Not String.IsNullOrEmpty(n))
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(KConst.KTIMETOSLEEP)

                If gMonteFicEvt = 2 Then gMonteFicEvt = 0
                If gMonteFicEvt = 1 Then
                    gMonteFicEvt = 0
                    FicChanged()
                End If
                If gWordEvt = 1 Then GereEvtSProd()
                If gWordEvt = 2 OrElse gWordEvt = -1 Then FermetureSProd()
            End While
        Finally
            lWordFS.EnableRaisingEvents = False
            RemoveHandler lWordFS.Changed, AddressOf OnChanged
            lWordFS.Dispose()
        End Try
        Return gNbDoc
    End Function

    ''' <summary>
    ''' Word's request for a product (exe\Evt\WordToRao.txt: the request, then the document).
    ''' </summary>
    Private Sub GereEvtSProd()
        gWordEvt = 0
        Dim lEvt As String = ""
        Dim lDoc As String = ""
        Try
            Using lLecteur As New StreamReader(File.Open("C:\Pelvimex\Authentic\exe\Evt\WordToRao.txt", FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                lEvt = lLecteur.ReadLine()
                lDoc = lLecteur.ReadLine()
            End Using
        Catch ex As Exception
            WriteTrace(" Echec d'accès au fichier WordToRao")
            Exit Sub
        End Try
        WriteTrace(String.Format("**** Evenement produit {0} {1} ****", lEvt, lDoc))
        If lDoc Is Nothing OrElse Array.IndexOf(gTabDocName, lDoc) < 0 Then Exit Sub
        Select Case lEvt
            Case "ENREGISTREMENT"
                SaveSProd(lDoc, 0)
            Case "MODIFADRESSE"
                ExecuteEvtRaoModifAdresse()
        End Select
    End Sub

    ''' <summary>
    ''' A product closed in Word (gCurrentDoc): it leaves the products, its file to be sent.
    ''' </summary>
    Private Sub FermetureSProd()
        gWordEvt = 0
        Dim lNom As String = ""
        Try
            lNom = gCurrentDoc.Name
        Catch ex As Exception
            Exit Sub
        End Try
        Dim i As Integer = Array.IndexOf(gTabDocName, lNom)
        If i < 0 Then Exit Sub
        ' Open again under its name (a model applied from the products window): the product goes on in it.
        Dim lRouvert = gMonWord.Documents.Cast(Of Microsoft.Office.Interop.Word.Document)().FirstOrDefault(Function(d) d.Name = lNom)
        If lRouvert IsNot Nothing AndAlso lRouvert IsNot gCurrentDoc Then
            gTabDoc(i) = lRouvert
            Exit Sub
        End If
        ' Changed since its last save: asked as the products window's Fermer asks (Annuler leaves it open).
        If Not gCurrentDoc.Saved Then
            Select Case MsgRao.ShowOuiNonAnnuler("Voulez vous enregistrer les documents?")
                Case MsgBoxResult.Cancel : Exit Sub
                Case MsgBoxResult.Yes : SaveSProd(lNom, 0)
            End Select
        End If
        gMonWord.Run("WordStopCancelSave", lNom, Process.GetCurrentProcess.Id)
        gTabSSave(i) = 1
        FermerDocSProd(gTabDoc(i))
        If ModNewRao.gNewInterfaceProd Then
            For Each lLigne As LigneProduit In ListeRaoProd.ListeProduits.Cast(Of LigneProduit)().ToList()
                If lLigne.NomDoc = lNom Then ListeRaoProd.ListeProduits.Remove(lLigne)
            Next
            ListeRaoProd.RafficherProduits()
        End If
        RemoveProdFromTab(lNom)
    End Sub

    Private Sub FermerDocSProd(ByVal aDoc As Microsoft.Office.Interop.Word.Document)
        gByPassDocumentBeforeClose = True
        Try
            aDoc.Close(False)
        Catch ex As Exception
            WriteTrace("Produit déjà fermé")
        Finally
            gByPassDocumentBeforeClose = False
        End Try
    End Sub

    ''' <summary>
    ''' Saves the product aDocName and marks it to be sent to the dossier when the products close
    ''' (SProdSendFtp, DtRep with it). aCreation is 1 just after the product was built; 0 for a save
    ''' the user asks, whose typed values first go into DtRep (Word's NewRepVar).
    ''' </summary>
    Public Sub SaveSProd(ByVal aDocName As String, ByVal aCreation As Integer)
        WriteTrace("SaveSProd " & aDocName)
        If gTabDocName Is Nothing Then Exit Sub
        Dim i As Integer = Array.IndexOf(gTabDocName, aDocName)
        If i < 0 OrElse gTabDoc(i) Is Nothing Then Exit Sub
        Try
            If aCreation = 0 Then
                gTabDoc(i).Activate()
                gMonWord.Run("NewRepVar")
            End If
            ContentSaveSecure(gTabDoc(i))
            gTabSSave(i) = 1
        Catch ex As Exception
            WriteTrace("Echec SaveSProd " & aDocName & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a clause product (type D): its model, then each Bible clause its product file lists
    ''' ("A:B:C;D.index" a line, ChargeTabSProdClause) with the deed's values at that index
    ''' (aIdContact when the line gives none); it is then saved, sent, registered and follows fiche
    ''' changes as the deed products do.
    ''' </summary>
    Public Sub CreateClauseSProd(ByVal aSProd As String, ByVal aSModel As String, ByVal aSActe As String, ByVal aNomProd As String,
                                 ByVal aIdContact As String, ByVal aNumProd As Integer, ByVal aNbProd As Integer)
        WriteTrace("CreateClauseSProd")
        Dim lTabClause() As String = Nothing
        Dim lTabIdx() As String = Nothing
        ChargeTabSProdClause("C:\Pelvimex\Authentic\Fichiers\" & aSProd, lTabClause, lTabIdx)

        Dim lDoc As Microsoft.Office.Interop.Word.Document
        If aSModel <> "" Then
            Try
                lDoc = gMonWord.Documents.Add("C:\Pelvimex\Authentic\Fichiers\" & aSModel, False, Microsoft.Office.Interop.Word.WdDocumentType.wdTypeDocument, True)
            Catch
                MsgBox("Ouverture du modèle C:\Pelvimex\Authentic\Fichiers\" & aSModel & " impossible.")
                lDoc = gMonWord.Documents.Add()
            End Try
        Else
            lDoc = gMonWord.Documents.Add()
        End If
        SProdInitAglae(gMonWordManager.GetOrAddDocument(lDoc), False)
        AfficherGenerationDocSprod(lDoc, aSProd & ".doc", aNomProd, aNumProd, aNbProd)

        lDoc.Activate()
        lDoc.ActiveWindow.Selection.EndKey(Microsoft.Office.Interop.Word.WdUnits.wdStory)
        If lTabClause IsNot Nothing Then
            For i As Integer = 0 To lTabClause.Length - 1
                Dim lIndex As Integer = 0
                If Not Integer.TryParse(lTabIdx(i), lIndex) Then Integer.TryParse(aIdContact, lIndex)
                Dim lType As Integer = 0
                Dim lRtf As String = GetRtfClause(lTabClause(i), lType, 0, aSProd, lIndex)
                If lRtf <> "" Then
                    lRtf = ReplaceVarRtf(lRtf, lTabClause(i).Replace("/", "\"), aSProd, lIndex, 1, 0, lType)
                    lRtf = ModStyle.InsertRtfStyle(lRtf)
                    PutToClipRtf(lDoc.Name, lDoc.ActiveWindow, lRtf, lTabClause(i), 0)
                End If
            Next
        End If

        AddVarDtRepInDoc()
        AddVarVersionBibleHistoInDoc(1)
        gIsAuthenticDoc = gMonWord.Run("InitDocumentAuthentic")
        If gIsAuthenticDoc = 1 Then gMonWord.Run("DocumentAuthentic", 0)
        Try
            lDoc.SaveAs("C:\Pelvimex\Authentic\Fichiers\" & aSProd & ".doc")
        Catch
            MsgBoxTrace("Erreur lors de l'enregistrement du document """ & aSProd & ".doc"".", MsgBoxStyle.OkOnly, "Authen.Tic")
            Exit Sub
        End Try
        CopyFic("C:\Pelvimex\Authentic\Fichiers\" & lDoc.Name, "C:\Pelvimex\Authentic\Fichiers\SAV_" & lDoc.Name)
        SDosFileSendRenameFtp("SAV_" & lDoc.Name, lDoc.Name)
        KillSecure("C:\Pelvimex\Authentic\Fichiers\SAV_" & lDoc.Name)

        AfficherDocSprod(lDoc, aNumProd, aNbProd)

        gNbDoc += 1
        ReDim Preserve gTabDoc(gNbDoc - 1)
        ReDim Preserve gTabDocName(gNbDoc - 1)
        ReDim Preserve gTabSSave(gNbDoc - 1)
        ReDim Preserve gTabMajDtVar(gNbDoc - 1)
        ReDim Preserve gTabDocType(gNbDoc - 1)
        gTabMajDtVar(gNbDoc - 1) = 0
        gTabSSave(gNbDoc - 1) = 0
        gTabDoc(gNbDoc - 1) = lDoc
        gTabDocName(gNbDoc - 1) = lDoc.Name
        gTabDocType(gNbDoc - 1) = "D"

        gMonWord.Run("WordStartCancelSave", lDoc.Name, Process.GetCurrentProcess.Id)
        If gSpTexte = 0 Then StartMonteFic(lDoc.Name, gSProdList, If(gCmdArgs(1) = "", 1, 0))
        SaveSProd(lDoc.Name, 1)
    End Sub

    ''' <summary>
    ''' Adds the document to those that follow fiche changes (aSProdList, names joined by "|"): with
    ''' aMode 1 (the deed is not signed) what the portal writes into exe\Evt\FicToRao.txt sets
    ''' gMonteFicEvt, which the waiting loops hand to FicChanged.
    ''' </summary>
    Public Sub StartMonteFic(ByVal aDocName As String, ByRef aSProdList As String, ByVal aMode As Integer)
        aSProdList = If(String.IsNullOrEmpty(aSProdList), aDocName, aSProdList & "|" & aDocName)
        If aMode <> 1 OrElse gMonteFicWatcher IsNot Nothing Then Exit Sub
        Try
            gMonteFicWatcher = New FileSystemWatcher("C:\Pelvimex\Authentic\exe\Evt\", "FicToRao.txt")
            gMonteFicWatcher.NotifyFilter = NotifyFilters.LastWrite Or NotifyFilters.FileName
            AddHandler gMonteFicWatcher.Changed, AddressOf OnFicChanged
            AddHandler gMonteFicWatcher.Created, AddressOf OnFicChanged
            gMonteFicWatcher.EnableRaisingEvents = True
        Catch ex As Exception
            WriteTrace("StartMonteFic : " & ex.Message)
            gMonteFicWatcher = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' No document follows fiche changes any more.
    ''' </summary>
    Public Sub StopMonteFic()
        If gMonteFicWatcher IsNot Nothing Then
            gMonteFicWatcher.EnableRaisingEvents = False
            gMonteFicWatcher.Dispose()
            gMonteFicWatcher = Nothing
        End If
        gSProdList = ""
    End Sub

End Module
