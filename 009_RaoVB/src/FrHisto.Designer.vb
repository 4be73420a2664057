<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrHisto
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
        Me.BtMaj = New System.Windows.Forms.Button()
        Me.BtAnnule = New System.Windows.Forms.Button()
        Me.LbHisto = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtMaj
        '
        Me.BtMaj.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtMaj.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtMaj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtMaj.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.BtMaj.ForeColor = System.Drawing.Color.White
        Me.BtMaj.Location = New System.Drawing.Point(106, 247)
        Me.BtMaj.Name = "BtMaj"
        Me.BtMaj.Size = New System.Drawing.Size(250, 35)
        Me.BtMaj.TabIndex = 0
        Me.BtMaj.Text = "Mettre a jour en dernière version"
        Me.BtMaj.UseVisualStyleBackColor = False
        '
        'BtAnnule
        '
        Me.BtAnnule.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtAnnule.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtAnnule.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtAnnule.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.BtAnnule.ForeColor = System.Drawing.Color.White
        Me.BtAnnule.Location = New System.Drawing.Point(106, 288)
        Me.BtAnnule.Name = "BtAnnule"
        Me.BtAnnule.Size = New System.Drawing.Size(250, 34)
        Me.BtAnnule.TabIndex = 1
        Me.BtAnnule.Text = "Conserver la version actuelle"
        Me.BtAnnule.UseVisualStyleBackColor = False
        '
        'LbHisto
        '
        Me.LbHisto.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.LbHisto.Location = New System.Drawing.Point(26, 20)
        Me.LbHisto.Name = "LbHisto"
        Me.LbHisto.Size = New System.Drawing.Size(402, 211)
        Me.LbHisto.TabIndex = 2
        Me.LbHisto.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FrHisto
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(462, 347)
        Me.Controls.Add(Me.LbHisto)
        Me.Controls.Add(Me.BtAnnule)
        Me.Controls.Add(Me.BtMaj)
        Me.Name = "FrHisto"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Version juridique"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtMaj As System.Windows.Forms.Button
    Friend WithEvents BtAnnule As System.Windows.Forms.Button
    Friend WithEvents LbHisto As System.Windows.Forms.Label
End Class
