' Builds a tree of the remaining clauses from a native string table and shows the RTF text of a
' chosen clause in a separate FenAffClause window. On load, UpdateRestRao fills gpxRao through
' GetRestRao. It then reads and frees each string and turns PARTIE-, MENU-, question and CLAUSE-
' entries into nodes whose Tag holds five numbers joined by dashes. The tree is owner-drawn, and
' TrvRestRao_DrawNode decodes that Tag to choose font, indent and icons. Hovering and clicking
' reuse the clause key kept in a node's ToolTipText, and closing only hides the form.
Imports Authentic.Rao
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Public Class FenRestRao
    Public gRestRaoDrawImage As Integer = 1
    Public gRestRaoNumIdx As Integer = 0
    ''' <summary>
    ''' Clause display window: created on the first click on a clause node and reused afterwards;
    ''' hovering updates it only while it is visible.
    ''' </summary>
    Public MyFenAffClause As FenAffClause
    Private Sub FenRestRao_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UpdateRestRao()
    End Sub
    ''' <summary>
    ''' Rebuilds the whole tree in one pass over the table. The new nodes replace the old ones only
    ''' after the loop ends, so an exception, which is swallowed, leaves the previous tree in place
    ''' while Finally still frees the native memory.
    ''' </summary>
    Public Sub UpdateRestRao()
        Dim i As Integer
        Dim [lib] As String
        Dim lpszLib As IntPtr
        Dim NodeCourant As TreeNode
        Dim NodePartie As TreeNode
        Dim NodeMenu As TreeNode
        Dim NodeClause As TreeNode
        ' Top-level PARTIE nodes, grown by one slot for each PARTIE entry.
        Dim NodeListRestRao(-1) As TreeNode
        Dim LibChemin As String
        Dim LibMenu As String
        Dim NumMenu As Integer
        Dim NumQuestion As Integer
        Dim Indice As Integer
        ' Tag fields joined with "-": type (0 part, 1 index menu, 2 menu, 3 question), menu
        ' number, bullet flag, magnifier flag and italic flag. For example, a menu 5 that comes
        ' right after a part gets "2-5-1-0-0".
        Dim tabPos(4) As String
        Dim TableLue As Boolean = False
        Try
            TrvRestRao.DrawMode = TreeViewDrawMode.OwnerDrawAll

            If gwNewRao.OngletRaoModif1.laraoModif.MasquerMenusAuto Then
                GetRestRao(gpxGlo, gpxRao, 1)
            Else
                GetRestRao(gpxGlo, gpxRao, 0)
            End If

            'Reste rao 
            Indice = gpxRao.VBCClause.VbClauseNb - 1
            ' Set once GetRestRao has returned; if anything before this throws, Finally frees
            ' nothing.
            TableLue = True
            tabPos(0) = 0
            tabPos(1) = 0
            tabPos(2) = 0
            tabPos(3) = 0
            tabPos(4) = 0
            i = 0
            ' Each table entry is a pointer, so offsets run from 0 to Indice * IntPtr.Size, reading
            ' VbClauseNb entries. A MENU- entry also consumes the next entry as its label.
            Do Until i > Indice * IntPtr.Size
                lpszLib = Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, i)
                [lib] = Marshal.PtrToStringAnsi(lpszLib)
                ' Each string is freed as soon as it is copied into a managed string, so Finally
                ' only has to free the entries from offset i onward.
                Marshal.FreeCoTaskMem(lpszLib)
                i += IntPtr.Size

                If [lib].StartsWith("PARTIE-") Then
                    ReDim Preserve NodeListRestRao(NodeListRestRao.Length)
                    ' A part resets every field, so its Tag is "0-0-0-0-0" and the following menus
                    ' start from a clean state.
                    tabPos(0) = 0
                    tabPos(1) = 0
                    tabPos(2) = 0
                    tabPos(3) = 0
                    tabPos(4) = 0
                    NodePartie = New TreeNode([lib])
                    NodeListRestRao(NodeListRestRao.Length - 1) = NodePartie
                    NodePartie.ForeColor = Color.White
                    NodePartie.BackColor = Color.FromArgb(63, 109, 134)
                    NodePartie.Tag = String.Join("-", tabPos)

                ElseIf [lib].StartsWith("MENU-") Then
                    lpszLib = Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, i)
                    LibMenu = Marshal.PtrToStringAnsi(lpszLib)
                    Marshal.FreeCoTaskMem(lpszLib)
                    i += IntPtr.Size
                    ' The menu number is the text after the last dash, so "MENU-12" gives 12. The
                    ' MENU-INDEX prefix selects tag type 1 and MonsieurMadameXYComp; any other
                    ' menu gets type 2 and MonsieurMadameXY.
                    NumMenu = [lib].Substring([lib].LastIndexOf("-") + 1)
                    tabPos(1) = NumMenu
                    Dim lsInfo As String
                    lsInfo = ""

                    If [lib].StartsWith("MENU-INDEX") Then
                        lsInfo = "INDEX"
                        tabPos(0) = 1
                        LibMenu = MonsieurMadameXYComp(LibMenu, NumMenu)
                    Else
                        tabPos(0) = 2
                        LibMenu = MonsieurMadameXY(LibMenu, NumMenu)
                    End If

                    ' A label becomes at most three nodes. Under 80 characters it stays whole;
                    ' under 160 it is split at the last space at or before index 80; otherwise it
                    ' is split twice. For example, a 120-character label with a space at index 75
                    ' gives nodes of 75 and 44 characters, and only the first of them gets the
                    ' bullet flag.
                    If LibMenu.Length < 80 Then
                        NodeMenu = NodePartie.Nodes.Add(LibMenu)
                        NodeMenu.ForeColor = Color.Black
                        tabPos(2) = 1
                        NodeMenu.Tag = String.Join("-", tabPos)
                        NodeMenu.ToolTipText = lsInfo

                    ElseIf LibMenu.Length < 160 Then
                        Dim pos As Integer
                        pos = LibMenu.LastIndexOf(" ", 80)
                        NodeMenu = NodePartie.Nodes.Add(LibMenu.Substring(0, pos))
                        NodeMenu.ForeColor = Color.Black
                        tabPos(2) = 1
                        NodeMenu.Tag = String.Join("-", tabPos)
                        NodeMenu.ToolTipText = lsInfo

                        NodeMenu = NodePartie.Nodes.Add(LibMenu.Substring(pos + 1))
                        NodeMenu.ForeColor = Color.Black
                        tabPos(2) = 0
                        NodeMenu.Tag = String.Join("-", tabPos)
                        NodeMenu.ToolTipText = lsInfo
                    Else
                        Dim pos As Integer
                        pos = LibMenu.LastIndexOf(" ", 80)
                        NodeMenu = NodePartie.Nodes.Add(LibMenu.Substring(0, pos))
                        NodeMenu.ForeColor = Color.Black
                        tabPos(2) = 1
                        NodeMenu.Tag = String.Join("-", tabPos)
                        NodeMenu.ToolTipText = lsInfo

                        ' The second split works on the remainder, so the last node holds
                        ' everything after it, even if that is more than 80 characters.
                        LibMenu = LibMenu.Substring(pos + 1)
                        pos = LibMenu.LastIndexOf(" ", 80)
                        NodeMenu = NodePartie.Nodes.Add(LibMenu.Substring(0, pos))
                        NodeMenu.ForeColor = Color.Black
                        tabPos(2) = 0
                        NodeMenu.Tag = String.Join("-", tabPos)
                        NodeMenu.ToolTipText = lsInfo

                        NodeMenu = NodePartie.Nodes.Add(LibMenu.Substring(pos + 1))
                        NodeMenu.ForeColor = Color.Black
                        tabPos(2) = 0
                        NodeMenu.Tag = String.Join("-", tabPos)
                        NodeMenu.ToolTipText = lsInfo
                    End If
                    ' Question numbering restarts at 1 under each menu.
                    NumQuestion = 0

                ElseIf [lib].StartsWith("CLAUSE-") Then
                    ' A CLAUSE- entry marks the first line of the question just before it. Its
                    ' full text goes into ToolTipText and later serves as the clause key, and the
                    ' magnifier flag is written into that node's Tag.
                    NodeClause.ToolTipText = [lib]
                    tabPos(3) = 1
                    NodeClause.Tag = String.Join("-", tabPos)
                Else
                    ' Any other entry is a question under the latest menu: type 3 with no bullet,
                    ' and the magnifier stays cleared unless a following CLAUSE- entry sets it.
                    tabPos(0) = 3
                    tabPos(2) = 0
                    tabPos(3) = 0
                    [lib] = MonsieurMadameXY([lib], NumMenu)

                    If [lib].Length < 80 Then
                        ' Only the first line carries the number prefix (the third question reads
                        ' "3-..."), and NodeClause keeps that line for a following CLAUSE- entry.
                        NodeCourant = NodeMenu.Nodes.Add(NumQuestion + 1 & "-" & [lib])
                        NodeCourant.ForeColor = Color.FromArgb(42, 87, 154)
                        NodeClause = NodeCourant
                        NodeCourant.Tag = String.Join("-", tabPos)
                    ElseIf [lib].Length < 160 Then
                        Dim pos As Integer
                        pos = [lib].LastIndexOf(" ", 80)
                        NodeCourant = NodeMenu.Nodes.Add(NumQuestion + 1 & "-" & [lib].Substring(0, pos))
                        NodeCourant.ForeColor = Color.FromArgb(42, 87, 154)
                        NodeClause = NodeCourant
                        NodeCourant.Tag = String.Join("-", tabPos)

                        NodeCourant = NodeMenu.Nodes.Add([lib].Substring(pos + 1))
                        NodeCourant.ForeColor = Color.FromArgb(42, 87, 154)
                        NodeCourant.Tag = String.Join("-", tabPos)
                    Else
                        Dim pos As Integer
                        pos = [lib].LastIndexOf(" ", 80)
                        NodeCourant = NodeMenu.Nodes.Add(NumQuestion + 1 & "-" & [lib].Substring(0, pos))
                        NodeCourant.ForeColor = Color.FromArgb(42, 87, 154)
                        NodeClause = NodeCourant
                        NodeCourant.Tag = String.Join("-", tabPos)

                        [lib] = [lib].Substring(pos + 1)
                        pos = [lib].LastIndexOf(" ", 80)
                        NodeCourant = NodeMenu.Nodes.Add([lib].Substring(0, pos))
                        NodeCourant.ForeColor = Color.FromArgb(42, 87, 154)
                        NodeCourant.Tag = String.Join("-", tabPos)

                        NodeCourant = NodeMenu.Nodes.Add([lib].Substring(pos + 1))
                        NodeCourant.ForeColor = Color.FromArgb(42, 87, 154)
                        NodeCourant.Tag = String.Join("-", tabPos)
                    End If
                    NumQuestion += 1
                End If
            Loop
            ' Nodes are swapped in only after the whole table has been read.
            TrvRestRao.Nodes.Clear()
            TrvRestRao.Nodes.AddRange(NodeListRestRao)

        Catch ex As Exception

        Finally
            If TableLue Then
                ' Strings not yet read are freed along with the table.
                Do Until i > Indice * IntPtr.Size
                    Marshal.FreeCoTaskMem(Marshal.ReadIntPtr(gpxRao.VBCClause.VbClauseTab, i))
                    i += IntPtr.Size
                Loop
                ' The table block itself is freed last, after every string it points to.
                Marshal.FreeCoTaskMem(gpxRao.VBCClause.VbClauseTab)
            End If
        End Try

        ' Runs even after an exception, on whatever nodes the tree then holds, and selects the
        ' first top-level node.
        TrvRestRao.ExpandAll()
        If TrvRestRao.Nodes.Count > 0 Then
            TrvRestRao.SelectedNode = TrvRestRao.Nodes(0)
        End If
    End Sub

    ''' <summary>
    ''' Closing is cancelled and the form is hidden, so this instance and its tree survive for
    ''' reuse. The parent's button image is reset and the parent window grows by 350 pixels.
    ''' </summary>
    Private Sub FenRestRao_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        e.Cancel = True
        Me.Hide()
        gwNewRao.OngletRaoModif1.PbRestRao.BackgroundImage = My.Resources.RaoPuceBas
        gwNewRao.Height += 350
    End Sub

    ''' <summary>
    ''' All painting happens here because DrawMode is OwnerDrawAll. The five Tag fields set by
    ''' UpdateRestRao choose the font, indent and icons.
    ''' </summary>
    Private Sub TrvRestRao_DrawNode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles TrvRestRao.DrawNode
        ' Skips nodes that have no drawable area.
        If e.Bounds.Width <= 0 Then
            Return
        End If
        Dim pos As Integer
        ' Every node created by UpdateRestRao has five Tag fields, so indexes 0 to 4 are present.
        Dim tabPos() As String = e.Node.Tag.split("-")
        Dim NodeType As Integer = CInt(tabPos(0))
        Dim NodeMenu As Integer = CInt(tabPos(1))
        Dim NodeImage As Integer = CInt(tabPos(2))
        Dim NodeLoupe As Integer = CInt(tabPos(3))
        Dim NodeCursif As Integer = CInt(tabPos(4))

        Select Case NodeType
            Case 0
                Using fontPartie As New Font(TrvRestRao.Font.FontFamily, 9.75, FontStyle.Bold, GraphicsUnit.Point, 0), fondBrush As New SolidBrush(e.Node.BackColor), texteBrush As New SolidBrush(e.Node.ForeColor)
                    e.Graphics.FillRectangle(fondBrush, e.Bounds)
                    ' Substring(7) drops the seven-character "PARTIE-" prefix.
                    e.Graphics.DrawString(e.Node.Text.Substring(7), fontPartie, texteBrush, e.Bounds.Left, e.Bounds.Top)
                End Using
            Case 1
                Using fontMenu As New Font(TrvRestRao.Font.FontFamily, 9.75, FontStyle.Bold, GraphicsUnit.Point, 0), texteBrush As New SolidBrush(e.Node.ForeColor)
                    e.Graphics.DrawString(e.Node.Text, fontMenu, texteBrush, e.Bounds.Left + 20, e.Bounds.Top)
                End Using
            Case 2
                pos = 0
                ' A menu number above 0 adds 20 pixels of indent. For example, a question under
                ' menu 3 draws its magnifier at Left + 45 and its text at Left + 60.
                If NodeMenu > 0 Then
                    pos = 20
                End If

                ' The bullet appears only on the first line of a wrapped menu label.
                If NodeImage = 1 Then
                    e.Graphics.DrawImage(My.Resources.RaoPuceDroite, e.Bounds.Left + 10 + pos, e.Bounds.Top + 4)
                End If
                Using texteBrush As New SolidBrush(e.Node.ForeColor)
                    e.Graphics.DrawString(e.Node.Text, TrvRestRao.Font, texteBrush, e.Bounds.Left + 20 + pos, e.Bounds.Top)
                End Using
            Case 3
                pos = 0
                If NodeMenu > 0 Then
                    pos = 20
                End If

                If NodeLoupe = 1 Then
                    e.Graphics.DrawImage(My.Resources.LoupeRao, e.Bounds.Left + 25 + pos, e.Bounds.Top)
                End If
                ' Italic is used only when the fifth Tag field is 1.
                If NodeCursif = 1 Then
                    Using fontClause As New Font(TrvRestRao.Font.FontFamily, 9.75, FontStyle.Italic, GraphicsUnit.Point, 0), texteBrush As New SolidBrush(e.Node.ForeColor)
                        e.Graphics.DrawString(e.Node.Text, fontClause, texteBrush, e.Bounds.Left + 40 + pos, e.Bounds.Top)
                    End Using
                Else
                    Using texteBrush As New SolidBrush(e.Node.ForeColor)
                        e.Graphics.DrawString(e.Node.Text, TrvRestRao.Font, texteBrush, e.Bounds.Left + 40 + pos, e.Bounds.Top)
                    End Using
                End If

        End Select

    End Sub

    Private Sub TrvRestRao_NodeMouseHover(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles TrvRestRao.NodeMouseHover
        ' Only nodes with a tooltip go on: INDEX menus and question first lines that carry a
        ' clause key. The type check below then keeps only the question nodes, and the clause
        ' window must already exist and be visible.
        If e.Node.ToolTipText = "" Then Return
        If MyFenAffClause Is Nothing OrElse MyFenAffClause.IsDisposed Then Return
        If MyFenAffClause.Visible Then
            Dim tabPos() As String
            Dim OkModMemAffi As Boolean = True
            tabPos = e.Node.Tag.split("-")

            If tabPos(0) = 2 Or tabPos(0) = 3 Then
                ' Substring(7) strips "CLAUSE-" and leaves the clause number.
                Dim NumClause As String = e.Node.ToolTipText.Substring(7)
                Dim lpRtfText As String
                Dim vInt As Integer = 0

                ' OkModMemAffi starts True and is passed to GetRtfClause. Variable replacement
                ' with the node's menu number runs only while it is still True.
                lpRtfText = GetRtfClause(NumClause, vInt, 1, "", CInt(tabPos(1)), "", OkModMemAffi, True)
                If OkModMemAffi Then
                    lpRtfText = ReplaceVarRtf(lpRtfText, e.Node.ToolTipText.Substring(7), "", CInt(tabPos(1)), 0, 0, 0, False, False, "")
                End If

                MyFenAffClause.TexteClause = lpRtfText
            End If

        End If
    End Sub

    Private Sub TrvRestRao_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TrvRestRao.NodeMouseClick
        ' Clicking a clause node creates the display window if needed, loads the clause RTF with
        ' menu 0 and no variable replacement, and shows the window; after that, hovering keeps it
        ' updated.
        If Not e.Node.ToolTipText.StartsWith("CLAUSE-") Then Return
        If MyFenAffClause Is Nothing OrElse MyFenAffClause.IsDisposed Then
            MyFenAffClause = New FenAffClause
        End If

        MyFenAffClause.TexteClause = GetRtfClause(e.Node.ToolTipText.Substring(7), 0, 1, "", 0, "", True, True)

        If Not MyFenAffClause.Visible Then
            MyFenAffClause.Show()
        End If
    End Sub
End Class
