<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenRestRao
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
        Me.TrvRestRao = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'TrvRestRao
        '
        Me.TrvRestRao.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrvRestRao.BackColor = System.Drawing.Color.Beige
        Me.TrvRestRao.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TrvRestRao.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TrvRestRao.FullRowSelect = True
        Me.TrvRestRao.Location = New System.Drawing.Point(2, 2)
        Me.TrvRestRao.Name = "TrvRestRao"
        Me.TrvRestRao.ShowLines = False
        Me.TrvRestRao.ShowPlusMinus = False
        Me.TrvRestRao.ShowRootLines = False
        Me.TrvRestRao.Size = New System.Drawing.Size(505, 531)
        Me.TrvRestRao.TabIndex = 1
        '
        'FenRestRao
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(510, 535)
        Me.Controls.Add(Me.TrvRestRao)
        Me.Name = "FenRestRao"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Questions / Réponses réstantes"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents TrvRestRao As System.Windows.Forms.TreeView
End Class
