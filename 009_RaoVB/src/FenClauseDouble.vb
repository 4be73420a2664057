' A dialog that lists duplicated clause entries and lets the user pick, for each one, an action
' code from 1 to 6, then applies those choices to the active Word document through gMonWord. The
' constructor drops entries ending in "-." and builds three parallel arrays, and every entry
' starts with action 1. Choosing a row pulls both occurrences' RTF through a Word macro and the
' clipboard into two preview boxes, and the third box previews the chosen action. The shared
' global gRetBeforeClose carries each confirm dialog's answer: 0 means undecided, 6 applies the
' actions and 7 closes without applying.
Imports Common.Logging

Public Class FenClauseDouble
    Private Shared log As ILog = LogManager.GetLogger(GetType(FenClauseDouble))

    ''' <summary>
    ''' Used as two bit flags: 1 is set once clause 1 is copied into RtbResu and 2 once clause 2 is;
    ''' for example 0 becomes 1 after copy 1, then 3 after copy 2.
    ''' </summary>
    Private m_NumClauseSelect As Integer = 0

    Private m_clause As String
    Public Property Clause() As String
        Get
            Return m_clause
        End Get
        Set(ByVal value As String)
            m_clause = value
        End Set
    End Property
    Public Property NumClauseSelect() As Integer
        Get
            Return m_NumClauseSelect
        End Get
        Set(ByVal value As Integer)
            m_NumClauseSelect = value
        End Set
    End Property
    Private m_clause1 As String
    Private m_clause2 As String
    ''' <summary>
    ''' These three arrays stay the same length, and index i in each matches row i of LstDouble; a
    ''' bound of -1 makes them start empty.
    ''' </summary>
    Public m_TabClause(-1) As String
    Public m_TabClauseNb(-1) As Integer
    ''' <summary>
    ''' Holds each entry's action code: 1 first occurrence, 2 second, 3 both, 4 none, 5 rebuild, 6
    ''' ignore, matching the labels set by the RbChoix handlers.
    ''' </summary>
    Public m_TabClauseAction(-1) As Integer

    Public Sub New(ByVal TabClauseDouble() As String, ByVal TabClauseDoubleNb() As Integer)
        InitializeComponent()

        'récupération du tableau
        Dim i As Integer

        ' TabClauseDoubleNb is read with the same index, so it must be at least as long as
        ' TabClauseDouble.
        For i = 0 To TabClauseDouble.Length - 1

            If Not TabClauseDouble(i).EndsWith("-.") Then
                ' Each kept entry grows all three arrays by one: a length of n becomes an upper
                ' bound of n, so the new slot is at Length - 1.
                ReDim Preserve m_TabClause(m_TabClause.Length)
                ReDim Preserve m_TabClauseNb(m_TabClauseNb.Length)
                ReDim Preserve m_TabClauseAction(m_TabClauseAction.Length)
                m_TabClause(m_TabClause.Length - 1) = TabClauseDouble(i)
                m_TabClauseNb(m_TabClauseNb.Length - 1) = TabClauseDoubleNb(i)
                m_TabClauseAction(m_TabClauseAction.Length - 1) = 1
            End If
        Next
    End Sub

    Private Sub FenClauseDouble_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Resetting to 0 marks the form as undecided, so closing it runs the confirmation in
        ' FenClauseDouble_Closing.
        gRetBeforeClose = 0

        LstDouble.Items.Clear()
        Dim i As Integer
        For i = 0 To m_TabClause.Length - 1
            'nettoyage des noms de clauses
            Dim NomClause As String = m_TabClause(i).Substring(m_TabClause(i).IndexOf("\") + 3).Replace("\", ":")
            Dim nv As New ListViewItem(NomClause)
            nv.SubItems.Add("Première occurence")
            LstDouble.Items.Add(nv)
        Next
        ' Needs at least one entry to survive the constructor's filter, because item 0 must exist;
        ' selecting it fires LstDouble_SelectedIndexChanged, which loads the first previews.
        LstDouble.Items(0).Selected = True

    End Sub

    Private Sub BtOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtOk.Click
        'vérif que l'utilisateur a bien coché quelque chose dans la liste double

        Dim i As Integer
        Dim NbD0 As Integer = 0
        Dim NbD1 As Integer = 0
        Dim NbD2 As Integer = 0
        Dim NbD3 As Integer = 0

        ' Codes 1 to 3 are all counted as processed, while 4, 5 and 6 each get their own count in
        ' the summary message.
        For i = 0 To m_TabClause.Length - 1

            Select Case m_TabClauseAction(i)
                Case 1
                    NbD0 += 1
                Case 2
                    NbD0 += 1
                Case 3
                    NbD0 += 1
                Case 4
                    NbD1 += 1
                Case 5
                    NbD2 += 1
                Case 6
                    NbD3 += 1
            End Select
        Next

        Dim StrMsg As String = ""
        StrMsg = NbD0 & " doublons vont être traités," & vbCrLf & NbD1 & " doublons vont être effacés," & vbCrLf & NbD2 & " doublons vont être reconstruits," & vbCrLf & "et " & NbD3 & " doublons vont être ignorés."
        Dim Mcdt As New MsgClauseDoubleTraite(StrMsg, 1)
        Mcdt.ShowDialog()
        Mcdt.Dispose()

        ' The summary dialog (mode 1) reports its answer through gRetBeforeClose, and only the
        ' value 6 applies the actions.
        If gRetBeforeClose = 6 Then
            For i = 0 To m_TabClauseAction.Length - 1
                ' An entry is read as name-occurrence-rest: "Titre-2-x" gives nom "Titre" and occ
                ' "2"; CInt(occ) below throws if that middle part is not numeric.
                Dim nom As String = m_TabClause(i).Substring(0, m_TabClause(i).IndexOf("-"))
                Dim occ As String = m_TabClause(i).Substring(m_TabClause(i).IndexOf("-") + 1)
                occ = occ.Substring(0, occ.IndexOf("-"))

                Select Case m_TabClauseAction(i)
                    Case 1 'effacement de la seconde occurence
                        ' The macro gets the full entry, its occurrence number, and a last
                        ' argument of 1 or 0 that selects which copy it works on.
                        gMonWord.Run("SupprimeClauseNameOcc", m_TabClause(i), CInt(occ), 1)
                    Case 2 'effacement de la première occurence
                        gMonWord.Run("SupprimeClauseNameOcc", m_TabClause(i), CInt(occ), 0)
                    Case 3 'reconstrucition de la clause
                        'copie du contenu des clauses
                        '1. on récupère le contenu de la clause
                        gMonWord.Run("GetContenuClauseOcc", m_TabClause(i), 1)
                        m_clause2 = GetClipRtf()
                        System.Windows.Forms.Application.DoEvents()
                        '3. remplacer au niveau du fichier word
                        NewPosAfterClauseName(gMonWord.ActiveDocument, nom, occ)
                        m_clause2 = RemoveAddinRtf(m_clause2)
                        SetClipRtf(m_clause2)
                        RaoPaste(gMonWord.ActiveDocument.Name, 1, 0)
                    Case 4 'effacement des deux occurences
                        gMonWord.Run("SupprimeClauseNameOcc", m_TabClause(i), CInt(occ), 1)
                        gMonWord.Run("SupprimeClauseNameOcc", m_TabClause(i), CInt(occ), 0)
                        Dim Strclause As String
                        ' Backslashes in the entry are doubled so RTF keeps them as literal text
                        ' inside the ADDIN field instruction; "a\b" becomes "a\\b", and the extra
                        ' "}" closes the group opened by gStrDebClause.
                        Strclause = gStrDebClause & "{\field{\*\fldinst {\v\insrsid8653747  ADDIN " & m_TabClause(i).Replace("\", "\\") & " \\* MERGEFORMAT }}{\fldrslt }}"
                        Strclause = Strclause & "}"
                        SetClipRtf(Strclause)
                        RaoPaste(gMonWord.ActiveDocument.Name, 1, 0)
                    Case 5  'aucune action voulue, on efface les deux occurences
                        ' Code 6 has no case here, so ignored entries leave the document
                        ' untouched.
                        gMonWord.Run("SupprimeClauseNameOcc", m_TabClause(i), CInt(occ), 1)
                        gMonWord.Run("SupprimeClauseNameOcc", m_TabClause(i), CInt(occ), 0)
                End Select
            Next
            ' gRetBeforeClose is 6 at this point, so the Closing handler does not run this method
            ' again.
            Me.Close()
        Else
            ' The cancel dialog (mode 0) answers 7 to close without applying anything; any other
            ' answer resets to 0 and keeps the form open.
            Dim McdtAnnul As New MsgClauseDoubleTraite("", 0)
            McdtAnnul.ShowDialog()
            McdtAnnul.Dispose()
            If gRetBeforeClose = 7 Then
                Me.Close()
                Exit Sub
            Else
                gRetBeforeClose = 0
            End If
        End If
    End Sub


    Private Sub BtAnnuler_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtAnnuler.Click
        Dim Mcdt As New MsgClauseDoubleTraite("", 0)
        Mcdt.ShowDialog()
        Mcdt.Dispose()
        ' Same cancel flow as in BtOk_Click, without the summary step.
        If gRetBeforeClose = 7 Then Me.Close() Else gRetBeforeClose = 0

    End Sub

    Private Sub BtCopieClause1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_NumClauseSelect Mod 2 = 0 Then
            RtbResu.SelectedRtf = RtbClause1.Rtf
            m_NumClauseSelect += 1
        End If
    End Sub

    Private Sub BtCopieClause2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Integer division by 2 is 0 only while the value is below 2, that is while clause 2 has
        ' not been copied yet.
        If m_NumClauseSelect \ 2 = 0 Then
            RtbResu.SelectedRtf = RtbClause2.Rtf
            m_NumClauseSelect += 2
        End If
    End Sub

    Private Sub LstDouble_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LstDouble.SelectedIndexChanged
        If LstDouble.SelectedIndices.Count > 0 Then
            ' Each fetch overwrites the clipboard, so the RTF is read right after its macro call
            ' and before the next one runs.
            gMonWord.Run("GetContenuClauseOcc", m_TabClause(LstDouble.SelectedIndices(0)), 0)
            m_clause1 = GetClipRtf()
            System.Windows.Forms.Application.DoEvents()
            gMonWord.Run("GetContenuClauseOcc", m_TabClause(LstDouble.SelectedIndices(0)), 1)
            m_clause2 = GetClipRtf()
            System.Windows.Forms.Application.DoEvents()
            RtbClause1.Rtf = RemoveVarRtf(m_clause1, "")
            RtbClause2.Rtf = RemoveVarRtf(m_clause2, "")
            RtbResu.Clear()
            ' Codes 4 to 6 leave the preview empty; code 3 inserts clause 1 and then clause 2 at
            ' the caret, one after the other.
            Select Case m_TabClauseAction(LstDouble.SelectedIndices(0))
                Case 1
                    RtbResu.SelectedRtf = RtbClause1.Rtf
                Case 2
                    RtbResu.SelectedRtf = RtbClause2.Rtf
                Case 3
                    RtbResu.SelectedRtf = RtbClause1.Rtf
                    RtbResu.SelectedRtf = RtbClause2.Rtf
                Case 4
                Case 5
                Case 6
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The six RbChoix handlers take no arguments and are called from the context-menu items; each
    ''' one acts only when the code actually changes, then updates the label in column 1 and
    ''' rebuilds the preview.
    ''' </summary>
    Private Sub RbChoix1_CheckedChanged()
        If LstDouble.SelectedIndices.Count > 0 Then
            If m_TabClauseAction(LstDouble.SelectedIndices(0)) <> 1 Then
                m_TabClauseAction(LstDouble.SelectedIndices(0)) = 1
                LstDouble.SelectedItems(0).SubItems(1).Text = "Première occurence"
                RtbResu.Clear()
                RtbResu.SelectedRtf = RtbClause1.Rtf
            End If
        End If
    End Sub

    Private Sub RbChoix2_CheckedChanged()
        If LstDouble.SelectedIndices.Count > 0 Then
            If m_TabClauseAction(LstDouble.SelectedIndices(0)) <> 2 Then
                m_TabClauseAction(LstDouble.SelectedIndices(0)) = 2
                LstDouble.SelectedItems(0).SubItems(1).Text = "Deuxième occurence"
                RtbResu.Clear()
                RtbResu.SelectedRtf = RtbClause2.Rtf
            End If
        End If
    End Sub

    Private Sub RbChoix3_CheckedChanged()
        If LstDouble.SelectedIndices.Count > 0 Then
            If m_TabClauseAction(LstDouble.SelectedIndices(0)) <> 3 Then
                m_TabClauseAction(LstDouble.SelectedIndices(0)) = 3
                LstDouble.SelectedItems(0).SubItems(1).Text = "Les deux occurences"
                RtbResu.Clear()
                RtbResu.SelectedRtf = RtbClause1.Rtf
                RtbResu.SelectedRtf = RtbClause2.Rtf
            End If
        End If
    End Sub

    ''' <summary>
    ''' Codes 4, 5 and 6 only clear the preview, because none of them keeps an occurrence's text.
    ''' </summary>
    Private Sub RbChoix4_CheckedChanged()
        If LstDouble.SelectedIndices.Count > 0 Then
            If m_TabClauseAction(LstDouble.SelectedIndices(0)) <> 4 Then
                m_TabClauseAction(LstDouble.SelectedIndices(0)) = 4
                LstDouble.SelectedItems(0).SubItems(1).Text = "Aucune occurence"
                RtbResu.Clear()
            End If
        End If
    End Sub

    Private Sub RbChoix5_CheckedChanged()
        If LstDouble.SelectedIndices.Count > 0 Then
            If m_TabClauseAction(LstDouble.SelectedIndices(0)) <> 5 Then
                m_TabClauseAction(LstDouble.SelectedIndices(0)) = 5
                LstDouble.SelectedItems(0).SubItems(1).Text = "Reconstruire"
                RtbResu.Clear()
            End If
        End If
    End Sub

    Private Sub RbChoix6_CheckedChanged()
        If LstDouble.SelectedIndices.Count > 0 Then
            If m_TabClauseAction(LstDouble.SelectedIndices(0)) <> 6 Then
                m_TabClauseAction(LstDouble.SelectedIndices(0)) = 6
                LstDouble.SelectedItems(0).SubItems(1).Text = "Ignorer"
                RtbResu.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selection up one row and does nothing on the first row; PbSuivant_Click does the
    ''' same in the other direction and stops at the last row.
    ''' </summary>
    Private Sub PbPrecedent_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If LstDouble.SelectedIndices.Count > 0 Then
            If LstDouble.SelectedIndices(0) > 0 Then
                LstDouble.Items(LstDouble.SelectedIndices(0) - 1).Selected = True
            End If
        End If
    End Sub

    Private Sub PbSuivant_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If LstDouble.SelectedIndices.Count > 0 Then
            If LstDouble.SelectedIndices(0) < LstDouble.Items.Count - 1 Then
                LstDouble.Items(LstDouble.SelectedIndices(0) + 1).Selected = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' If no choice has been made, closing runs the whole confirmation flow, and the close is
    ''' cancelled when that flow leaves gRetBeforeClose at 0.
    ''' </summary>
    Private Sub FenClauseDouble_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If gRetBeforeClose = 0 Then
            Me.BtOk_Click(Nothing, New System.EventArgs)
            If gRetBeforeClose = 0 Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Holds the last clicked row index; the first click on a row only records it, and a second
    ''' click on the same row opens the action menu.
    ''' </summary>
    Private gLastSelect As Integer = -1
    Private Sub LstDouble_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LstDouble.MouseDown
        Dim MaLigneClickee As ListViewItem = LstDouble.GetItemAt(e.Location.X, e.Location.Y)
        If Not MaLigneClickee Is Nothing Then
            If MaLigneClickee.Index <> gLastSelect Then
                gLastSelect = MaLigneClickee.Index
            Else

                ' Places the menu just right of column 0, at the clicked row's height, in form
                ' coordinates that are then converted to screen coordinates.
                Dim screen As Point = New Point(LstDouble.Location.X + LstDouble.Columns(0).Width + 12, _
                                                LstDouble.Location.Y + MaLigneClickee.Position.Y + 2)
                screen = Me.PointToScreen(screen)
                CmsLstDouble.Show(screen)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each menu item maps to the RbChoix handler with the same action code, from 1 for the first
    ''' item to 6 for Ignorer.
    ''' </summary>
    Private Sub PremièreOccurenceToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PremièreOccurenceToolStripMenuItem.Click
        RbChoix1_CheckedChanged()
    End Sub

    Private Sub DeuxièmeOccurenceToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeuxièmeOccurenceToolStripMenuItem.Click
        RbChoix2_CheckedChanged()
    End Sub

    Private Sub LesDeuxOccurencesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LesDeuxOccurencesToolStripMenuItem.Click
        RbChoix3_CheckedChanged()
    End Sub

    Private Sub EffacerToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EffacerToolStripMenuItem.Click
        RbChoix4_CheckedChanged()
    End Sub

    Private Sub ReconstruireToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReconstruireToolStripMenuItem.Click
        RbChoix5_CheckedChanged()
    End Sub

    Private Sub IgnorerToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles IgnorerToolStripMenuItem.Click
        RbChoix6_CheckedChanged()
    End Sub

    ''' <summary>
    ''' Only column 1 of a real row is drawn by hand: its text, then the RaoPuceBas image 15 pixels
    ''' from the right edge and 5 pixels down; every other cell and the headers use default drawing.
    ''' </summary>
    Private Sub LstDouble_DrawSubItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewSubItemEventArgs) Handles LstDouble.DrawSubItem
        e.DrawDefault = True
        If e.ColumnIndex = 1 Then
            If Not e.ItemIndex < 0 Then
                e.DrawDefault = False
                e.DrawText()
                e.Graphics.DrawImage(My.Resources.RaoPuceBas, New Point(e.Bounds.X + e.Bounds.Width - 15, e.Bounds.Y + 5))
            End If
        End If
    End Sub

    Private Sub LstDouble_DrawColumnHeader(ByVal sender As Object, _
                                           ByVal e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles LstDouble.DrawColumnHeader

        e.DrawDefault = True
    End Sub
End Class
