<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OngletModele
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

    'Requise par le Concepteur de composants Windows
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur de composants Windows
    'Elle peut être modifiée à l'aide du Concepteur de composants Windows.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlMode = New System.Windows.Forms.Panel()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.cbRedactionManuelle = New System.Windows.Forms.CheckBox()
        Me.cbChoixDefaut = New System.Windows.Forms.CheckBox()
        Me.cb6sens = New System.Windows.Forms.CheckBox()
        Me.pnlPreselection = New System.Windows.Forms.Panel()
        Me.lblPreselection = New System.Windows.Forms.Label()
        Me.cbPreselectionPelvimex = New System.Windows.Forms.CheckBox()
        Me.tbPreselectionPelvimex = New System.Windows.Forms.TextBox()
        Me.cbPreselectionEtude = New System.Windows.Forms.CheckBox()
        Me.tbPreselectionEtude = New System.Windows.Forms.TextBox()
        Me.pnlMode.SuspendLayout()
        Me.pnlPreselection.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMode
        '
        Me.pnlMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMode.BackColor = System.Drawing.Color.Transparent
        Me.pnlMode.BackgroundImage = My.Resources.Resources.DegradeBleu
        Me.pnlMode.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlMode.Controls.Add(Me.lblMode)
        Me.pnlMode.Location = New System.Drawing.Point(0, 5)
        Me.pnlMode.Name = "pnlMode"
        Me.pnlMode.Size = New System.Drawing.Size(490, 21)
        Me.pnlMode.TabIndex = 0
        '
        'lblMode
        '
        Me.lblMode.BackColor = System.Drawing.Color.Transparent
        Me.lblMode.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.ForeColor = System.Drawing.Color.White
        Me.lblMode.Location = New System.Drawing.Point(26, 0)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(372, 21)
        Me.lblMode.TabIndex = 0
        Me.lblMode.Text = "Mode de rédaction"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbRedactionManuelle
        '
        Me.cbRedactionManuelle.AutoSize = True
        Me.cbRedactionManuelle.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRedactionManuelle.Location = New System.Drawing.Point(10, 32)
        Me.cbRedactionManuelle.Name = "cbRedactionManuelle"
        Me.cbRedactionManuelle.TabIndex = 1
        Me.cbRedactionManuelle.Text = "Rédaction manuelle"
        Me.cbRedactionManuelle.UseVisualStyleBackColor = True
        Me.cbRedactionManuelle.Checked = True
        Me.cbRedactionManuelle.CheckState = System.Windows.Forms.CheckState.Checked
        '
        'cbChoixDefaut
        '
        Me.cbChoixDefaut.AutoSize = True
        Me.cbChoixDefaut.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbChoixDefaut.Location = New System.Drawing.Point(10, 56)
        Me.cbChoixDefaut.Name = "cbChoixDefaut"
        Me.cbChoixDefaut.TabIndex = 2
        Me.cbChoixDefaut.Text = "Réponses par défaut"
        Me.cbChoixDefaut.UseVisualStyleBackColor = True
        '
        'cb6sens
        '
        Me.cb6sens.AutoSize = True
        Me.cb6sens.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb6sens.Location = New System.Drawing.Point(10, 80)
        Me.cb6sens.Name = "cb6sens"
        Me.cb6sens.TabIndex = 3
        Me.cb6sens.Text = "6ème sens : réponses les plus fréquentes"
        Me.cb6sens.UseVisualStyleBackColor = True
        '
        'pnlPreselection
        '
        Me.pnlPreselection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPreselection.BackColor = System.Drawing.Color.Transparent
        Me.pnlPreselection.BackgroundImage = My.Resources.Resources.DegradeBleu
        Me.pnlPreselection.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlPreselection.Controls.Add(Me.lblPreselection)
        Me.pnlPreselection.Location = New System.Drawing.Point(0, 112)
        Me.pnlPreselection.Name = "pnlPreselection"
        Me.pnlPreselection.Size = New System.Drawing.Size(490, 21)
        Me.pnlPreselection.TabIndex = 4
        '
        'lblPreselection
        '
        Me.lblPreselection.BackColor = System.Drawing.Color.Transparent
        Me.lblPreselection.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreselection.ForeColor = System.Drawing.Color.White
        Me.lblPreselection.Location = New System.Drawing.Point(26, 0)
        Me.lblPreselection.Name = "lblPreselection"
        Me.lblPreselection.Size = New System.Drawing.Size(372, 21)
        Me.lblPreselection.TabIndex = 0
        Me.lblPreselection.Text = "Présélection"
        Me.lblPreselection.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbPreselectionPelvimex
        '
        Me.cbPreselectionPelvimex.AutoSize = True
        Me.cbPreselectionPelvimex.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbPreselectionPelvimex.Location = New System.Drawing.Point(10, 140)
        Me.cbPreselectionPelvimex.Name = "cbPreselectionPelvimex"
        Me.cbPreselectionPelvimex.TabIndex = 5
        Me.cbPreselectionPelvimex.Text = "Modèle de présélection fourni, numéro :"
        Me.cbPreselectionPelvimex.UseVisualStyleBackColor = True
        '
        'tbPreselectionPelvimex
        '
        Me.tbPreselectionPelvimex.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbPreselectionPelvimex.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbPreselectionPelvimex.Location = New System.Drawing.Point(320, 138)
        Me.tbPreselectionPelvimex.Name = "tbPreselectionPelvimex"
        Me.tbPreselectionPelvimex.Size = New System.Drawing.Size(60, 22)
        Me.tbPreselectionPelvimex.TabIndex = 6
        '
        'cbPreselectionEtude
        '
        Me.cbPreselectionEtude.AutoSize = True
        Me.cbPreselectionEtude.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbPreselectionEtude.Location = New System.Drawing.Point(10, 166)
        Me.cbPreselectionEtude.Name = "cbPreselectionEtude"
        Me.cbPreselectionEtude.TabIndex = 7
        Me.cbPreselectionEtude.Text = "Modèle de présélection de l'étude, numéro :"
        Me.cbPreselectionEtude.UseVisualStyleBackColor = True
        '
        'tbPreselectionEtude
        '
        Me.tbPreselectionEtude.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbPreselectionEtude.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbPreselectionEtude.Location = New System.Drawing.Point(320, 164)
        Me.tbPreselectionEtude.Name = "tbPreselectionEtude"
        Me.tbPreselectionEtude.Size = New System.Drawing.Size(60, 22)
        Me.tbPreselectionEtude.TabIndex = 8
        '
        'OngletModele
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Controls.Add(Me.tbPreselectionEtude)
        Me.Controls.Add(Me.cbPreselectionEtude)
        Me.Controls.Add(Me.tbPreselectionPelvimex)
        Me.Controls.Add(Me.cbPreselectionPelvimex)
        Me.Controls.Add(Me.pnlPreselection)
        Me.Controls.Add(Me.cb6sens)
        Me.Controls.Add(Me.cbChoixDefaut)
        Me.Controls.Add(Me.cbRedactionManuelle)
        Me.Controls.Add(Me.pnlMode)
        Me.Name = "OngletModele"
        Me.Size = New System.Drawing.Size(490, 559)
        Me.pnlMode.ResumeLayout(False)
        Me.pnlPreselection.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlMode As System.Windows.Forms.Panel
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents cbRedactionManuelle As System.Windows.Forms.CheckBox
    Friend WithEvents cbChoixDefaut As System.Windows.Forms.CheckBox
    Friend WithEvents cb6sens As System.Windows.Forms.CheckBox
    Friend WithEvents pnlPreselection As System.Windows.Forms.Panel
    Friend WithEvents lblPreselection As System.Windows.Forms.Label
    Friend WithEvents cbPreselectionPelvimex As System.Windows.Forms.CheckBox
    Friend WithEvents tbPreselectionPelvimex As System.Windows.Forms.TextBox
    Friend WithEvents cbPreselectionEtude As System.Windows.Forms.CheckBox
    Friend WithEvents tbPreselectionEtude As System.Windows.Forms.TextBox
End Class
