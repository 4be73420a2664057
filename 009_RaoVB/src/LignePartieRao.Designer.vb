<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LignePartieRao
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
        Me.pnlDegrade = New System.Windows.Forms.Panel
        Me.btnPlusMoins = New System.Windows.Forms.PictureBox
        Me.lblPartie = New System.Windows.Forms.Label
        Me.pnlDegrade.SuspendLayout()
        CType(Me.btnPlusMoins, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlDegrade
        '
        Me.pnlDegrade.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlDegrade.BackColor = System.Drawing.Color.Transparent
        Me.pnlDegrade.BackgroundImage = My.Resources.DegradeBleu
        Me.pnlDegrade.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlDegrade.Controls.Add(Me.btnPlusMoins)
        Me.pnlDegrade.Controls.Add(Me.lblPartie)
        Me.pnlDegrade.Location = New System.Drawing.Point(0, 1)
        Me.pnlDegrade.Name = "pnlDegrade"
        Me.pnlDegrade.Size = New System.Drawing.Size(360, 22)
        Me.pnlDegrade.TabIndex = 2
        '
        'btnPlusMoins
        '
        Me.btnPlusMoins.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlusMoins.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPlusMoins.Image = My.Resources.RAOpuceMoins
        Me.btnPlusMoins.Location = New System.Drawing.Point(341, 6)
        Me.btnPlusMoins.Name = "btnPlusMoins"
        Me.btnPlusMoins.Size = New System.Drawing.Size(12, 12)
        Me.btnPlusMoins.TabIndex = 0
        Me.btnPlusMoins.TabStop = False
        '
        'lblPartie
        '
        Me.lblPartie.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPartie.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartie.ForeColor = System.Drawing.Color.Green
        Me.lblPartie.Location = New System.Drawing.Point(0, -1)
        Me.lblPartie.Name = "lblPartie"
        Me.lblPartie.Size = New System.Drawing.Size(360, 24)
        Me.lblPartie.TabIndex = 1
        Me.lblPartie.Text = "Nom de partie"
        Me.lblPartie.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LignePartieRao
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.pnlDegrade)
        Me.Name = "LignePartieRao"
        Me.Size = New System.Drawing.Size(360, 24)
        Me.pnlDegrade.ResumeLayout(False)
        CType(Me.btnPlusMoins, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnPlusMoins As System.Windows.Forms.PictureBox
    Friend WithEvents lblPartie As System.Windows.Forms.Label
    Friend WithEvents pnlDegrade As System.Windows.Forms.Panel

End Class
