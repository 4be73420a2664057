<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OngletProd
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
        Me.btnImprimerNB = New System.Windows.Forms.Button()
        Me.cbToutSelectionner = New System.Windows.Forms.CheckBox()
        Me.btnImprimer = New System.Windows.Forms.Button()
        Me.btnFermer = New System.Windows.Forms.Button()
        Me.cbAffichage = New System.Windows.Forms.ComboBox()
        Me.btnMenuRi = New System.Windows.Forms.Button()
        Me.btnVueRao = New System.Windows.Forms.Button()
        Me.btnSauvegarder = New System.Windows.Forms.Button()
        Me.laraoprod = New ListeRao()
        Me.pnlRao.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlRao
        '
        Me.pnlRao.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlRao.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.pnlRao.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRao.Controls.Add(Me.btnImprimerNB)
        Me.pnlRao.Controls.Add(Me.cbToutSelectionner)
        Me.pnlRao.Controls.Add(Me.btnImprimer)
        Me.pnlRao.Controls.Add(Me.btnFermer)
        Me.pnlRao.Controls.Add(Me.cbAffichage)
        Me.pnlRao.Controls.Add(Me.btnMenuRi)
        Me.pnlRao.Controls.Add(Me.btnVueRao)
        Me.pnlRao.Controls.Add(Me.btnSauvegarder)
        Me.pnlRao.Controls.Add(Me.laraoprod)
        Me.pnlRao.Location = New System.Drawing.Point(0, 0)
        Me.pnlRao.Name = "pnlRao"
        Me.pnlRao.Size = New System.Drawing.Size(490, 549)
        Me.pnlRao.TabIndex = 0
        '
        'btnImprimerNB
        '
        Me.btnImprimerNB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImprimerNB.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnImprimerNB.FlatAppearance.BorderSize = 0
        Me.btnImprimerNB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnImprimerNB.Image = My.Resources.Resources.ImprimerNB
        Me.btnImprimerNB.Location = New System.Drawing.Point(380, 0)
        Me.btnImprimerNB.Name = "btnImprimerNB"
        Me.btnImprimerNB.Size = New System.Drawing.Size(25, 25)
        Me.btnImprimerNB.TabIndex = 41
        Me.ToolTip1.SetToolTip(Me.btnImprimerNB, "Imprimer en noir et blanc les documents cochés")
        Me.btnImprimerNB.UseVisualStyleBackColor = True
        '
        'cbToutSelectionner
        '
        Me.cbToutSelectionner.AutoSize = True
        Me.cbToutSelectionner.Location = New System.Drawing.Point(16, 8)
        Me.cbToutSelectionner.Name = "cbToutSelectionner"
        Me.cbToutSelectionner.Size = New System.Drawing.Size(15, 14)
        Me.cbToutSelectionner.TabIndex = 40
        Me.cbToutSelectionner.UseVisualStyleBackColor = True
        '
        'btnImprimer
        '
        Me.btnImprimer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImprimer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnImprimer.FlatAppearance.BorderSize = 0
        Me.btnImprimer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnImprimer.Image = My.Resources.Resources.Imprimer
        Me.btnImprimer.Location = New System.Drawing.Point(406, 0)
        Me.btnImprimer.Name = "btnImprimer"
        Me.btnImprimer.Size = New System.Drawing.Size(25, 25)
        Me.btnImprimer.TabIndex = 39
        Me.ToolTip1.SetToolTip(Me.btnImprimer, "Imprimer en couleur les documents cochés")
        Me.btnImprimer.UseVisualStyleBackColor = True
        '
        'btnFermer
        '
        Me.btnFermer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFermer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnFermer.FlatAppearance.BorderSize = 0
        Me.btnFermer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFermer.Image = My.Resources.Resources.Fermer
        Me.btnFermer.Location = New System.Drawing.Point(457, 0)
        Me.btnFermer.Name = "btnFermer"
        Me.btnFermer.Size = New System.Drawing.Size(25, 25)
        Me.btnFermer.TabIndex = 38
        Me.ToolTip1.SetToolTip(Me.btnFermer, "Fermer les documents cochés")
        Me.btnFermer.UseVisualStyleBackColor = True
        '
        'cbAffichage
        '
        Me.cbAffichage.BackColor = System.Drawing.Color.White
        Me.cbAffichage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAffichage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbAffichage.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbAffichage.FormattingEnabled = True
        Me.cbAffichage.Items.AddRange(New Object() {"N'afficher que le produit en surbrillance", "Afficher tous les produits"})
        Me.cbAffichage.Location = New System.Drawing.Point(41, 4)
        Me.cbAffichage.Name = "cbAffichage"
        Me.cbAffichage.Size = New System.Drawing.Size(285, 22)
        Me.cbAffichage.TabIndex = 37
        '
        'btnMenuRi
        '
        Me.btnMenuRi.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMenuRi.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnMenuRi.FlatAppearance.BorderSize = 0
        Me.btnMenuRi.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuRi.Image = My.Resources.Resources.ri
        Me.btnMenuRi.Location = New System.Drawing.Point(323, 0)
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
        Me.btnVueRao.Image = My.Resources.Resources.V_rao
        Me.btnVueRao.Location = New System.Drawing.Point(349, 0)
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
        Me.btnSauvegarder.Image = My.Resources.Resources.Enregistrer
        Me.btnSauvegarder.Location = New System.Drawing.Point(433, 0)
        Me.btnSauvegarder.Name = "btnSauvegarder"
        Me.btnSauvegarder.Size = New System.Drawing.Size(25, 25)
        Me.btnSauvegarder.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.btnSauvegarder, "Enregistrer les documents cochés")
        Me.btnSauvegarder.UseVisualStyleBackColor = True
        '
        'laraoprod
        '
        Me.laraoprod.AfficherQueFlag = True
        Me.laraoprod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.laraoprod.ListeEnModif = False
        Me.laraoprod.Location = New System.Drawing.Point(-1, 28)
        Me.laraoprod.MasquerMenusAuto = True
        Me.laraoprod.Name = "laraoprod"
        Me.laraoprod.Size = New System.Drawing.Size(490, 520)
        Me.laraoprod.TabIndex = 0
        '
        'OngletProd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlRao)
        Me.Name = "OngletProd"
        Me.Size = New System.Drawing.Size(490, 549)
        Me.pnlRao.ResumeLayout(False)
        Me.pnlRao.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents laraoprod As ListeRao
    Friend WithEvents pnlRao As Authentic.Windows.Forms.VerticalScrollPanel
    Friend WithEvents btnSauvegarder As System.Windows.Forms.Button
    Friend WithEvents btnVueRao As System.Windows.Forms.Button
    Friend WithEvents btnMenuRi As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cbAffichage As System.Windows.Forms.ComboBox
    Friend WithEvents btnImprimer As System.Windows.Forms.Button
    Friend WithEvents btnFermer As System.Windows.Forms.Button
    Friend WithEvents cbToutSelectionner As System.Windows.Forms.CheckBox
    Friend WithEvents btnImprimerNB As System.Windows.Forms.Button

End Class
