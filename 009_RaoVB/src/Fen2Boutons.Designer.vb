<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Fen2Boutons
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

	Friend WithEvents Btn1 As System.Windows.Forms.Button
	Friend WithEvents Btn2 As System.Windows.Forms.Button
	Friend WithEvents BtnMaintenant As System.Windows.Forms.Button
	Friend WithEvents lblMessage As System.Windows.Forms.Label

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.Btn1 = New System.Windows.Forms.Button()
		Me.Btn2 = New System.Windows.Forms.Button()
		Me.lblMessage = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'Btn1
		'
		Me.Btn1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.Btn1.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
		Me.Btn1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Btn1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Btn1.ForeColor = System.Drawing.Color.White
		Me.Btn1.Location = New System.Drawing.Point(7, 57)
		Me.Btn1.Name = "Btn1"
		Me.Btn1.Size = New System.Drawing.Size(153, 30)
		Me.Btn1.TabIndex = 1
		Me.Btn1.Text = "Oui"
		Me.Btn1.UseVisualStyleBackColor = False
		'
		'Btn2
		'
		Me.Btn2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.Btn2.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
		Me.Btn2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Btn2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Btn2.ForeColor = System.Drawing.Color.White
		Me.Btn2.Location = New System.Drawing.Point(169, 57)
		Me.Btn2.Name = "Btn2"
		Me.Btn2.Size = New System.Drawing.Size(153, 30)
		Me.Btn2.TabIndex = 2
		Me.Btn2.Text = "Non"
		Me.Btn2.UseVisualStyleBackColor = False
		'
		'lblMessage
		'
		Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblMessage.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMessage.Location = New System.Drawing.Point(6, 10)
		Me.lblMessage.Name = "lblMessage"
		Me.lblMessage.Size = New System.Drawing.Size(319, 42)
		Me.lblMessage.TabIndex = 3
		Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Fen2Boutons
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
		Me.ClientSize = New System.Drawing.Size(328, 92)
		Me.ControlBox = False
		Me.Controls.Add(Me.lblMessage)
		Me.Controls.Add(Me.Btn2)
		Me.Controls.Add(Me.Btn1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
		Me.Name = "Fen2Boutons"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Scribo.Pro"
		Me.TopMost = True
		Me.ResumeLayout(False)

	End Sub

End Class
