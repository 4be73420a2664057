' Ties the production module to Word. It reattaches to an already open product document, starts
' and ends the display of each generated product, and closes the session down. Two behaviours are
' chosen by ModNewRao.gNewInterfaceProd: the WPF tab gwNewRao.OngletProd1, or a free Word window
' that the code moves and resizes itself. ReactiveDoc fills gMonWord and gMonWordManager, which
' AfficherDocSprod and GereFermetureSprod then use. Shutdown runs in a fixed order: upload, clean,
' de-initialise, then quit Word.
Imports System.Globalization ' pour NumberFormatInfo
Imports System.IO

Imports RaoVB.RaoDataConstantes

Imports Authentic.Rao
Imports Authentic.Rao.Aglae


Imports Authentic.Rao.Data

Imports Word = Microsoft.Office.Interop.Word
Imports Authentic.Word

Imports Microsoft.Office.Interop

Imports Authentic.IO.FtpRedact

Imports Authentic.Notariat.Redaction




Partial Module ModSProd

    ' ************************************************************************************************************************************************
    ' ************************************************************************************************************************************************

    ' ************************************************************************************************************************************************
    ' ************************************************************************************************************************************************

    Public Function ReactiveDoc(ByVal Docname As String) As Integer

        ' With the new interface, a document that exists is bound through GetObject. If the Word
        ' macro returns 1 the function returns 1, otherwise it closes the document and returns 0.
        ' A missing file leaves the Integer default of 0.
        If ModNewRao.gNewInterfaceProd Then
            If File.Exists(Docname) Then
                Dim mDoc As Word.Document = CType(GetObject(Docname), Word.Document)
                Dim mMWord As Word.Application = CType(mDoc.Parent, Word.Application)
                ' The macro gets only the file name: "C:\a\b.doc" gives "b.doc". With no
                ' backslash, LastIndexOf returns -1, so the start index is 0 and the whole string
                ' is passed.
                Dim mret As Integer = mMWord.Run("CtrlRaoVbRunning", Docname.Substring(Docname.LastIndexOf("\") + 1))
                If mret = 1 Then
                    ModTrace.WriteTrace("Produit déjà ouvert : " & Docname)
                    Return 1
                Else
                    CloseDocSecure(mDoc, False)
                    Return 0
                End If
            End If
        Else
            If File.Exists(Docname) Then
                Dim mDoc As Word.Document
                Dim mMWord As Word.Application
                ' Any COM failure in this block is caught and leads to the final Return 0.
                Try
                    mDoc = CType(GetObject(Docname), Word.Document)
                    mMWord = CType(mDoc.Parent, Word.Application)
                    mMWord.Visible = True
                    Dim hwnd As Long
                    ' The window handle comes from a Word macro and is used to bring Word to the
                    ' foreground.
                    hwnd = mMWord.Run("GetHwnd")
                    ClassWin32Api.SetForegroundWindow(hwnd)
                    ClassWin32Api.BringWindowToTop(hwnd)
                    mMWord.Activate()
                    mMWord.Application.DefaultSaveFormat = "Doc"
                    mMWord.Options.BackgroundSave = False

                    ' 9/01/2014 : reafficher Word
                    If mMWord.WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateMinimize Then
                        mMWord.WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateNormal
                    End If

                    ' When the macro returns 1, the current process is ended, so the global
                    ' assignments below only run when it does not.
                    If mMWord.Run("CtrlRaoVbRunning", Docname.Substring(Docname.LastIndexOf("\") + 1)) = 1 Then
                        Dim mProc As Process = Process.GetCurrentProcess
                        mProc.Kill()
                    End If

                    ' These globals are later used to place the window and to quit Word at
                    ' shutdown.
                    gMonWord = mMWord
                    gMonWordManager = WordManager.GetOrAddManager(gMonWord)
                    Return 1
                Catch ex As Exception
                    mMWord = Nothing
                End Try
            End If
            Return 0
        End If

    End Function


    Private Sub AfficherGenerationDocSprod(ByVal pDoc As Microsoft.Office.Interop.Word.Document, _
            ByVal pNomDoc As String, ByVal aNomProd As String, ByVal aNumProd As Integer, ByVal aNbProd As Integer)

        ' 18/04/2013 : remplacement Form par WPF


        If ModNewRao.gNewInterfaceProd Then
            ' An empty product name is replaced by a numbered one: aNumProd 3 gives "Document3".
            If aNomProd <> "" Then
                gwNewRao.OngletProd1.DebutGenererProduit(pDoc, pNomDoc, aNomProd)
            Else
                gwNewRao.OngletProd1.DebutGenererProduit(pDoc, pNomDoc, "Document" & aNumProd)
            End If
        End If

    End Sub

    Private Sub AfficherDocSprod(ByVal pDoc As Microsoft.Office.Interop.Word.Document, _
                       ByVal aNumProd As Integer, ByVal aNbProd As Integer)

        ' Nothing is displayed while PDFs are being generated.
        If Not gGenerePdf Then

            If ModNewRao.gNewInterfaceProd Then
                gwNewRao.OngletProd1.FinGenererProduit()
            Else
                ' 18/04/2013 : remplacement Form par WPF
                Try
                    ' Windows cascade 22 units per product index and shrink by 29 per extra
                    ' document, scaled by 100\133. For a 1920x1080 screen and aNbProd 3:
                    ' (1920-58)*100\133 = 1400, and (1080-35-58)*100\133 = 742. Errors are
                    ' ignored.
                    Dim mScreenSize As Rectangle = Screen.GetBounds(New Point(0, 0))
                    gMonWord.Move(aNumProd * 22, aNumProd * 22)
                    gMonWord.Resize((mScreenSize.Width - ((aNbProd - 1) * 29)) * 100 \ 133, (mScreenSize.Height - 35 - ((aNbProd - 1) * 29)) * 100 \ 133)
                Catch ex As Exception
                End Try
            End If
        End If

    End Sub

    Public Sub GereFermetureSprod()
        ' Files are uploaded before SProdClean runs so they still exist when sent. Both steps are
        ' skipped when gNbDoc is 0.
        If gNbDoc > 0 Then
            SProdSendFtp(gTabSType, gTabSFonc, gTabSProd, gTabSModel)
        End If

        ' 15/09/2011 : montée sur le serveur local des fichiers du distant
        DtRepClean()

        If gNbDoc > 0 Then
            SProdClean(gTabSType, gTabSFonc, gTabSProd, gTabSModel)
        End If

        VBGloCleanPoste()
        ' gNbAppRun keeps the count of processes named RaoVB.
        Dim mProcess() As Process = System.Diagnostics.Process.GetProcessesByName("RaoVB")
        gNbAppRun = mProcess.Length
        If gNbAppRun >= 1 Then CalculFiscClean()

        ' 06/06/2011 : suppression du fichier permettant de savoir que Word est déjà ouvert
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\INT_SUC.rtf") Then KillSecure("C:\Pelvimex\Authentic\Fichiers\INT_SUC.rtf")

        VBDeInit()
        DeInitGlo()
        StopMonteFic()

        ' Lets pending messages run before Word is checked and quit.
        Application.DoEvents()


        ' Word quits without saving only when no documents are open. A failure is written to the
        ' trace.
        Try
            ' 18/04/2013 : remplacement Form par WPF
            If gMonWord.Documents.Count = 0 Then
                CType(gMonWord, Word._Application).Quit(Word.WdSaveOptions.wdDoNotSaveChanges)
            End If
        Catch ex As Exception
            WriteTrace("Echec CType(gMonWord, Word._Application).Quit(Word.WdSaveOptions.wdDoNotSaveChanges)" & ex.Message)
        End Try

    End Sub

End Module
