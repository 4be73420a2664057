<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenEnregistrerModele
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

	Friend WithEvents BtnAnnuler As System.Windows.Forms.Button
	Friend WithEvents BtnEnregistrer As System.Windows.Forms.Button
	Friend WithEvents tbNouveauNom As System.Windows.Forms.TextBox
	Friend WithEvents LbMsg As System.Windows.Forms.Label

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.BtnAnnuler = New System.Windows.Forms.Button()
		Me.BtnEnregistrer = New System.Windows.Forms.Button()
		Me.LbMsg = New System.Windows.Forms.Label()
		Me.tbNouveauNom = New System.Windows.Forms.TextBox()
		Me.SuspendLayout()
		'
		'BtnAnnuler
		'
		Me.BtnAnnuler.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.BtnAnnuler.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
		Me.BtnAnnuler.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.BtnAnnuler.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BtnAnnuler.ForeColor = System.Drawing.Color.White
		Me.BtnAnnuler.Location = New System.Drawing.Point(27, 66)
		Me.BtnAnnuler.Name = "BtnAnnuler"
		Me.BtnAnnuler.Size = New System.Drawing.Size(153, 30)
		Me.BtnAnnuler.TabIndex = 1
		Me.BtnAnnuler.Text = "Annuler"
		Me.BtnAnnuler.UseVisualStyleBackColor = False
		'
		'BtnEnregistrer
		'
		Me.BtnEnregistrer.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.BtnEnregistrer.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
		Me.BtnEnregistrer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.BtnEnregistrer.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BtnEnregistrer.ForeColor = System.Drawing.Color.White
		Me.BtnEnregistrer.Location = New System.Drawing.Point(189, 66)
		Me.BtnEnregistrer.Name = "BtnEnregistrer"
		Me.BtnEnregistrer.Size = New System.Drawing.Size(153, 30)
		Me.BtnEnregistrer.TabIndex = 2
		Me.BtnEnregistrer.Text = "Valider"
		Me.BtnEnregistrer.UseVisualStyleBackColor = False
		'
		'LbMsg
		'
		Me.LbMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.LbMsg.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LbMsg.Location = New System.Drawing.Point(24, 10)
		Me.LbMsg.Name = "LbMsg"
		Me.LbMsg.Size = New System.Drawing.Size(315, 23)
		Me.LbMsg.TabIndex = 3
		Me.LbMsg.Text = "Nouveau nom du modèle :"
		Me.LbMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'tbNouveauNom
		'
		Me.tbNouveauNom.Font = New System.Drawing.Font("Verdana", 9.75!)
		Me.tbNouveauNom.Location = New System.Drawing.Point(27, 36)
		Me.tbNouveauNom.Name = "tbNouveauNom"
		Me.tbNouveauNom.Size = New System.Drawing.Size(315, 23)
		Me.tbNouveauNom.TabIndex = 6
		'
		'FenEnregistrerModele
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
		Me.ClientSize = New System.Drawing.Size(369, 105)
		Me.ControlBox = False
		Me.Controls.Add(Me.BtnAnnuler)
		Me.Controls.Add(Me.tbNouveauNom)
		Me.Controls.Add(Me.BtnEnregistrer)
		Me.Controls.Add(Me.LbMsg)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
		Me.Name = "FenEnregistrerModele"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Scribo.Pro"
		Me.TopMost = True
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
