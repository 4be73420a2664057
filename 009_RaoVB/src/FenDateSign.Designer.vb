<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenDateSign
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
        Me.btnCalendrier1 = New System.Windows.Forms.Button()
        Me.btnCalendrier2 = New System.Windows.Forms.Button()
        Me.btnCalendrier3 = New System.Windows.Forms.Button()
        Me.btnCalendrier4 = New System.Windows.Forms.Button()
        Me.btnCalendrier5 = New System.Windows.Forms.Button()
        Me.BtAnnuler = New System.Windows.Forms.Button()
        Me.BtOk = New System.Windows.Forms.Button()
        Me.tbDate1 = New System.Windows.Forms.TextBox()
        Me.tbDate2 = New System.Windows.Forms.TextBox()
        Me.tbDate3 = New System.Windows.Forms.TextBox()
        Me.tbDate4 = New System.Windows.Forms.TextBox()
        Me.tbDate5 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btnCalendrier1
        '
        Me.btnCalendrier1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCalendrier1.FlatAppearance.BorderSize = 0
        Me.btnCalendrier1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCalendrier1.Image = Global.RaoVB.My.Resources.Resources.calendrier
        Me.btnCalendrier1.Location = New System.Drawing.Point(129, 12)
        Me.btnCalendrier1.Name = "btnCalendrier1"
        Me.btnCalendrier1.Size = New System.Drawing.Size(21, 21)
        Me.btnCalendrier1.TabIndex = 19
        Me.btnCalendrier1.TabStop = False
        Me.btnCalendrier1.UseVisualStyleBackColor = True
        '
        'btnCalendrier2
        '
        Me.btnCalendrier2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCalendrier2.FlatAppearance.BorderSize = 0
        Me.btnCalendrier2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCalendrier2.Image = Global.RaoVB.My.Resources.Resources.calendrier
        Me.btnCalendrier2.Location = New System.Drawing.Point(129, 42)
        Me.btnCalendrier2.Name = "btnCalendrier2"
        Me.btnCalendrier2.Size = New System.Drawing.Size(21, 21)
        Me.btnCalendrier2.TabIndex = 20
        Me.btnCalendrier2.TabStop = False
        Me.btnCalendrier2.UseVisualStyleBackColor = True
        '
        'btnCalendrier3
        '
        Me.btnCalendrier3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCalendrier3.FlatAppearance.BorderSize = 0
        Me.btnCalendrier3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCalendrier3.Image = Global.RaoVB.My.Resources.Resources.calendrier
        Me.btnCalendrier3.Location = New System.Drawing.Point(129, 72)
        Me.btnCalendrier3.Name = "btnCalendrier3"
        Me.btnCalendrier3.Size = New System.Drawing.Size(21, 21)
        Me.btnCalendrier3.TabIndex = 21
        Me.btnCalendrier3.TabStop = False
        Me.btnCalendrier3.UseVisualStyleBackColor = True
        '
        'btnCalendrier4
        '
        Me.btnCalendrier4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCalendrier4.FlatAppearance.BorderSize = 0
        Me.btnCalendrier4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCalendrier4.Image = Global.RaoVB.My.Resources.Resources.calendrier
        Me.btnCalendrier4.Location = New System.Drawing.Point(129, 102)
        Me.btnCalendrier4.Name = "btnCalendrier4"
        Me.btnCalendrier4.Size = New System.Drawing.Size(21, 21)
        Me.btnCalendrier4.TabIndex = 22
        Me.btnCalendrier4.TabStop = False
        Me.btnCalendrier4.UseVisualStyleBackColor = True
        '
        'btnCalendrier5
        '
        Me.btnCalendrier5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCalendrier5.FlatAppearance.BorderSize = 0
        Me.btnCalendrier5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCalendrier5.Image = Global.RaoVB.My.Resources.Resources.calendrier
        Me.btnCalendrier5.Location = New System.Drawing.Point(129, 132)
        Me.btnCalendrier5.Name = "btnCalendrier5"
        Me.btnCalendrier5.Size = New System.Drawing.Size(21, 21)
        Me.btnCalendrier5.TabIndex = 23
        Me.btnCalendrier5.TabStop = False
        Me.btnCalendrier5.UseVisualStyleBackColor = True
        '
        'BtAnnuler
        '
        Me.BtAnnuler.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtAnnuler.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtAnnuler.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtAnnuler.ForeColor = System.Drawing.Color.White
        Me.BtAnnuler.Location = New System.Drawing.Point(12, 170)
        Me.BtAnnuler.Name = "BtAnnuler"
        Me.BtAnnuler.Size = New System.Drawing.Size(73, 30)
        Me.BtAnnuler.TabIndex = 6
        Me.BtAnnuler.Text = "Annuler"
        Me.BtAnnuler.UseVisualStyleBackColor = False
        '
        'BtOk
        '
        Me.BtOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtOk.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtOk.ForeColor = System.Drawing.Color.White
        Me.BtOk.Location = New System.Drawing.Point(87, 170)
        Me.BtOk.Name = "BtOk"
        Me.BtOk.Size = New System.Drawing.Size(72, 30)
        Me.BtOk.TabIndex = 7
        Me.BtOk.Text = "Ok"
        Me.BtOk.UseVisualStyleBackColor = False
        '
        'tbDate1
        '
        Me.tbDate1.AcceptsReturn = True
        Me.tbDate1.AcceptsTab = True
        Me.tbDate1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbDate1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDate1.Location = New System.Drawing.Point(18, 13)
        Me.tbDate1.Multiline = True
        Me.tbDate1.Name = "tbDate1"
        Me.tbDate1.Size = New System.Drawing.Size(100, 20)
        Me.tbDate1.TabIndex = 1
        '
        'tbDate2
        '
        Me.tbDate2.AcceptsReturn = True
        Me.tbDate2.AcceptsTab = True
        Me.tbDate2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbDate2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDate2.Location = New System.Drawing.Point(18, 43)
        Me.tbDate2.Multiline = True
        Me.tbDate2.Name = "tbDate2"
        Me.tbDate2.Size = New System.Drawing.Size(100, 20)
        Me.tbDate2.TabIndex = 2
        '
        'tbDate3
        '
        Me.tbDate3.AcceptsReturn = True
        Me.tbDate3.AcceptsTab = True
        Me.tbDate3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbDate3.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDate3.Location = New System.Drawing.Point(18, 73)
        Me.tbDate3.Multiline = True
        Me.tbDate3.Name = "tbDate3"
        Me.tbDate3.Size = New System.Drawing.Size(100, 20)
        Me.tbDate3.TabIndex = 3
        '
        'tbDate4
        '
        Me.tbDate4.AcceptsReturn = True
        Me.tbDate4.AcceptsTab = True
        Me.tbDate4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbDate4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDate4.Location = New System.Drawing.Point(18, 103)
        Me.tbDate4.Multiline = True
        Me.tbDate4.Name = "tbDate4"
        Me.tbDate4.Size = New System.Drawing.Size(100, 20)
        Me.tbDate4.TabIndex = 4
        '
        'tbDate5
        '
        Me.tbDate5.AcceptsReturn = True
        Me.tbDate5.AcceptsTab = True
        Me.tbDate5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbDate5.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDate5.Location = New System.Drawing.Point(18, 133)
        Me.tbDate5.Multiline = True
        Me.tbDate5.Name = "tbDate5"
        Me.tbDate5.Size = New System.Drawing.Size(100, 20)
        Me.tbDate5.TabIndex = 5
        '
        'FenDateSign
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(170, 207)
        Me.Controls.Add(Me.tbDate5)
        Me.Controls.Add(Me.tbDate4)
        Me.Controls.Add(Me.tbDate3)
        Me.Controls.Add(Me.tbDate2)
        Me.Controls.Add(Me.tbDate1)
        Me.Controls.Add(Me.BtAnnuler)
        Me.Controls.Add(Me.BtOk)
        Me.Controls.Add(Me.btnCalendrier5)
        Me.Controls.Add(Me.btnCalendrier4)
        Me.Controls.Add(Me.btnCalendrier3)
        Me.Controls.Add(Me.btnCalendrier2)
        Me.Controls.Add(Me.btnCalendrier1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FenDateSign"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Date"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCalendrier1 As System.Windows.Forms.Button
    Friend WithEvents btnCalendrier2 As System.Windows.Forms.Button
    Friend WithEvents btnCalendrier3 As System.Windows.Forms.Button
    Friend WithEvents btnCalendrier4 As System.Windows.Forms.Button
    Friend WithEvents btnCalendrier5 As System.Windows.Forms.Button
    Friend WithEvents BtAnnuler As System.Windows.Forms.Button
    Friend WithEvents BtOk As System.Windows.Forms.Button
    Friend WithEvents tbDate1 As System.Windows.Forms.TextBox
    Friend WithEvents tbDate2 As System.Windows.Forms.TextBox
    Friend WithEvents tbDate3 As System.Windows.Forms.TextBox
    Friend WithEvents tbDate4 As System.Windows.Forms.TextBox
    Friend WithEvents tbDate5 As System.Windows.Forms.TextBox
End Class
