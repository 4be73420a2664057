<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenSaisieVar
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
        Me.ongletSaisieVar = New RaoVB.OngletVar
        Me.SuspendLayout()
        '
        'ongletSaisieVar
        '
        Me.ongletSaisieVar.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ongletSaisieVar.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.ongletSaisieVar.Location = New System.Drawing.Point(1, 4)
        Me.ongletSaisieVar.Name = "ongletSaisieVar"
        Me.ongletSaisieVar.Size = New System.Drawing.Size(468, 591)
        Me.ongletSaisieVar.TabIndex = 0
        '
        'FenSaisieVar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(469, 599)
        Me.Controls.Add(Me.ongletSaisieVar)
        Me.Name = "FenSaisieVar"
        Me.Text = "Saisie des variables"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ongletSaisieVar As RaoVB.OngletVar
End Class
