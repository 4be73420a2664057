<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenNewRao
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Me.pnlEntete = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnOngletModelisation = New RaoVB.BoutonOnglet()
        Me.btnOngletModification = New RaoVB.BoutonOnglet()
        Me.btnOngletVariables = New RaoVB.BoutonOnglet()
        Me.btnOngletStyles = New RaoVB.BoutonOnglet()
        Me.BtHistoChange = New System.Windows.Forms.Button()
        Me.pnlOnglets = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OngletModele1 = New RaoVB.OngletModele()
        Me.OngletRaoModif1 = New RaoVB.OngletRaoModif()
        Me.OngletRaoVisu1 = New RaoVB.OngletRaoVisu()
        Me.OngletVar1 = New RaoVB.OngletVar()
        Me.OngletStyles1 = New RaoVB.OngletStyles()
        Me.OngletProd1 = New RaoVB.OngletProd()
        Me.cmsVues = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnVueRao1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsRi = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuRechercheTrame = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnregistrer = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsCalcul = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuRecalculer = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsProdRi = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuProduits = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuModelesProd = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlEntete.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOnglets.SuspendLayout()
        Me.cmsVues.SuspendLayout()
        Me.cmsRi.SuspendLayout()
        Me.cmsCalcul.SuspendLayout()
        Me.cmsProdRi.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlEntete
        '
        Me.pnlEntete.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.pnlEntete.Controls.Add(Me.btnOngletModelisation)
        Me.pnlEntete.Controls.Add(Me.btnOngletModification)
        Me.pnlEntete.Controls.Add(Me.btnOngletVariables)
        Me.pnlEntete.Controls.Add(Me.btnOngletStyles)
        Me.pnlEntete.Controls.Add(Me.BtHistoChange)
        Me.pnlEntete.Controls.Add(Me.PictureBox1)
        Me.pnlEntete.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEntete.Location = New System.Drawing.Point(0, 0)
        Me.pnlEntete.Name = "pnlEntete"
        Me.pnlEntete.Size = New System.Drawing.Size(494, 30)
        Me.pnlEntete.TabIndex = 0
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.DegradeBleu
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(494, 30)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'btnOngletModelisation
        '
        Me.btnOngletModelisation.Location = New System.Drawing.Point(2, 3)
        Me.btnOngletModelisation.Name = "btnOngletModelisation"
        Me.btnOngletModelisation.Size = New System.Drawing.Size(112, 24)
        Me.btnOngletModelisation.TabIndex = 1
        Me.btnOngletModelisation.Text = "Modélisation"
        '
        'btnOngletModification
        '
        Me.btnOngletModification.Location = New System.Drawing.Point(116, 3)
        Me.btnOngletModification.Name = "btnOngletModification"
        Me.btnOngletModification.Size = New System.Drawing.Size(96, 24)
        Me.btnOngletModification.TabIndex = 2
        Me.btnOngletModification.Text = "Rédaction"
        '
        'btnOngletVariables
        '
        Me.btnOngletVariables.Location = New System.Drawing.Point(214, 3)
        Me.btnOngletVariables.Name = "btnOngletVariables"
        Me.btnOngletVariables.Size = New System.Drawing.Size(90, 24)
        Me.btnOngletVariables.TabIndex = 3
        Me.btnOngletVariables.Text = "Variables"
        '
        'btnOngletStyles
        '
        Me.btnOngletStyles.Location = New System.Drawing.Point(306, 3)
        Me.btnOngletStyles.Name = "btnOngletStyles"
        Me.btnOngletStyles.Size = New System.Drawing.Size(70, 24)
        Me.btnOngletStyles.TabIndex = 4
        Me.btnOngletStyles.Text = "Styles"
        '
        'BtHistoChange
        '
        Me.BtHistoChange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtHistoChange.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(18, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BtHistoChange.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtHistoChange.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtHistoChange.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtHistoChange.ForeColor = System.Drawing.Color.White
        Me.BtHistoChange.Location = New System.Drawing.Point(400, 3)
        Me.BtHistoChange.Name = "BtHistoChange"
        Me.BtHistoChange.Size = New System.Drawing.Size(90, 24)
        Me.BtHistoChange.TabIndex = 5
        Me.BtHistoChange.Text = "Version"
        Me.ToolTip1.SetToolTip(Me.BtHistoChange, "L'acte est rédigé dans une version précédente : mettre à jour")
        Me.BtHistoChange.UseVisualStyleBackColor = False
        Me.BtHistoChange.Visible = False
        '
        'pnlOnglets
        '
        Me.pnlOnglets.Controls.Add(Me.OngletModele1)
        Me.pnlOnglets.Controls.Add(Me.OngletRaoModif1)
        Me.pnlOnglets.Controls.Add(Me.OngletRaoVisu1)
        Me.pnlOnglets.Controls.Add(Me.OngletVar1)
        Me.pnlOnglets.Controls.Add(Me.OngletStyles1)
        Me.pnlOnglets.Controls.Add(Me.OngletProd1)
        Me.pnlOnglets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlOnglets.Location = New System.Drawing.Point(0, 30)
        Me.pnlOnglets.Name = "pnlOnglets"
        Me.pnlOnglets.Size = New System.Drawing.Size(494, 590)
        Me.pnlOnglets.TabIndex = 1
        '
        'OngletModele1
        '
        Me.OngletModele1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OngletModele1.Location = New System.Drawing.Point(0, 0)
        Me.OngletModele1.Name = "OngletModele1"
        Me.OngletModele1.Size = New System.Drawing.Size(494, 590)
        Me.OngletModele1.TabIndex = 0
        Me.OngletModele1.Visible = False
        '
        'OngletRaoModif1
        '
        Me.OngletRaoModif1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OngletRaoModif1.Location = New System.Drawing.Point(0, 0)
        Me.OngletRaoModif1.Name = "OngletRaoModif1"
        Me.OngletRaoModif1.Size = New System.Drawing.Size(494, 590)
        Me.OngletRaoModif1.TabIndex = 1
        Me.OngletRaoModif1.Visible = False
        '
        'OngletRaoVisu1
        '
        Me.OngletRaoVisu1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OngletRaoVisu1.Location = New System.Drawing.Point(0, 0)
        Me.OngletRaoVisu1.Name = "OngletRaoVisu1"
        Me.OngletRaoVisu1.Size = New System.Drawing.Size(494, 590)
        Me.OngletRaoVisu1.TabIndex = 2
        Me.OngletRaoVisu1.Visible = False
        '
        'OngletVar1
        '
        Me.OngletVar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OngletVar1.Location = New System.Drawing.Point(0, 0)
        Me.OngletVar1.Name = "OngletVar1"
        Me.OngletVar1.Size = New System.Drawing.Size(494, 590)
        Me.OngletVar1.TabIndex = 3
        Me.OngletVar1.Visible = False
        '
        'OngletStyles1
        '
        Me.OngletStyles1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OngletStyles1.Location = New System.Drawing.Point(0, 0)
        Me.OngletStyles1.Name = "OngletStyles1"
        Me.OngletStyles1.Size = New System.Drawing.Size(494, 590)
        Me.OngletStyles1.TabIndex = 4
        Me.OngletStyles1.Visible = False
        '
        'OngletProd1
        '
        Me.OngletProd1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OngletProd1.Location = New System.Drawing.Point(0, 0)
        Me.OngletProd1.Name = "OngletProd1"
        Me.OngletProd1.Size = New System.Drawing.Size(494, 590)
        Me.OngletProd1.TabIndex = 5
        Me.OngletProd1.Visible = False
        '
        'cmsVues
        '
        Me.cmsVues.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnVueRao1})
        Me.cmsVues.Name = "cmsVues"
        '
        'btnVueRao1
        '
        Me.btnVueRao1.Name = "btnVueRao1"
        Me.btnVueRao1.Text = "Vue RAO"
        '
        'cmsRi
        '
        Me.cmsRi.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRechercheTrame, Me.mnuEnregistrer})
        Me.cmsRi.Name = "cmsRi"
        '
        'mnuRechercheTrame
        '
        Me.mnuRechercheTrame.Name = "mnuRechercheTrame"
        Me.mnuRechercheTrame.Text = "Rechercher dans la trame..."
        '
        'mnuEnregistrer
        '
        Me.mnuEnregistrer.Name = "mnuEnregistrer"
        Me.mnuEnregistrer.Text = "Enregistrer l'acte"
        '
        'cmsCalcul
        '
        Me.cmsCalcul.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRecalculer})
        Me.cmsCalcul.Name = "cmsCalcul"
        '
        'mnuRecalculer
        '
        Me.mnuRecalculer.Name = "mnuRecalculer"
        Me.mnuRecalculer.Text = "Recalculer l'acte"
        '
        'cmsProdRi
        '
        Me.cmsProdRi.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProduits, Me.mnuModelesProd})
        Me.cmsProdRi.Name = "cmsProdRi"
        '
        'mnuProduits
        '
        Me.mnuProduits.Name = "mnuProduits"
        Me.mnuProduits.Text = "Documents produits"
        '
        'mnuModelesProd
        '
        Me.mnuModelesProd.Name = "mnuModelesProd"
        Me.mnuModelesProd.Text = "Modèles de document"
        '
        'FenNewRao
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(494, 620)
        Me.Controls.Add(Me.pnlOnglets)
        Me.Controls.Add(Me.pnlEntete)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimumSize = New System.Drawing.Size(400, 300)
        Me.Name = "FenNewRao"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Rédaction interactive"
        Me.pnlEntete.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOnglets.ResumeLayout(False)
        Me.cmsVues.ResumeLayout(False)
        Me.cmsRi.ResumeLayout(False)
        Me.cmsCalcul.ResumeLayout(False)
        Me.cmsProdRi.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlEntete As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnOngletModelisation As RaoVB.BoutonOnglet
    Friend WithEvents btnOngletModification As RaoVB.BoutonOnglet
    Friend WithEvents btnOngletVariables As RaoVB.BoutonOnglet
    Friend WithEvents btnOngletStyles As RaoVB.BoutonOnglet
    Friend WithEvents BtHistoChange As System.Windows.Forms.Button
    Friend WithEvents pnlOnglets As System.Windows.Forms.Panel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents OngletModele1 As RaoVB.OngletModele
    Friend WithEvents OngletRaoModif1 As RaoVB.OngletRaoModif
    Friend WithEvents OngletRaoVisu1 As RaoVB.OngletRaoVisu
    Friend WithEvents OngletVar1 As RaoVB.OngletVar
    Friend WithEvents OngletStyles1 As RaoVB.OngletStyles
    Friend WithEvents OngletProd1 As RaoVB.OngletProd
    Friend WithEvents cmsVues As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnVueRao1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsRi As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuRechercheTrame As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnregistrer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsCalcul As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuRecalculer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsProdRi As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuProduits As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuModelesProd As System.Windows.Forms.ToolStripMenuItem
End Class
