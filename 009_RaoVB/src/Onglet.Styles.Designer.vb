<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OngletStyles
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
        Me.TrStyle = New System.Windows.Forms.TreeView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AppliquerLeStyleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnActualiser = New System.Windows.Forms.Button()
        Me.btnMenuStyle = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TrStyle
        '
        Me.TrStyle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TrStyle.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TrStyle.FullRowSelect = True
        Me.TrStyle.HideSelection = False
        Me.TrStyle.Location = New System.Drawing.Point(0, 28)
        Me.TrStyle.Name = "TrStyle"
        Me.TrStyle.Size = New System.Drawing.Size(490, 528)
        Me.TrStyle.TabIndex = 0
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AppliquerLeStyleToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(166, 26)
        '
        'AppliquerLeStyleToolStripMenuItem
        '
        Me.AppliquerLeStyleToolStripMenuItem.Name = "AppliquerLeStyleToolStripMenuItem"
        Me.AppliquerLeStyleToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.AppliquerLeStyleToolStripMenuItem.Text = "Appliquer le style"
        '
        'btnActualiser
        '
        Me.btnActualiser.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnActualiser.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnActualiser.FlatAppearance.BorderSize = 0
        Me.btnActualiser.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnActualiser.Image = Global.RaoVB.My.Resources.Resources.petitRefresh
        Me.btnActualiser.Location = New System.Drawing.Point(462, 1)
        Me.btnActualiser.Name = "btnActualiser"
        Me.btnActualiser.Size = New System.Drawing.Size(25, 25)
        Me.btnActualiser.TabIndex = 39
        Me.btnActualiser.TabStop = False
        Me.btnActualiser.UseVisualStyleBackColor = True
        '
        'btnMenuStyle
        '
        Me.btnMenuStyle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMenuStyle.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnMenuStyle.FlatAppearance.BorderSize = 0
        Me.btnMenuStyle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuStyle.Image = Global.RaoVB.My.Resources.Resources.ri
        Me.btnMenuStyle.Location = New System.Drawing.Point(431, 1)
        Me.btnMenuStyle.Name = "btnMenuStyle"
        Me.btnMenuStyle.Size = New System.Drawing.Size(25, 25)
        Me.btnMenuStyle.TabIndex = 40
        Me.btnMenuStyle.UseVisualStyleBackColor = True
        '
        'OngletStyles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Controls.Add(Me.btnMenuStyle)
        Me.Controls.Add(Me.btnActualiser)
        Me.Controls.Add(Me.TrStyle)
        Me.Name = "OngletStyles"
        Me.Size = New System.Drawing.Size(490, 559)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TrStyle As System.Windows.Forms.TreeView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AppliquerLeStyleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnActualiser As Button
    Friend WithEvents btnMenuStyle As System.Windows.Forms.Button

End Class
