' Lists the distinct style names used in the active Word document in the TrStyle tree and
' highlights the ones present in the current selection. Charger gets the names from the Word macro
' GetStyles, keeps each name once and rebuilds the tree. UpdateSelectedStyle calls
' GetSelectionStyles and sets Tag to 1 on matching nodes, which TrStyle_DrawNode paints blue. A
' right-click on a node opens FenStyleConv and reloads the tree when it returns Yes.
Imports Microsoft.Office.Interop

Public Class OngletStyles

    Public Sub Charger()
        Dim i As Integer
        Dim nbStyle() As System.Windows.Forms.TreeNode = {}
        Dim wI As Integer = -1

        Try
            ' Owner drawing sends every node through TrStyle_DrawNode, which paints the highlight
            ' based on Tag.
            TrStyle.DrawMode = TreeViewDrawMode.OwnerDrawAll

            ' ReDim n gives n + 1 slots, one more than the paragraph count; unused slots are
            ' trimmed after the loop.
            ReDim nbStyle(gActe0Doc.Paragraphs.Count)

            Dim lstStyle() As String = gMonWord.Application.Run("GetStyles", gActe0Doc.Paragraphs)
            For i = 0 To lstStyle.Length - 1
                Dim ModStyle As String = lstStyle(i)
                ' Keeps only the first occurrence of each name: for {"Normal","Titre","Normal"}, i
                ' = 2 finds index 0 and is skipped, leaving two nodes.
                If Array.IndexOf(lstStyle, ModStyle) = i Then
                    Dim nod As New Windows.Forms.TreeNode(ModStyle)
                    ' Tag 0 means not in the selection until UpdateSelectedStyle marks the node.
                    nod.Tag = 0
                    wI += 1
                    nbStyle(wI) = nod
                End If
            Next

            ' Trims the array to wI + 1 nodes so AddRange gets no empty slots; with no names, wI
            ' stays -1 and the array becomes empty.
            ReDim Preserve nbStyle(wI)
            TrStyle.SuspendLayout()
            TrStyle.Nodes.Clear()
            TrStyle.Nodes.AddRange(nbStyle)
            TrStyle.ResumeLayout()
            Windows.Forms.Application.DoEvents()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TrStyle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrStyle.MouseDown
        Dim wNode As System.Windows.Forms.TreeNode
        wNode = TrStyle.GetNodeAt(e.X, e.Y)
        ' Only a right-click on an existing node opens the style dialog.
        If e.Button = Windows.Forms.MouseButtons.Right And wNode IsNot Nothing Then
            Dim wf As New FenStyleConv()
            Dim i As Integer
            Dim lstnewStyle() As System.Windows.Forms.ToolStripMenuItem
            Dim MonElt As Object
            Dim wI As Integer

            TrStyle.SelectedNode = wNode
            wf.OriginalStyle = wNode.Text
            ' Places the dialog just up and left of the cursor, in screen coordinates.
            wf.Location = TrStyle.PointToScreen(New Drawing.Point(e.X - 10, e.Y - 35))

            Dim lstStyle() As String = gMonWord.Application.Run("GetDocStyles")
            ReDim lstnewStyle(lstStyle.Length - 1)
            wI = -1
            For i = 0 To lstStyle.Length - 1
                MonElt = lstStyle(i)
                ' Entries returned as Nothing are left out of the dialog's list.
                If MonElt IsNot Nothing Then
                    wI += 1
                    wf.LstStyles.Items.Add(lstStyle(i))
                End If
            Next
            ' Yes means styles may have changed, so the tree is rebuilt.
            If wf.ShowDialog() = Windows.Forms.DialogResult.Yes Then
                Charger()
            End If
            wf.Dispose()
        End If
    End Sub

    Private Sub btnActualiser_Click(sender As Object, e As EventArgs) Handles btnActualiser.Click
        Charger()
    End Sub

    Private Sub btnMenuStyle_Click(sender As Object, e As EventArgs) Handles btnMenuStyle.Click, btnMenuStyle.MouseHover
        gwNewRao.AfficherMenuStyle()
    End Sub

    Public Sub UpdateSelectedStyle()
        If Me.Visible Then
            ' Works only when the flag is 1; the flag is cleared below only while the tab is
            ' visible, so a hidden tab keeps the request pending.
            If (gUpdateStyleList = 1) Then
                Try
                    Dim lstStyle() As String
                    Dim i As Integer
                    Dim j As Integer

                    ' Clears all marks first so styles no longer in the selection lose their
                    ' highlight.
                    For j = 0 To TrStyle.Nodes.Count - 1
                        TrStyle.Nodes(j).Tag = 0
                    Next

                    lstStyle = gMonWord.Application.Run("GetSelectionStyles")
                    For i = 0 To lstStyle.Length - 1
                        If lstStyle(i) IsNot Nothing Then
                            For j = 0 To TrStyle.Nodes.Count - 1
                                If (TrStyle.Nodes(j).Text = lstStyle(i)) Then
                                    TrStyle.Nodes(j).Tag = 1
                                End If
                            Next
                        End If
                    Next

                Catch ex As Exception
                End Try
                ' Repaints so DrawNode picks up the new Tag values, even if the lookup failed.
                TrStyle.Update()
                TrStyle.Refresh()
            End If
            gUpdateStyleList = 0
        End If
    End Sub

    Private Sub TrStyle_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles TrStyle.DrawNode
        ' Marked nodes are drawn inverted, with the tree's background color as text on a fixed
        ' blue fill.
        If (e.Node.Tag = 1) Then
            Using fond As New SolidBrush(Color.FromArgb(0, 120, 215)), texte As New SolidBrush(TrStyle.BackColor)
                e.Graphics.FillRectangle(fond, e.Bounds)
                e.Graphics.DrawString(e.Node.Text, TrStyle.Font, texte, e.Bounds.Left, e.Bounds.Top)
            End Using
        Else
            Using fond As New SolidBrush(TrStyle.BackColor), texte As New SolidBrush(TrStyle.ForeColor)
                e.Graphics.FillRectangle(fond, e.Bounds)
                e.Graphics.DrawString(e.Node.Text, TrStyle.Font, texte, e.Bounds.Left, e.Bounds.Top)
            End Using
        End If
    End Sub

End Class
