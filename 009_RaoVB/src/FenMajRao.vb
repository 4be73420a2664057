' Dialog whose label text is set through TextMsg and whose height follows that text. It offers two
' choices: close only, or close and switch the main window from the view tab to the edit tab.
Imports Common.Logging

Public Class FenMajRao

    '=== Déclaration des variables ==================================================================================================================================================
    Private Shared log As ILog = LogManager.GetLogger(GetType(FenMajRao))

    '= Proprietes ===================================================================================================================================================================
    Public Property TextMsg As String
        Get
            Return LbMsg.Text
        End Get
        Set(value As String)
            LbMsg.Text = value
        End Set
    End Property

    '=== Evenements =================================================================================================================================================================
    Private Sub MsgRao_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub

    Private Sub LbMsg_Paint(sender As Object, e As PaintEventArgs) Handles LbMsg.Paint

        'Redimensionnement du Label
        Dim newSizeLbl As SizeF
        ' Measuring with the label width as the limit wraps the text; for example, a measured
        ' height of 45.3 gives a label of 45 and a window of 135, with a fixed extra 90 pixels.
        newSizeLbl = e.Graphics.MeasureString(LbMsg.Text, LbMsg.Font, LbMsg.Width)
        'Hauteur label
        LbMsg.Height = CInt(newSizeLbl.Height)
        'Hauteur de la fenêtre
        Me.Height = CInt(newSizeLbl.Height + 90)

    End Sub

    Private Sub BtPlusTard_Click(sender As Object, e As EventArgs) Handles BtPlusTard.Click
        Me.Close()
    End Sub

    Private Sub BtnMaintenant_Click(sender As Object, e As EventArgs) Handles BtnMaintenant.Click
        ' The flag is set first, so it already holds 1 when Charger runs on the edit tab.
        gNewForceEvt = 1
        Me.Close()
        gwNewRao.OngletRaoVisu1.Visible = False
        gwNewRao.OngletRaoModif1.Visible = True
        gwNewRao.OngletRaoModif1.Charger(True)

    End Sub

End Class
