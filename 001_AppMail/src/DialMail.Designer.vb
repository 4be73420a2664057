<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialMail
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblNom As System.Windows.Forms.Label
    Friend WithEvents txtNom As System.Windows.Forms.TextBox
    Friend WithEvents lblPrenom As System.Windows.Forms.Label
    Friend WithEvents txtPrenom As System.Windows.Forms.TextBox
    Friend WithEvents lblDossier As System.Windows.Forms.Label
    Friend WithEvents txtDossier1 As System.Windows.Forms.TextBox
    Friend WithEvents txtDossier2 As System.Windows.Forms.TextBox
    Friend WithEvents txtDossier3 As System.Windows.Forms.TextBox
    Friend WithEvents lblLibDossier As System.Windows.Forms.Label
    Friend WithEvents txtLibDossier As System.Windows.Forms.TextBox
    Friend WithEvents btnRechercher As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMail As System.Windows.Forms.CheckBox
    Friend WithEvents chkPiecesJointes As System.Windows.Forms.CheckBox
    Friend WithEvents btnIntegrer As System.Windows.Forms.Button
    Friend WithEvents btnFermer As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblNom = New System.Windows.Forms.Label()
        Me.txtNom = New System.Windows.Forms.TextBox()
        Me.lblPrenom = New System.Windows.Forms.Label()
        Me.txtPrenom = New System.Windows.Forms.TextBox()
        Me.lblDossier = New System.Windows.Forms.Label()
        Me.txtDossier1 = New System.Windows.Forms.TextBox()
        Me.txtDossier2 = New System.Windows.Forms.TextBox()
        Me.txtDossier3 = New System.Windows.Forms.TextBox()
        Me.lblLibDossier = New System.Windows.Forms.Label()
        Me.txtLibDossier = New System.Windows.Forms.TextBox()
        Me.btnRechercher = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.ListBox3 = New System.Windows.Forms.ListBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.chkMail = New System.Windows.Forms.CheckBox()
        Me.chkPiecesJointes = New System.Windows.Forms.CheckBox()
        Me.btnIntegrer = New System.Windows.Forms.Button()
        Me.btnFermer = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lblNom.Location = New System.Drawing.Point(12, 15) : Me.lblNom.Size = New System.Drawing.Size(60, 20) : Me.lblNom.Text = "Nom"
        Me.txtNom.Location = New System.Drawing.Point(75, 12) : Me.txtNom.Size = New System.Drawing.Size(180, 20) : Me.txtNom.TabIndex = 0
        Me.lblPrenom.Location = New System.Drawing.Point(270, 15) : Me.lblPrenom.Size = New System.Drawing.Size(60, 20) : Me.lblPrenom.Text = "Prénom"
        Me.txtPrenom.Location = New System.Drawing.Point(333, 12) : Me.txtPrenom.Size = New System.Drawing.Size(180, 20) : Me.txtPrenom.TabIndex = 1
        Me.lblDossier.Location = New System.Drawing.Point(12, 43) : Me.lblDossier.Size = New System.Drawing.Size(60, 20) : Me.lblDossier.Text = "Dossier"
        Me.txtDossier1.Location = New System.Drawing.Point(75, 40) : Me.txtDossier1.Size = New System.Drawing.Size(56, 20) : Me.txtDossier1.TabIndex = 2
        Me.txtDossier2.Location = New System.Drawing.Point(137, 40) : Me.txtDossier2.Size = New System.Drawing.Size(56, 20) : Me.txtDossier2.TabIndex = 3
        Me.txtDossier3.Location = New System.Drawing.Point(199, 40) : Me.txtDossier3.Size = New System.Drawing.Size(56, 20) : Me.txtDossier3.TabIndex = 4
        Me.lblLibDossier.Location = New System.Drawing.Point(270, 43) : Me.lblLibDossier.Size = New System.Drawing.Size(60, 20) : Me.lblLibDossier.Text = "Libellé"
        Me.txtLibDossier.Location = New System.Drawing.Point(333, 40) : Me.txtLibDossier.Size = New System.Drawing.Size(180, 20) : Me.txtLibDossier.TabIndex = 5
        Me.btnRechercher.Location = New System.Drawing.Point(525, 38) : Me.btnRechercher.Size = New System.Drawing.Size(95, 24) : Me.btnRechercher.Text = "Rechercher" : Me.btnRechercher.TabIndex = 6
        Me.ListBox1.Location = New System.Drawing.Point(12, 75) : Me.ListBox1.Size = New System.Drawing.Size(200, 200) : Me.ListBox1.TabIndex = 7
        Me.ListBox2.Location = New System.Drawing.Point(218, 75) : Me.ListBox2.Size = New System.Drawing.Size(200, 200) : Me.ListBox2.TabIndex = 8
        Me.ListBox3.Location = New System.Drawing.Point(424, 75) : Me.ListBox3.Size = New System.Drawing.Size(196, 200) : Me.ListBox3.TabIndex = 9
        Me.chkMail.Location = New System.Drawing.Point(12, 285) : Me.chkMail.Size = New System.Drawing.Size(150, 20) : Me.chkMail.Text = "Intégrer le mail" : Me.chkMail.TabIndex = 10
        Me.chkPiecesJointes.Location = New System.Drawing.Point(170, 285) : Me.chkPiecesJointes.Size = New System.Drawing.Size(210, 20) : Me.chkPiecesJointes.Text = "Intégrer les pièces jointes" : Me.chkPiecesJointes.TabIndex = 11
        Me.CheckBox1.Location = New System.Drawing.Point(390, 285) : Me.CheckBox1.Size = New System.Drawing.Size(230, 20) : Me.CheckBox1.Text = "Conserver le mail dans Outlook" : Me.CheckBox1.TabIndex = 12
        Me.btnIntegrer.Location = New System.Drawing.Point(424, 315) : Me.btnIntegrer.Size = New System.Drawing.Size(95, 26) : Me.btnIntegrer.Text = "Intégrer" : Me.btnIntegrer.TabIndex = 13
        Me.btnFermer.Location = New System.Drawing.Point(525, 315) : Me.btnFermer.Size = New System.Drawing.Size(95, 26) : Me.btnFermer.Text = "Fermer" : Me.btnFermer.TabIndex = 14
        Me.AcceptButton = Me.btnRechercher
        Me.CancelButton = Me.btnFermer
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(632, 353)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblNom, Me.txtNom, Me.lblPrenom, Me.txtPrenom, Me.lblDossier, Me.txtDossier1, Me.txtDossier2, Me.txtDossier3, Me.lblLibDossier, Me.txtLibDossier, Me.btnRechercher, Me.ListBox1, Me.ListBox2, Me.ListBox3, Me.chkMail, Me.chkPiecesJointes, Me.CheckBox1, Me.btnIntegrer, Me.btnFermer})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialMail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Intégration des mails dans AUTHENTIC"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
