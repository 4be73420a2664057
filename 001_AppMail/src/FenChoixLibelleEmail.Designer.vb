<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenChoixLibelleEmail
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Valider As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents quit As System.Windows.Forms.Button

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FenChoixLibelleEmail))
        Me.Valider = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.quit = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Valider
        '
        Me.Valider.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        resources.ApplyResources(Me.Valider, "Valider")
        Me.Valider.ForeColor = System.Drawing.Color.White
        Me.Valider.Name = "Valider"
        Me.Valider.UseVisualStyleBackColor = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'quit
        '
        Me.quit.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        resources.ApplyResources(Me.quit, "quit")
        Me.quit.ForeColor = System.Drawing.Color.White
        Me.quit.Name = "quit"
        Me.quit.UseVisualStyleBackColor = False
        '
        'TextBox1
        '
        Me.TextBox1.FormattingEnabled = True
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'FenChoixLibelleEmail
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.quit)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Valider)
        Me.Name = "FenChoixLibelleEmail"
        Me.ResumeLayout(False)

    End Sub
End Class
