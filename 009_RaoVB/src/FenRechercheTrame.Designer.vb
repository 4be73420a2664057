<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenRechercheTrame
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BtFermer As System.Windows.Forms.Button
    Friend WithEvents Label1 As Authentic.Windows.Forms.Label
    Friend WithEvents pnlZoneRecherche As System.Windows.Forms.Panel
    Friend WithEvents tbRecherche As System.Windows.Forms.TextBox
    Friend WithEvents btnDerniereRecherche As System.Windows.Forms.Button
    Friend WithEvents pnlResultats As ListeRao

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtFermer = New System.Windows.Forms.Button()
        Me.Label1 = New Authentic.Windows.Forms.Label()
        Me.pnlZoneRecherche = New System.Windows.Forms.Panel()
        Me.tbRecherche = New System.Windows.Forms.TextBox()
        Me.btnDerniereRecherche = New System.Windows.Forms.Button()
        Me.pnlResultats = New RaoVB.ListeRao()
        Me.pnlZoneRecherche.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtFermer
        '
        Me.BtFermer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtFermer.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtFermer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtFermer.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtFermer.ForeColor = System.Drawing.Color.White
        Me.BtFermer.Location = New System.Drawing.Point(608, 778)
        Me.BtFermer.Name = "BtFermer"
        Me.BtFermer.Size = New System.Drawing.Size(80, 30)
        Me.BtFermer.TabIndex = 4
        Me.BtFermer.Text = "Fermer"
        Me.BtFermer.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AnchorHorizontalRelativeReference = 0.5!
        Me.Label1.AnchorReference = Authentic.Windows.Forms.Label.AnchorReferenceType.None
        Me.Label1.AnchorReferencePoint = New System.Drawing.Point(0, 0)
        Me.Label1.AnchorVerticalRelativeReference = 0.5!
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Label = Nothing
        Me.Label1.Location = New System.Drawing.Point(0, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(310, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Recherche dans la trame complète de l'acte :"
        '
        'pnlZoneRecherche
        '
        Me.pnlZoneRecherche.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlZoneRecherche.BackColor = System.Drawing.Color.White
        Me.pnlZoneRecherche.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlZoneRecherche.Controls.Add(Me.tbRecherche)
        Me.pnlZoneRecherche.Controls.Add(Me.btnDerniereRecherche)
        Me.pnlZoneRecherche.Location = New System.Drawing.Point(316, 4)
        Me.pnlZoneRecherche.Name = "pnlZoneRecherche"
        Me.pnlZoneRecherche.Size = New System.Drawing.Size(185, 23)
        Me.pnlZoneRecherche.TabIndex = 20
        '
        'tbRecherche
        '
        Me.tbRecherche.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbRecherche.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbRecherche.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbRecherche.Location = New System.Drawing.Point(2, 2)
        Me.tbRecherche.Name = "tbRecherche"
        Me.tbRecherche.Size = New System.Drawing.Size(158, 16)
        Me.tbRecherche.TabIndex = 12
        Me.tbRecherche.TabStop = False
        '
        'btnDerniereRecherche
        '
        Me.btnDerniereRecherche.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDerniereRecherche.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnDerniereRecherche.FlatAppearance.BorderSize = 0
        Me.btnDerniereRecherche.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDerniereRecherche.Image = My.Resources.Resources.rech_rao
        Me.btnDerniereRecherche.Location = New System.Drawing.Point(161, -1)
        Me.btnDerniereRecherche.Name = "btnDerniereRecherche"
        Me.btnDerniereRecherche.Size = New System.Drawing.Size(20, 20)
        Me.btnDerniereRecherche.TabIndex = 18
        Me.btnDerniereRecherche.UseVisualStyleBackColor = True
        '
        'pnlResultats
        '
        Me.pnlResultats.AfficherQueFlag = True
        Me.pnlResultats.ListeEnModif = False
        Me.pnlResultats.Location = New System.Drawing.Point(3, 33)
        Me.pnlResultats.MasquerMenusAuto = True
        Me.pnlResultats.Name = "pnlResultats"
        Me.pnlResultats.Size = New System.Drawing.Size(685, 741)
        Me.pnlResultats.TabIndex = 21
        '
        'FenRechercheTrame
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(692, 810)
        Me.Controls.Add(Me.pnlResultats)
        Me.Controls.Add(Me.pnlZoneRecherche)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtFermer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FenRechercheTrame"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Recherche"
        Me.TopMost = True
        Me.pnlZoneRecherche.ResumeLayout(False)
        Me.pnlZoneRecherche.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
