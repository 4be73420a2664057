Imports Word = Microsoft.Office.Interop.Word
Imports System.Reflection

Module ModHiddenWin
    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModHiddenWin))

    Public gNewUserWindow As Word.Window
    Public gNewUserWindowActive As Boolean = False

    Public Sub CloseHiddenWindow()
        If gNewUserWindowActive Then
            If gNewUserWindow Is Nothing Then gNewUserWindow = gActe0Win.NewWindow
            gNewUserWindow.Activate()

            ' Definir la nouvelle fenetre en mode normal
            gNewUserWindow.View.ShowHiddenText = False
            gNewUserWindow.View.ShowFieldCodes = False
            gNewUserWindow.View.ShowAll = False

            gNewUserWindow.Visible = True

        End If
    End Sub

    Public Sub NewActiveHiddenWindow()
        If gNewUserWindowActive Then
            If gNewUserWindow Is Nothing Then gNewUserWindow = gActe0Win.NewWindow

            ' Definir la première fenetre en mode FINE
            gActe0Win.View.ShowHiddenText = True
            gActe0Win.View.ShowFieldCodes = True
            gActe0Win.Visible = False

            ' Definir la nouvelle fenetre en mode normal
            gNewUserWindow.View.ShowHiddenText = False
            gNewUserWindow.View.ShowFieldCodes = False
            gNewUserWindow.View.ShowAll = False

            gNewUserWindow.Visible = True
            gNewUserWindow.Activate()

        End If
    End Sub

    Public Sub ActiveUserWindow()
        If gNewUserWindowActive Then
            If gNewInterfaceType = "RAO" Then gNewUserWindow.Activate()
        Else
            If gNewInterfaceType = "RAO" Then
                If gActe0Doc IsNot Nothing Then gActe0Doc.Activate()
                If gActe0Win IsNot Nothing Then gActe0Win.Activate()
            ElseIf gNewInterfaceType = "PROD" Then
                Try
                    ListeRaoProd.ProduitSelection.MonDoc.Activate()
                Catch ex As Exception
                    WriteTrace("ActiveUserWindow : Erreur activate : " & ex.Message)
                End Try
            End If
        End If

    End Sub
    '
    ' Synchronisation des deux fenetres sur la position actuelle
    '
    Public Sub SynchroHiddenWindow()
        If gNewUserWindowActive Then
            gNewUserWindow.ScrollIntoView(gActe0Win.Selection.Range, True)
            System.Windows.Forms.Application.DoEvents()
            gActe0Win.Activate()

            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ' -------------------------------------------------------
    ' Recopie l'image de l'écran en mémoire
    ' -------------------------------------------------------

    Public Sub GetScreen(ByVal x As Integer, ByVal y As Integer, ByVal aWidth As Integer, ByVal aHheight As Integer,
                        ByRef resultBmp As System.Drawing.Bitmap, ByRef hDC As IntPtr, ByRef bmpDC As IntPtr, ByRef SrcGraph As System.Drawing.Graphics, ByRef BmpGraph As System.Drawing.Graphics)
        resultBmp = New System.Drawing.Bitmap(aWidth, aHheight)

        SrcGraph = System.Drawing.Graphics.FromHwnd(GetDesktopWindow)
        BmpGraph = System.Drawing.Graphics.FromImage(resultBmp)
        bmpDC = BmpGraph.GetHdc

        hDC = SrcGraph.GetHdc

        StretchBlt(bmpDC, 0, 0, aWidth, aHheight, hDC, 0, 0, aWidth, aHheight, SRCCOPY)

    End Sub

    Public Sub PutScreen(ByVal x As Integer, ByVal y As Integer, ByVal aWidth As Integer, ByVal aHheight As Integer,
                      ByRef resultBmp As System.Drawing.Bitmap, ByRef hDC As IntPtr, ByRef bmpDC As IntPtr, ByRef SrcGraph As System.Drawing.Graphics, ByRef BmpGraph As System.Drawing.Graphics)

        StretchBlt(hDC, 0, 0, aWidth, aHheight, bmpDC, 0, 0, aWidth, aHheight, SRCCOPY)
    End Sub


    Public Sub ReleaseScreen(ByVal x As Integer, ByVal y As Integer, ByVal aWidth As Integer, ByVal aHheight As Integer,
                        ByRef resultBmp As System.Drawing.Bitmap, ByRef hDC As IntPtr, ByRef bmpDC As IntPtr, ByRef SrcGraph As System.Drawing.Graphics, ByRef BmpGraph As System.Drawing.Graphics)

        StretchBlt(hDC, 0, 0, aWidth, aHheight, bmpDC, 0, 0, aWidth, aHheight, SRCCOPY)
        SrcGraph.ReleaseHdc(hDC)

        BmpGraph.ReleaseHdc(bmpDC)

        SrcGraph.Dispose()
        BmpGraph.Dispose()

    End Sub

    Private Const SRCCOPY As Integer = &HCC0020
    Private Declare Function StretchBlt Lib "GDI32" (ByVal hDestDC As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal SrcX As Integer, ByVal SrcY As Integer, ByVal SrcWidth As Integer, ByVal SrcHeight As Integer, ByVal Rop As Integer) As Integer

    Private Declare Function GetDesktopWindow Lib "user32" () As IntPtr

End Module
