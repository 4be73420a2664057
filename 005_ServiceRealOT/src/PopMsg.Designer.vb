Partial Class PopMsg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents LbMsg As System.Windows.Forms.Label
    Friend WithEvents BtOk As System.Windows.Forms.Button
    Friend WithEvents BtDetails As System.Windows.Forms.Button
    Friend WithEvents TbDetails As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LbMsg = New System.Windows.Forms.Label
        Me.BtOk = New System.Windows.Forms.Button
        Me.BtDetails = New System.Windows.Forms.Button
        Me.TbDetails = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'LbMsg
        '
        Me.LbMsg.Location = New System.Drawing.Point(8, 16)
        Me.LbMsg.Name = "LbMsg"
        Me.LbMsg.Size = New System.Drawing.Size(392, 64)
        Me.LbMsg.TabIndex = 0
        '
        'BtOk
        '
        Me.BtOk.Location = New System.Drawing.Point(320, 88)
        Me.BtOk.Name = "BtOk"
        Me.BtOk.Size = New System.Drawing.Size(80, 24)
        Me.BtOk.TabIndex = 1
        Me.BtOk.Text = "Ok"
        '
        'BtDetails
        '
        Me.BtDetails.Location = New System.Drawing.Point(8, 88)
        Me.BtDetails.Name = "BtDetails"
        Me.BtDetails.Size = New System.Drawing.Size(80, 24)
        Me.BtDetails.TabIndex = 2
        Me.BtDetails.Text = "Détails"
        '
        'TbDetails
        '
        Me.TbDetails.Location = New System.Drawing.Point(8, 128)
        Me.TbDetails.Multiline = True
        Me.TbDetails.Name = "TbDetails"
        Me.TbDetails.ReadOnly = True
        Me.TbDetails.Size = New System.Drawing.Size(392, 224)
        Me.TbDetails.TabIndex = 3
        Me.TbDetails.Text = ""
        '
        'PopMsg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(408, 362)
        Me.Controls.Add(Me.TbDetails)
        Me.Controls.Add(Me.BtDetails)
        Me.Controls.Add(Me.BtOk)
        Me.Controls.Add(Me.LbMsg)
        Me.Name = "PopMsg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Service Web Notarial"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
