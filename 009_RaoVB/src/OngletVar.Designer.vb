<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OngletVar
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

    'REMARQUE : la procédure suivante est requise par le Concepteur de composants Windows
    'Elle peut être modifiée à l'aide du Concepteur de composants Windows.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlTitre = New System.Windows.Forms.Panel()
        Me.lblTitre = New System.Windows.Forms.Label()
        Me.lvListeVariables = New System.Windows.Forms.ListView()
        Me.colNom = New System.Windows.Forms.ColumnHeader()
        Me.colValeur = New System.Windows.Forms.ColumnHeader()
        Me.tbTexteVariable = New System.Windows.Forms.TextBox()
        Me.btnValider = New System.Windows.Forms.Button()
        Me.pnlTitre.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTitre
        '
        Me.pnlTitre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTitre.BackgroundImage = My.Resources.Resources.DegradeBleu
        Me.pnlTitre.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlTitre.Controls.Add(Me.lblTitre)
        Me.pnlTitre.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitre.Name = "pnlTitre"
        Me.pnlTitre.Size = New System.Drawing.Size(468, 21)
        Me.pnlTitre.TabIndex = 0
        '
        'lblTitre
        '
        Me.lblTitre.BackColor = System.Drawing.Color.Transparent
        Me.lblTitre.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitre.ForeColor = System.Drawing.Color.White
        Me.lblTitre.Location = New System.Drawing.Point(26, 0)
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(372, 21)
        Me.lblTitre.TabIndex = 0
        Me.lblTitre.Text = "Variables de l'acte"
        Me.lblTitre.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lvListeVariables
        '
        Me.lvListeVariables.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvListeVariables.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colNom, Me.colValeur})
        Me.lvListeVariables.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvListeVariables.FullRowSelect = True
        Me.lvListeVariables.HideSelection = False
        Me.lvListeVariables.Location = New System.Drawing.Point(5, 26)
        Me.lvListeVariables.MultiSelect = False
        Me.lvListeVariables.Name = "lvListeVariables"
        Me.lvListeVariables.Size = New System.Drawing.Size(458, 470)
        Me.lvListeVariables.TabIndex = 1
        Me.lvListeVariables.UseCompatibleStateImageBehavior = False
        Me.lvListeVariables.View = System.Windows.Forms.View.Details
        '
        'colNom
        '
        Me.colNom.Text = "Variable"
        Me.colNom.Width = 140
        '
        'colValeur
        '
        Me.colValeur.Text = "Valeur"
        Me.colValeur.Width = 290
        '
        'tbTexteVariable
        '
        Me.tbTexteVariable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbTexteVariable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbTexteVariable.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbTexteVariable.Location = New System.Drawing.Point(5, 504)
        Me.tbTexteVariable.Multiline = True
        Me.tbTexteVariable.Name = "tbTexteVariable"
        Me.tbTexteVariable.Size = New System.Drawing.Size(374, 80)
        Me.tbTexteVariable.TabIndex = 2
        '
        'btnValider
        '
        Me.btnValider.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnValider.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.btnValider.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnValider.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnValider.ForeColor = System.Drawing.Color.White
        Me.btnValider.Location = New System.Drawing.Point(385, 554)
        Me.btnValider.Name = "btnValider"
        Me.btnValider.Size = New System.Drawing.Size(78, 30)
        Me.btnValider.TabIndex = 3
        Me.btnValider.Text = "Valider"
        Me.btnValider.UseVisualStyleBackColor = False
        '
        'OngletVar
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.Controls.Add(Me.btnValider)
        Me.Controls.Add(Me.tbTexteVariable)
        Me.Controls.Add(Me.lvListeVariables)
        Me.Controls.Add(Me.pnlTitre)
        Me.Name = "OngletVar"
        Me.Size = New System.Drawing.Size(468, 591)
        Me.pnlTitre.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlTitre As System.Windows.Forms.Panel
    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents lvListeVariables As System.Windows.Forms.ListView
    Friend WithEvents colNom As System.Windows.Forms.ColumnHeader
    Friend WithEvents colValeur As System.Windows.Forms.ColumnHeader
    Friend WithEvents tbTexteVariable As System.Windows.Forms.TextBox
    Friend WithEvents btnValider As System.Windows.Forms.Button
End Class
