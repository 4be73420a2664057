<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListeRao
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
        Me.ContextMenuMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AtteindreDansLacteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModifierToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MarquerFlagToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SupprimerJusquaLaFinToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlRao = New Authentic.Windows.Forms.VerticalScrollPanel(Me.components)
        Me.ContextMenuIndexe = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SupprimerLindexeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AjouterUnIndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuMenu.SuspendLayout()
        Me.ContextMenuIndexe.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuMenu
        '
        Me.ContextMenuMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AtteindreDansLacteToolStripMenuItem, Me.ModifierToolStripMenuItem, Me.MarquerFlagToolStripMenuItem, Me.SupprimerJusquaLaFinToolStripMenuItem})
        Me.ContextMenuMenu.Name = "ContextMenuStrip1"
        Me.ContextMenuMenu.Size = New System.Drawing.Size(274, 92)
        '
        'AtteindreDansLacteToolStripMenuItem
        '
        Me.AtteindreDansLacteToolStripMenuItem.Name = "AtteindreDansLacteToolStripMenuItem"
        Me.AtteindreDansLacteToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me.AtteindreDansLacteToolStripMenuItem.Text = "Atteindre dans l'acte"
        '
        'ModifierToolStripMenuItem
        '
        Me.ModifierToolStripMenuItem.Name = "ModifierToolStripMenuItem"
        Me.ModifierToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me.ModifierToolStripMenuItem.Text = "Modifier dans la Rédaction Interactive"
        '
        'MarquerFlagToolStripMenuItem
        '
        Me.MarquerFlagToolStripMenuItem.Name = "MarquerFlagToolStripMenuItem"
        Me.MarquerFlagToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me.MarquerFlagToolStripMenuItem.Text = "Activer / Désactiver le marqueur"
        '
        'SupprimerJusquaLaFinToolStripMenuItem
        '
        Me.SupprimerJusquaLaFinToolStripMenuItem.Name = "SupprimerJusquaLaFinToolStripMenuItem"
        Me.SupprimerJusquaLaFinToolStripMenuItem.Size = New System.Drawing.Size(273, 22)
        Me.SupprimerJusquaLaFinToolStripMenuItem.Text = "Supprimer jusqu'a la fin"
        '
        'pnlRao
        '
        Me.pnlRao.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlRao.AutoScroll = True
        Me.pnlRao.BackColor = System.Drawing.Color.White
        Me.pnlRao.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlRao.Location = New System.Drawing.Point(0, 0)
        Me.pnlRao.Name = "pnlRao"
        Me.pnlRao.Size = New System.Drawing.Size(326, 372)
        Me.pnlRao.TabIndex = 2
        '
        'ContextMenuIndexe
        '
        Me.ContextMenuIndexe.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem4, Me.SupprimerLindexeToolStripMenuItem, Me.AjouterUnIndexToolStripMenuItem})
        Me.ContextMenuIndexe.Name = "ContextMenuStrip1"
        Me.ContextMenuIndexe.Size = New System.Drawing.Size(200, 114)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem1.Text = "Atteindre dans l'acte"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem4.Text = "Supprimer jusqu'a la fin"
        '
        'SupprimerLindexeToolStripMenuItem
        '
        Me.SupprimerLindexeToolStripMenuItem.Name = "SupprimerLindexeToolStripMenuItem"
        Me.SupprimerLindexeToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.SupprimerLindexeToolStripMenuItem.Text = "Supprimer l'index"
        '
        'AjouterUnIndexToolStripMenuItem
        '
        Me.AjouterUnIndexToolStripMenuItem.Name = "AjouterUnIndexToolStripMenuItem"
        Me.AjouterUnIndexToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.AjouterUnIndexToolStripMenuItem.Text = "Ajouter un index"
        '
        'ListeRao
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.pnlRao)
        Me.Name = "ListeRao"
        Me.Size = New System.Drawing.Size(326, 372)
        Me.ContextMenuMenu.ResumeLayout(False)
        Me.ContextMenuIndexe.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlRao As Authentic.Windows.Forms.VerticalScrollPanel
    Friend WithEvents ContextMenuMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AtteindreDansLacteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ModifierToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MarquerFlagToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SupprimerJusquaLaFinToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuIndexe As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SupprimerLindexeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AjouterUnIndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
