' Lets the user review and edit up to five signature dates for the active Word document, stored in
' a text file named by the document's DtRep variable. On load, the file is split into three parts:
' the VICD line, the DTESIG date lines and every other line. If there is no date, one is derived
' from a French day and month written in the VICD text. The five boxes accept typed shorthand or a
' calendar pick, and one shared validator normalises them to dd/MM/yyyy. On OK the filled dates
' must not go backwards, and then the file is rewritten with the other lines, the VICD line and
' renumbered date lines.
Imports Word = Microsoft.Office.Interop.Word
Imports System.Globalization
Imports Common.Logging


Public Class FenDateSign

    Private Shared log As ILog = LogManager.GetLogger(GetType(FenDateSign))

    ''' <summary>
    ''' Full path of the DtRep file. It stays Nothing when the document has no DtRep variable; then
    ''' Load reads nothing and EcrireDtRep writes nothing.
    ''' </summary>
    Public gDtRepName As String

    ''' <summary>
    ''' Count of the untagged lines kept from the file. gTabDtRep is 1-based, so slot 0 is never
    ''' filled.
    ''' </summary>
    Public gNbDtRep As Integer
    Public gTabDtRep() As String

    ''' <summary>
    ''' After Load this holds the index of the last date, not a count: -1 means no date and 4 means
    ''' five. The initial 5 is always replaced in Load.
    ''' </summary>
    Public gNbDtRepDate As Integer = 5
    ''' <summary>
    ''' Five slots, indices 0 to 4, holding whole tagged DTESIG lines.
    ''' </summary>
    Public gTabDtRepDate(4) As String
    ''' <summary>
    ''' The same dates as integers in yyyymmdd form, parallel to gTabDtRepDate.
    ''' </summary>
    Public gTabIntDtRepDate(4) As Integer

    Public gVicd As String
    ''' <summary>
    ''' Both tables are 1-based and are filled at the start of Load.
    ''' </summary>
    Public gMois() As String
    Public gJour() As String

    Private gChargementEnCours As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' OK is wired here rather than with Handles.
        AddHandler BtOk.Click, AddressOf BtOk_Click
    End Sub

    Private Sub FenDateSign_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim lStr As String
        Dim lStrJour As String
        Dim lStrMois As String
        Dim lStrAnnee As String

        Dim i As Integer
        Dim x As Integer
        Dim lIntNumJour As Integer
        Dim lIntNumMois As Integer

        Dim lFile As Integer
        Dim lVariable As Word.Variable

        gChargementEnCours = True

        '...Mois.
        ReDim gMois(12)
        gMois(1) = "Janvier"
        gMois(2) = "Fevrier"
        gMois(3) = "Mars"
        gMois(4) = "Avril"
        gMois(5) = "Mai"
        gMois(6) = "Juin"
        gMois(7) = "Juillet"
        gMois(8) = "Aout"
        gMois(9) = "Septembre"
        gMois(10) = "Octobre"
        gMois(11) = "Novembre"
        gMois(12) = "Decembre"

        '...Jours.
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

        '...Nom du fichier contenant les dates de report déjà proposées:
        '
        For Each lVariable In gMonWord.ActiveDocument.Variables
            If lVariable.Name = "DtRep" Then
                ' The variable's value is appended to a fixed folder. Only a variable named
                ' exactly DtRep sets the path.
                gDtRepName = "C:\Pelvimex\Authentic\Fichiers\" & lVariable.Value
            End If
        Next

        '...A partir du fichier, qui contient la VICD: s'il existe,
        '   on crée un tableau avec les entrées qui correspondent aux différentes
        '   dates de report
        '
        gVicd = ""
        gNbDtRep = 0
        gNbDtRepDate = -1
        If System.IO.File.Exists(gDtRepName) Then
            lFile = FreeFile()
            FileOpen(lFile, gDtRepName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            Try
            Do Until EOF(lFile)
                lStr = LineInput(lFile)
                ' InStr returns 0 when the tag is absent. Lines with neither tag are kept verbatim
                ' for rewriting. A line holding both tags is treated as the VICD. When several
                ' VICD lines exist, the last one wins.
                If InStr(lStr, "<VICD") = 0 And InStr(lStr, "<DTESIG") = 0 Then
                    gNbDtRep = gNbDtRep + 1
                    ReDim Preserve gTabDtRep(gNbDtRep)
                    gTabDtRep(gNbDtRep) = lStr
                ElseIf InStr(lStr, "<VICD") = 0 Then
                    gNbDtRepDate = gNbDtRepDate + 1
                    gTabDtRepDate(gNbDtRepDate) = lStr
                    ' The offsets assume an 11-character opening tag. For example,
                    ' "<DTESIG1.1>05/03/2024</DTESIG1.1>" gives "2024" & "03" & "05" = 20240305. A
                    ' date tag with a two-digit number would shift every field.
                    gTabIntDtRepDate(gNbDtRepDate) = CInt(lStr.Substring(17, 4) & lStr.Substring(14, 2) & lStr.Substring(11, 2))
                Else
                    gVicd = lStr
                End If
            Loop
            Finally
            FileClose(lFile)
            End Try
        End If

        '...Si pas de date de report et qu'on a quand meme
        '   une VICD, on ajoute une date de report, déduite de la VICD
        '
        If gNbDtRepDate = -1 And gVicd.Replace("<VICD.1>", "").Replace("</VICD.1>", "").Trim <> "" Then
            lStrAnnee = Now.Year.ToString
            lIntNumMois = 0
            lIntNumJour = 0

            '...Recherche jour dans VICD: on va chercher si elle
            '   contient un jour écrit en lettres
            i = InStr(StrReverse(gVicd), " ")
            i = Len(gVicd) - i + 1
            lStrJour = Mid(gVicd, 1, i - 1)
            ' Day one is matched as "1er" before any word is tried.
            If InStr(UCase(gVicd), "1ER") > 0 Then
                lIntNumJour = 1
            Else
                For x = 31 To 1 Step -1
                    ' Searching from 31 down makes compound words win over their endings. For
                    ' example, "vingt-deux mars" matches 22 before 2 is tried. "SEPTEMBRE" is
                    ' removed so that the month name cannot match "sept" as day 7.
                    If InStr(UCase(gVicd).Replace(UCase(gMois(9)), ""), UCase(gJour(x))) > 0 Then
                        lIntNumJour = x
                        Exit For
                    End If
                Next
            End If

            '...Recherche mois dans VICD: on va chercher si elle
            '   contient un nom de mois
            For x = 1 To 12
                ' IgnoreNonSpace ignores accents, so "Février", "Août" and "Décembre" match the
                ' unaccented names. The first month found in calendar order wins.
                If CultureInfo.InvariantCulture.CompareInfo.IndexOf(gVicd, gMois(x), CompareOptions.IgnoreCase Or CompareOptions.IgnoreNonSpace) >= 0 Then
                    lIntNumMois = x
                    Exit For
                End If
            Next

            '...Ajout dans tableau des dates.
            '
            gNbDtRepDate = gNbDtRepDate + 1
            ' A day or month that was not found stays 0, giving for example "00/00/2024". The
            ' validator later refuses that box.
            gTabDtRepDate(gNbDtRepDate) = "<DTESIG1.1>" & Format(lIntNumJour, "00") & "/" & Format(lIntNumMois, "00") & "/" & lStrAnnee & "</DTESIG1.1>"
            gTabIntDtRepDate(gNbDtRepDate) = CInt(lStrAnnee & Format(lIntNumMois, "00") & Format(lIntNumJour, "00"))
        End If

        '...Remplissage des Tb
        '
        For x = 0 To gNbDtRepDate
            ' The integer converts to its digits, so 20240305 becomes "20240305", read back as day
            ' 05, month 03, year 2024. The loop does not run when gNbDtRepDate is -1.
            lStr = gTabIntDtRepDate(x)
            lStrJour = lStr.Substring(6, 2)
            lStrMois = lStr.Substring(4, 2)
            lStrAnnee = lStr.Substring(0, 4)

            Select Case x
                Case 0
                    tbDate1.Text = lStrJour & "/" & lStrMois & "/" & lStrAnnee
                Case 1
                    tbDate2.Text = lStrJour & "/" & lStrMois & "/" & lStrAnnee
                Case 2
                    tbDate3.Text = lStrJour & "/" & lStrMois & "/" & lStrAnnee
                Case 3
                    tbDate4.Text = lStrJour & "/" & lStrMois & "/" & lStrAnnee
                Case 4
                    tbDate5.Text = lStrJour & "/" & lStrMois & "/" & lStrAnnee
            End Select
        Next

        Me.Activate()
        Me.Focus()
        tbDate1.Focus()

        gChargementEnCours = False

    End Sub

    Private Sub BtAnnuler_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtAnnuler.Click
        Me.Close()
    End Sub

    Private Sub tbDate_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles tbDate1.Leave, tbDate2.Leave, _
        tbDate3.Leave, tbDate4.Leave, tbDate5.Leave

        Dim lTbDate As TextBox

        lTbDate = DirectCast(sender, TextBox)

        ' An invalid box keeps focus until it is corrected or emptied.
        If Not ControlerDateSaisie(lTbDate) Then
            lTbDate.Focus()
            lTbDate.SelectAll()
        End If

    End Sub

    '...Pas de return ds textbox !!!!
    Private Sub tbDate_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles tbDate1.KeyPress, tbDate2.KeyPress, _
        tbDate3.KeyPress, tbDate4.KeyPress, tbDate5.KeyPress

        ' Character 13 is carriage return and 9 is tab. Marking them handled stops the box from
        ' acting on them; KeyDown does the move to the next box.
        If Asc(e.KeyChar) = 13 Or Asc(e.KeyChar) = 9 Then
            e.Handled = True
        End If

    End Sub

    '...Pas de return ds textbox !!!!
    Private Sub tbDate_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles tbDate1.KeyDown, tbDate2.KeyDown, _
        tbDate3.KeyDown, tbDate4.KeyDown, tbDate5.KeyDown

        Dim lTb As TextBox = DirectCast(sender, TextBox)

        ' Keys.Left through Keys.Down are the four contiguous arrow codes. Numpad digits, arrows
        ' and the numpad divide key pass through untouched.
        If e.KeyCode >= Keys.NumPad0 And e.KeyCode <= Keys.NumPad9 Then
            Exit Sub
        ElseIf e.KeyCode >= Keys.Left And e.KeyCode <= Keys.Down Then
            Exit Sub
        ElseIf e.KeyCode = Keys.Divide Then
            Exit Sub
        End If

        ' Every other key is marked handled. Only Enter and Tab go on to validation.
        e.Handled = True

        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
            If ControlerDateSaisie(lTb) Then
                Dim ctrl As TextBox
                Try
                    ' Because sender is Object, this call is late-bound. If the next control in
                    ' tab order is not a TextBox, the assignment throws and the empty Catch leaves
                    ' focus where it is.
                    ctrl = sender.TopLevelControl.GetNextControl(sender, True)
                    If Not ctrl Is Nothing Then
                        ctrl.Focus()
                        ctrl.SelectAll()
                    End If
                Catch ex As Exception

                End Try
            Else
                lTb.SelectAll()
            End If
        End If

    End Sub


    '...Contrôle les dates élémentaires (pas la continuité)
    '   La date est ds un format différent de celui de base,
    '
    Private Function ControlerDateSaisie(ByVal pTbDate As TextBox) As Boolean

        Dim pStrDate As String
        Dim pDteDateFonc As Date = Date.MinValue
        Dim pDteSys As Date

        Try
            pStrDate = pTbDate.Text
            ' An empty box is accepted, so trailing boxes may be left blank.
            If pStrDate = "" Then
                Return True
            End If

            ' Slashes are dropped and the remaining length picks the format. For example,
            ' "05/03/24" becomes "050324", six digits, giving 5 March 2024. "5/3/24" becomes
            ' "5324", four digits, read as day 53, which throws and returns False.
            pStrDate = pStrDate.Replace("/", "")

            pDteSys = DateTime.Now

            If pStrDate.Length = 2 Then

                '...On remplit annee et mois avec date du jour
                pDteDateFonc = New DateTime(pDteSys.Year, pDteSys.Month, CInt(pStrDate.Substring(0, 2)))

            ElseIf pStrDate.Length = 4 Then

                '...On remplit annee avec date du jour
                pDteDateFonc = New DateTime(pDteSys.Year, CInt(pStrDate.Substring(2, 2)), CInt(pStrDate.Substring(0, 2)))

            ElseIf pStrDate.Length = 6 Then

                '...On met 20 devant XX pour avoir 20XX
                pDteDateFonc = New DateTime(CInt("20" + pStrDate.Substring(4, 2)), CInt(pStrDate.Substring(2, 2)), CInt(pStrDate.Substring(0, 2)))
            ElseIf pStrDate.Length = 8 Then

                '...Annee sur 4 chiffres
                pDteDateFonc = New DateTime(CInt(pStrDate.Substring(4, 4)), CInt(pStrDate.Substring(2, 2)), CInt(pStrDate.Substring(0, 2)))

            ElseIf pStrDate.Length > 8 Then
                Return False
            Else
                Return False
            End If

            ' A successful check rewrites the box in full dd/MM/yyyy form. BtOk_Click relies on
            ' that form when it calls ParseExact.
            pTbDate.Text = pDteDateFonc.ToString("dd/MM/yyyy")

            Return True

        Catch ex As Exception
            ' Non-digits, day or month 0, and impossible dates such as 31/02 all throw here and
            ' are refused.
            Return False
        End Try

    End Function

    Private Sub btnCalendrier1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalendrier1.Click
        Dim ffct As New FenCalendrier
        ' The calendar's position is derived from the box's screen position, near its right edge
        ' and 50 pixels above it.
        ffct.Location = ffct.PointToClient(tbDate1.PointToScreen(New Point(tbDate1.Size.Width - 2, -50)))
        ffct.ShowDialog()
        ' The box receives the calendar's SelectionStart after the dialog closes. Focus then moves
        ' to the next box.
        tbDate1.Text = ffct.MonthCalendar1.SelectionStart.ToString("dd/MM/yyyy")
        ffct.Dispose()
        tbDate2.Focus()
    End Sub

    Private Sub btnCalendrier2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalendrier2.Click
        Dim ffct As New FenCalendrier
        ffct.Location = ffct.PointToClient(tbDate2.PointToScreen(New Point(tbDate2.Size.Width - 2, -50)))
        ffct.ShowDialog()
        tbDate2.Text = ffct.MonthCalendar1.SelectionStart.ToString("dd/MM/yyyy")
        ffct.Dispose()
        tbDate3.Focus()
    End Sub

    Private Sub btnCalendrier3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalendrier3.Click
        Dim ffct As New FenCalendrier
        ffct.Location = ffct.PointToClient(tbDate3.PointToScreen(New Point(tbDate3.Size.Width - 2, -50)))
        ffct.ShowDialog()
        tbDate3.Text = ffct.MonthCalendar1.SelectionStart.ToString("dd/MM/yyyy")
        ffct.Dispose()
        tbDate4.Focus()
    End Sub

    Private Sub btnCalendrier4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalendrier4.Click
        Dim ffct As New FenCalendrier
        ffct.Location = ffct.PointToClient(tbDate4.PointToScreen(New Point(tbDate4.Size.Width - 2, -50)))
        ffct.ShowDialog()
        tbDate4.Text = ffct.MonthCalendar1.SelectionStart.ToString("dd/MM/yyyy")
        ffct.Dispose()
        tbDate5.Focus()
    End Sub

    Private Sub btnCalendrier5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalendrier5.Click
        Dim ffct As New FenCalendrier
        ffct.Location = ffct.PointToClient(tbDate5.PointToScreen(New Point(tbDate5.Size.Width - 2, -50)))
        ffct.ShowDialog()
        tbDate5.Text = ffct.MonthCalendar1.SelectionStart.ToString("dd/MM/yyyy")
        ffct.Dispose()
    End Sub

    ''' <summary>
    ''' Checks each box and that the dates follow each other, then writes the DtRep file back and
    ''' closes. Any refusal keeps the dialog open.
    ''' </summary>
    Private Sub BtOk_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim lDates As New List(Of Date)
        ' Boxes are checked in display order, and the first invalid one stops OK with focus on it.
        For Each lTb As TextBox In New TextBox() {tbDate1, tbDate2, tbDate3, tbDate4, tbDate5}
            If Not ControlerDateSaisie(lTb) Then
                lTb.Focus()
                lTb.SelectAll()
                Exit Sub
            End If
            ' Blank boxes are skipped, so the order check compares only the filled dates and later
            ' lines close up gaps.
            If lTb.Text <> "" Then lDates.Add(Date.ParseExact(lTb.Text, "dd/MM/yyyy", Nothing))
        Next
        For i As Integer = 1 To lDates.Count - 1
            ' Equal dates are allowed. For example, 10/03/2024 followed by 05/03/2024 is refused
            ' with a message, and the dialog stays open.
            If lDates(i) < lDates(i - 1) Then
                MsgRao.ShowOk("Chaque date de signature doit suivre la précédente.")
                Exit Sub
            End If
        Next
        EcrireDtRep(gDtRepName, gTabDtRep, gNbDtRep, gVicd, lDates)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rewrites the DtRep file as Load reads it: its other lines (1 to pNbLignes), the VICD line,
    ''' then one "&lt;DTESIGn.1&gt;dd/MM/yyyy&lt;/DTESIGn.1&gt;" line per date, n counting from 1. Without a
    ''' DtRep variable in the document there is no file and nothing is written.
    ''' </summary>
    Public Shared Sub EcrireDtRep(ByVal pNomFichier As String, ByVal pLignes() As String, ByVal pNbLignes As Integer, ByVal pVicd As String, ByVal pDates As List(Of Date))
        If String.IsNullOrEmpty(pNomFichier) Then Exit Sub
        Dim lFile As Integer = FreeFile()
        ' Output mode truncates the file, so the written lines replace the whole previous content.
        FileOpen(lFile, pNomFichier, OpenMode.Output, OpenAccess.Write, OpenShare.LockWrite)
        ' pLignes is 1-based as Load builds it. When pNbLignes is 0, the array is never touched.
        For i As Integer = 1 To pNbLignes
            PrintLine(lFile, pLignes(i))
        Next
        If pVicd <> "" Then PrintLine(lFile, pVicd)
        For i As Integer = 0 To pDates.Count - 1
            ' Numbering restarts from 1 in list order, so the single-digit tag layout that Load
            ' expects holds for up to five dates.
            PrintLine(lFile, "<DTESIG" & (i + 1) & ".1>" & pDates(i).ToString("dd/MM/yyyy") & "</DTESIG" & (i + 1) & ".1>")
        Next
        FileClose(lFile)
    End Sub
End Class
