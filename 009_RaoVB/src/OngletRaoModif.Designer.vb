<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OngletRaoModif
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

    'Requise par le Concepteur de composants
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur de composants
    'Elle peut être modifiée à l'aide du Concepteur de composants.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlQuestionRao = New System.Windows.Forms.Panel()
        Me.PbRestRao = New System.Windows.Forms.PictureBox()
        Me.PbInfoBulle = New System.Windows.Forms.PictureBox()
        Me.pbFlag = New System.Windows.Forms.PictureBox()
        Me.btnPrecedent = New System.Windows.Forms.Button()
        Me.btnSuivant = New System.Windows.Forms.Button()
        Me.btQuitter = New System.Windows.Forms.Button()
        Me.cbFlagRao = New System.Windows.Forms.CheckBox()
        Me.ListRep = New NewCtrlRao()
        Me.Question = New NewRaoLabel()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnRedaction = New System.Windows.Forms.Button()
        Me.btnSauvegarder = New System.Windows.Forms.Button()
        Me.pnlRao = New Authentic.Windows.Forms.VerticalScrollPanel(Me.components)
        Me.BtnMemo = New System.Windows.Forms.PictureBox()
        Me.pbClauseSuppr = New System.Windows.Forms.PictureBox()
        Me.pbBuffer = New System.Windows.Forms.PictureBox()
        Me.btnMenuRi = New System.Windows.Forms.Button()
        Me.btnVueRao = New System.Windows.Forms.Button()
        Me.pbDevelopperParties = New System.Windows.Forms.PictureBox()
        Me.pbReduireParties = New System.Windows.Forms.PictureBox()
        Me.cbAffichage = New System.Windows.Forms.ComboBox()
        Me.laraoModif = New ListeRao()
        Me.pnlQuestionRao.SuspendLayout()
        CType(Me.PbRestRao, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbInfoBulle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbFlag, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Question, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRao.SuspendLayout()
        CType(Me.BtnMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbClauseSuppr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbBuffer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbDevelopperParties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbReduireParties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlQuestionRao
        '
        Me.pnlQuestionRao.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlQuestionRao.Controls.Add(Me.PbRestRao)
        Me.pnlQuestionRao.Controls.Add(Me.PbInfoBulle)
        Me.pnlQuestionRao.Controls.Add(Me.pbFlag)
        Me.pnlQuestionRao.Controls.Add(Me.btnPrecedent)
        Me.pnlQuestionRao.Controls.Add(Me.btnSuivant)
        Me.pnlQuestionRao.Controls.Add(Me.btQuitter)
        Me.pnlQuestionRao.Controls.Add(Me.cbFlagRao)
        Me.pnlQuestionRao.Controls.Add(Me.ListRep)
        Me.pnlQuestionRao.Controls.Add(Me.Question)
        Me.pnlQuestionRao.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlQuestionRao.Location = New System.Drawing.Point(0, 306)
        Me.pnlQuestionRao.Name = "pnlQuestionRao"
        Me.pnlQuestionRao.Size = New System.Drawing.Size(490, 253)
        Me.pnlQuestionRao.TabIndex = 28
        '
        'PbRestRao
        '
        Me.PbRestRao.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PbRestRao.BackColor = System.Drawing.Color.White
        Me.PbRestRao.BackgroundImage = My.Resources.Resources.RaoPuceBas
        Me.PbRestRao.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PbRestRao.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PbRestRao.Location = New System.Drawing.Point(464, 227)
        Me.PbRestRao.Name = "PbRestRao"
        Me.PbRestRao.Size = New System.Drawing.Size(21, 21)
        Me.PbRestRao.TabIndex = 34
        Me.PbRestRao.TabStop = False
        '
        'PbInfoBulle
        '
        Me.PbInfoBulle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PbInfoBulle.Image = My.Resources.Resources.Infobulle
        Me.PbInfoBulle.Location = New System.Drawing.Point(466, 3)
        Me.PbInfoBulle.Name = "PbInfoBulle"
        Me.PbInfoBulle.Size = New System.Drawing.Size(20, 20)
        Me.PbInfoBulle.TabIndex = 34
        Me.PbInfoBulle.TabStop = False
        Me.PbInfoBulle.Visible = False
        '
        'pbFlag
        '
        Me.pbFlag.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbFlag.Image = My.Resources.Resources.petitDrapeauVert
        Me.pbFlag.Location = New System.Drawing.Point(465, 137)
        Me.pbFlag.Name = "pbFlag"
        Me.pbFlag.Size = New System.Drawing.Size(21, 21)
        Me.pbFlag.TabIndex = 33
        Me.pbFlag.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbFlag, "Marquer un choix")
        '
        'btnPrecedent
        '
        Me.btnPrecedent.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrecedent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPrecedent.FlatAppearance.BorderSize = 0
        Me.btnPrecedent.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrecedent.Image = My.Resources.Resources.petitPrecedent
        Me.btnPrecedent.Location = New System.Drawing.Point(464, 64)
        Me.btnPrecedent.Name = "btnPrecedent"
        Me.btnPrecedent.Size = New System.Drawing.Size(21, 21)
        Me.btnPrecedent.TabIndex = 32
        Me.btnPrecedent.TabStop = False
        Me.ToolTip1.SetToolTip(Me.btnPrecedent, "Question précédente (PAGE UP)")
        Me.btnPrecedent.UseVisualStyleBackColor = True
        '
        'btnSuivant
        '
        Me.btnSuivant.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSuivant.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSuivant.FlatAppearance.BorderSize = 0
        Me.btnSuivant.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSuivant.Image = My.Resources.Resources.petitSuivant
        Me.btnSuivant.Location = New System.Drawing.Point(464, 87)
        Me.btnSuivant.Name = "btnSuivant"
        Me.btnSuivant.Size = New System.Drawing.Size(21, 21)
        Me.btnSuivant.TabIndex = 31
        Me.btnSuivant.TabStop = False
        Me.ToolTip1.SetToolTip(Me.btnSuivant, "Question suivante (PAGE DOWN)")
        Me.btnSuivant.UseVisualStyleBackColor = True
        '
        'btQuitter
        '
        Me.btQuitter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btQuitter.BackColor = System.Drawing.Color.Transparent
        Me.btQuitter.FlatAppearance.BorderSize = 0
        Me.btQuitter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btQuitter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btQuitter.ForeColor = System.Drawing.Color.Transparent
        Me.btQuitter.Image = My.Resources.Resources.petitStop
        Me.btQuitter.Location = New System.Drawing.Point(464, 110)
        Me.btQuitter.Name = "btQuitter"
        Me.btQuitter.Size = New System.Drawing.Size(21, 21)
        Me.btQuitter.TabIndex = 29
        Me.btQuitter.UseVisualStyleBackColor = False
        Me.btQuitter.Visible = False
        '
        'cbFlagRao
        '
        Me.cbFlagRao.AutoSize = True
        Me.cbFlagRao.Checked = True
        Me.cbFlagRao.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbFlagRao.Location = New System.Drawing.Point(-50, 39)
        Me.cbFlagRao.Name = "cbFlagRao"
        Me.cbFlagRao.Size = New System.Drawing.Size(15, 14)
        Me.cbFlagRao.TabIndex = 30
        Me.cbFlagRao.UseVisualStyleBackColor = True
        Me.cbFlagRao.Visible = False
        '
        'ListRep
        '
        Me.ListRep.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListRep.BackColor = System.Drawing.Color.White
        Me.ListRep.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListRep.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.ListRep.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListRep.ItemToShow = 0
        Me.ListRep.LastItem = -1
        Me.ListRep.ListeWidth = 120
        Me.ListRep.Location = New System.Drawing.Point(3, 65)
        Me.ListRep.Name = "ListRep"
        Me.ListRep.NoUpdate = 0
        Me.ListRep.SelectOnMove = True
        Me.ListRep.Size = New System.Drawing.Size(458, 192)
        Me.ListRep.TabIndex = 26
        '
        'Question
        '
        Me.Question.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Question.BackColor = System.Drawing.Color.Transparent
        Me.Question.Location = New System.Drawing.Point(0, 0)
        Me.Question.MargeDroite = 0
        Me.Question.MinHeight = 59
        Me.Question.Name = "Question"
        Me.Question.Size = New System.Drawing.Size(489, 59)
        Me.Question.TabIndex = 27
        Me.Question.TabStop = False
        Me.Question.Text = Nothing
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.Color.White
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 302)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(490, 4)
        Me.Splitter1.TabIndex = 31
        Me.Splitter1.TabStop = False
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 250
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ShowAlways = True
        '
        'btnRedaction
        '
        Me.btnRedaction.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRedaction.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRedaction.FlatAppearance.BorderSize = 0
        Me.btnRedaction.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRedaction.Image = My.Resources.Resources.petitRefresh
        Me.btnRedaction.Location = New System.Drawing.Point(359, 0)
        Me.btnRedaction.Name = "btnRedaction"
        Me.btnRedaction.Size = New System.Drawing.Size(25, 25)
        Me.btnRedaction.TabIndex = 38
        Me.btnRedaction.TabStop = False
        Me.ToolTip1.SetToolTip(Me.btnRedaction, "Actualiser la rédaction")
        Me.btnRedaction.UseVisualStyleBackColor = True
        '
        'btnSauvegarder
        '
        Me.btnSauvegarder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSauvegarder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSauvegarder.FlatAppearance.BorderSize = 0
        Me.btnSauvegarder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSauvegarder.Image = My.Resources.Resources.Enregistrer
        Me.btnSauvegarder.Location = New System.Drawing.Point(460, 0)
        Me.btnSauvegarder.Name = "btnSauvegarder"
        Me.btnSauvegarder.Size = New System.Drawing.Size(25, 25)
        Me.btnSauvegarder.TabIndex = 32
        Me.ToolTip1.SetToolTip(Me.btnSauvegarder, "Enregistrement du document dans Authentic")
        Me.btnSauvegarder.UseVisualStyleBackColor = True
        '
        'pnlRao
        '
        Me.pnlRao.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pnlRao.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRao.Controls.Add(Me.BtnMemo)
        Me.pnlRao.Controls.Add(Me.pbClauseSuppr)
        Me.pnlRao.Controls.Add(Me.pbBuffer)
        Me.pnlRao.Controls.Add(Me.btnRedaction)
        Me.pnlRao.Controls.Add(Me.btnMenuRi)
        Me.pnlRao.Controls.Add(Me.btnVueRao)
        Me.pnlRao.Controls.Add(Me.btnSauvegarder)
        Me.pnlRao.Controls.Add(Me.pbDevelopperParties)
        Me.pnlRao.Controls.Add(Me.pbReduireParties)
        Me.pnlRao.Controls.Add(Me.cbAffichage)
        Me.pnlRao.Controls.Add(Me.laraoModif)
        Me.pnlRao.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRao.Location = New System.Drawing.Point(0, 0)
        Me.pnlRao.Name = "pnlRao"
        Me.pnlRao.Size = New System.Drawing.Size(490, 306)
        Me.pnlRao.TabIndex = 30
        '
        'BtnMemo
        '
        Me.BtnMemo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnMemo.Image = My.Resources.Resources.MemoBlack
        Me.BtnMemo.Location = New System.Drawing.Point(436, 1)
        Me.BtnMemo.Name = "BtnMemo"
        Me.BtnMemo.Size = New System.Drawing.Size(25, 25)
        Me.BtnMemo.TabIndex = 41
        Me.BtnMemo.TabStop = False
        '
        'pbClauseSuppr
        '
        Me.pbClauseSuppr.Image = My.Resources.Resources.ClauseSuppr
        Me.pbClauseSuppr.Location = New System.Drawing.Point(320, 2)
        Me.pbClauseSuppr.Name = "pbClauseSuppr"
        Me.pbClauseSuppr.Size = New System.Drawing.Size(25, 25)
        Me.pbClauseSuppr.TabIndex = 40
        Me.pbClauseSuppr.TabStop = False
        Me.pbClauseSuppr.Visible = False
        '
        'pbBuffer
        '
        Me.pbBuffer.Image = My.Resources.Resources.Buffer1
        Me.pbBuffer.Location = New System.Drawing.Point(293, 2)
        Me.pbBuffer.Name = "pbBuffer"
        Me.pbBuffer.Size = New System.Drawing.Size(25, 25)
        Me.pbBuffer.TabIndex = 39
        Me.pbBuffer.TabStop = False
        Me.pbBuffer.Visible = False
        '
        'btnMenuRi
        '
        Me.btnMenuRi.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMenuRi.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnMenuRi.FlatAppearance.BorderSize = 0
        Me.btnMenuRi.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuRi.Image = My.Resources.Resources.ri
        Me.btnMenuRi.Location = New System.Drawing.Point(408, 0)
        Me.btnMenuRi.Name = "btnMenuRi"
        Me.btnMenuRi.Size = New System.Drawing.Size(25, 25)
        Me.btnMenuRi.TabIndex = 35
        Me.btnMenuRi.UseVisualStyleBackColor = True
        '
        'btnVueRao
        '
        Me.btnVueRao.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVueRao.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnVueRao.FlatAppearance.BorderSize = 0
        Me.btnVueRao.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVueRao.Image = My.Resources.Resources.V_rao
        Me.btnVueRao.Location = New System.Drawing.Point(383, 0)
        Me.btnVueRao.Name = "btnVueRao"
        Me.btnVueRao.Size = New System.Drawing.Size(25, 25)
        Me.btnVueRao.TabIndex = 33
        Me.btnVueRao.UseVisualStyleBackColor = True
        '
        'pbDevelopperParties
        '
        Me.pbDevelopperParties.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbDevelopperParties.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pbDevelopperParties.Image = My.Resources.Resources.RAOpupucePlus
        Me.pbDevelopperParties.Location = New System.Drawing.Point(323, 8)
        Me.pbDevelopperParties.Name = "pbDevelopperParties"
        Me.pbDevelopperParties.Size = New System.Drawing.Size(12, 12)
        Me.pbDevelopperParties.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbDevelopperParties.TabIndex = 31
        Me.pbDevelopperParties.TabStop = False
        '
        'pbReduireParties
        '
        Me.pbReduireParties.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbReduireParties.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pbReduireParties.Image = My.Resources.Resources.RAOpupuceMoins
        Me.pbReduireParties.Location = New System.Drawing.Point(344, 8)
        Me.pbReduireParties.Name = "pbReduireParties"
        Me.pbReduireParties.Size = New System.Drawing.Size(12, 12)
        Me.pbReduireParties.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbReduireParties.TabIndex = 30
        Me.pbReduireParties.TabStop = False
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
        Me.cbAffichage.TabIndex = 29
        '
        'laraoModif
        '
        Me.laraoModif.AfficherQueFlag = True
        Me.laraoModif.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.laraoModif.ListeEnModif = True
        Me.laraoModif.Location = New System.Drawing.Point(-1, 28)
        Me.laraoModif.MasquerMenusAuto = True
        Me.laraoModif.Name = "laraoModif"
        Me.laraoModif.Size = New System.Drawing.Size(490, 273)
        Me.laraoModif.TabIndex = 2
        '
        'OngletRaoModif
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.pnlRao)
        Me.Controls.Add(Me.pnlQuestionRao)
        Me.Name = "OngletRaoModif"
        Me.Size = New System.Drawing.Size(490, 559)
        Me.pnlQuestionRao.ResumeLayout(False)
        Me.pnlQuestionRao.PerformLayout()
        CType(Me.PbRestRao, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbInfoBulle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbFlag, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Question, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRao.ResumeLayout(False)
        CType(Me.BtnMemo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbClauseSuppr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbBuffer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbDevelopperParties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbReduireParties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents laraoModif As ListeRao
    Friend WithEvents Question As NewRaoLabel
    Friend WithEvents ListRep As NewCtrlRao
    Friend WithEvents pnlQuestionRao As System.Windows.Forms.Panel
    Friend WithEvents btQuitter As System.Windows.Forms.Button
    Friend WithEvents cbFlagRao As System.Windows.Forms.CheckBox
    Friend WithEvents cbAffichage As System.Windows.Forms.ComboBox
    Friend WithEvents pnlRao As Authentic.Windows.Forms.VerticalScrollPanel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents btnVueRao As System.Windows.Forms.Button
    Friend WithEvents btnSauvegarder As System.Windows.Forms.Button
    Friend WithEvents pbDevelopperParties As System.Windows.Forms.PictureBox
    Friend WithEvents pbReduireParties As System.Windows.Forms.PictureBox
    Friend WithEvents btnMenuRi As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnPrecedent As System.Windows.Forms.Button
    Friend WithEvents btnSuivant As System.Windows.Forms.Button
    Friend WithEvents pbFlag As System.Windows.Forms.PictureBox
    Friend WithEvents btnRedaction As System.Windows.Forms.Button
    Friend WithEvents pbBuffer As System.Windows.Forms.PictureBox
    Friend WithEvents pbClauseSuppr As System.Windows.Forms.PictureBox
    Friend WithEvents PbRestRao As System.Windows.Forms.PictureBox
    Friend WithEvents PbInfoBulle As System.Windows.Forms.PictureBox
    Friend WithEvents BtnMemo As System.Windows.Forms.PictureBox

End Class
