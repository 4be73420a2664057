<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenStyleConv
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
        Me.LstStyles = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        '
        'LstStyles
        '
        Me.LstStyles.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LstStyles.FormattingEnabled = True
        Me.LstStyles.ItemHeight = 14
        Me.LstStyles.Location = New System.Drawing.Point(2, 1)
        Me.LstStyles.Name = "LstStyles"
        Me.LstStyles.Size = New System.Drawing.Size(300, 410)
        Me.LstStyles.TabIndex = 0
        '
        'FenStyleConv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(304, 413)
        Me.Controls.Add(Me.LstStyles)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FenStyleConv"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Appliquer le style"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LstStyles As System.Windows.Forms.ListBox
End Class
