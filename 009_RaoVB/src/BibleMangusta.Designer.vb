Partial Class BibleMangusta
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tbFileIn As System.Windows.Forms.TextBox
    Friend WithEvents btnValider As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tbFileIn = New System.Windows.Forms.TextBox()
        Me.btnValider = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'tbFileIn
        '
        Me.tbFileIn.Location = New System.Drawing.Point(8, 56)
        Me.tbFileIn.Name = "tbFileIn"
        Me.tbFileIn.Size = New System.Drawing.Size(296, 20)
        Me.tbFileIn.TabIndex = 0
        Me.tbFileIn.Text = "C:\Partage\Mangusta\PV.doc"
        '
        'btnValider
        '
        Me.btnValider.Location = New System.Drawing.Point(232, 88)
        Me.btnValider.Name = "btnValider"
        Me.btnValider.TabIndex = 2
        Me.btnValider.Text = "Valider"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(296, 32)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Outil de migration de bible Mangusta"
        '
        'BibleMangusta
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(312, 122)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnValider)
        Me.Controls.Add(Me.tbFileIn)
        Me.Name = "BibleMangusta"
        Me.Text = "Miretia"
        Me.ResumeLayout(False)

    End Sub

End Class
