<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenClauseDouble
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
        Me.components = New System.ComponentModel.Container
        Me.RtbClause1 = New System.Windows.Forms.RichTextBox
        Me.RtbClause2 = New System.Windows.Forms.RichTextBox
        Me.RtbResu = New System.Windows.Forms.RichTextBox
        Me.BtOk = New System.Windows.Forms.Button
        Me.BtAnnuler = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.LstDouble = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.CmsLstDouble = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PremièreOccurenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeuxièmeOccurenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LesDeuxOccurencesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EffacerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ReconstruireToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IgnorerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CmsLstDouble.SuspendLayout()
        Me.SuspendLayout()
        '
        'RtbClause1
        '
        Me.RtbClause1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RtbClause1.Enabled = False
        Me.RtbClause1.Location = New System.Drawing.Point(412, 29)
        Me.RtbClause1.Name = "RtbClause1"
        Me.RtbClause1.ReadOnly = True
        Me.RtbClause1.Size = New System.Drawing.Size(450, 261)
        Me.RtbClause1.TabIndex = 0
        Me.RtbClause1.Text = ""
        '
        'RtbClause2
        '
        Me.RtbClause2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RtbClause2.Enabled = False
        Me.RtbClause2.Location = New System.Drawing.Point(412, 314)
        Me.RtbClause2.Name = "RtbClause2"
        Me.RtbClause2.ReadOnly = True
        Me.RtbClause2.Size = New System.Drawing.Size(450, 244)
        Me.RtbClause2.TabIndex = 1
        Me.RtbClause2.Text = ""
        '
        'RtbResu
        '
        Me.RtbResu.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RtbResu.Enabled = False
        Me.RtbResu.Location = New System.Drawing.Point(869, 29)
        Me.RtbResu.Name = "RtbResu"
        Me.RtbResu.ReadOnly = True
        Me.RtbResu.Size = New System.Drawing.Size(450, 528)
        Me.RtbResu.TabIndex = 2
        Me.RtbResu.Text = ""
        '
        'BtOk
        '
        Me.BtOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtOk.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtOk.ForeColor = System.Drawing.Color.White
        Me.BtOk.Location = New System.Drawing.Point(1209, 564)
        Me.BtOk.Name = "BtOk"
        Me.BtOk.Size = New System.Drawing.Size(110, 30)
        Me.BtOk.TabIndex = 3
        Me.BtOk.Text = "Valider"
        Me.BtOk.UseVisualStyleBackColor = False
        '
        'BtAnnuler
        '
        Me.BtAnnuler.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtAnnuler.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtAnnuler.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtAnnuler.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtAnnuler.ForeColor = System.Drawing.Color.White
        Me.BtAnnuler.Location = New System.Drawing.Point(1097, 565)
        Me.BtAnnuler.Name = "BtAnnuler"
        Me.BtAnnuler.Size = New System.Drawing.Size(110, 30)
        Me.BtAnnuler.TabIndex = 7
        Me.BtAnnuler.Text = "Annuler"
        Me.BtAnnuler.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(412, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(138, 16)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Première occurence"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(412, 293)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(144, 16)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Deuxième occurence"
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(866, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(215, 16)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Version à conserver dans l'acte"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(190, 16)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Liste des clauses en double"
        '
        'LstDouble
        '
        Me.LstDouble.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.LstDouble.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LstDouble.FullRowSelect = True
        Me.LstDouble.HideSelection = False
        Me.LstDouble.Location = New System.Drawing.Point(15, 29)
        Me.LstDouble.MultiSelect = False
        Me.LstDouble.Name = "LstDouble"
        Me.LstDouble.OwnerDraw = True
        Me.LstDouble.Size = New System.Drawing.Size(391, 528)
        Me.LstDouble.TabIndex = 20
        Me.LstDouble.UseCompatibleStateImageBehavior = False
        Me.LstDouble.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Nom"
        Me.ColumnHeader1.Width = 212
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Traitement"
        Me.ColumnHeader2.Width = 175
        '
        'CmsLstDouble
        '
        Me.CmsLstDouble.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PremièreOccurenceToolStripMenuItem, Me.DeuxièmeOccurenceToolStripMenuItem, Me.LesDeuxOccurencesToolStripMenuItem, Me.EffacerToolStripMenuItem, Me.ReconstruireToolStripMenuItem, Me.IgnorerToolStripMenuItem})
        Me.CmsLstDouble.Name = "CmsLstDouble"
        Me.CmsLstDouble.Size = New System.Drawing.Size(185, 136)
        '
        'PremièreOccurenceToolStripMenuItem
        '
        Me.PremièreOccurenceToolStripMenuItem.Name = "PremièreOccurenceToolStripMenuItem"
        Me.PremièreOccurenceToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.PremièreOccurenceToolStripMenuItem.Text = "Première occurence"
        '
        'DeuxièmeOccurenceToolStripMenuItem
        '
        Me.DeuxièmeOccurenceToolStripMenuItem.Name = "DeuxièmeOccurenceToolStripMenuItem"
        Me.DeuxièmeOccurenceToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.DeuxièmeOccurenceToolStripMenuItem.Text = "Deuxième occurence"
        '
        'LesDeuxOccurencesToolStripMenuItem
        '
        Me.LesDeuxOccurencesToolStripMenuItem.Name = "LesDeuxOccurencesToolStripMenuItem"
        Me.LesDeuxOccurencesToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.LesDeuxOccurencesToolStripMenuItem.Text = "Les deux occurences"
        '
        'EffacerToolStripMenuItem
        '
        Me.EffacerToolStripMenuItem.Name = "EffacerToolStripMenuItem"
        Me.EffacerToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.EffacerToolStripMenuItem.Text = "Aucune occurence"
        '
        'ReconstruireToolStripMenuItem
        '
        Me.ReconstruireToolStripMenuItem.Name = "ReconstruireToolStripMenuItem"
        Me.ReconstruireToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.ReconstruireToolStripMenuItem.Text = "Reconstruire"
        '
        'IgnorerToolStripMenuItem
        '
        Me.IgnorerToolStripMenuItem.Name = "IgnorerToolStripMenuItem"
        Me.IgnorerToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.IgnorerToolStripMenuItem.Text = "Ignorer"
        '
        'FenClauseDouble
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1331, 604)
        Me.Controls.Add(Me.LstDouble)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtAnnuler)
        Me.Controls.Add(Me.BtOk)
        Me.Controls.Add(Me.RtbResu)
        Me.Controls.Add(Me.RtbClause2)
        Me.Controls.Add(Me.RtbClause1)
        Me.Name = "FenClauseDouble"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fusion de clauses"
        Me.TopMost = True
        Me.CmsLstDouble.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RtbClause1 As System.Windows.Forms.RichTextBox
    Friend WithEvents RtbClause2 As System.Windows.Forms.RichTextBox
    Friend WithEvents RtbResu As System.Windows.Forms.RichTextBox
    Friend WithEvents BtOk As System.Windows.Forms.Button
    Friend WithEvents BtAnnuler As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LstDouble As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents CmsLstDouble As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PremièreOccurenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeuxièmeOccurenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LesDeuxOccurencesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EffacerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReconstruireToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IgnorerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
