<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenBuffer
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
        Me.Label1 = New Authentic.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AnchorHorizontalRelativeReference = 0.5!
        Me.Label1.AnchorReference = Authentic.Windows.Forms.Label.AnchorReferenceType.Form
        Me.Label1.AnchorReferencePoint = New System.Drawing.Point(0, 0)
        Me.Label1.AnchorVerticalRelativeReference = 0.5!
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Label = Nothing
        Me.Label1.Location = New System.Drawing.Point(0, 344)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(618, 14)
        Me.Label1.TabIndex = 0
        '
        'FenBuffer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(616, 361)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "FenBuffer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Pré-constitution..."
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As Authentic.Windows.Forms.Label
End Class
