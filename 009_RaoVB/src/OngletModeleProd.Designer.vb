<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OngletModeleProd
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

    'REMARQUÉ : la procédure suivante est requise par le Concepteur de composants Windows
    'Elle peut être modifiée à l'aide du Concepteur de composants Windows.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnUtiliserModele = New System.Windows.Forms.Button
        Me.btnSupprimerModele = New System.Windows.Forms.Button
        Me.btnAppliquerModelePerso = New System.Windows.Forms.Button
        Me.btnAjouterModele = New System.Windows.Forms.Button
        Me.lbModelesEtude = New System.Windows.Forms.ListBox
        Me.lblModelisation = New System.Windows.Forms.Label
        Me.pnlModelisation = New System.Windows.Forms.Panel
        Me.lblImportDocument = New System.Windows.Forms.Label
        Me.pnlPreselecEtude = New System.Windows.Forms.Panel
        Me.tbCheminModelePerso = New System.Windows.Forms.TextBox
        Me.lblManuelleTexte = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnParcourrir = New Authentic.Windows.Forms.Button
        Me.pnlModelisation.SuspendLayout()
        Me.pnlPreselecEtude.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnUtiliserModele
        '
        Me.btnUtiliserModele.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUtiliserModele.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnUtiliserModele.FlatAppearance.BorderSize = 0
        Me.btnUtiliserModele.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUtiliserModele.Image = My.Resources.Resources.petitPoursuivre
        Me.btnUtiliserModele.Location = New System.Drawing.Point(470, 157)
        Me.btnUtiliserModele.Name = "btnUtiliserModele"
        Me.btnUtiliserModele.Size = New System.Drawing.Size(21, 21)
        Me.btnUtiliserModele.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.btnUtiliserModele, "Utiliser le modèle sélectionné dans la liste")
        Me.btnUtiliserModele.UseVisualStyleBackColor = True
        '
        'btnSupprimerModele
        '
        Me.btnSupprimerModele.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSupprimerModele.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSupprimerModele.FlatAppearance.BorderSize = 0
        Me.btnSupprimerModele.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSupprimerModele.Image = My.Resources.Resources.petitStop
        Me.btnSupprimerModele.Location = New System.Drawing.Point(470, 184)
        Me.btnSupprimerModele.Name = "btnSupprimerModele"
        Me.btnSupprimerModele.Size = New System.Drawing.Size(21, 21)
        Me.btnSupprimerModele.TabIndex = 26
        Me.ToolTip1.SetToolTip(Me.btnSupprimerModele, "Supprimer le modèle sélectionné dans la liste")
        Me.btnSupprimerModele.UseVisualStyleBackColor = True
        '
        'btnAppliquerModelePerso
        '
        Me.btnAppliquerModelePerso.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAppliquerModelePerso.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAppliquerModelePerso.FlatAppearance.BorderSize = 0
        Me.btnAppliquerModelePerso.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAppliquerModelePerso.Image = My.Resources.Resources.petitPoursuivre
        Me.btnAppliquerModelePerso.Location = New System.Drawing.Point(470, 52)
        Me.btnAppliquerModelePerso.Name = "btnAppliquerModelePerso"
        Me.btnAppliquerModelePerso.Size = New System.Drawing.Size(21, 21)
        Me.btnAppliquerModelePerso.TabIndex = 36
        Me.ToolTip1.SetToolTip(Me.btnAppliquerModelePerso, "Utiliser le modèle sélectionné")
        Me.btnAppliquerModelePerso.UseVisualStyleBackColor = True
        '
        'btnAjouterModele
        '
        Me.btnAjouterModele.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAjouterModele.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAjouterModele.FlatAppearance.BorderSize = 0
        Me.btnAjouterModele.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAjouterModele.Image = My.Resources.Resources.petitPlus
        Me.btnAjouterModele.Location = New System.Drawing.Point(470, 79)
        Me.btnAjouterModele.Name = "btnAjouterModele"
        Me.btnAjouterModele.Size = New System.Drawing.Size(21, 21)
        Me.btnAjouterModele.TabIndex = 37
        Me.ToolTip1.SetToolTip(Me.btnAjouterModele, "Ajouter dans la liste de modèles produits")
        Me.btnAjouterModele.UseVisualStyleBackColor = True
        '
        'lbModelesEtude
        '
        Me.lbModelesEtude.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbModelesEtude.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbModelesEtude.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbModelesEtude.FormattingEnabled = True
        Me.lbModelesEtude.ItemHeight = 16
        Me.lbModelesEtude.Items.AddRange(New Object() {"MODELE1", "MODELE2", "MODELE3", "MODELE4", "MODELE5"})
        Me.lbModelesEtude.Location = New System.Drawing.Point(5, 154)
        Me.lbModelesEtude.Name = "lbModelesEtude"
        Me.lbModelesEtude.Size = New System.Drawing.Size(463, 578)
        Me.lbModelesEtude.TabIndex = 9
        '
        'lblModelisation
        '
        Me.lblModelisation.BackColor = System.Drawing.Color.Transparent
        Me.lblModelisation.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModelisation.ForeColor = System.Drawing.Color.White
        Me.lblModelisation.Location = New System.Drawing.Point(26, 0)
        Me.lblModelisation.Name = "lblModelisation"
        Me.lblModelisation.Size = New System.Drawing.Size(372, 21)
        Me.lblModelisation.TabIndex = 20
        Me.lblModelisation.Text = "Modèles enregistrés de l'étude"
        Me.lblModelisation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlModelisation
        '
        Me.pnlModelisation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlModelisation.BackColor = System.Drawing.Color.Transparent
        Me.pnlModelisation.BackgroundImage = My.Resources.Resources.DegradeBleu
        Me.pnlModelisation.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlModelisation.Controls.Add(Me.lblModelisation)
        Me.pnlModelisation.Location = New System.Drawing.Point(0, 107)
        Me.pnlModelisation.Name = "pnlModelisation"
        Me.pnlModelisation.Size = New System.Drawing.Size(494, 21)
        Me.pnlModelisation.TabIndex = 31
        '
        'lblImportDocument
        '
        Me.lblImportDocument.BackColor = System.Drawing.Color.Transparent
        Me.lblImportDocument.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblImportDocument.ForeColor = System.Drawing.Color.White
        Me.lblImportDocument.Location = New System.Drawing.Point(26, 0)
        Me.lblImportDocument.Name = "lblImportDocument"
        Me.lblImportDocument.Size = New System.Drawing.Size(371, 21)
        Me.lblImportDocument.TabIndex = 20
        Me.lblImportDocument.Text = "Sélectionner un modèle sur le disque"
        Me.lblImportDocument.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlPreselecEtude
        '
        Me.pnlPreselecEtude.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPreselecEtude.BackColor = System.Drawing.Color.Transparent
        Me.pnlPreselecEtude.BackgroundImage = My.Resources.Resources.DegradeBleu
        Me.pnlPreselecEtude.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlPreselecEtude.Controls.Add(Me.lblImportDocument)
        Me.pnlPreselecEtude.Location = New System.Drawing.Point(0, 5)
        Me.pnlPreselecEtude.Name = "pnlPreselecEtude"
        Me.pnlPreselecEtude.Size = New System.Drawing.Size(494, 21)
        Me.pnlPreselecEtude.TabIndex = 31
        '
        'tbCheminModelePerso
        '
        Me.tbCheminModelePerso.AcceptsReturn = True
        Me.tbCheminModelePerso.AcceptsTab = True
        Me.tbCheminModelePerso.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbCheminModelePerso.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbCheminModelePerso.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbCheminModelePerso.Location = New System.Drawing.Point(6, 53)
        Me.tbCheminModelePerso.Multiline = True
        Me.tbCheminModelePerso.Name = "tbCheminModelePerso"
        Me.tbCheminModelePerso.Size = New System.Drawing.Size(433, 20)
        Me.tbCheminModelePerso.TabIndex = 32
        '
        'lblManuelleTexte
        '
        Me.lblManuelleTexte.AutoSize = True
        Me.lblManuelleTexte.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.lblManuelleTexte.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblManuelleTexte.Location = New System.Drawing.Point(8, 32)
        Me.lblManuelleTexte.Name = "lblManuelleTexte"
        Me.lblManuelleTexte.Size = New System.Drawing.Size(355, 13)
        Me.lblManuelleTexte.TabIndex = 33
        Me.lblManuelleTexte.Text = "Remplace le document en cours par un autre de votre choix."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(7, 135)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(343, 13)
        Me.Label1.TabIndex = 35
        Me.Label1.Text = "Remplace le document en cours par un modèle enregistré."
        '
        'btnParcourrir
        '
        Me.btnParcourrir.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnParcourrir.AnchorHorizontalRelativeReference = 0.5!
        Me.btnParcourrir.AnchorReference = Authentic.Windows.Forms.Button.AnchorReferenceType.CommandsPanel_BottomCenter
        Me.btnParcourrir.AnchorReferencePoint = New System.Drawing.Point(0, 0)
        Me.btnParcourrir.AnchorVerticalRelativeReference = 0.5!
        Me.btnParcourrir.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.btnParcourrir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnParcourrir.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnParcourrir.ForeColor = System.Drawing.Color.White
        Me.btnParcourrir.Label = Nothing
        Me.btnParcourrir.Location = New System.Drawing.Point(439, 52)
        Me.btnParcourrir.Name = "btnParcourrir"
        Me.btnParcourrir.Size = New System.Drawing.Size(29, 22)
        Me.btnParcourrir.TabIndex = 34
        Me.btnParcourrir.Text = "..."
        Me.btnParcourrir.UseVisualStyleBackColor = False
        '
        'OngletModeleProd
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Controls.Add(Me.btnAjouterModele)
        Me.Controls.Add(Me.btnAppliquerModelePerso)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnParcourrir)
        Me.Controls.Add(Me.lblManuelleTexte)
        Me.Controls.Add(Me.tbCheminModelePerso)
        Me.Controls.Add(Me.pnlModelisation)
        Me.Controls.Add(Me.pnlPreselecEtude)
        Me.Controls.Add(Me.btnUtiliserModele)
        Me.Controls.Add(Me.btnSupprimerModele)
        Me.Controls.Add(Me.lbModelesEtude)
        Me.Name = "OngletModeleProd"
        Me.Size = New System.Drawing.Size(494, 735)
        Me.pnlModelisation.ResumeLayout(False)
        Me.pnlPreselecEtude.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSupprimerModele As System.Windows.Forms.Button
    Friend WithEvents btnUtiliserModele As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lbModelesEtude As System.Windows.Forms.ListBox
    Friend WithEvents lblModelisation As System.Windows.Forms.Label
    Friend WithEvents pnlModelisation As System.Windows.Forms.Panel
    Friend WithEvents lblImportDocument As System.Windows.Forms.Label
    Friend WithEvents pnlPreselecEtude As System.Windows.Forms.Panel
    Friend WithEvents tbCheminModelePerso As System.Windows.Forms.TextBox
    Friend WithEvents lblManuelleTexte As System.Windows.Forms.Label
    Friend WithEvents btnParcourrir As Authentic.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnAppliquerModelePerso As System.Windows.Forms.Button
    Friend WithEvents btnAjouterModele As System.Windows.Forms.Button

End Class
