<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LigneRao
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose avec le motif Component Designer pour nettoyer la liste des composants.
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
        Me.lblQuestion = New System.Windows.Forms.Label()
        Me.lblReponse = New System.Windows.Forms.Label()
        Me.pnlTraitIdx = New System.Windows.Forms.Panel()
        Me.pnlDegrade = New System.Windows.Forms.Panel()
        Me.pbPuce = New System.Windows.Forms.PictureBox()
        Me.pnlDegrade.SuspendLayout()
        CType(Me.pbPuce, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblQuestion
        '
        Me.lblQuestion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblQuestion.AutoSize = True
        Me.lblQuestion.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuestion.Location = New System.Drawing.Point(21, 1)
        Me.lblQuestion.Name = "lblQuestion"
        Me.lblQuestion.Size = New System.Drawing.Size(49, 14)
        Me.lblQuestion.TabIndex = 1
        Me.lblQuestion.Text = "Label1"
        Me.lblQuestion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblReponse
        '
        Me.lblReponse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReponse.AutoSize = True
        Me.lblReponse.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReponse.ForeColor = System.Drawing.Color.Black
        Me.lblReponse.Location = New System.Drawing.Point(21, 17)
        Me.lblReponse.Name = "lblReponse"
        Me.lblReponse.Size = New System.Drawing.Size(49, 14)
        Me.lblReponse.TabIndex = 2
        Me.lblReponse.Text = "Label1"
        Me.lblReponse.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlTraitIdx
        '
        Me.pnlTraitIdx.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.pnlTraitIdx.Location = New System.Drawing.Point(4, -1)
        Me.pnlTraitIdx.Name = "pnlTraitIdx"
        Me.pnlTraitIdx.Size = New System.Drawing.Size(5, 38)
        Me.pnlTraitIdx.TabIndex = 3
        Me.pnlTraitIdx.Visible = False
        '
        'pnlDegrade
        '
        Me.pnlDegrade.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDegrade.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlDegrade.Controls.Add(Me.lblQuestion)
        Me.pnlDegrade.Controls.Add(Me.pbPuce)
        Me.pnlDegrade.Controls.Add(Me.lblReponse)
        Me.pnlDegrade.Controls.Add(Me.pnlTraitIdx)
        Me.pnlDegrade.Location = New System.Drawing.Point(0, 1)
        Me.pnlDegrade.Name = "pnlDegrade"
        Me.pnlDegrade.Size = New System.Drawing.Size(341, 36)
        Me.pnlDegrade.TabIndex = 5
        '
        'pbPuce
        '
        Me.pbPuce.Image = My.Resources.RaoPuceDroite
        Me.pbPuce.Location = New System.Drawing.Point(14, 5)
        Me.pbPuce.Name = "pbPuce"
        Me.pbPuce.Size = New System.Drawing.Size(10, 10)
        Me.pbPuce.TabIndex = 4
        Me.pbPuce.TabStop = False
        '
        'LigneRao
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Transparent
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Controls.Add(Me.pnlDegrade)
        Me.Name = "LigneRao"
        Me.Size = New System.Drawing.Size(341, 38)
        Me.pnlDegrade.ResumeLayout(False)
        Me.pnlDegrade.PerformLayout()
        CType(Me.pbPuce, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblQuestion As System.Windows.Forms.Label
    Friend WithEvents lblReponse As System.Windows.Forms.Label
    Friend WithEvents pnlTraitIdx As System.Windows.Forms.Panel
    Friend WithEvents pbPuce As System.Windows.Forms.PictureBox
    Friend WithEvents pnlDegrade As System.Windows.Forms.Panel

End Class
