<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucMailEtFichierJoint
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucMailEtFichierJoint))
        Me.cbFichierJoint = New System.Windows.Forms.CheckBox
        Me.cobFichierJoint = New System.Windows.Forms.ComboBox
        Me.pnlContenuEmail = New System.Windows.Forms.Panel
        Me.pnlTitreEmail = New System.Windows.Forms.Panel
        Me.btnChgtObjet = New System.Windows.Forms.Button
        Me.lblMail = New System.Windows.Forms.Label
        Me.pnlContenuEmail.SuspendLayout()
        Me.pnlTitreEmail.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbFichierJoint
        '
        Me.cbFichierJoint.AutoSize = True
        Me.cbFichierJoint.Location = New System.Drawing.Point(12, 7)
        Me.cbFichierJoint.Name = "cbFichierJoint"
        Me.cbFichierJoint.Size = New System.Drawing.Size(15, 14)
        Me.cbFichierJoint.TabIndex = 0
        Me.cbFichierJoint.UseVisualStyleBackColor = True
        '
        'cobFichierJoint
        '
        Me.cobFichierJoint.FormattingEnabled = True
        Me.cobFichierJoint.Location = New System.Drawing.Point(35, 2)
        Me.cobFichierJoint.Name = "cobFichierJoint"
        Me.cobFichierJoint.Size = New System.Drawing.Size(528, 21)
        Me.cobFichierJoint.TabIndex = 2
        '
        'pnlContenuEmail
        '
        Me.pnlContenuEmail.Controls.Add(Me.cbFichierJoint)
        Me.pnlContenuEmail.Controls.Add(Me.cobFichierJoint)
        Me.pnlContenuEmail.Location = New System.Drawing.Point(0, 0)
        Me.pnlContenuEmail.Name = "pnlContenuEmail"
        Me.pnlContenuEmail.Size = New System.Drawing.Size(563, 25)
        Me.pnlContenuEmail.TabIndex = 3
        '
        'pnlTitreEmail
        '
        Me.pnlTitreEmail.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.pnlTitreEmail.BackgroundImage = CType(resources.GetObject("pnlTitreEmail.BackgroundImage"), System.Drawing.Image)
        Me.pnlTitreEmail.Controls.Add(Me.btnChgtObjet)
        Me.pnlTitreEmail.Controls.Add(Me.lblMail)
        Me.pnlTitreEmail.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitreEmail.Name = "pnlTitreEmail"
        Me.pnlTitreEmail.Size = New System.Drawing.Size(563, 25)
        Me.pnlTitreEmail.TabIndex = 4
        '
        'btnChgtObjet
        '
        Me.btnChgtObjet.Image = CType(resources.GetObject("btnChgtObjet.Image"), System.Drawing.Image)
        Me.btnChgtObjet.Location = New System.Drawing.Point(3, 3)
        Me.btnChgtObjet.Name = "btnChgtObjet"
        Me.btnChgtObjet.Size = New System.Drawing.Size(26, 22)
        Me.btnChgtObjet.TabIndex = 1
        Me.btnChgtObjet.UseVisualStyleBackColor = True
        '
        'lblMail
        '
        Me.lblMail.AutoSize = True
        Me.lblMail.BackColor = System.Drawing.Color.Transparent
        Me.lblMail.ForeColor = System.Drawing.Color.White
        Me.lblMail.Location = New System.Drawing.Point(32, 7)
        Me.lblMail.Name = "lblMail"
        Me.lblMail.Size = New System.Drawing.Size(39, 13)
        Me.lblMail.TabIndex = 0
        Me.lblMail.Text = "Label1"
        '
        'ucMailEtFichierJoint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Controls.Add(Me.pnlTitreEmail)
        Me.Controls.Add(Me.pnlContenuEmail)
        Me.Name = "ucMailEtFichierJoint"
        Me.Size = New System.Drawing.Size(563, 25)
        Me.pnlContenuEmail.ResumeLayout(False)
        Me.pnlContenuEmail.PerformLayout()
        Me.pnlTitreEmail.ResumeLayout(False)
        Me.pnlTitreEmail.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cbFichierJoint As System.Windows.Forms.CheckBox
    Friend WithEvents cobFichierJoint As System.Windows.Forms.ComboBox
    Friend WithEvents pnlContenuEmail As System.Windows.Forms.Panel
    Friend WithEvents pnlTitreEmail As System.Windows.Forms.Panel
    Friend WithEvents lblMail As System.Windows.Forms.Label
    Friend WithEvents btnChgtObjet As System.Windows.Forms.Button

End Class
