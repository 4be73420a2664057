<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrDateSign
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

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrDateSign))
        Me.BtOk = New System.Windows.Forms.Button()
        Me.BtAnnuler = New System.Windows.Forms.Button()
        Me.BtAjoute = New System.Windows.Forms.Button()
        Me.BtSuppr = New System.Windows.Forms.Button()
        Me.TbJour1 = New System.Windows.Forms.TextBox()
        Me.TbMois1 = New System.Windows.Forms.TextBox()
        Me.TbAnnee1 = New System.Windows.Forms.TextBox()
        Me.TbAnnee2 = New System.Windows.Forms.TextBox()
        Me.TbMois2 = New System.Windows.Forms.TextBox()
        Me.TbJour2 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TbAnnee3 = New System.Windows.Forms.TextBox()
        Me.TbMois3 = New System.Windows.Forms.TextBox()
        Me.TbJour3 = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TbAnnee4 = New System.Windows.Forms.TextBox()
        Me.TbMois4 = New System.Windows.Forms.TextBox()
        Me.TbJour4 = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.TbAnnee5 = New System.Windows.Forms.TextBox()
        Me.TbMois5 = New System.Windows.Forms.TextBox()
        Me.TbJour5 = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.BtSuppr2 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'BtOk
        '
        Me.BtOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtOk.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtOk.ForeColor = System.Drawing.Color.White
        Me.BtOk.Location = New System.Drawing.Point(104, 208)
        Me.BtOk.Name = "BtOk"
        Me.BtOk.Size = New System.Drawing.Size(72, 30)
        Me.BtOk.TabIndex = 15
        Me.BtOk.Text = "Ok"
        Me.BtOk.UseVisualStyleBackColor = False
        '
        'BtAnnuler
        '
        Me.BtAnnuler.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtAnnuler.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtAnnuler.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtAnnuler.ForeColor = System.Drawing.Color.White
        Me.BtAnnuler.Location = New System.Drawing.Point(24, 208)
        Me.BtAnnuler.Name = "BtAnnuler"
        Me.BtAnnuler.Size = New System.Drawing.Size(72, 30)
        Me.BtAnnuler.TabIndex = 16
        Me.BtAnnuler.Text = "Annuler"
        Me.BtAnnuler.UseVisualStyleBackColor = False
        '
        'BtAjoute
        '
        Me.BtAjoute.BackgroundImage = CType(resources.GetObject("BtAjoute.BackgroundImage"), System.Drawing.Image)
        Me.BtAjoute.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtAjoute.Location = New System.Drawing.Point(168, 9)
        Me.BtAjoute.Name = "BtAjoute"
        Me.BtAjoute.Size = New System.Drawing.Size(32, 32)
        Me.BtAjoute.TabIndex = 17
        '
        'BtSuppr
        '
        Me.BtSuppr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtSuppr.Image = CType(resources.GetObject("BtSuppr.Image"), System.Drawing.Image)
        Me.BtSuppr.Location = New System.Drawing.Point(296, 9)
        Me.BtSuppr.Name = "BtSuppr"
        Me.BtSuppr.Size = New System.Drawing.Size(30, 30)
        Me.BtSuppr.TabIndex = 22
        Me.BtSuppr.Visible = False
        '
        'TbJour1
        '
        Me.TbJour1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbJour1.Location = New System.Drawing.Point(8, 13)
        Me.TbJour1.Name = "TbJour1"
        Me.TbJour1.Size = New System.Drawing.Size(40, 23)
        Me.TbJour1.TabIndex = 0
        '
        'TbMois1
        '
        Me.TbMois1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbMois1.Location = New System.Drawing.Point(56, 13)
        Me.TbMois1.Name = "TbMois1"
        Me.TbMois1.Size = New System.Drawing.Size(40, 23)
        Me.TbMois1.TabIndex = 1
        '
        'TbAnnee1
        '
        Me.TbAnnee1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbAnnee1.Location = New System.Drawing.Point(104, 13)
        Me.TbAnnee1.Name = "TbAnnee1"
        Me.TbAnnee1.Size = New System.Drawing.Size(56, 23)
        Me.TbAnnee1.TabIndex = 2
        '
        'TbAnnee2
        '
        Me.TbAnnee2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbAnnee2.Location = New System.Drawing.Point(104, 53)
        Me.TbAnnee2.Name = "TbAnnee2"
        Me.TbAnnee2.Size = New System.Drawing.Size(56, 23)
        Me.TbAnnee2.TabIndex = 5
        '
        'TbMois2
        '
        Me.TbMois2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbMois2.Location = New System.Drawing.Point(56, 53)
        Me.TbMois2.Name = "TbMois2"
        Me.TbMois2.Size = New System.Drawing.Size(40, 23)
        Me.TbMois2.TabIndex = 4
        '
        'TbJour2
        '
        Me.TbJour2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbJour2.Location = New System.Drawing.Point(8, 53)
        Me.TbJour2.Name = "TbJour2"
        Me.TbJour2.Size = New System.Drawing.Size(40, 23)
        Me.TbJour2.TabIndex = 3
        '
        'Button1
        '
        Me.Button1.BackgroundImage = CType(resources.GetObject("Button1.BackgroundImage"), System.Drawing.Image)
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(168, 49)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(32, 32)
        Me.Button1.TabIndex = 18
        '
        'TbAnnee3
        '
        Me.TbAnnee3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbAnnee3.Location = New System.Drawing.Point(104, 93)
        Me.TbAnnee3.Name = "TbAnnee3"
        Me.TbAnnee3.Size = New System.Drawing.Size(56, 23)
        Me.TbAnnee3.TabIndex = 8
        '
        'TbMois3
        '
        Me.TbMois3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbMois3.Location = New System.Drawing.Point(56, 93)
        Me.TbMois3.Name = "TbMois3"
        Me.TbMois3.Size = New System.Drawing.Size(40, 23)
        Me.TbMois3.TabIndex = 7
        '
        'TbJour3
        '
        Me.TbJour3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbJour3.Location = New System.Drawing.Point(8, 93)
        Me.TbJour3.Name = "TbJour3"
        Me.TbJour3.Size = New System.Drawing.Size(40, 23)
        Me.TbJour3.TabIndex = 6
        '
        'Button2
        '
        Me.Button2.BackgroundImage = CType(resources.GetObject("Button2.BackgroundImage"), System.Drawing.Image)
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(168, 89)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(32, 32)
        Me.Button2.TabIndex = 19
        '
        'TbAnnee4
        '
        Me.TbAnnee4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbAnnee4.Location = New System.Drawing.Point(104, 133)
        Me.TbAnnee4.Name = "TbAnnee4"
        Me.TbAnnee4.Size = New System.Drawing.Size(56, 23)
        Me.TbAnnee4.TabIndex = 11
        '
        'TbMois4
        '
        Me.TbMois4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbMois4.Location = New System.Drawing.Point(56, 133)
        Me.TbMois4.Name = "TbMois4"
        Me.TbMois4.Size = New System.Drawing.Size(40, 23)
        Me.TbMois4.TabIndex = 10
        '
        'TbJour4
        '
        Me.TbJour4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbJour4.Location = New System.Drawing.Point(8, 133)
        Me.TbJour4.Name = "TbJour4"
        Me.TbJour4.Size = New System.Drawing.Size(40, 23)
        Me.TbJour4.TabIndex = 9
        '
        'Button3
        '
        Me.Button3.BackgroundImage = CType(resources.GetObject("Button3.BackgroundImage"), System.Drawing.Image)
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(168, 129)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(32, 32)
        Me.Button3.TabIndex = 20
        '
        'TbAnnee5
        '
        Me.TbAnnee5.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbAnnee5.Location = New System.Drawing.Point(104, 173)
        Me.TbAnnee5.Name = "TbAnnee5"
        Me.TbAnnee5.Size = New System.Drawing.Size(56, 23)
        Me.TbAnnee5.TabIndex = 14
        '
        'TbMois5
        '
        Me.TbMois5.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbMois5.Location = New System.Drawing.Point(56, 173)
        Me.TbMois5.Name = "TbMois5"
        Me.TbMois5.Size = New System.Drawing.Size(40, 23)
        Me.TbMois5.TabIndex = 13
        '
        'TbJour5
        '
        Me.TbJour5.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TbJour5.Location = New System.Drawing.Point(8, 173)
        Me.TbJour5.Name = "TbJour5"
        Me.TbJour5.Size = New System.Drawing.Size(40, 23)
        Me.TbJour5.TabIndex = 12
        '
        'Button4
        '
        Me.Button4.BackgroundImage = CType(resources.GetObject("Button4.BackgroundImage"), System.Drawing.Image)
        Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(168, 169)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(32, 32)
        Me.Button4.TabIndex = 21
        '
        'BtSuppr2
        '
        Me.BtSuppr2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtSuppr2.Image = CType(resources.GetObject("BtSuppr2.Image"), System.Drawing.Image)
        Me.BtSuppr2.Location = New System.Drawing.Point(296, 49)
        Me.BtSuppr2.Name = "BtSuppr2"
        Me.BtSuppr2.Size = New System.Drawing.Size(30, 30)
        Me.BtSuppr2.TabIndex = 23
        Me.BtSuppr2.Visible = False
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Image = CType(resources.GetObject("Button5.Image"), System.Drawing.Image)
        Me.Button5.Location = New System.Drawing.Point(296, 89)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(30, 30)
        Me.Button5.TabIndex = 24
        Me.Button5.Visible = False
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.Image = CType(resources.GetObject("Button6.Image"), System.Drawing.Image)
        Me.Button6.Location = New System.Drawing.Point(296, 129)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(30, 30)
        Me.Button6.TabIndex = 25
        Me.Button6.Visible = False
        '
        'Button7
        '
        Me.Button7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button7.Image = CType(resources.GetObject("Button7.Image"), System.Drawing.Image)
        Me.Button7.Location = New System.Drawing.Point(296, 169)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(30, 30)
        Me.Button7.TabIndex = 26
        Me.Button7.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(233, 9)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(10, 20)
        Me.TextBox1.TabIndex = 0
        '
        'FrDateSign
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(206, 249)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.TbJour1)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.BtSuppr2)
        Me.Controls.Add(Me.TbAnnee5)
        Me.Controls.Add(Me.TbMois5)
        Me.Controls.Add(Me.TbJour5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.TbAnnee4)
        Me.Controls.Add(Me.TbMois4)
        Me.Controls.Add(Me.TbJour4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.TbAnnee3)
        Me.Controls.Add(Me.TbMois3)
        Me.Controls.Add(Me.TbJour3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.TbAnnee2)
        Me.Controls.Add(Me.TbMois2)
        Me.Controls.Add(Me.TbJour2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TbAnnee1)
        Me.Controls.Add(Me.TbMois1)
        Me.Controls.Add(Me.BtSuppr)
        Me.Controls.Add(Me.BtAjoute)
        Me.Controls.Add(Me.BtAnnuler)
        Me.Controls.Add(Me.BtOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrDateSign"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Date de signature"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtOk As System.Windows.Forms.Button
    Friend WithEvents BtAnnuler As System.Windows.Forms.Button
    Friend WithEvents BtAjoute As System.Windows.Forms.Button
    Friend WithEvents BtSuppr As System.Windows.Forms.Button
    Friend WithEvents TbJour1 As System.Windows.Forms.TextBox
    Friend WithEvents TbMois1 As System.Windows.Forms.TextBox
    Friend WithEvents TbAnnee1 As System.Windows.Forms.TextBox
    Friend WithEvents TbAnnee2 As System.Windows.Forms.TextBox
    Friend WithEvents TbMois2 As System.Windows.Forms.TextBox
    Friend WithEvents TbJour2 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TbAnnee3 As System.Windows.Forms.TextBox
    Friend WithEvents TbMois3 As System.Windows.Forms.TextBox
    Friend WithEvents TbJour3 As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TbAnnee4 As System.Windows.Forms.TextBox
    Friend WithEvents TbMois4 As System.Windows.Forms.TextBox
    Friend WithEvents TbJour4 As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TbAnnee5 As System.Windows.Forms.TextBox
    Friend WithEvents TbMois5 As System.Windows.Forms.TextBox
    Friend WithEvents TbJour5 As System.Windows.Forms.TextBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents BtSuppr2 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
End Class
