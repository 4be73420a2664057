Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Module ModExcel
    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModExcel))
    ''' <summary>
    ''' Opens the workbook named by gCmdArgs(4) in the local Fichiers folder. If the file already
    ''' exists and an Excel process is running, it tries to reactivate the open copy and then ends
    ''' this process. Otherwise it starts Excel, fetches the stored file and stays until the
    ''' document is closed.
    ''' </summary>
    Public Sub DoExcel()
        WriteTrace("  DoExcel")
        Dim lExcelFile As String
        Dim lProcessArray() As Process
        Dim lProcessId As IntPtr
        Dim lhParentWnd As IntPtr
        lExcelFile = "C:\Pelvimex\Authentic\Fichiers\" & gCmdArgs(4)
        Try
            '
            'Réactivation si le document existe (traitement double clique)
            '
            If System.IO.File.Exists(lExcelFile) Then
                ' Reactivation is only tried when some EXCEL process exists. GetObject on a file
                ' path binds to that workbook.
                lProcessArray = Process.GetProcessesByName("EXCEL")
                If lProcessArray.Length > 0 Then
                    Try
                        gExcelDoc = GetObject(lExcelFile)
                        gMonExcel = gExcelDoc.Parent
                        gMonExcel.Visible = True
                        gExcelDoc.Activate()
                        If gMonExcel.WindowState = CType(2, XlWindowState) Then
                            gMonExcel.WindowState = CType(0, XlWindowState)
                        End If
                        ' When gNbAppRun is 1, a warning offering only the OK button is shown
                        ' before the helper exits.
                        If gNbAppRun = 1 Then
                            Dim FS As New MsgRao()
                            FS.TextMsg = "Une anomalie a été détectée lors de la réactivation du document. " & vbCrLf & "Sauvegardez votre travail et redémarrez votre poste."
                            FS.AsBtAnnul = E_BT.JAMAIS
                            FS.AsBtNon = E_BT.JAMAIS

                            FS.ShowDialog()
                            FS.Dispose()
                        End If
                        Dim myProc As System.Diagnostics.Process
                        myProc = System.Diagnostics.Process.GetCurrentProcess()
                        ' After a successful reactivation the helper ends here, so nothing below
                        ' runs, including KillSecure.
                        myProc.Kill()

                    Catch ex As Exception
                        ' A failed reactivation is not reported. Execution continues below and
                        ' opens the file in a new Excel instance.
                        gExcelDoc = Nothing
                        gMonExcel = Nothing
                    End Try
                End If
            End If
            gMonExcel = CreateObject("Excel.Application")
            gFenThermo.Avancer(1)
            'récupération du fichier stocké
            Dim lNoCalque As Integer
            lNoCalque = 0
            ' The eighth argument is optional and defaults to 0. A non-numeric value throws, and
            ' the outer handler reports it.
            If gCmdArgs.Length > 7 Then
                lNoCalque = gCmdArgs(7)
            End If
            Dim lSiName As String
            Dim lFoName As String
            ' The file is only fetched from the store when lNoCalque is 0. lFoName is the same
            ' path as lExcelFile, so the local copy is overwritten.
            If lNoCalque = 0 Then
                lSiName = "." & gCmdArgs(3) & gCmdArgs(4)
                lFoName = "C:\Pelvimex\Authentic\Fichiers\" & gCmdArgs(4)
                ModAsp.gAsp.GetFile(lSiName, lFoName, Asp.ModAsp.E_ASP_ZONE.DATA, gIdAsp, False)

            End If
            '                          
            'récupération des infos sur le modèle à partir de l'identifiant du document
            '
            Dim lSiNameCursor As String
            Dim lFoNameCursor As String
            lSiNameCursor = "." & gCmdArgs(3) & gCmdArgs(4)
            lFoNameCursor = "C:\Pelvimex\Authentic\Fichiers\" & gCmdArgs(4)
            '
            'on reactive le thermometre gFenThermo
            '
            gFenThermo.Avancer(1)
            gMonExcel.Visible = True
            If IO.File.Exists(lExcelFile) Then

                ' A non-empty gCmdArgs(1) opens the workbook read-only without updating links.
                ' Open errors close Excel and are passed on to the outer handler.
                If (gCmdArgs(1) <> "") Then
                    Try
                        gMonDocExcel = gMonExcel.Workbooks.Open(lExcelFile, False, True)
                    Catch ex As Exception
                        gMonExcel.Quit()
                        Throw
                    End Try
                Else
                    Try
                        gMonDocExcel = gMonExcel.Workbooks.Open(lExcelFile)
                    Catch ex As Exception
                        gMonExcel.Quit()
                        Throw
                    End Try
                End If
            Else
                gMonDocExcel = gMonExcel.Workbooks.Add
                gMonExcel.ActiveDocument.SaveAs(lExcelFile)
            End If

            gFenThermo.Avancer(1)
            'On masque le thermometre gFenThermo
            '
            System.Threading.Thread.Sleep(2000)
            gDocName = gMonDocExcel.Name

            gMonDocExcel.Activate()
            gFenThermo.HideMe()

            'Boucle dans ListeDocHisto tant que le doc est ouvert
            DoLoopExcel(lProcessId, lhParentWnd, lSiNameCursor, lFoNameCursor)

            KillSecure(lExcelFile)

            Exit Sub
        Catch ex As Exception
            ' Errors are shown with their stack trace and not rethrown.
            MsgBox(ex.Message & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Stays with Excel until the workbook is closed: gMonExcel_WorkbookBeforeClose and
    ''' gMonDocExcel_WorkbookBeforeClose hold the first close back and flag it (gWordEvt = 2). The
    ''' workbook is then closed for good, Excel quits, and the file, when the user saved a change,
    ''' goes back to pSiName in the DATA zone, unless it was opened read-only (gCmdArgs(1)).
    ''' </summary>
    Public Sub DoLoopExcel(ByVal pProcessId As IntPtr, ByVal pParentWnd As IntPtr, ByVal pSiName As String, ByVal pFoName As String)
        Dim lEmpreinte As String = CrypterEnMD5(pFoName)

        gWordEvt = 0
        AddHandler gMonExcel.WorkbookBeforeClose, AddressOf gMonExcel_WorkbookBeforeClose
        AddHandler gMonDocExcel.BeforeClose, AddressOf gMonDocExcel_WorkbookBeforeClose
        Do
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(200)
        Loop Until gWordEvt = 2

        gMonDocExcel.Close(False)
        RemoveHandler gMonDocExcel.BeforeClose, AddressOf gMonDocExcel_WorkbookBeforeClose
        RemoveHandler gMonExcel.WorkbookBeforeClose, AddressOf gMonExcel_WorkbookBeforeClose
        gMonExcel.Quit()
        gWordEvt = 0

        If gCmdArgs(1) = "" AndAlso CrypterEnMD5(pFoName) <> lEmpreinte Then
            ModAsp.gAsp.PutFile(pSiName, pFoName, Asp.ModAsp.E_ASP_ZONE.DATA, gIdAsp, False)
        End If
    End Sub
End Module
