<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MsgRao
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents BtOui As System.Windows.Forms.Button
    Friend WithEvents BtNon As System.Windows.Forms.Button
    Friend WithEvents BtAnnuler As System.Windows.Forms.Button
    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtOui = New System.Windows.Forms.Button()
        Me.BtNon = New System.Windows.Forms.Button()
        Me.BtAnnuler = New System.Windows.Forms.Button()
        Me.LbMsg = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtOui
        '
        Me.BtOui.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtOui.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtOui.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtOui.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtOui.ForeColor = System.Drawing.Color.White
        Me.BtOui.Location = New System.Drawing.Point(40, 59)
        Me.BtOui.Name = "BtOui"
        Me.BtOui.Size = New System.Drawing.Size(80, 30)
        Me.BtOui.TabIndex = 0
        Me.BtOui.Text = "Oui"
        Me.BtOui.UseVisualStyleBackColor = False
        '
        'BtNon
        '
        Me.BtNon.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtNon.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtNon.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtNon.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtNon.ForeColor = System.Drawing.Color.White
        Me.BtNon.Location = New System.Drawing.Point(128, 59)
        Me.BtNon.Name = "BtNon"
        Me.BtNon.Size = New System.Drawing.Size(80, 30)
        Me.BtNon.TabIndex = 1
        Me.BtNon.Text = "Non"
        Me.BtNon.UseVisualStyleBackColor = False
        '
        'BtAnnuler
        '
        Me.BtAnnuler.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtAnnuler.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtAnnuler.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtAnnuler.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtAnnuler.ForeColor = System.Drawing.Color.White
        Me.BtAnnuler.Location = New System.Drawing.Point(216, 59)
        Me.BtAnnuler.Name = "BtAnnuler"
        Me.BtAnnuler.Size = New System.Drawing.Size(80, 30)
        Me.BtAnnuler.TabIndex = 2
        Me.BtAnnuler.Text = "Annuler"
        Me.BtAnnuler.UseVisualStyleBackColor = False
        '
        'LbMsg
        '
        Me.LbMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LbMsg.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LbMsg.Location = New System.Drawing.Point(6, 2)
        Me.LbMsg.Name = "LbMsg"
        Me.LbMsg.Size = New System.Drawing.Size(319, 54)
        Me.LbMsg.TabIndex = 3
        Me.LbMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MsgRao
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(328, 94)
        Me.ControlBox = False
        Me.Controls.Add(Me.LbMsg)
        Me.Controls.Add(Me.BtAnnuler)
        Me.Controls.Add(Me.BtNon)
        Me.Controls.Add(Me.BtOui)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "MsgRao"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Notiva"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LbMsg As System.Windows.Forms.Label
End Class
