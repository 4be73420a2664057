<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LigneIndexRao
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblIndex = New System.Windows.Forms.Label()
        Me.lblNumIdx = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblIndex
        '
        Me.lblIndex.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIndex.AutoSize = True
        Me.lblIndex.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIndex.ForeColor = System.Drawing.Color.Magenta
        Me.lblIndex.Location = New System.Drawing.Point(26, 1)
        Me.lblIndex.Name = "lblIndex"
        Me.lblIndex.Size = New System.Drawing.Size(52, 14)
        Me.lblIndex.TabIndex = 1
        Me.lblIndex.Text = "Label1"
        Me.lblIndex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNumIdx
        '
        Me.lblNumIdx.AutoSize = True
        Me.lblNumIdx.Font = New System.Drawing.Font("Verdana", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumIdx.Location = New System.Drawing.Point(15, 6)
        Me.lblNumIdx.Name = "lblNumIdx"
        Me.lblNumIdx.Size = New System.Drawing.Size(10, 10)
        Me.lblNumIdx.TabIndex = 2
        Me.lblNumIdx.Text = "1"
        '
        'LigneIndexRao
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lblNumIdx)
        Me.Controls.Add(Me.lblIndex)
        Me.Name = "LigneIndexRao"
        Me.Size = New System.Drawing.Size(341, 20)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblIndex As System.Windows.Forms.Label
    Friend WithEvents lblNumIdx As System.Windows.Forms.Label

End Class
