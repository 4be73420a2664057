<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LigneProduit
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose avec le motif Component Designer pour nettoyer la liste des composants.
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
        Me.pnlDegrade = New System.Windows.Forms.Panel()
        Me.cbCoche = New System.Windows.Forms.CheckBox()
        Me.lblDesignation = New System.Windows.Forms.Label()
        Me.lblEtat = New System.Windows.Forms.Label()
        Me.pnlDegrade.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlDegrade
        '
        Me.pnlDegrade.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDegrade.BackColor = System.Drawing.Color.White
        Me.pnlDegrade.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlDegrade.Controls.Add(Me.cbCoche)
        Me.pnlDegrade.Controls.Add(Me.lblDesignation)
        Me.pnlDegrade.Controls.Add(Me.lblEtat)
        Me.pnlDegrade.Location = New System.Drawing.Point(0, 1)
        Me.pnlDegrade.Name = "pnlDegrade"
        Me.pnlDegrade.Size = New System.Drawing.Size(341, 36)
        Me.pnlDegrade.TabIndex = 0
        '
        'cbCoche
        '
        Me.cbCoche.BackColor = System.Drawing.Color.Transparent
        Me.cbCoche.Location = New System.Drawing.Point(4, 10)
        Me.cbCoche.Name = "cbCoche"
        Me.cbCoche.Size = New System.Drawing.Size(15, 15)
        Me.cbCoche.TabIndex = 0
        Me.cbCoche.UseVisualStyleBackColor = False
        '
        'lblDesignation
        '
        Me.lblDesignation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDesignation.BackColor = System.Drawing.Color.Transparent
        Me.lblDesignation.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDesignation.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(42, Byte), Integer), CType(CType(55, Byte), Integer))
        Me.lblDesignation.Location = New System.Drawing.Point(24, 1)
        Me.lblDesignation.Name = "lblDesignation"
        Me.lblDesignation.Size = New System.Drawing.Size(314, 16)
        Me.lblDesignation.TabIndex = 1
        Me.lblDesignation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEtat
        '
        Me.lblEtat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEtat.BackColor = System.Drawing.Color.Transparent
        Me.lblEtat.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEtat.ForeColor = System.Drawing.Color.FromArgb(CType(CType(42, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.lblEtat.Location = New System.Drawing.Point(24, 18)
        Me.lblEtat.Name = "lblEtat"
        Me.lblEtat.Size = New System.Drawing.Size(314, 16)
        Me.lblEtat.TabIndex = 2
        Me.lblEtat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LigneProduit
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlDegrade)
        Me.Name = "LigneProduit"
        Me.Size = New System.Drawing.Size(341, 38)
        Me.pnlDegrade.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlDegrade As System.Windows.Forms.Panel
    Friend WithEvents cbCoche As System.Windows.Forms.CheckBox
    Friend WithEvents lblDesignation As System.Windows.Forms.Label
    Friend WithEvents lblEtat As System.Windows.Forms.Label

End Class
