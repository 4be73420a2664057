Partial Public Class FenCalendrier
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbDate As System.Windows.Forms.TextBox

    Friend WithEvents MonthCalendar1 As System.Windows.Forms.MonthCalendar
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar
        Me.tbDate = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Location = New System.Drawing.Point(5, 0)
        Me.MonthCalendar1.MaxSelectionCount = 1
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.TabIndex = 2
        '
        'tbDate
        '
        Me.tbDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbDate.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDate.Location = New System.Drawing.Point(9, 165)
        Me.tbDate.Name = "tbDate"
        Me.tbDate.Size = New System.Drawing.Size(172, 22)
        Me.tbDate.TabIndex = 1
        Me.tbDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'FenCalendrier
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(191, 192)
        Me.Controls.Add(Me.tbDate)
        Me.Controls.Add(Me.MonthCalendar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FenCalendrier"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Calendrier"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
