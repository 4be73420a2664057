<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OngletRaoVisu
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlRao = New Authentic.Windows.Forms.VerticalScrollPanel(Me.components)
        Me.cbAffichage = New System.Windows.Forms.ComboBox()
        Me.BtnMemo = New System.Windows.Forms.PictureBox()
        Me.btnRedaction = New System.Windows.Forms.Button()
        Me.btnMenuRi = New System.Windows.Forms.Button()
        Me.btnVueRao = New System.Windows.Forms.Button()
        Me.btnSauvegarder = New System.Windows.Forms.Button()
        Me.pbDevelopperParties = New System.Windows.Forms.PictureBox()
        Me.pbReduireParties = New System.Windows.Forms.PictureBox()
        Me.larao = New RaoVB.ListeRao()
        Me.pnlRao.SuspendLayout()
        CType(Me.BtnMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbDevelopperParties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbReduireParties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlRao
        '
        Me.pnlRao.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRao.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pnlRao.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRao.Controls.Add(Me.BtnMemo)
        Me.pnlRao.Controls.Add(Me.btnRedaction)
        Me.pnlRao.Controls.Add(Me.btnMenuRi)
        Me.pnlRao.Controls.Add(Me.btnVueRao)
        Me.pnlRao.Controls.Add(Me.btnSauvegarder)
        Me.pnlRao.Controls.Add(Me.pbDevelopperParties)
        Me.pnlRao.Controls.Add(Me.pbReduireParties)
        Me.pnlRao.Controls.Add(Me.cbAffichage)
        Me.pnlRao.Controls.Add(Me.larao)
        Me.pnlRao.Location = New System.Drawing.Point(0, 0)
        Me.pnlRao.Name = "pnlRao"
        Me.pnlRao.Size = New System.Drawing.Size(490, 549)
        Me.pnlRao.TabIndex = 0
        '
        'cbAffichage
        '
        Me.cbAffichage.BackColor = System.Drawing.Color.White
        Me.cbAffichage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAffichage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbAffichage.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbAffichage.FormattingEnabled = True
        Me.cbAffichage.Items.AddRange(New Object() {"Afficher tous les choix", "Masquer les choix automatiques", "N'afficher que les choix marqués"})
        Me.cbAffichage.Location = New System.Drawing.Point(4, 4)
        Me.cbAffichage.Name = "cbAffichage"
        Me.cbAffichage.Size = New System.Drawing.Size(285, 22)
        Me.cbAffichage.TabIndex = 2
        '
        'BtnMemo
        '
        Me.BtnMemo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnMemo.Image = Global.RaoVB.My.Resources.Resources.MemoBlack
        Me.BtnMemo.Location = New System.Drawing.Point(436, 1)
        Me.BtnMemo.Name = "BtnMemo"
        Me.BtnMemo.Size = New System.Drawing.Size(25, 25)
        Me.BtnMemo.TabIndex = 38
        Me.BtnMemo.TabStop = False
        '
        'btnRedaction
        '
        Me.btnRedaction.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRedaction.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRedaction.FlatAppearance.BorderSize = 0
        Me.btnRedaction.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRedaction.Image = Global.RaoVB.My.Resources.Resources.petitRefresh
        Me.btnRedaction.Location = New System.Drawing.Point(359, 0)
        Me.btnRedaction.Name = "btnRedaction"
        Me.btnRedaction.Size = New System.Drawing.Size(25, 25)
        Me.btnRedaction.TabIndex = 37
        Me.btnRedaction.TabStop = False
        Me.ToolTip1.SetToolTip(Me.btnRedaction, "Passer en  mode rédaction")
        Me.btnRedaction.UseVisualStyleBackColor = True
        '
        'btnMenuRi
        '
        Me.btnMenuRi.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMenuRi.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnMenuRi.FlatAppearance.BorderSize = 0
        Me.btnMenuRi.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuRi.Image = Global.RaoVB.My.Resources.Resources.ri
        Me.btnMenuRi.Location = New System.Drawing.Point(408, 0)
        Me.btnMenuRi.Name = "btnMenuRi"
        Me.btnMenuRi.Size = New System.Drawing.Size(25, 25)
        Me.btnMenuRi.TabIndex = 36
        Me.btnMenuRi.UseVisualStyleBackColor = True
        '
        'btnVueRao
        '
        Me.btnVueRao.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVueRao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnVueRao.FlatAppearance.BorderSize = 0
        Me.btnVueRao.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVueRao.Image = Global.RaoVB.My.Resources.Resources.V_rao
        Me.btnVueRao.Location = New System.Drawing.Point(383, 0)
        Me.btnVueRao.Name = "btnVueRao"
        Me.btnVueRao.Size = New System.Drawing.Size(25, 25)
        Me.btnVueRao.TabIndex = 23
        Me.btnVueRao.UseVisualStyleBackColor = True
        '
        'btnSauvegarder
        '
        Me.btnSauvegarder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSauvegarder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSauvegarder.FlatAppearance.BorderSize = 0
        Me.btnSauvegarder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSauvegarder.Image = Global.RaoVB.My.Resources.Resources.Enregistrer
        Me.btnSauvegarder.Location = New System.Drawing.Point(460, 0)
        Me.btnSauvegarder.Name = "btnSauvegarder"
        Me.btnSauvegarder.Size = New System.Drawing.Size(25, 25)
        Me.btnSauvegarder.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.btnSauvegarder, "Enregistrement du document dans Authentic")
        Me.btnSauvegarder.UseVisualStyleBackColor = True
        '
        'pbDevelopperParties
        '
        Me.pbDevelopperParties.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbDevelopperParties.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pbDevelopperParties.Image = Global.RaoVB.My.Resources.Resources.RAOpupucePlus
        Me.pbDevelopperParties.Location = New System.Drawing.Point(318, 8)
        Me.pbDevelopperParties.Name = "pbDevelopperParties"
        Me.pbDevelopperParties.Size = New System.Drawing.Size(12, 12)
        Me.pbDevelopperParties.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbDevelopperParties.TabIndex = 4
        Me.pbDevelopperParties.TabStop = False
        '
        'pbReduireParties
        '
        Me.pbReduireParties.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbReduireParties.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pbReduireParties.Image = Global.RaoVB.My.Resources.Resources.RAOpupuceMoins
        Me.pbReduireParties.Location = New System.Drawing.Point(339, 8)
        Me.pbReduireParties.Name = "pbReduireParties"
        Me.pbReduireParties.Size = New System.Drawing.Size(12, 12)
        Me.pbReduireParties.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbReduireParties.TabIndex = 3
        Me.pbReduireParties.TabStop = False
        '
        'larao
        '
        Me.larao.AfficherQueFlag = True
        Me.larao.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.larao.ListeEnModif = False
        Me.larao.Location = New System.Drawing.Point(-1, 28)
        Me.larao.MasquerMenusAuto = True
        Me.larao.Name = "larao"
        Me.larao.Size = New System.Drawing.Size(490, 520)
        Me.larao.TabIndex = 0
        '
        'OngletRaoVisu
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.pnlRao)
        Me.Name = "OngletRaoVisu"
        Me.Size = New System.Drawing.Size(490, 549)
        Me.pnlRao.ResumeLayout(False)
        CType(Me.BtnMemo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbDevelopperParties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbReduireParties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents larao As ListeRao
    Friend WithEvents cbAffichage As System.Windows.Forms.ComboBox
    Friend WithEvents pnlRao As Authentic.Windows.Forms.VerticalScrollPanel
    Friend WithEvents pbReduireParties As System.Windows.Forms.PictureBox
    Friend WithEvents pbDevelopperParties As System.Windows.Forms.PictureBox
    Friend WithEvents btnSauvegarder As System.Windows.Forms.Button
    Friend WithEvents btnVueRao As System.Windows.Forms.Button
    Friend WithEvents btnMenuRi As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnRedaction As System.Windows.Forms.Button
    Friend WithEvents BtnMemo As System.Windows.Forms.PictureBox

End Class
