' Lets the user view and edit up to five signature dates kept in a text file named by the active
' Word document's DtRep variable. On load the file's lines are split into ordinary lines, DTESIG
' date lines and a VICD line. If no date line exists but the VICD line has text, a first date is
' derived from the French day and month words in it. The dates fill five rows of day, month and
' year boxes. The Leave and TextChanged handlers validate, pad and auto-advance these boxes, and
' gLoadForm stops the auto-advance while Load fills them. Each row's calendar and clear buttons
' update its boxes and its slot in the date arrays, and OK checks that the boxed dates are in
' order before passing them, the ordinary lines and the VICD line to FenDateSign.EcrireDtRep.
Imports Common.Logging
Imports Microsoft.Office.Interop
Public Class FrDateSign
    Private Shared log As ILog = LogManager.GetLogger(GetType(FrDateSign))

    ''' <summary>
    ''' Full path of the DtRep file: a fixed folder joined with the value of the active Word
    ''' document's DtRep variable.
    ''' </summary>
    Public gDtRepName As String
    ''' <summary>
    ''' Count of kept non-date lines, which is also the last used index of gTabDtRep, because index
    ''' 0 stays empty.
    ''' </summary>
    Public gNbDtRep As Integer
    Public gTabDtRep As String()
    ''' <summary>
    ''' Load resets this to -1. From then on it is the index of the last filled slot of the two date
    ''' arrays, and -1 means no slot is filled.
    ''' </summary>
    Public gNbDtRepDate As Integer = 5
    ''' <summary>
    ''' Five slots, 0 to 4, one per row: the full DTESIG line goes in gTabDtRepDate and the same
    ''' date as a yyyymmdd integer goes in gTabIntDtRepDate.
    ''' </summary>
    Public gTabDtRepDate(4) As String
    Public gTabIntDtRepDate(4) As Integer
    ''' <summary>
    ''' The last line read that contains "&lt;VICD", tags included, or empty when there is none.
    ''' </summary>
    Public gVicd As String
    Public gMois() As String
    Public gJour() As String
    ''' <summary>
    ''' Set to 1 while Load writes the rows so the TextChanged handlers do not move the focus; it is
    ''' 0 otherwise.
    ''' </summary>
    Public gLoadForm As Integer = 0

    Public Sub New()
        InitializeComponent()
        ' BtOk_Click has no Handles clause, so this AddHandler is what wires the OK button to it.
        AddHandler BtOk.Click, AddressOf BtOk_Click
    End Sub

    Private Sub FrDateSign_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim x As Integer
        Dim i As String
        Dim MyStr As String
        Dim MyJour As String
        Dim MyMois As String
        Dim MyAnnee As String
        Dim MyPos As Integer
        Dim nfic As Integer
        Dim MyVar As Word.Variable

        ' gMois and gJour are 1-based with index 0 left empty, so a month or day number indexes
        ' them directly; for example, gJour(17) is "dix-sept".
        ReDim gMois(12)
        gMois(1) = "Janvier" : gMois(2) = "Fevrier" : gMois(3) = "Mars" : gMois(4) = "Avril" : gMois(5) = "Mai" : gMois(6) = "Juin"
        gMois(7) = "Juillet" : gMois(8) = "Aout" : gMois(9) = "Septembre" : gMois(10) = "Octobre" : gMois(11) = "Novembre" : gMois(12) = "Decembre"
        ReDim gJour(31)
        gJour(1) = "premier"
        gJour(2) = "deux"
        gJour(3) = "trois"
        gJour(4) = "quatre"
        gJour(5) = "cinq"
        gJour(6) = "six"
        gJour(7) = "sept"
        gJour(8) = "huit"
        gJour(9) = "neuf"
        gJour(10) = "dix"
        gJour(11) = "onze"
        gJour(12) = "douze"
        gJour(13) = "treize"
        gJour(14) = "quatorze"
        gJour(15) = "quinze"
        gJour(16) = "seize"
        gJour(17) = "dix-sept"
        gJour(18) = "dix-huit"
        gJour(19) = "dix-neuf"
        gJour(20) = "vingt"
        gJour(21) = "vingt et un"
        gJour(22) = "vingt-deux"
        gJour(23) = "vingt-trois"
        gJour(24) = "vingt-quatre"
        gJour(25) = "vingt-cinq"
        gJour(26) = "vingt-six"
        gJour(27) = "vingt-sept"
        gJour(28) = "vingt-huit"
        gJour(29) = "vingt-neuf"
        gJour(30) = "trente"
        gJour(31) = "trente et un"


        'ici on recupere le nom du fichier dtrep
        For Each MyVar In gMonWord.ActiveDocument.Variables
            If MyVar.Name = "DtRep" Then gDtRepName = "C:\Pelvimex\Authentic\Fichiers\" & MyVar.Value
        Next

        gVicd = ""
        gNbDtRep = 0
        ' Each DTESIG line increments this before it is stored, so the first one lands in slot 0.
        gNbDtRepDate = -1

        If System.IO.File.Exists(gDtRepName) Then
            nfic = FreeFile()
            FileOpen(nfic, gDtRepName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            Try
            While Not EOF(nfic)
                i = LineInput(nfic)
                ' Both tests use binary compare, so the tags match case-sensitively. A line with
                ' neither tag is kept verbatim to be written back.
                If InStr(i, "<VICD", vbBinaryCompare) = 0 And InStr(i, "<DTESIG", vbBinaryCompare) = 0 Then
                    'On rempli le tableau gTabDtRep avec les lignes qui ne sont pas des dates signatures ou qui ne sont pas sur la date du testament
                    gNbDtRep += 1
                    ' The array grows by one slot per kept line and is used from index 1.
                    ReDim Preserve gTabDtRep(gNbDtRep)
                    gTabDtRep(gNbDtRep) = i
                Else
                    'On rempli le tableau gTabDtRepDate avec les dates de signatures S'il y en a

                    If InStr(i, "<VICD", vbBinaryCompare) = 0 Then
                        gNbDtRepDate = gNbDtRepDate + 1
                        gTabDtRepDate(gNbDtRepDate) = i
                        ' "<DTESIG1.1>" is 11 characters, so in
                        ' "<DTESIG1.1>05/03/2000</DTESIG1.1>" the day starts at 11, the month at
                        ' 14 and the year at 17. The joined text "20000305" becomes the integer
                        ' 20000305.
                        gTabIntDtRepDate(gNbDtRepDate) = i.Substring(17, 4) + i.Substring(14, 2) + i.Substring(11, 2)
                    Else
                        ' The whole line is stored, tags included, and a later VICD line replaces
                        ' an earlier one.
                        gVicd = i
                    End If
                End If
            End While
            Finally
            ' Finally releases the file number even if handling a line throws.
            FileClose(nfic)
            End Try
        End If

        ' Mid takes characters 7 to 10 of the string form of Now. That is the year when the
        ' current culture writes dates as dd/MM/yyyy.
        MyAnnee = Mid(Now, 7, 4)
        ' The fallback runs only when no DTESIG line was read and the VICD line still has text
        ' once its "<VICD.1>" and "</VICD.1>" tags and outer blanks are removed.
        If gNbDtRepDate = -1 And gVicd.Replace("<VICD.1>", "").Replace("</VICD.1>", "").Trim <> "" Then
            'Si pas de DTESIG mais un VICD on en rajoute un a partir du VICD
            MyStr = Now
            MyAnnee = Mid(MyStr, 7, 4)
            Dim MyNum As Integer = 0
            Dim MyNumDt As Integer = 0
            ' StrReverse makes the last space the first one found, and Len - pos + 1 maps it back;
            ' for "ab cd" the reversed position is 3, and 5 - 3 + 1 = 3.
            MyPos = InStr(StrReverse(gVicd), " ")
            MyPos = Len(gVicd) - MyPos + 1
            MyJour = Mid(gVicd, 1, MyPos - 1)

            ' An abbreviated first of the month ("1er" in any case, via UCase) sets day 1 before
            ' the word search.
            If InStr(UCase(gVicd), "1ER") > 0 Then MyNum = 1
            If MyNum = 0 Then
                ' Searching from 31 downward lets compound words win over their parts: for
                ' "vingt-trois", 23 is found before 3 ("trois") is tried. "Septembre" is removed
                ' first so its "SEPT" cannot be read as day 7. If no word matches, the day stays
                ' 0.
                For x = 31 To 1 Step -1
                    If InStr(UCase(gVicd).Replace(UCase(gMois(9)), ""), UCase(gJour(x))) > 0 Then
                        MyNum = x
                        Exit For
                    End If
                Next
            End If

            ' The invariant compare ignores case and non-spacing marks, so accented text such as
            ' "Février" or "Août" matches the unaccented table entries. The first month found
            ' wins, and no match leaves 0.
            For x = 1 To 12 Step +1
                If Globalization.CultureInfo.InvariantCulture.CompareInfo.IndexOf(gVicd, gMois(x), Globalization.CompareOptions.IgnoreCase Or Globalization.CompareOptions.IgnoreNonSpace) >= 0 Then
                    MyNumDt = x
                    Exit For
                End If
            Next
            ' The derived date goes into slot 0 with the current year, not a year from the VICD
            ' text; for example, day 5, month 3 and year 2000 give
            ' "<DTESIG1.1>05/03/2000</DTESIG1.1>" and 20000305.
            gNbDtRepDate += 1
            gTabDtRepDate(gNbDtRepDate) = "<DTESIG1.1>" & Format(MyNum, "00") & "/" & Format(MyNumDt, "00") & "/" & MyAnnee & "</DTESIG1.1>"
            gTabIntDtRepDate(gNbDtRepDate) = MyAnnee & Format(MyNumDt, "00") & Format(MyNum, "00")

        End If
        'On initialise les champs avec les dates de signatures
        gLoadForm = 1
        ' With gNbDtRepDate at -1 the loop body never runs and every row stays empty.
        For x = 0 To gNbDtRepDate
            ' The integer is turned back into text, so 20000305 splits into year "2000" (0–3),
            ' month "03" (4–5) and day "05" (6–7). This needs the eight-digit yyyymmdd form built
            ' above.
            MyStr = gTabIntDtRepDate(x)
            MyJour = MyStr.Substring(6, 2)
            MyMois = MyStr.Substring(4, 2)
            MyAnnee = MyStr.Substring(0, 4)

            ' Slot x fills row x + 1, and rows past gNbDtRepDate stay blank.
            Select Case x

                Case 0 : TbJour1.Text = MyJour : TbMois1.Text = MyMois : TbAnnee1.Text = MyAnnee
                Case 1 : TbJour2.Text = MyJour : TbMois2.Text = MyMois : TbAnnee2.Text = MyAnnee
                Case 2 : TbJour3.Text = MyJour : TbMois3.Text = MyMois : TbAnnee3.Text = MyAnnee
                Case 3 : TbJour4.Text = MyJour : TbMois4.Text = MyMois : TbAnnee4.Text = MyAnnee
                Case 4 : TbJour5.Text = MyJour : TbMois5.Text = MyMois : TbAnnee5.Text = MyAnnee
            End Select

        Next
        ' This is reset after the loop, so every row is filled with the focus move suppressed.
        gLoadForm = 0

    End Sub

    ''' <summary>
    ''' Closing here skips EcrireDtRep, so nothing read or edited is written back.
    ''' </summary>
    Private Sub BtAnnuler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtAnnuler.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Calendar picker for row 1, which writes slot 0 and the DTESIG1.1 tag.
    ''' </summary>
    Private Sub BtAjoute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtAjoute.Click

        Dim MyStr As String
        Dim MyCal As New FenCalendrier
        Dim MyTabStr() As String
        Dim MyTabInt() As Integer
        Dim MyIndex As Integer

        If gNbDtRepDate < 5 Then

            MyStr = TbJour1.Text & "/" & TbMois1.Text & "/" & TbAnnee1.Text

            ' "//" is what the join gives when all three boxes are empty, and only then is the
            ' calendar left on its default selection.
            If MyStr <> "//" Then
                Try
                    ' The text is converted to a Date on assignment. Text that does not convert
                    ' throws, and the empty Catch keeps the default selection so the dialog still
                    ' opens.
                    MyCal.MonthCalendar1.SelectionStart = MyStr
                    MyCal.MonthCalendar1.SelectionEnd = MyStr
                Catch ex As Exception
                End Try
            End If

            MyStr = Now
            Dim MyAnnee As String = Mid(MyStr, 7, 4)

            ' Row 1 and its slots change only when the dialog closes with OK and DateSignValue is
            ' non-empty.
            If MyCal.ShowDialog() = Windows.Forms.DialogResult.OK And MyCal.DateSignValue <> "" Then
                TbJour1.Text = Format(MyCal.gDateSignSelect.Day, "00") : TbMois1.Text = Format(MyCal.gDateSignSelect.Month, "00") : TbAnnee1.Text = MyCal.gDateSignSelect.Year
                gTabDtRepDate(0) = "<DTESIG1.1>" & Format(MyCal.gDateSignSelect.Day, "00") & "/" & Format(MyCal.gDateSignSelect.Month, "00") & "/" & MyCal.gDateSignSelect.Year & "</DTESIG1.1>"
                ' The yyyymmdd value is built by arithmetic: year 2000, month 3 and day 5 give
                ' 20000000 + 300 + 5 = 20000305, the same form Load builds by joining text.
                gTabIntDtRepDate(0) = (MyCal.gDateSignSelect.Year * 10000) + (MyCal.gDateSignSelect.Month * 100) + (MyCal.gDateSignSelect.Day)
            End If
            ' ShowDialog does not dispose a modal form when it closes, so it is disposed here
            ' whether or not a date was picked.
            MyCal.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Clearing the day box is what makes OK skip row 1. The integer slot is zeroed, but the line
    ''' in gTabDtRepDate(0) is kept.
    ''' </summary>
    Private Sub BtSuppr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtSuppr.Click
        TbJour1.Text = "" : TbMois1.Text = "" : TbAnnee1.Text = ""
        gTabIntDtRepDate(0) = 0
    End Sub

    ''' <summary>
    ''' Calendar picker for row 2, which writes slot 1 and the DTESIG2.1 tag, following the same
    ''' steps as BtAjoute_Click.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim MyStr As String
        Dim MyCal As New FenCalendrier
        Dim MyTabStr() As String
        Dim MyTabInt() As Integer
        Dim MyIndex As Integer

        If gNbDtRepDate < 5 Then

            MyStr = TbJour2.Text & "/" & TbMois2.Text & "/" & TbAnnee2.Text

            If MyStr <> "//" Then
                Try
                    MyCal.MonthCalendar1.SelectionStart = MyStr
                    MyCal.MonthCalendar1.SelectionEnd = MyStr
                Catch ex As Exception
                End Try
            End If

            If MyCal.ShowDialog() = Windows.Forms.DialogResult.OK And MyCal.DateSignValue <> "" Then
                TbJour2.Text = Format(MyCal.gDateSignSelect.Day, "00") : TbMois2.Text = Format(MyCal.gDateSignSelect.Month, "00") : TbAnnee2.Text = MyCal.gDateSignSelect.Year
                gTabDtRepDate(1) = "<DTESIG2.1>" & Format(MyCal.gDateSignSelect.Day, "00") & "/" & Format(MyCal.gDateSignSelect.Month, "00") & "/" & MyCal.gDateSignSelect.Year & "</DTESIG2.1>"
                gTabIntDtRepDate(1) = (MyCal.gDateSignSelect.Year * 10000) + (MyCal.gDateSignSelect.Month * 100) + (MyCal.gDateSignSelect.Day)
            End If
            MyCal.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Clears row 2 and zeroes slot 1.
    ''' </summary>
    Private Sub BtSuppr2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtSuppr2.Click
        TbJour2.Text = "" : TbMois2.Text = "" : TbAnnee2.Text = ""
        gTabIntDtRepDate(1) = 0
    End Sub

    ''' <summary>
    ''' Clears row 3 and zeroes slot 2.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        TbJour3.Text = "" : TbMois3.Text = "" : TbAnnee3.Text = ""
        gTabIntDtRepDate(2) = 0
    End Sub

    ''' <summary>
    ''' Clears row 4 and zeroes slot 3.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        TbJour4.Text = "" : TbMois4.Text = "" : TbAnnee4.Text = ""
        gTabIntDtRepDate(3) = 0
    End Sub

    ''' <summary>
    ''' Clears row 5 and zeroes slot 4.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        TbJour5.Text = "" : TbMois5.Text = "" : TbAnnee5.Text = ""
        gTabIntDtRepDate(4) = 0
    End Sub

    ''' <summary>
    ''' Calendar picker for row 3, which writes slot 2 and the DTESIG3.1 tag.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim MyStr As String
        Dim MyCal As New FenCalendrier

        If gNbDtRepDate < 5 Then

            MyStr = TbJour3.Text & "/" & TbMois3.Text & "/" & TbAnnee3.Text

            If MyStr <> "//" Then
                Try
                    MyCal.MonthCalendar1.SelectionStart = MyStr
                    MyCal.MonthCalendar1.SelectionEnd = MyStr
                Catch ex As Exception
                End Try
            End If

            If MyCal.ShowDialog() = Windows.Forms.DialogResult.OK And MyCal.DateSignValue <> "" Then
                TbJour3.Text = Format(MyCal.gDateSignSelect.Day, "00") : TbMois3.Text = Format(MyCal.gDateSignSelect.Month, "00") : TbAnnee3.Text = MyCal.gDateSignSelect.Year
                gTabDtRepDate(2) = "<DTESIG3.1>" & Format(MyCal.gDateSignSelect.Day, "00") & "/" & Format(MyCal.gDateSignSelect.Month, "00") & "/" & MyCal.gDateSignSelect.Year & "</DTESIG3.1>"
                gTabIntDtRepDate(2) = (MyCal.gDateSignSelect.Year * 10000) + (MyCal.gDateSignSelect.Month * 100) + (MyCal.gDateSignSelect.Day)
            End If
            MyCal.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Calendar picker for row 4, which writes slot 3 and the DTESIG4.1 tag.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim MyStr As String
        Dim MyCal As New FenCalendrier

        If gNbDtRepDate < 5 Then

            MyStr = TbJour4.Text & "/" & TbMois4.Text & "/" & TbAnnee4.Text

            If MyStr <> "//" Then
                Try
                    MyCal.MonthCalendar1.SelectionStart = MyStr
                    MyCal.MonthCalendar1.SelectionEnd = MyStr
                Catch ex As Exception
                End Try
            End If

            If MyCal.ShowDialog() = Windows.Forms.DialogResult.OK And MyCal.DateSignValue <> "" Then
                TbJour4.Text = Format(MyCal.gDateSignSelect.Day, "00") : TbMois4.Text = Format(MyCal.gDateSignSelect.Month, "00") : TbAnnee4.Text = MyCal.gDateSignSelect.Year
                gTabDtRepDate(3) = "<DTESIG4.1>" & Format(MyCal.gDateSignSelect.Day, "00") & "/" & Format(MyCal.gDateSignSelect.Month, "00") & "/" & MyCal.gDateSignSelect.Year & "</DTESIG4.1>"
                gTabIntDtRepDate(3) = (MyCal.gDateSignSelect.Year * 10000) + (MyCal.gDateSignSelect.Month * 100) + (MyCal.gDateSignSelect.Day)
            End If
            MyCal.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Calendar picker for row 5, which writes slot 4 and the DTESIG5.1 tag.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim MyStr As String
        Dim MyCal As New FenCalendrier

        If gNbDtRepDate < 5 Then

            MyStr = TbJour5.Text & "/" & TbMois5.Text & "/" & TbAnnee5.Text

            If MyStr <> "//" Then
                Try
                    MyCal.MonthCalendar1.SelectionStart = MyStr
                    MyCal.MonthCalendar1.SelectionEnd = MyStr
                Catch ex As Exception
                End Try
            End If

            If MyCal.ShowDialog() = Windows.Forms.DialogResult.OK And MyCal.DateSignValue <> "" Then
                TbJour5.Text = Format(MyCal.gDateSignSelect.Day, "00") : TbMois5.Text = Format(MyCal.gDateSignSelect.Month, "00") : TbAnnee5.Text = MyCal.gDateSignSelect.Year
                gTabDtRepDate(4) = "<DTESIG5.1>" & Format(MyCal.gDateSignSelect.Day, "00") & "/" & Format(MyCal.gDateSignSelect.Month, "00") & "/" & MyCal.gDateSignSelect.Year & "</DTESIG5.1>"
                gTabIntDtRepDate(4) = (MyCal.gDateSignSelect.Year * 10000) + (MyCal.gDateSignSelect.Month * 100) + (MyCal.gDateSignSelect.Day)
            End If
            MyCal.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Accepts only plain digits from 1 to 31. Leading zeros are trimmed and the rest must come
    ''' back unchanged through CInt and CStr, so "5" and "05" pass while "1.5" (CInt gives 2) and
    ''' "+5" are refused. "00" trims to empty, CInt throws, and the Catch keeps the focus in the
    ''' box.
    ''' </summary>
    Private Sub TbJour_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbJour1.Leave, TbJour2.Leave, TbJour3.Leave, TbJour4.Leave, TbJour5.Leave
        Dim MyStr As String
        If sender.Text <> "" Then
            Try
                If CStr(CInt(sender.Text.TrimStart("0"))) = sender.Text.TrimStart("0") Then
                    If CInt(sender.Text.TrimStart("0")) < 1 Or CInt(sender.Text.TrimStart("0")) > 31 Then
                        sender.Focus() : sender.SelectAll() : Exit Sub
                    End If
                Else
                    sender.Focus() : sender.SelectAll() : Exit Sub
                End If
            Catch ex As Exception
                sender.Focus()
                Exit Sub
            End Try

            ' Pads to two digits, so "5" becomes "05", matching the dd the OK parse needs.
            sender.Text = Format(CInt(sender.Text), "00")
        End If
    End Sub

    ''' <summary>
    ''' Same checks as TbJour_Leave, with the range 1 to 12.
    ''' </summary>
    Private Sub TbMois_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbMois1.Leave, TbMois2.Leave, TbMois3.Leave, TbMois4.Leave, TbMois5.Leave
        Dim MyStr As String
        If sender.Text <> "" Then
            Try
                If CStr(CInt(sender.Text.TrimStart("0"))) = sender.Text.TrimStart("0") Then
                    If CInt(sender.Text.TrimStart("0")) < 1 Or CInt(sender.Text.TrimStart("0")) > 12 Then
                        sender.Focus() : sender.SelectAll() : Exit Sub
                    End If
                Else
                    sender.Focus() : sender.SelectAll() : Exit Sub
                End If
            Catch ex As Exception
                sender.Focus()
                Exit Sub
            End Try
            sender.Text = Format(CInt(sender.Text), "00")
        End If

    End Sub

    ''' <summary>
    ''' An empty year box is filled with the current year when the control before it in tab order
    ''' has text. Leading zeros are not trimmed here, so "0021" fails the round trip, skips the
    ''' range check and is still padded; "21" becomes "0021".
    ''' </summary>
    Private Sub TbAnnee_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbAnnee1.Leave, TbAnnee2.Leave, TbAnnee3.Leave, TbAnnee4.Leave, TbAnnee5.Leave
        Dim MyStr As String
        Try
            If sender.Text = "" Then
                Dim Mytb As Windows.Forms.TextBox
                ' GetNextControl with False goes backward in tab order. If the result is not a
                ' TextBox, the cast throws and the Catch returns the focus here.
                Mytb = sender.TopLevelControl.GetNextControl(sender, False)
                If Mytb.Text <> "" Then
                    Dim MyDate As Date
                    MyDate = Now()
                    sender.Text = CStr(MyDate.Year)
                End If
                Exit Sub
            End If
            If CStr(CInt(sender.Text)) = sender.Text Then
                If CInt(sender.Text) < 1 Or CInt(sender.Text) > 9999 Then
                    sender.Focus() : sender.SelectAll() : Exit Sub
                End If
            End If
        Catch ex As Exception
            sender.Focus()
            Exit Sub
        End Try

        sender.Text = Format(CInt(sender.Text), "0000")

    End Sub

    ''' <summary>
    ''' Auto-advance: once the day reaches two characters outside loading, the focus moves to the
    ''' next control in tab order with its text selected. Longer text, such as a paste, is cut to
    ''' two characters, which raises TextChanged again. Exceptions are swallowed and the text is
    ''' left as it is.
    ''' </summary>
    Private Sub TbJour_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbJour1.TextChanged, TbJour2.TextChanged, TbJour3.TextChanged, TbJour4.TextChanged, TbJour5.TextChanged
        Dim myTB As Windows.Forms.TextBox
        Try
            ' gLoadForm is 1 while Load fills the rows, so text set by code does not move the
            ' focus.
            If gLoadForm = 0 AndAlso CObj((sender.Text.Length = 2)) Then

                myTB = sender.TopLevelControl.GetNextControl(sender, True)
                If (Not myTB Is Nothing) Then
                    myTB.Focus()
                    myTB.SelectAll()
                End If
            End If
            If ((sender.Text.Length > 2)) Then sender.Text = sender.Text.Substring(0, 2)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same auto-advance and cut as TbJour_TextChanged, at two characters for the month.
    ''' </summary>
    Private Sub TbMois_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbMois1.TextChanged, TbMois2.TextChanged, TbMois3.TextChanged, TbMois4.TextChanged, TbMois5.TextChanged
        Dim myTB As Windows.Forms.TextBox
        Try
            If gLoadForm = 0 AndAlso CObj((sender.Text.Length = 2)) And gLoadForm = 0 Then

                myTB = sender.TopLevelControl.GetNextControl(sender, True)
                If (Not myTB Is Nothing) Then
                    myTB.Focus()
                    myTB.SelectAll()
                End If
            End If
            If ((sender.Text.Length > 2)) Then sender.Text = sender.Text.Substring(0, 2)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same auto-advance and cut, at four characters for the year.
    ''' </summary>
    Private Sub TbAnnee_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TbAnnee5.TextChanged, TbAnnee1.TextChanged, TbAnnee2.TextChanged, TbAnnee3.TextChanged, TbAnnee4.TextChanged
        Dim myTB As Windows.Forms.TextBox
        Try
            If gLoadForm = 0 AndAlso CObj((sender.Text.Length = 4)) Then

                myTB = sender.TopLevelControl.GetNextControl(sender, True)
                If (Not myTB Is Nothing) Then
                    myTB.Focus()
                    myTB.SelectAll()
                End If
            End If
            If ((sender.Text.Length > 4)) Then sender.Text = sender.Text.Substring(0, 4)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Takes each row whose day is filled as a date, in row order, checks it and that the dates follow
    ''' each other, then writes the DtRep file back and closes.
    ''' </summary>
    Private Sub BtOk_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lDates As New List(Of Date)
        Dim lJours() As TextBox = {TbJour1, TbJour2, TbJour3, TbJour4, TbJour5}
        Dim lMois() As TextBox = {TbMois1, TbMois2, TbMois3, TbMois4, TbMois5}
        Dim lAnnees() As TextBox = {TbAnnee1, TbAnnee2, TbAnnee3, TbAnnee4, TbAnnee5}
        Dim lDate As Date
        ' A row whose day box is empty is skipped entirely, even if its month or year holds text.
        For i As Integer = 0 To 4
            If lJours(i).Text <> "" Then
                ' The exact pattern needs a two-digit day and month and a four-digit year, which
                ' the Leave handlers' padding supplies. Impossible dates such as 31/02 also fail,
                ' and the focus goes back to that row's day with nothing written.
                If Not Date.TryParseExact(lJours(i).Text & "/" & lMois(i).Text & "/" & lAnnees(i).Text, "dd/MM/yyyy", Nothing, Globalization.DateTimeStyles.None, lDate) Then
                    lJours(i).Focus()
                    lJours(i).SelectAll()
                    Exit Sub
                End If
                ' Each date is compared only with the last accepted one, so blank rows in between
                ' are ignored. Equal dates pass because only a strictly earlier date is refused;
                ' for example, row 1 on the 10th and row 3 on the 9th of the same month stop here.
                If lDates.Count > 0 AndAlso lDate < lDates(lDates.Count - 1) Then
                    MsgRao.ShowOk("Chaque date de signature doit suivre la précédente.")
                    Exit Sub
                End If
                lDates.Add(lDate)
            End If
        Next
        ' The kept lines with their count, the VICD line as read and the checked dates from the
        ' boxes are passed; gTabDtRepDate and gTabIntDtRepDate are not.
        FenDateSign.EcrireDtRep(gDtRepName, gTabDtRep, gNbDtRep, gVicd, lDates)
        Me.Close()
    End Sub

End Class
