<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenMajRao
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnMaintenant = New System.Windows.Forms.Button()
        Me.BtPlusTard = New System.Windows.Forms.Button()
        Me.LbMsg = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtnMaintenant
        '
        Me.BtnMaintenant.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnMaintenant.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtnMaintenant.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMaintenant.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnMaintenant.ForeColor = System.Drawing.Color.White
        Me.BtnMaintenant.Location = New System.Drawing.Point(7, 57)
        Me.BtnMaintenant.Name = "BtnMaintenant"
        Me.BtnMaintenant.Size = New System.Drawing.Size(153, 30)
        Me.BtnMaintenant.TabIndex = 1
        Me.BtnMaintenant.Text = "Intégrer maintenant"
        Me.BtnMaintenant.UseVisualStyleBackColor = False
        '
        'BtPlusTard
        '
        Me.BtPlusTard.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtPlusTard.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtPlusTard.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtPlusTard.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtPlusTard.ForeColor = System.Drawing.Color.White
        Me.BtPlusTard.Location = New System.Drawing.Point(169, 57)
        Me.BtPlusTard.Name = "BtPlusTard"
        Me.BtPlusTard.Size = New System.Drawing.Size(153, 30)
        Me.BtPlusTard.TabIndex = 2
        Me.BtPlusTard.Text = "Plus tard"
        Me.BtPlusTard.UseVisualStyleBackColor = False
        '
        'LbMsg
        '
        Me.LbMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LbMsg.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LbMsg.Location = New System.Drawing.Point(6, 10)
        Me.LbMsg.Name = "LbMsg"
        Me.LbMsg.Size = New System.Drawing.Size(319, 42)
        Me.LbMsg.TabIndex = 3
        Me.LbMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FenMajRao
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(328, 92)
        Me.ControlBox = False
        Me.Controls.Add(Me.LbMsg)
        Me.Controls.Add(Me.BtPlusTard)
        Me.Controls.Add(Me.BtnMaintenant)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "FenMajRao"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fabrikam"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnMaintenant As System.Windows.Forms.Button
    Friend WithEvents BtPlusTard As System.Windows.Forms.Button
    Friend WithEvents LbMsg As System.Windows.Forms.Label
End Class
