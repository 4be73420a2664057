' Provides an owner-drawn list box whose rows grow in height to fit wrapped text, plus a picture
' box used as a gradient title bar. Each list item is a tab-separated string whose first field
' starts with a flag character: "O" draws a magnifier image in the left margin, and the rest of
' the field is the text. OnMeasureItem sizes rows from the stored list width, and AdjustListe
' re-adds every item when the client width changes so the rows are measured again. The mouse
' handlers repaint rows directly through OwnerDrawItem to underline the row under the pointer. A
' nested multiline text box, hidden at construction and linked back to the list, writes edited
' text into the item at its index on Enter or on loss of focus.
Imports Common.Logging
Imports Authentic.Utile

Public Class NewCtrlRao
    Inherits ListBox
    Private Const KTAILLEPOLICE As Integer = 10
    ''' <summary>
    ''' Pixels kept free at the left of each row for the magnifier image; OnMouseUp also uses it as
    ''' the x limit below which a click counts as a click on the image.
    ''' </summary>
    Private Const KMARGETEXTE As Integer = 20
    Private Shared log As ILog = LogManager.GetLogger(GetType(NewCtrlRao))
    ''' <summary>
    ''' When this is 1, OwnerDrawItem paints nothing at all, not even the background; any other
    ''' value lets drawing proceed.
    ''' </summary>
    Private m_NoUpdate As Integer = 0
    Public Property NoUpdate() As Integer
        Get
            Return m_NoUpdate
        End Get
        Set(ByVal value As Integer)
            m_NoUpdate = value
        End Set
    End Property
    ''' <summary>
    ''' Index of the row last drawn as hovered by OnMouseMove; -1 means no row needs to be restored.
    ''' </summary>
    Private m_LastItem As Integer = -1
    Public Property LastItem As Integer
        Get
            Return m_LastItem
        End Get
        Set(value As Integer)
            m_LastItem = value
        End Set
    End Property

    ''' <summary>
    ''' When False, hovered and clicked rows keep the regular font instead of being underlined; the
    ''' constructor sets it to True.
    ''' </summary>
    Private m_SelectOnMove As Boolean
    Public Property SelectOnMove() As Boolean
        Get
            Return m_SelectOnMove
        End Get
        Set(ByVal value As Boolean)
            m_SelectOnMove = value
        End Set
    End Property
    ''' <summary>
    ''' Rewritten on each mouse-up: the index under the pointer when the click lands in the image
    ''' margin, otherwise -1.
    ''' </summary>
    Private m_ClickOnImage As Integer
    Public ReadOnly Property ClickOnImage() As Object
        Get
            Return m_ClickOnImage
        End Get
    End Property
    ''' <summary>
    ''' Index of a single-field row drawn in red, with -1 turning this off. It starts at 0, so row 0
    ''' is red until it is set, and the setter calls Refresh so the change shows at once.
    ''' </summary>
    Private m_ItemToShow As Integer
    Public Property ItemToShow() As Integer
        Get
            Return m_ItemToShow
        End Get
        Set(ByVal value As Integer)
            m_ItemToShow = value
            Refresh()
        End Set
    End Property

    Public Sub New()
        ' Variable owner draw makes the list ask OnMeasureItem for each item's height and leaves
        ' all painting to OnDrawItem.
        Me.DrawMode = DrawMode.OwnerDrawVariable
        m_SelectOnMove = True
        tbox.Hide()
        ' The editor box needs this back-reference to write committed text into the list's items.
        tbox.mllb = Me
        Me.Controls.Add(tbox)

        ' This width is what OnMeasureItem wraps text against, and AdjustListe compares it with
        ' the current client width.
        m_ListeWidth = Me.Width
    End Sub
    Private m_ListeWidth As Integer
    Public Property ListeWidth As Integer
        Get
            Return m_ListeWidth
        End Get
        Set(value As Integer)
            m_ListeWidth = value
        End Set
    End Property
    ' Ajuste le contrôle en hauteur suivant la longueur du texte à afficher
    ' n'agit que pendant l'affichage du volet
    ' seulement si on a changé la taille du volet ( lors du redimensionnement )
    Public Sub AdjustListe()
        ' Heights in variable mode are measured when items are added, so clearing the list and
        ' adding the same strings back is what makes the rows fit a new width.
        If Not m_ListeWidth = Me.ClientRectangle.Width Then
            If Me.Items.Count > 0 Then
                Dim sitems() As String
                Dim idx As Integer
                For idx = 0 To Me.Items.Count - 1
                    ReDim Preserve sitems(idx)
                    sitems(idx) = CStr(Me.Items.Item(idx))
                Next
                ' The width must be stored before the items go back in, because OnMeasureItem
                ' reads m_ListeWidth and not the control's current width.
                m_ListeWidth = Me.ClientRectangle.Width
                Me.Items.Clear()
                For idx = 0 To sitems.Length - 1
                    Me.Items.Add(sitems(idx))
                Next
            End If
        End If
    End Sub
    ' mesure de la taille de chaque item en hauteur suivant la longueur de texte à afficher
    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        ' Measurement can be requested for an index outside the current items, so both bounds are
        ' checked before reading the item.
        If Me.Items.Count > e.Index Then
            If e.Index > -1 Then
                ' Text wraps at the stored width less the icon margin. For example, with a width
                ' of 200, text wraps within 180 px, and a measured height of 32.4 gives CInt 32
                ' and an ItemHeight of 37.
                Dim lwidth As Integer = m_ListeWidth
                Dim sline() As String, size As SizeF
                Dim fa As Font
                Dim ih As Integer
                fa = New Font("VERDANA", 10, FontStyle.Regular)
                Dim lmargin As Integer = KMARGETEXTE ' marge pour l'icone
                sline = StringEx.Split(Me.Items.Item(e.Index).ToString(), vbTab, StringSplitOptions.None)
                ' A single field is measured on its own. With more fields, the first field is
                ' measured, and the third field's height is added only when the second field is
                ' "0".
                If UBound(sline) = 0 Then
                    ' un seul paramètre
                    size = e.Graphics.MeasureString(sline(0), fa, lwidth - lmargin)
                    ih = CInt(size.Height)
                    e.ItemHeight = CInt(ih) + 5 ' marge blanche au-dessus et en-dessous
                    e.ItemWidth = lwidth
                Else
                    Dim fb As New Font("VERDANA", 10, FontStyle.Regular)

                    size = e.Graphics.MeasureString(sline(0), fb, lwidth - lmargin)
                    ih = CInt(size.Height)
                    If sline(1) = "0" Then
                        ' deux paramètres affichés s'ils sont différents
                        size = e.Graphics.MeasureString(sline(2), fa, lwidth - lmargin)
                        ih = ih + CInt(size.Height)
                    End If
                    e.ItemHeight = CInt(ih) + 5 ' marge blanche au-dessus et en-dessous
                    e.ItemWidth = lwidth
                    fb.Dispose()
                End If
                fa.Dispose()
            End If
        End If
    End Sub
    ' fonction d'affichage d'un item dans la liste
    Private Sub OwnerDrawItem(ByRef aGraph As Graphics, ByVal aIndex As Integer, ByVal aUnderline As Boolean, ByVal aIdxSel As Integer)
        Dim lline() As String
        Dim fa As New Font("VERDANA", 10, FontStyle.Regular), fb As New Font("VERDANA", 10, FontStyle.Underline), fa1 As Font
        Dim rect As Rectangle ' taille originale du rectangle contenant le texte
        Dim rpos As Point ' position nouvelle du texte
        Dim rsize As Size ' taille nouveau du rectangle contenant le texte
        Dim si As SizeF
        Dim a As Boolean = False
        ' NoUpdate lets callers stop every direct repaint from the mouse handlers and OnDrawItem.
        If Not (m_NoUpdate = 1) Then
            Dim lWidth As Integer = m_ListeWidth
            If aIndex >= 0 And aIndex < Items.Count Then
                rect = Me.GetItemRectangle(aIndex) ' avec les marges
                ' The row rectangle is widened or narrowed to the stored list width so that
                ' drawing matches what OnMeasureItem measured.
                rect.Width = lWidth
                ' Filling the background first erases a previous underline or colour before the
                ' row is drawn again.
                Using lBackBrush As New SolidBrush(Me.BackColor)
                    aGraph.FillRectangle(lBackBrush, rect)
                End Using
                lline = StringEx.Split(Me.Items.Item(aIndex).ToString(), vbTab, StringSplitOptions.None)
                ' The flag character of the first field decides whether the magnifier is drawn in
                ' the left margin.
                If Mid(lline(0), 1, 1) = "O" Then
                    aGraph.DrawImage(My.Resources.LoupeRao, rect.Left + 2, rect.Top)
                End If
                ' Décalage des items pour laisser une place libre à gauche ( utilisé pour afficher la loupe)
                rpos.X = rect.Location.X + KMARGETEXTE
                rpos.Y = rect.Location.Y
                rsize.Width = rect.Width - KMARGETEXTE
                rsize.Height = rect.Height
                rect.Location = rpos
                rect.Size = rsize
                fa1 = fa
                ' An underline is used only when the caller asks for it and SelectOnMove is on.
                If aUnderline And m_SelectOnMove Then fa1 = fb
                ' Text is drawn only for single-field rows; rows with more fields get just the
                ' background and the image.
                If UBound(lline) = 0 Then
                    ' un seul paramètre
                    If Not m_ItemToShow = -1 And aIndex = m_ItemToShow Then
                        ' Substring(1) drops the flag character, and the row chosen by ItemToShow
                        ' is drawn in red.
                        aGraph.DrawString(lline(0).Substring(1), fa1, Brushes.Red, rect)
                    Else
                        aGraph.DrawString(lline(0).Substring(1), fa1, Brushes.Black, rect)
                    End If
                End If
            End If
        End If
        fa.Dispose()
        fb.Dispose()
    End Sub
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' A non-null Site means the control is hosted by a designer, where nothing is painted.
        If Me.Site IsNot Nothing Then
            Return
        End If
        If e.Index > -1 Then
            Dim lo As Integer = -1
            If Me.SelectedIndices.Count > 0 Then
                Try
                    lo = Me.SelectedIndices.Item(0)
                Catch
                    lo = -1
                End Try
            End If
            ' A row that holds focus is drawn underlined.
            OwnerDrawItem(e.Graphics, e.Index, ((e.State And DrawItemState.Focus) <> DrawItemState.None), lo)
        End If
    End Sub
    ''' <summary>
    ''' The selected row is repainted without an underline before the base handler moves the
    ''' selection, so the old highlight is cleared.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Dim lo As Integer
        If Me.SelectedIndices.Count > 0 Then
            lo = -1
            ' If reading the selection fails, lo stays -1 and OwnerDrawItem's range check skips
            ' drawing.
            Try
                lo = Me.SelectedIndices.Item(0)
            Catch
            End Try
            Dim g As Graphics = Me.CreateGraphics()
            OwnerDrawItem(g, lo, False, -1)
            g.Dispose()

        End If
        MyBase.OnMouseDown(e)

    End Sub
    Private tbox As New NTextBox
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        Dim lIdx As Integer
        lIdx = Me.IndexFromPoint(e.X, e.Y)
        ' The click position is recorded before the base handler runs, so MouseUp event handlers
        ' raised by the base call already see the new ClickOnImage.
        If e.X < KMARGETEXTE Then
            m_ClickOnImage = lIdx
        Else
            m_ClickOnImage = -1
        End If
        MyBase.OnMouseUp(e)
        ' After the base handler has updated the selection, the selected row is redrawn
        ' underlined.
        If Me.SelectedIndices.Count > 0 Then
            lIdx = Me.SelectedIndices.Item(0)
            Dim g As Graphics = Me.CreateGraphics()
            OwnerDrawItem(g, lIdx, True, Me.SelectedIndices.Item(0))
            g.Dispose()
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        Dim lbedit As Boolean = False
        MyBase.OnKeyDown(e)
        Dim lsel As Integer, lup As Boolean, ldown As Boolean, lempty As Boolean
        Dim ltext As String, rect As Rectangle
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        Dim lo As Integer
        lo = Me.IndexFromPoint(New Point(e.X, e.Y))
        ' Work is done only when the pointer enters a different row, which avoids repainting on
        ' every move.
        If Not (lo = m_LastItem) Then
            Dim nSel As Integer = -1
            ' The selection is read only while no mouse button is held.
            If Me.SelectedIndices.Count > 0 And e.Button = Windows.Forms.MouseButtons.None Then
                nSel = Me.SelectedIndices.Item(0)
            End If
            Dim g As Graphics = Me.CreateGraphics()
            ' The previously hovered row is restored first, and then the new one is underlined;
            ' when lo is -1, OwnerDrawItem draws nothing for it.
            If Not (m_LastItem = -1) Then
                OwnerDrawItem(g, m_LastItem, False, nSel)
            End If
            OwnerDrawItem(g, lo, True, nSel)
            g.Dispose()
            m_LastItem = lo
        End If

    End Sub


    ''' <summary>
    ''' Multiline text box used to edit one list item in place; it writes back through mllb at the
    ''' item position held in index.
    ''' </summary>
    Public Class NTextBox
        Inherits TextBox
        Public mllb As NewCtrlRao
        Public index As Integer = -1

        ''' <summary>
        ''' Set when Enter on blank text has already shown the message, so that the loss of focus
        ''' caused by the message box does not show it a second time.
        ''' </summary>
        Private errshown As Boolean = False
        ''' <summary>
        ''' After a blank Enter, the next key-up empties the box.
        ''' </summary>
        Private brementer As Boolean = False
        Public Sub New()
            MyBase.New()
            Me.Multiline = True
            Me.ScrollBars = ScrollBars.Vertical
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
            If brementer Then
                Me.Text = ""
                brementer = False
            End If
            MyBase.OnKeyUp(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            ' The Enter key code and the carriage-return character have the same value, so the
            ' pressed character can be compared with Keys.Enter.
            If AscW(e.KeyChar) = Keys.Enter Then
                If Me.Text.Trim() = "" Then
                    errshown = True
                    brementer = True
                    MessageBox.Show("Cannot enter NULL string as item!", _
                                    "Fatal error!", MessageBoxButtons.OK, _
                                    MessageBoxIcon.Error)
                Else
                    ' commit editing on Enter
                    errshown = False
                    ' The edited text replaces the list item at index, and the editor is hidden
                    ' again.
                    mllb.Items.Item(index) = Me.Text
                    Me.Hide()
                End If
            End If
            ' Escape reloads the item's current text, hides the editor and selects the edited row
            ' again.
            If AscW(e.KeyChar) = Keys.Escape Then
                ' cancel editing : put back the original text
                Me.Text = mllb.Items.Item(index).ToString() ' original content cached here
                Me.Hide()
                mllb.SelectedIndex = index
            End If
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
            ' Blank text is not committed, and the box stays visible; errshown is cleared so the
            ' next blank attempt warns again.
            If Me.Text.Trim() = "" Then
                If Not errshown Then
                    MessageBox.Show("Cannot enter NULL string as item!", _
                                     "Fatal error!", MessageBoxButtons.OK, _
                                     MessageBoxIcon.Error)
                End If
                errshown = False
            Else
                ' commit editing on change of focus
                errshown = False
                ' Losing focus with non-blank text commits the edit in the same way as Enter.
                mllb.Items.Item(index) = Me.Text
                Me.Hide()
            End If
            MyBase.OnLostFocus(e)
        End Sub
    End Class ' NTextBox
End Class
''' <summary>
''' Picture box that shows bold white text on a vertical green gradient and sets its own height from
''' the text.
''' </summary>
Public Class NewRaoLabel
    Inherits PictureBox
    Private Shared log As ILog = LogManager.GetLogger(GetType(NewRaoLabel))
    ''' <summary>
    ''' Lower limit applied to the height computed when Text is set.
    ''' </summary>
    Private m_MinHeight As Integer
    Public Property MinHeight() As Integer
        Get
            Return m_MinHeight
        End Get
        Set(ByVal value As Integer)
            m_MinHeight = value
        End Set
    End Property
    ''' <summary>
    ''' Pixels taken off the right edge when text is wrapped, both when it is measured and when it
    ''' is painted.
    ''' </summary>
    Private m_MargeDroite As Integer = 0
    Public Property MargeDroite() As Integer
        Get
            Return m_MargeDroite
        End Get
        Set(ByVal value As Integer)
            m_MargeDroite = value
        End Set
    End Property
    Private m_Text As String = ""
    Public Overrides Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            Dim invalide As Rectangle, g As Graphics = Me.CreateGraphics(), lFaTitre As New Font("VERDANA", 10, FontStyle.Bold)
            m_Text = value
            ' The text is wrapped at Width less MargeDroite in the same bold font OnPaint uses.
            ' For example, a measured height of 33.6 gives 34 plus 5, which is 39, raised to
            ' MinHeight if that is larger.
            Dim sizf As SizeF = g.MeasureString(value, lFaTitre, Me.Width - MargeDroite)
            Dim lMargin As Integer = 5
            Me.Height = CInt(sizf.Height) + lMargin
            If Me.Height < m_MinHeight Then
                Me.Height = m_MinHeight
            End If
            ' The invalidated area starts at the text origin used by OnPaint, and Update repaints
            ' it at once, before the setter returns.
            invalide.Location = New Point(15, 4)
            invalide.Size = Me.Size
            Me.Invalidate(invalide)
            Me.Update()
            g.Dispose()
            lFaTitre.Dispose()
        End Set
    End Property
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        Dim rect As Rectangle
        rect.Size = Me.Size
        Dim lFaTitre As New Font("VERDANA", 10, FontStyle.Bold)
        ' The gradient runs from top to bottom, from a dark green to a lighter one, over the whole
        ' control.
        Dim lBruxV As New Drawing2D.LinearGradientBrush(rect, Color.FromArgb(56, 84, 0), Color.FromArgb(94, 141, 0), Drawing2D.LinearGradientMode.Vertical)
        pe.Graphics.FillRectangle(lBruxV, rect)
        lBruxV.Dispose()
        ' The text box is offset by (15,4), which matches the area invalidated by the Text setter.
        rect.Location = New Point(15, 4)
        rect.Width = rect.Width - MargeDroite
        pe.Graphics.DrawString(m_Text, lFaTitre, Brushes.White, rect)
        lFaTitre.Dispose()
    End Sub

End Class
