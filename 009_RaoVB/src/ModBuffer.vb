' Collects RTF clause blocks in a buffer so they can be pasted into the Word document in one
' operation. When the NewBuffer.txt option file exists, blocks are appended to a DevExpress rich
' edit control shown in a FenBuffer window; otherwise they are joined into the RTF string gBuffer,
' whose font and list tables are merged with each block's. Callers use OuvrirBuffer, then
' InsererBuffer or BufferBalise as often as needed, then FermerBuffer and BufferToDoc to paste
' after the recorded clause. The buffer is flushed and reopened when the clause position changes,
' tables conflict or a size limit is reached.
Option Strict Off
Option Explicit On

Imports Common.Logging
Imports System.IO
Imports System.Reflection
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports MSWord = Microsoft.Office.Interop.Word


Module ModBuffer

    Private log As ILog = LogManager.GetLogger(GetType(ModBuffer))

	''' <summary>
	''' Created on first use by ActiverBuffer, in the branches that set gBufferActif to 0.
	''' </summary>
	Public gAglaeBuffer As ClassAglaeBuffer
    Public gBufferNbInsert As Integer
    ''' <summary>
    ''' ActiverBuffer sets 2 when gPolice is not 1 and the provider is not activated, and 0
    ''' otherwise; DesactiverBuffer resets it to 0.
    ''' </summary>
    Public gBufferActif As Integer = 0
    ''' <summary>
    ''' 1 while a buffer is open: set by OuvrirBuffer and cleared by FermerBuffer. InsererBuffer and
    ''' BufferBalise add nothing unless it is 1, and it keeps FermerBuffer from appending a second
    ''' closing brace.
    ''' </summary>
    Public gBufferFlag As Integer = 0
    ''' <summary>
    ''' Set for a GCC insertion when gStyleRetrait is empty; BufferToDoc then indents the pasted
    ''' text and clears it.
    ''' </summary>
    Public gBufferDoForceRetrait As Integer = 0
    ''' <summary>
    ''' String-mode buffer: the clause header from gStrDebClause followed by the stripped body of
    ''' each block. In editor mode, BufferToDoc overwrites it with the control's RTF before pasting.
    ''' </summary>
    Public gBuffer As String
    ''' <summary>
    ''' When 1, OuvrirBuffer shows the window; DesactiverBuffer resets it to 0.
    ''' </summary>
    Public gFenBufferShow As Integer = 0
    ''' <summary>
    ''' Clause menu name and index after which the buffer is pasted, taken from gNewLastMenuRao on
    ''' the first insertion after each open.
    ''' </summary>
    Public gNewLastMenuRaoBuff As String
    Public gNewLastIndexRaoBuff As Integer
    ''' <summary>
    ''' Menu name and index of the latest insertion. A later insertion flushes the buffer when
    ''' gNewLastMenuRao or gNewLastIndexRao no longer matches them.
    ''' </summary>
    Public gNewCurentMenuRaoBuff As String
    Public gNewCurentIndexRaoBuff As Integer
    Public gBufExpress As DevExpress.XtraRichEdit.RichEditControl
    Public gFenBuffer As FenBuffer
    ''' <summary>
    ''' Copied from gCalculFiscIn when a buffered clause requested it, so BufferToDoc runs the
    ''' NewRepVar macro after pasting.
    ''' </summary>
    Public gBufferCalculFiscIn As Integer = 0
    Public gBufferDebClause As String
    ''' <summary>
    ''' When 1, the editor-mode buffer is also flushed after 20 insertions; it is cleared at the
    ''' first such flush.
    ''' </summary>
    Public gBufferOnStart As Integer = 0

    ''' <summary>
    ''' Font table entries, one "{\f...;}" group per element, merged across every block of the
    ''' current string buffer.
    ''' </summary>
    Public gBufferTabFont As String()
    ''' <summary>
    ''' List table plus list override table text shared by the blocks of the current string buffer.
    ''' </summary>
    Public gBufferListTable As String


    Sub ActiverBuffer()

        If gPolice = 1 Then
            gBufferActif = 0
            ' A single ClassAglaeBuffer is created on first use and reused by later calls.
            If gAglaeBuffer Is Nothing Then
                gAglaeBuffer = New ClassAglaeBuffer()
            End If
        Else
            If gRaoAglaeProvider.Activated Then
                gBufferActif = 0
                If gAglaeBuffer Is Nothing Then
                    gAglaeBuffer = New ClassAglaeBuffer()
                End If
            Else
                gBufferActif = 2
                WriteTrace(" ActiverBuffer  2 = insertion optimisée")
            End If

        End If


    End Sub

    Sub DesactiverBuffer()
        ' Clearing gFenBufferShow keeps the window hidden when a later OuvrirBuffer runs.
        WriteTrace(" DesactiverBuffer")
        gBufferActif = 0
        gFenBufferShow = 0
        FenBufferHide()
    End Sub

    Sub FenBufferShow()
        ' Acts only in editor mode and once the window exists; recording 1 lets OuvrirBuffer show
        ' the window again after a reopen.
        If File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
            If Not gFenBuffer Is Nothing Then
                gFenBuffer.Show()
                gFenBufferShow = 1
            End If
        End If
    End Sub

    Sub FenBufferHide()
        If File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
            If Not gFenBuffer Is Nothing Then
                gFenBuffer.Hide()
            End If
        End If
    End Sub

    Sub EchoFenBuffer(ByVal aStr As String)
        If Not gFenBuffer Is Nothing Then
            If gFenBuffer.Visible Then
                gFenBuffer.Label1.Text = aStr
                ' Update and Refresh repaint the label at once, so the message appears while the
                ' calling code is still busy.
                gFenBuffer.Label1.Update()
                gFenBuffer.Label1.Refresh()
            End If
        End If
    End Sub

    ' Ouverture du  buffer si celui ci n'est pas ouvert ou non bloqué
    Sub OuvrirBuffer(Optional ByVal aBufferOnStart As Integer = 0)
        Dim lLabel As System.Windows.Forms.Label

        ' A call made while a buffer is open does nothing, so callers can pair BufferToDoc with
        ' OuvrirBuffer without tracking state. Each real open restarts the insertion count and the
        ' recalculation flag.
        If gBufferFlag = 0 Then
            WriteTrace(" OuvrirBuffer")
            gBufferFlag = 1
            gBufferNbInsert = 0
            gBufferCalculFiscIn = 0
            gBufferOnStart = aBufferOnStart

            If File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
                ' The control is created once and reused. Its defaults (Times New Roman 12,
                ' justified, indented first line) apply to text inserted without its own
                ' formatting.
                If gBufExpress Is Nothing Then
                    gBufExpress = New DevExpress.XtraRichEdit.RichEditControl()

                    gBufExpress.Document.DefaultCharacterProperties.FontName = "Times New Roman"
                    gBufExpress.Document.DefaultCharacterProperties.FontSize = 12
                    gBufExpress.Document.DefaultParagraphProperties.Alignment = ParagraphAlignment.Justify
                    gBufExpress.Document.DefaultParagraphProperties.FirstLineIndentType = ParagraphFirstLineIndent.Indented

                End If

                ' The window is built once: quarter zoom, rulers and scrollbars hidden, the
                ' control anchored to fill all but the bottom 60 pixels, and the window placed
                ' bottom-left on the screen that contains point (0,0).
                If gFenBuffer Is Nothing Then
                    lLabel = New System.Windows.Forms.Label()

                    gFenBuffer = New FenBuffer
                    gFenBuffer.Width = gwNewRao.Width - 10
                    gBufExpress.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
                    gBufExpress.ActiveView.ZoomFactor = 0.25

                    gBufExpress.Options.HorizontalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
                    gBufExpress.Options.VerticalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden

                    gBufExpress.Options.HorizontalScrollbar.Visibility = DevExpress.XtraRichEdit.RichEditScrollbarVisibility.Hidden
                    gBufExpress.Options.VerticalScrollbar.Visibility = DevExpress.XtraRichEdit.RichEditScrollbarVisibility.Hidden

                    gFenBuffer.Controls.Add(gBufExpress)
                    If gFenBufferShow = 1 Then
                        gFenBuffer.Show()
                    End If
                    gBufExpress.Left = 0
                    gBufExpress.Top = 0
                    gBufExpress.Height = gFenBuffer.Height - 60
                    gBufExpress.Width = gFenBuffer.Width
                    gBufExpress.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
                    Dim lFormSize As Rectangle = Windows.Forms.Screen.GetBounds(New Drawing.Point(0, 0))
                    gFenBuffer.Left = lFormSize.Left - 5
                    gFenBuffer.Top = lFormSize.Height - gFenBuffer.Height - 35
                End If
                If gFenBufferShow = 1 Then
                    gFenBuffer.Show()
                End If
                ' Removes content left over from the previous buffer, so every open starts empty.
                gBufExpress.Document.Delete(gBufExpress.Document.Range)
            Else

                ' Keeps the clause header up to the last "\pard\plain " marker, so gStrDebClause
                ' must contain that marker or Substring fails. The header's font and list tables
                ' become the starting tables for later merges.
                gBuffer = gStrDebClause.Substring(0, gStrDebClause.LastIndexOf("\pard\plain "))
                gBufferTabFont = GetFontTable(gBuffer)
                gBufferListTable = GetListTable(gBuffer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends one RTF clause block. It first flushes the current buffer when the block cannot
    ''' share it, and afterwards checks the size limits, so a single call may paste into Word more
    ''' than once.
    ''' </summary>
    Sub InsererBuffer(ByVal aBlocRtf As String, ByVal aFileName As String, ByVal asNomMenu As String, ByVal aiIndexe As Integer)
        Dim iIndBegGrpChxDouble As Integer
        Dim iIndBegGrpChDouble As Integer
        Dim iIndEndGrpChxDouble As Integer
        Dim blocTabFontTable As String()
        Dim blocListTable As String


        If gBufferFlag = 1 Then
            WriteTrace(String.Format(" Insertion clause dans Buffer : {0}-{1}", asNomMenu, aiIndexe))

            If File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then

                ' The first block fixes where the buffer will be pasted. If the caller's last
                ' clause position later differs from the one recorded with the previous block, the
                ' buffered text would land in the wrong place, so it is pasted and a new buffer is
                ' opened.
                If gBufferNbInsert = 0 Then
                    gNewLastMenuRaoBuff = gNewLastMenuRao
                    gNewLastIndexRaoBuff = gNewLastIndexRao
                Else
                    If gNewLastMenuRao <> gNewCurentMenuRaoBuff Or gNewLastIndexRao <> gNewCurentIndexRaoBuff Then
                        BufferToDoc()
                        OuvrirBuffer()
                        gNewLastMenuRaoBuff = gNewLastMenuRao
                        gNewLastIndexRaoBuff = gNewLastIndexRao
                    End If
                End If
                gNewCurentMenuRaoBuff = asNomMenu
                gNewCurentIndexRaoBuff = aiIndexe

                EchoFenBuffer("Insertion clause : " & asNomMenu & "-" & aiIndexe & "-" & aFileName)

                ' The recalculation request moves into the buffer, so BufferToDoc runs it after
                ' the paste; the global flag is cleared.
                If gCalculFiscIn = 1 Then
                    gBufferCalculFiscIn = 1
                    gCalculFiscIn = 0
                End If


                gBufExpress.Document.BeginUpdate()

                ' KeepSourceFormatting keeps the block's own formatting instead of the control
                ' defaults. The update bracket batches the layout work.
                gBufExpress.Document.InsertRtfText(gBufExpress.Document.Range.End, aBlocRtf, InsertOptions.KeepSourceFormatting)

                gBufExpress.Document.CaretPosition = gBufExpress.Document.Range.End
                gBufExpress.Document.EndUpdate()
            Else

                ' 12/2017 pour la GCC nécessité de fermer puis de réouvrir le buffer
                If asNomMenu = "GCC" Then
                    ' The buffer is pasted before a GCC block is added. If no gStyleRetrait is
                    ' set, the forced indent is applied when this block is transferred later.
                    FermerBuffer()
                    BufferToDoc()
                    OuvrirBuffer()
                    If gStyleRetrait = "" Then
                        gBufferDoForceRetrait = 1
                    End If
                End If

                blocTabFontTable = GetFontTable(aBlocRtf)
                blocListTable = GetListTable(aBlocRtf)

                ' A block whose fonts or lists conflict with the buffer cannot share its header,
                ' so the buffer is flushed and the new one starts with this block's tables. OrElse
                ' skips the list merge when the font merge fails.
                If MergeTabFontTable(gBufferTabFont, blocTabFontTable, gBufferTabFont) = 0 OrElse MergeListTable(gBufferListTable, blocListTable, gBufferListTable) = 0 Then
                    FermerBuffer()
                    BufferToDoc()
                    OuvrirBuffer()
                    gBufferTabFont = blocTabFontTable
                    gBufferListTable = blocListTable
                End If

                If gBufferNbInsert = 0 Then
                    gNewLastMenuRaoBuff = gNewLastMenuRao
                    gNewLastIndexRaoBuff = gNewLastIndexRao
                Else
                    If gNewLastMenuRao <> gNewCurentMenuRaoBuff Or gNewLastIndexRao <> gNewCurentIndexRaoBuff Then
                        BufferToDoc()
                        OuvrirBuffer()
                        ' Reset here because OuvrirBuffer reloads the tables from gStrDebClause,
                        ' which would lose the fonts this block needs.
                        gBufferTabFont = blocTabFontTable
                        gBufferListTable = blocListTable
                        gNewLastMenuRaoBuff = gNewLastMenuRao
                        gNewLastIndexRaoBuff = gNewLastIndexRao
                    End If
                End If
                gNewCurentMenuRaoBuff = asNomMenu
                gNewCurentIndexRaoBuff = aiIndexe

                If gCalculFiscIn = 1 Then
                    gBufferCalculFiscIn = 1
                    gCalculFiscIn = 0
                End If

                ' Suppression du contenu du groupe champ
                iIndBegGrpChxDouble = aBlocRtf.IndexOf("ADDIN ") + 6
                ' Finds the "{\field" group that opens before the ADDIN marker, then the last "}"
                ' before it. The kept body starts after that brace and stops before the block's
                ' final "}". For example, "{\rtf1{\fonttbl...}{\field{...ADDIN X}}text}" becomes
                ' "{\field{...ADDIN X}}text", which is appended to the still-open buffer.
                iIndBegGrpChDouble = aBlocRtf.LastIndexOf("{\field", iIndBegGrpChxDouble)
                iIndBegGrpChDouble = aBlocRtf.LastIndexOf("}", iIndBegGrpChDouble) + 1

                iIndEndGrpChxDouble = aBlocRtf.LastIndexOf("}")
                aBlocRtf = aBlocRtf.Substring(iIndBegGrpChDouble, iIndEndGrpChxDouble - iIndBegGrpChDouble)

                gBuffer = gBuffer & aBlocRtf
            End If
            ' Counted in both modes; the count drives the size limits and BufferToDoc's check for
            ' an empty buffer.
            gBufferNbInsert = gBufferNbInsert + 1
        End If

        If File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
            ' The active view is read inside an update bracket to get a page count. The buffer is
            ' flushed after 20 insertions in start mode or once it exceeds two pages.
            gBufExpress.Document.BeginUpdate()
            Dim rtv As PageBasedRichEditView = gBufExpress.ActiveView
            gBufExpress.Document.EndUpdate()
            If (gBufferOnStart = 1 And gBufferNbInsert >= 20) OrElse rtv.PageCount > 2 Then
                gBufferOnStart = 0
                FermerBuffer()
                BufferToDoc()
                OuvrirBuffer()
            End If
        Else
            ' String mode flushes every 40 insertions.
            If gBufferNbInsert >= 40 Then
                FermerBuffer()
                BufferToDoc()
                OuvrirBuffer()
            End If
        End If
    End Sub

    Sub FermerBuffer()
        ' In string mode, closes the outer RTF group and writes the merged font and list tables
        ' into the header. The flag check makes a second call harmless, and this matters because
        ' BufferToDoc calls it again after InsererBuffer already has.
        WriteTrace(" FermerBuffer")
        If Not File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
            If gBufferFlag = 1 Then
                gBuffer = gBuffer & "}"
                gBuffer = MajFontTable(gBuffer, gBufferTabFont)
                gBuffer = MajListTable(gBuffer, gBufferListTable)

            End If
        End If
        gBufferFlag = 0

    End Sub

    Sub BufferToDoc()
        Dim lRangeTmp As MSWord.Range
        Dim wPos As Integer

        ' Pastes after the clause recorded in gNewLastMenuRaoBuff and gNewLastIndexRaoBuff.
        ' gBufferNbInsert is left as it is; the OuvrirBuffer that follows resets it.
        WriteTrace(" ---> BUFFERTODOC -Nombre de clauses " & gBufferNbInsert & "-Position " & gNewLastMenuRaoBuff & "-Indexe " & gNewLastIndexRaoBuff)
        FermerBuffer()
        If gBufferNbInsert > 0 Then


            If File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
                EchoFenBuffer("Transfert dans Word")
                ' The control's whole document is exported as RTF and pasted through the same path
                ' as the string buffer.
                gBuffer = gBufExpress.Document.RtfText
            End If

            NewPosAfterClauseName(gActe0Doc, gNewLastMenuRaoBuff, gNewLastIndexRaoBuff)
            If gBufferDoForceRetrait = 1 Then
                ' The start position is saved before the paste so the indent can cover the pasted
                ' text.
                wPos = gMonWord.Selection.Start
            End If

            PutToClipRtf(gActe0Doc.Name, gActe0Win, gBuffer, "", 0)
            If gBufferDoForceRetrait = 1 Then
                ' Moves the selection start back to where the paste began and gives those
                ' paragraphs a 1.27 cm first-line indent, which CentimetersToPoints turns into 36
                ' points. The selection is then collapsed to its end.
                gMonWord.Selection.Start = wPos
                gMonWord.Selection.ParagraphFormat.FirstLineIndent = gMonWord.CentimetersToPoints(1.27)
                gMonWord.Selection.Start = gMonWord.Selection.End
                gBufferDoForceRetrait = 0
                gMonWord.ActiveWindow.ScrollIntoView(gMonWord.ActiveWindow.Selection.Range, False)
            End If

            If File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
                gBufExpress.Document.Delete(gBufExpress.Document.Range)
            End If
            If gBufferCalculFiscIn = 1 Then
                If File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
                    EchoFenBuffer("Recalcul...")
                End If

                WriteTrace(" ---> BUFFERTODOC RECALCUL")
                gBufferCalculFiscIn = 0
                ' The selection is saved before the window is activated and the NewRepVar macro
                ' runs, and it is reselected afterwards. DoEvents lets the activation be processed
                ' before the macro starts.
                lRangeTmp = gMonWord.Selection.Range

                ActiveUserWindow()
                Application.DoEvents()

                gMonWord.Run("NewRepVar")
                lRangeTmp.Select()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends a hidden field marker naming the menu and index. It uses the same flush on a
    ''' position change as InsererBuffer and counts toward the size limits.
    ''' </summary>
    Sub BufferBalise(ByVal asNomMenu As String, ByVal aiIndexe As Integer)
        Dim lStr1 As String

        If gBufferFlag = 1 Then
            WriteTrace(String.Format(" BufferBalise : {0}-{1}", asNomMenu, aiIndexe))

            If gBufferNbInsert = 0 Then
                gNewLastMenuRaoBuff = gNewLastMenuRao
                gNewLastIndexRaoBuff = gNewLastIndexRao
            Else
                If gNewLastMenuRao <> gNewCurentMenuRaoBuff Or gNewLastIndexRao <> gNewCurentIndexRaoBuff Then
                    BufferToDoc()
                    OuvrirBuffer()
                    gNewLastMenuRaoBuff = gNewLastMenuRao
                    gNewLastIndexRaoBuff = gNewLastIndexRao
                End If
            End If
            gNewCurentMenuRaoBuff = asNomMenu
            gNewCurentIndexRaoBuff = aiIndexe
            ' \v makes the field instruction hidden text and the field result is empty, so the
            ' marker adds no visible text.
            lStr1 = "{\field{\*\fldinst {\v\insrsid8653747  ADDIN " & asNomMenu & "-" & aiIndexe & "-. \\* MERGEFORMAT }}{\fldrslt }}"
            If File.Exists("C:\Pelvimex\Authentic\Options\NewBuffer.txt") Then
                ' The editor takes a complete RTF document, so the marker is wrapped in a minimal
                ' header; the string buffer takes the bare field group.
                gBufExpress.Document.InsertRtfText(gBufExpress.Document.Range.End, "{\rtf1\ansi\ansicpg1252\deff0\deflang1036{\fonttbl{\f0\fnil\fcharset0 Times New Roman;}}\viewkind4\uc1 \pard\f0\fs24 " & lStr1 & "}")
                gBufExpress.Document.CaretPosition = gBufExpress.Document.Range.End
            Else
                gBuffer = gBuffer & lStr1
            End If
            gBufferNbInsert = gBufferNbInsert + 1
        End If

    End Sub

    Sub BufferMajLastMenu(ByVal asNomMenu As String, ByVal aiIndexe As Integer)
        ' Changes the position compared by the next insertion without adding any content.
        gNewCurentMenuRaoBuff = asNomMenu
        gNewCurentIndexRaoBuff = aiIndexe
    End Sub

    ' Mise à jour du fonttbl
    Function MajFontTable(ByVal aBlocRtf As String, ByVal aTabFontTable As String()) As String

        Dim iIndBegTbl As Integer
        Dim iIndEndTbl As Integer

        ' Replaces the font table entries with the merged list; Nothing leaves the block
        ' unchanged. Removal stops just before the index returned by FinSequenceRtf, so the
        ' character there is kept, and the inserted "{\fonttbl" plus entries has no closing brace
        ' of its own.
        If Not aTabFontTable Is Nothing Then
            iIndBegTbl = aBlocRtf.IndexOf("{\fonttbl")
            iIndEndTbl = FinSequenceRtf(aBlocRtf, iIndBegTbl)
            aBlocRtf = aBlocRtf.Remove(iIndBegTbl, iIndEndTbl - iIndBegTbl)
            aBlocRtf = aBlocRtf.Insert(iIndBegTbl, "{\fonttbl" + String.Join("", aTabFontTable))
        End If

        MajFontTable = aBlocRtf

    End Function

    ' Mise à jour du listtable
    Function MajListTable(ByVal aBlocRtf As String, ByVal aListTable As String) As String

        Dim iIndBegTbl As Integer
        Dim iIndEndTbl As Integer

        ' The list string covers both the list table and the list override table, so replacement
        ' removes from "{\*\listtable" through the end of the override group. With no list table,
        ' the string is inserted right after the stylesheet group.
        iIndBegTbl = aBlocRtf.IndexOf("{\*\listtable")
        If iIndBegTbl < 0 Then
            iIndBegTbl = aBlocRtf.IndexOf("{\stylesheet")
            iIndBegTbl = FinSequenceRtf(aBlocRtf, iIndBegTbl) + 1
            aBlocRtf = aBlocRtf.Insert(iIndBegTbl, aListTable)
        Else
            iIndEndTbl = aBlocRtf.IndexOf("{\*\listoverridetable")
            iIndEndTbl = FinSequenceRtf(aBlocRtf, iIndEndTbl)
            aBlocRtf = aBlocRtf.Remove(iIndBegTbl, iIndEndTbl - iIndBegTbl + 1)
            aBlocRtf = aBlocRtf.Insert(iIndBegTbl, aListTable)
        End If

        MajListTable = aBlocRtf

    End Function

    Function GetFontTable(ByVal aBlocRtf As String) As String()

        Dim iIndBegTbl As Integer
        Dim iIndEndTbl As Integer
        Dim fontstr As String
        Dim retFontTable As String()

        ' Returns Nothing when the block has no font table, which makes MergeTabFontTable fail.
        iIndBegTbl = aBlocRtf.IndexOf("{\fonttbl")
        If Not iIndBegTbl < 0 Then
            iIndEndTbl = FinSequenceRtf(aBlocRtf, iIndBegTbl)
            ' 9 is the length of "{\fonttbl". Line breaks are removed and a ¤ separator is placed
            ' between entries, so "{\f0 Times;}{\f1 Arial;}" splits into "{\f0 Times;}" and "{\f1
            ' Arial;}".
            fontstr = aBlocRtf.Substring(iIndBegTbl + 9, iIndEndTbl - iIndBegTbl - 9)
            fontstr = fontstr.Replace(vbCrLf, "")
            fontstr = fontstr.Replace(";}{", ";}¤{")
            retFontTable = fontstr.Split("¤")
        End If
        GetFontTable = retFontTable

    End Function


    Function GetListTable(ByVal aBlocRtf As String) As String

        Dim iIndBegListTbl As Integer
        Dim iIndEndListTbl As Integer
        Dim listTbl As String

        iIndBegListTbl = aBlocRtf.IndexOf("{\*\listtable")
        ' An empty string means no list table; MergeListTable accepts any block table when the
        ' buffer's table is empty.
        If iIndBegListTbl < 0 Then GetListTable = "" : Exit Function

        iIndEndListTbl = aBlocRtf.IndexOf("{\*\listoverridetable")
        iIndEndListTbl = FinSequenceRtf(aBlocRtf, iIndEndListTbl)

        ' Covers the same span that MajListTable replaces, so the two stay interchangeable.
        listTbl = aBlocRtf.Substring(iIndBegListTbl, iIndEndListTbl - iIndBegListTbl + 1)
        GetListTable = listTbl

    End Function

    ''' <summary>
    ''' Takes each entry's font number from the text after "\f", up to the next backslash or space.
    ''' Control words such as "\fbidi" are not numeric, so the search moves on to the next "\f". For
    ''' "{\fbidi \f2\froman X;}", the first try gives "bidi " and the second gives "2".
    ''' </summary>
    Function GetTabFontTableNum(ByVal aTabFontTable As String()) As Integer()
        Dim i As Integer
        Dim iIndBegNumFont As Integer
        Dim iIndEndNumFont As Integer
        Dim lblocNumFont As String
        Dim blocNumFont(aTabFontTable.Length - 1) As Integer

        For i = 0 To aTabFontTable.Length - 1
            iIndBegNumFont = aTabFontTable(i).IndexOf("\f")
            iIndEndNumFont = aTabFontTable(i).IndexOf("\", iIndBegNumFont + 1)
            If iIndEndNumFont = -1 Then iIndEndNumFont = aTabFontTable(i).IndexOf(" ", iIndBegNumFont + 1)
            lblocNumFont = aTabFontTable(i).Substring(iIndBegNumFont + 2, iIndEndNumFont - iIndBegNumFont - 2)

            While Not IsNumeric(lblocNumFont)
                iIndBegNumFont = aTabFontTable(i).IndexOf("\f", iIndBegNumFont + 1)
                iIndEndNumFont = aTabFontTable(i).IndexOf("\", iIndBegNumFont + 1)
                lblocNumFont = aTabFontTable(i).Substring(iIndBegNumFont + 2, iIndEndNumFont - iIndBegNumFont - 2)
            End While
            blocNumFont(i) = lblocNumFont
        Next
        GetTabFontTableNum = blocNumFont
    End Function
    ' Fusion des 2 tables de font et retourne la nouvelle table de font
    Function MergeTabFontTable(ByVal aTabFontTable1 As String(), ByVal aTabFontTable2 As String(), ByRef RetTabFontTable As String()) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim iNbLign As Integer
        Dim aTabFontTableToAdd2 As Integer() = {}
        Dim blocNumFont1 As Integer()
        Dim blocNumFont2 As Integer()


        ' Returns 0 when either table is missing, which makes InsererBuffer flush.
        If aTabFontTable1 Is Nothing Or aTabFontTable2 Is Nothing Then
            MergeTabFontTable = 0
            Exit Function
        End If

        ' Recupération des numéros de polices dans fonttbl
        blocNumFont1 = GetTabFontTableNum(aTabFontTable1)
        blocNumFont2 = GetTabFontTableNum(aTabFontTable2)


        ' Vérification que les polices ayant le même indice sont identiques   21/02
        For i = 0 To blocNumFont2.Length - 1
            ' Entries with the same number must match once "\fbidi " and RTF comments are removed;
            ' otherwise the block's font references would point to another font in the shared
            ' table.
            j = Array.IndexOf(blocNumFont1, blocNumFont2(i))
            If j >= 0 Then
                If RemoveAllCommentRtf(aTabFontTable1(j).Replace("\fbidi ", "")) <> RemoveAllCommentRtf(aTabFontTable2(i).Replace("\fbidi ", "")) Then
                    MergeTabFontTable = 0
                    Exit Function
                End If
            End If
        Next

        ' Ajout des nouvelles polices de fonttbl
        For i = 0 To blocNumFont2.Length - 1
            ' Collects the indexes of table-2 entries whose numbers are absent from table 1.
            If Array.IndexOf(blocNumFont1, blocNumFont2(i)) < 0 Then
                ReDim Preserve aTabFontTableToAdd2(aTabFontTableToAdd2.Length)
                aTabFontTableToAdd2(aTabFontTableToAdd2.Length - 1) = i
            End If
        Next

        If aTabFontTableToAdd2.Length > 0 Then
            iNbLign = aTabFontTable1.Length
            ' The result and number arrays grow together, and Array.Sort then orders the entries
            ' by font number. For numbers {0,1} and {1,3}, f1 must match, f3 is appended, and the
            ' result holds f0, f1, f3.
            ReDim Preserve RetTabFontTable(iNbLign + aTabFontTableToAdd2.Length - 1)
            ReDim Preserve blocNumFont1(blocNumFont1.Length + aTabFontTableToAdd2.Length - 1)
            Array.Copy(aTabFontTable1, RetTabFontTable, aTabFontTable1.Length)

            For i = 0 To aTabFontTableToAdd2.Length - 1
                RetTabFontTable(i + aTabFontTable1.Length) = aTabFontTable2(aTabFontTableToAdd2(i))
                blocNumFont1(i + aTabFontTable1.Length) = blocNumFont2(aTabFontTableToAdd2(i))
            Next
            Array.Sort(blocNumFont1, RetTabFontTable)

        Else
            ' Nothing new to add, so table 1 is returned as it is.
            RetTabFontTable = aTabFontTable1
        End If

        MergeTabFontTable = 1

    End Function

    ' Fusion des 2 tables de listes et retourne la nouvelle table de listes
    Function MergeListTable(ByVal aListTable1 As String, ByVal aListTable2 As String, ByRef RetListTable As String) As Integer

        ' List tables are never combined. An empty buffer table takes the block's, an identical
        ' one is kept, and any difference returns 0 so the caller flushes.
        If aListTable1 = "" Then
            RetListTable = aListTable2
            MergeListTable = 1
        ElseIf aListTable2 = aListTable1 Then
            RetListTable = aListTable2
            MergeListTable = 1
        Else
            MergeListTable = 0
        End If

    End Function


End Module
