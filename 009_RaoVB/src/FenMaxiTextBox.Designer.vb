<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenMaxiTextBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents tbTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BtFermer As System.Windows.Forms.Button
    Friend WithEvents btnPrecedent As System.Windows.Forms.Button
    Friend WithEvents btnSuivant As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbTextBox = New System.Windows.Forms.TextBox()
        Me.BtFermer = New System.Windows.Forms.Button()
        Me.btnPrecedent = New System.Windows.Forms.Button()
        Me.btnSuivant = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tbTextBox
        '
        Me.tbTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbTextBox.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbTextBox.Location = New System.Drawing.Point(3, 5)
        Me.tbTextBox.Multiline = True
        Me.tbTextBox.Name = "tbTextBox"
        Me.tbTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbTextBox.Size = New System.Drawing.Size(685, 764)
        Me.tbTextBox.TabIndex = 1
        '
        'BtFermer
        '
        Me.BtFermer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtFermer.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtFermer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtFermer.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtFermer.ForeColor = System.Drawing.Color.White
        Me.BtFermer.Location = New System.Drawing.Point(608, 775)
        Me.BtFermer.Name = "BtFermer"
        Me.BtFermer.Size = New System.Drawing.Size(80, 30)
        Me.BtFermer.TabIndex = 4
        Me.BtFermer.Text = "Fermer"
        Me.BtFermer.UseVisualStyleBackColor = False
        '
        'btnPrecedent
        '
        Me.btnPrecedent.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrecedent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnPrecedent.FlatAppearance.BorderSize = 0
        Me.btnPrecedent.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrecedent.Image = My.Resources.Resources.petitPrecedent
        Me.btnPrecedent.Location = New System.Drawing.Point(542, 780)
        Me.btnPrecedent.Name = "btnPrecedent"
        Me.btnPrecedent.Size = New System.Drawing.Size(21, 21)
        Me.btnPrecedent.TabIndex = 2
        Me.btnPrecedent.UseVisualStyleBackColor = True
        '
        'btnSuivant
        '
        Me.btnSuivant.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSuivant.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSuivant.FlatAppearance.BorderSize = 0
        Me.btnSuivant.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSuivant.Image = My.Resources.Resources.petitSuivant
        Me.btnSuivant.Location = New System.Drawing.Point(569, 780)
        Me.btnSuivant.Name = "btnSuivant"
        Me.btnSuivant.Size = New System.Drawing.Size(21, 21)
        Me.btnSuivant.TabIndex = 3
        Me.btnSuivant.UseVisualStyleBackColor = True
        '
        'FenMaxiTextBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(692, 810)
        Me.Controls.Add(Me.btnPrecedent)
        Me.Controls.Add(Me.btnSuivant)
        Me.Controls.Add(Me.BtFermer)
        Me.Controls.Add(Me.tbTextBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FenMaxiTextBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Réponse aux variables"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
