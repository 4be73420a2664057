' A modal date-picker dialog. ShowCalendar places a FenCalendrier next to a text box, preselects
' the box's date when it parses, and shows the dialog. After the dialog closes, it writes the
' calendar's selection back to the box as dd/MM/yyyy. A calendar click, or Enter in the calendar
' or in tbDate, records the date and sets DialogResult OK, which closes the dialog. Typing digits
' into tbDate moves the calendar selection as the user types.
Partial Public Class FenCalendrier

    Private Shared log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(FenCalendrier))

    ''' <summary>
    ''' The date picked by a click or Enter, which also closes the window with DialogResult OK;
    ''' DateSignValue is "" while none was picked.
    ''' </summary>
    Public gDateSignSelect As Date

    Public ReadOnly Property DateSignValue() As String
        Get
            If gDateSignSelect = Date.MinValue Then Return ""
            Return gDateSignSelect.ToString("dd/MM/yyyy")
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Shared Sub ShowCalendar(ByVal pTextBox As TextBox)

        Dim obj As New FenCalendrier

        obj.Location = obj.PointToClient(pTextBox.PointToScreen(New Point(pTextBox.Size.Width - 2, 10)))

        Try
            ' Text that fails to parse is ignored, and the calendar keeps its default selection.
            If pTextBox.Text <> "" Then
                obj.MonthCalendar1.SelectionStart = DateTime.Parse(pTextBox.Text)
            End If
        Catch ex As Exception

        End Try

        obj.ShowDialog()

        ' The box is overwritten however the dialog closed, using SelectionStart rather than
        ' gDateSignSelect.
        pTextBox.Text = obj.MonthCalendar1.SelectionStart.ToString("dd/MM/yyyy")
        obj.Dispose()

    End Sub

    Private Sub MonthCalendar1_DateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        System.Threading.Thread.Sleep(200)
        gDateSignSelect = e.Start
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub MonthCalendar1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar1.KeyPress, tbDate.KeyPress
        ' Either a carriage return or a line feed counts as Enter.
        If e.KeyChar = vbCr Or e.KeyChar = vbLf Then
            gDateSignSelect = MonthCalendar1.SelectionStart
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub tbDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbDate.TextChanged

        ' Separators are stripped, so "05/03/24" and "050324" are read the same way. The digits
        ' are then taken as dd, ddMM, ddMMyy or ddMMyyyy.
        Dim pDateTexte As String = tbDate.Text.Replace("/", "").Replace("\", "").Replace(".", "")
        Dim pDate As DateTime = Nothing
        Dim pJour As DateTime = DateTime.Now

        Try
            If pDateTexte.Length = 2 Then
                ' For example, "14" gives the 14th of the current month and year.
                pDate = New DateTime(pJour.Year, pJour.Month, pDateTexte.Substring(0, 2))
            ElseIf pDateTexte.Length = 4 Then
                pDate = New DateTime(pJour.Year, pDateTexte.Substring(2, 2), pDateTexte.Substring(0, 2))
            ElseIf pDateTexte.Length = 6 Then
                ' A two-digit year is read as 20yy, so "050324" gives 5 March 2024.
                pDate = New DateTime(CInt("20" & pDateTexte.Substring(4, 2)), pDateTexte.Substring(2, 2), pDateTexte.Substring(0, 2))
            ElseIf pDateTexte.Length = 8 Then
                pDate = New DateTime(pDateTexte.Substring(4, 4), pDateTexte.Substring(2, 2), pDateTexte.Substring(0, 2))
            End If
        Catch ex As Exception
            pDate = Nothing
        End Try

        ' Nothing for a DateTime is MinValue. Any other length, or an out-of-range day or month
        ' that throws, therefore leaves the selection unchanged.
        If pDate <> DateTime.MinValue Then
            MonthCalendar1.SelectionStart = pDate
            MonthCalendar1.SelectionEnd = pDate
        End If

    End Sub

End Class
