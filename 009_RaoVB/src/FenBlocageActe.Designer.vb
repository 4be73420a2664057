Partial Class FenBlocageActe
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    Friend WithEvents BtnOuvrir As System.Windows.Forms.Button
    Friend WithEvents BtnAbandonner As System.Windows.Forms.Button
    Friend WithEvents pnlBtnMode2 As System.Windows.Forms.Panel
    Friend WithEvents pnlBtnMode1 As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lblPoste As System.Windows.Forms.Label
    Friend WithEvents lblUtilisateur As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LbMsg As System.Windows.Forms.Label
    'NOTE: la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnOuvrir = New System.Windows.Forms.Button()
        Me.BtnAbandonner = New System.Windows.Forms.Button()
        Me.LbMsg = New System.Windows.Forms.Label()
        Me.pnlBtnMode2 = New System.Windows.Forms.Panel()
        Me.pnlBtnMode1 = New System.Windows.Forms.Panel()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.lblPoste = New System.Windows.Forms.Label()
        Me.lblUtilisateur = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.pnlBtnMode2.SuspendLayout()
        Me.pnlBtnMode1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnOuvrir
        '
        Me.BtnOuvrir.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.BtnOuvrir.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtnOuvrir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnOuvrir.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnOuvrir.ForeColor = System.Drawing.Color.White
        Me.BtnOuvrir.Location = New System.Drawing.Point(0, 0)
        Me.BtnOuvrir.Name = "BtnOuvrir"
        Me.BtnOuvrir.Size = New System.Drawing.Size(153, 30)
        Me.BtnOuvrir.TabIndex = 1
        Me.BtnOuvrir.Text = "Ouvrir quand même"
        Me.BtnOuvrir.UseVisualStyleBackColor = False
        '
        'BtnAbandonner
        '
        Me.BtnAbandonner.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.BtnAbandonner.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtnAbandonner.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAbandonner.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAbandonner.ForeColor = System.Drawing.Color.White
        Me.BtnAbandonner.Location = New System.Drawing.Point(162, 0)
        Me.BtnAbandonner.Name = "BtnAbandonner"
        Me.BtnAbandonner.Size = New System.Drawing.Size(153, 30)
        Me.BtnAbandonner.TabIndex = 2
        Me.BtnAbandonner.Text = "Abandonner"
        Me.BtnAbandonner.UseVisualStyleBackColor = False
        '
        'LbMsg
        '
        Me.LbMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LbMsg.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LbMsg.Location = New System.Drawing.Point(6, 10)
        Me.LbMsg.Name = "LbMsg"
        Me.LbMsg.Size = New System.Drawing.Size(360, 23)
        Me.LbMsg.TabIndex = 3
        Me.LbMsg.Text = "Ce document est déjà ouvert sur un autre poste."
        Me.LbMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlBtnMode2
        '
        Me.pnlBtnMode2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.pnlBtnMode2.Controls.Add(Me.BtnOuvrir)
        Me.pnlBtnMode2.Controls.Add(Me.BtnAbandonner)
        Me.pnlBtnMode2.Location = New System.Drawing.Point(27, 142)
        Me.pnlBtnMode2.Name = "pnlBtnMode2"
        Me.pnlBtnMode2.Size = New System.Drawing.Size(315, 30)
        Me.pnlBtnMode2.TabIndex = 4
        Me.pnlBtnMode2.Visible = False
        '
        'pnlBtnMode1
        '
        Me.pnlBtnMode1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.pnlBtnMode1.Controls.Add(Me.Button2)
        Me.pnlBtnMode1.Location = New System.Drawing.Point(27, 142)
        Me.pnlBtnMode1.Name = "pnlBtnMode1"
        Me.pnlBtnMode1.Size = New System.Drawing.Size(315, 30)
        Me.pnlBtnMode1.TabIndex = 5
        Me.pnlBtnMode1.Visible = False
        '
        'Button2
        '
        Me.Button2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Button2.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.White
        Me.Button2.Location = New System.Drawing.Point(82, 0)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(153, 30)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "OK"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'lblPoste
        '
        Me.lblPoste.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPoste.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPoste.Location = New System.Drawing.Point(113, 32)
        Me.lblPoste.Name = "lblPoste"
        Me.lblPoste.Size = New System.Drawing.Size(252, 23)
        Me.lblPoste.TabIndex = 6
        Me.lblPoste.Text = "1-POSTE"
        Me.lblPoste.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblUtilisateur
        '
        Me.lblUtilisateur.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUtilisateur.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUtilisateur.Location = New System.Drawing.Point(113, 53)
        Me.lblUtilisateur.Name = "lblUtilisateur"
        Me.lblUtilisateur.Size = New System.Drawing.Size(252, 23)
        Me.lblUtilisateur.TabIndex = 7
        Me.lblUtilisateur.Text = "JDUPONT"
        Me.lblUtilisateur.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(29, 33)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(107, 23)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Poste :"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(29, 53)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 23)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Utilisateur :"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(5, 85)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(360, 44)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Les modifications apportées sur l’un ou l’autre poste risquent d’être perdues."
        '
        'FenBlocageActe
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(369, 175)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblUtilisateur)
        Me.Controls.Add(Me.lblPoste)
        Me.Controls.Add(Me.LbMsg)
        Me.Controls.Add(Me.pnlBtnMode2)
        Me.Controls.Add(Me.pnlBtnMode1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "FenBlocageActe"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TelmeNia"
        Me.TopMost = True
        Me.pnlBtnMode2.ResumeLayout(False)
        Me.pnlBtnMode1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
