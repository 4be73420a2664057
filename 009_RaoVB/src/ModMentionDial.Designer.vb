<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ModMentionDial
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ModMentionDial))
        Me.BtOk = New System.Windows.Forms.Button()
        Me.BtAnnuler = New System.Windows.Forms.Button()
        Me.RtbDoc = New System.Windows.Forms.RichTextBox()
        Me.CbVendeur = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CbImm = New System.Windows.Forms.ComboBox()
        Me.TbExo = New System.Windows.Forms.TextBox()
        Me.BtCopier = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtOk
        '
        Me.BtOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtOk.FlatAppearance.BorderSize = 0
        Me.BtOk.Image = CType(resources.GetObject("BtOk.Image"), System.Drawing.Image)
        Me.BtOk.Location = New System.Drawing.Point(1072, 720)
        Me.BtOk.Name = "BtOk"
        Me.BtOk.Size = New System.Drawing.Size(40, 40)
        Me.BtOk.TabIndex = 0
        '
        'BtAnnuler
        '
        Me.BtAnnuler.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtAnnuler.FlatAppearance.BorderSize = 0
        Me.BtAnnuler.Image = CType(resources.GetObject("BtAnnuler.Image"), System.Drawing.Image)
        Me.BtAnnuler.Location = New System.Drawing.Point(1128, 720)
        Me.BtAnnuler.Name = "BtAnnuler"
        Me.BtAnnuler.Size = New System.Drawing.Size(40, 40)
        Me.BtAnnuler.TabIndex = 1
        '
        'RtbDoc
        '
        Me.RtbDoc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RtbDoc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RtbDoc.HideSelection = False
        Me.RtbDoc.Location = New System.Drawing.Point(200, 82)
        Me.RtbDoc.Name = "RtbDoc"
        Me.RtbDoc.ReadOnly = True
        Me.RtbDoc.Size = New System.Drawing.Size(966, 376)
        Me.RtbDoc.TabIndex = 2
        Me.RtbDoc.Text = ""
        '
        'CbVendeur
        '
        Me.CbVendeur.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CbVendeur.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CbVendeur.Location = New System.Drawing.Point(736, 488)
        Me.CbVendeur.Name = "CbVendeur"
        Me.CbVendeur.Size = New System.Drawing.Size(432, 24)
        Me.CbVendeur.TabIndex = 3
        Me.CbVendeur.Text = "Tous les vendeurs"
        Me.CbVendeur.Visible = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(656, 492)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Vendeur :"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label1.Visible = False
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 492)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Immeuble :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label2.Visible = False
        '
        'CbImm
        '
        Me.CbImm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CbImm.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CbImm.Location = New System.Drawing.Point(88, 488)
        Me.CbImm.Name = "CbImm"
        Me.CbImm.Size = New System.Drawing.Size(448, 24)
        Me.CbImm.TabIndex = 6
        Me.CbImm.Text = "Tous les immeubles"
        Me.CbImm.Visible = False
        '
        'TbExo
        '
        Me.TbExo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TbExo.BackColor = System.Drawing.Color.White
        Me.TbExo.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbExo.Location = New System.Drawing.Point(8, 536)
        Me.TbExo.Multiline = True
        Me.TbExo.Name = "TbExo"
        Me.TbExo.ReadOnly = True
        Me.TbExo.Size = New System.Drawing.Size(1160, 176)
        Me.TbExo.TabIndex = 7
        '
        'BtCopier
        '
        Me.BtCopier.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtCopier.Image = CType(resources.GetObject("BtCopier.Image"), System.Drawing.Image)
        Me.BtCopier.Location = New System.Drawing.Point(568, 480)
        Me.BtCopier.Name = "BtCopier"
        Me.BtCopier.Size = New System.Drawing.Size(40, 40)
        Me.BtCopier.TabIndex = 8
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Location = New System.Drawing.Point(8, 80)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1160, 384)
        Me.Panel1.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Acte"
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 520)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(160, 24)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Mention d'exonération"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(280, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(576, 40)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Veuillez sélectionner le texte dans l'acte correspondant à la mention d'exonération de plus values et le copier avec la flêche dans la partie inférieure de la fenêtre."
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ModMentionDial
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(223, 240, 248)
        Me.ClientSize = New System.Drawing.Size(1184, 766)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.BtCopier)
        Me.Controls.Add(Me.TbExo)
        Me.Controls.Add(Me.CbImm)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CbVendeur)
        Me.Controls.Add(Me.RtbDoc)
        Me.Controls.Add(Me.BtAnnuler)
        Me.Controls.Add(Me.BtOk)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Name = "ModMentionDial"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Redacto"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtOk As Button
    Friend WithEvents BtAnnuler As Button
    Friend WithEvents RtbDoc As RichTextBox
    Friend WithEvents CbVendeur As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents CbImm As ComboBox
    Friend WithEvents TbExo As TextBox
    Friend WithEvents BtCopier As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
End Class
