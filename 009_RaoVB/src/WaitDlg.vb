''' <summary>
''' Shows a small borderless-style wait indicator near the bottom-right corner of the primary screen
''' by cycling four PNG frames over a snapshot of the desktop taken from that spot. The constructor
''' loads the frames and starts the clock in gTime. The caller then invokes WaitDlgTurn repeatedly.
''' Each call that passes the timing test shows the form on first use, paints the saved background
''' and then the next frame into PictureBox1.Image.
''' </summary>
Public Class WaitDlg

    Public gWait_Fond As Bitmap
    Public gWait_0 As Bitmap
    Public gWait_1 As Bitmap
    Public gWait_2 As Bitmap
    Public gWait_3 As Bitmap
    ''' <summary>
    ''' Index of the frame drawn last; it advances 0→1→2→3→0, so the frames shown run 1, 2, 3, 0 and
    ''' repeat.
    ''' </summary>
    Public gNumImage As Integer
    ''' <summary>
    ''' Reference time for WaitDlgTurn's throttling; it may be set into the future to delay the next
    ''' frame.
    ''' </summary>
    Public gTime As Date

    Private Shared log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(WaitDlg))

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        If IO.File.Exists("C:\Pelvimex\Authentic\exe\Images\01.png") Then
            ' Only the first file's existence is checked; when it is missing all four frames stay
            ' Nothing and WaitDlgTurn never draws.
            Me.gWait_0 = New Bitmap("C:\Pelvimex\Authentic\exe\Images\01.png")
            Me.gWait_1 = New Bitmap("C:\Pelvimex\Authentic\exe\Images\02.png")
            Me.gWait_2 = New Bitmap("C:\Pelvimex\Authentic\exe\Images\03.png")
            Me.gWait_3 = New Bitmap("C:\Pelvimex\Authentic\exe\Images\04.png")
            Me.gWait_0.MakeTransparent(Color.White)
            Me.gWait_1.MakeTransparent(Color.White)
            Me.gWait_2.MakeTransparent(Color.White)
            Me.gWait_3.MakeTransparent(Color.White)
        End If

        Me.gTime = Now()

    End Sub

    ''' <summary>
    ''' Copies the screen rectangle at (x, y) of size nwidth×nheight into a new Cltwidth×Cltheight
    ''' bitmap, stretching when the sizes differ.
    ''' </summary>
    Public Shared Function ShotScreenPart(nwidth As Integer, nheight As Integer, Cltwidth As Integer, Cltheight As Integer, Optional x As Integer = 0, Optional y As Integer = 0) As Bitmap

        Dim b As Bitmap

        b = New Bitmap(Cltwidth, Cltheight)

        Dim myGraphics As Graphics

        myGraphics = Graphics.FromHwnd(GetDesktopWindow())

        Dim memoryImage As Graphics

        memoryImage = Graphics.FromImage(b)

        Dim dc1 As IntPtr

        dc1 = memoryImage.GetHdc

        Dim dc2 As IntPtr

        dc2 = myGraphics.GetHdc

        ' &HCC0020 is the SRCCOPY raster operation, a plain pixel copy.
        StretchBlt(dc1, 0, 0, Cltwidth, Cltheight, dc2, x, y, nwidth, nheight, &HCC0020)

        ' Both HDCs must be released before their Graphics objects are disposed, because a
        ' Graphics cannot be used while its HDC is held.
        myGraphics.ReleaseHdc(dc2)

        memoryImage.ReleaseHdc(dc1)

        myGraphics.Dispose()
        memoryImage.Dispose()

        Return b

    End Function

    Private Declare Function StretchBlt Lib "GDI32" (ByVal hDestDC As IntPtr, ByVal X As Int32, ByVal Y As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, ByVal hSrcDC As IntPtr, ByVal SrcX As Int32, ByVal SrcY As Int32, ByVal SrcWidth As Int32, ByVal SrcHeight As Int32, ByVal Rop As Int32) As Int32

    Private Declare Function GetDesktopWindow Lib "user32" () As IntPtr

    Private Sub WaitDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub WaitDlgTurn()
        Dim lTurn As Integer

        lTurn = 0

        ' Ticks are 100 ns, so 10,000,000 is 1 s and 1,000,000 is 0.1 s. After a gap longer than 1
        ' s, gTime moves 0.5 s ahead and nothing is drawn. A frame is then drawn once 0.1 s has
        ' passed beyond that point.
        If Now.Subtract(gTime).Ticks > 10000000 Then
            gTime = Now.Add(New TimeSpan(5000000))
        ElseIf Now.Subtract(gTime).Ticks > 1000000 Then
            lTurn = 1
        End If

        If lTurn = 1 AndAlso Me.gWait_0 IsNot Nothing Then

            Dim lGraph As Graphics
            If Me.Visible = False Then

                Dim lDes As Rectangle = System.Windows.Forms.Screen.GetBounds(New Point(0, 0))
                ' on récupère la taille de l'écran

                gWait_Fond = ShotScreenPart(Me.gWait_0.Width, Me.gWait_0.Height, Me.gWait_0.Width, Me.gWait_0.Height, lDes.Width - Me.gWait_0.Width - 50, lDes.Height - Me.gWait_0.Height - 100)

                ' The background is captured before Show so the snapshot does not include the
                ' dialog itself.
                Me.Show()
                ' For a 1920×1080 screen and 64×64 frames, this places the form at (1806, 916).
                Me.Location = New Point(lDes.Width - Me.gWait_0.Width - 50, lDes.Height - Me.gWait_0.Height - 100)

            End If

            gTime = Now()

            ' PictureBox1.Image must already hold an image, because Graphics.FromImage needs one.
            lGraph = Graphics.FromImage(Me.PictureBox1.Image)

            lGraph.DrawImage(Me.gWait_Fond, 0, 0, Me.gWait_Fond.Width, Me.gWait_Fond.Height)

            Select Case gNumImage
                Case 0
                    lGraph.DrawImage(Me.gWait_1, 0, 0, Me.gWait_1.Width, Me.gWait_1.Height)
                    gNumImage = 1
                Case 1
                    lGraph.DrawImage(Me.gWait_2, 0, 0, Me.gWait_2.Width, Me.gWait_2.Height)
                    gNumImage = 2
                Case 2
                    lGraph.DrawImage(Me.gWait_3, 0, 0, Me.gWait_3.Width, Me.gWait_3.Height)
                    gNumImage = 3
                Case 3
                    lGraph.DrawImage(Me.gWait_0, 0, 0, Me.gWait_0.Width, Me.gWait_0.Height)
                    gNumImage = 0
            End Select

            lGraph.Dispose()

            Me.PictureBox1.Update()
            Me.PictureBox1.Refresh()

        End If

    End Sub

    Private Sub WaitDlg_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        gWaitDlg = Nothing
    End Sub
End Class
