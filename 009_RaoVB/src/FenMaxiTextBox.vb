' A text viewer form that moves the selection between "---" markers in its text box. On load it
' selects the first marker. The Previous and Next buttons and several shortcut keys then step
' backward or forward from the current selection through one shared search routine. Ctrl+P and the
' Close button close the form.
Imports System.Windows.Forms
Imports Authentic.Rao

Public Class FenMaxiTextBox

#Region " variables "

    Private Shared log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(FenMaxiTextBox))

#End Region

#Region " constructeur "

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

    End Sub

#End Region

#Region " Touches de raccourci "

    ''' <summary>
    ''' Maps keys to actions. Because And binds tighter than Or, the forward branch fires on
    ''' PageDown, on Ctrl+Down, or on F3.
    ''' </summary>
    Private Sub tbTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbTextBox.KeyDown
        If e.KeyCode = Keys.P And e.Control Then
            'fermeture sur pression de la touche ctrl + p
            Me.Close()
            ' Marking each handled key stops the text box from also applying its default
            ' behaviour, such as paging or moving the caret.
            e.Handled = True
        ElseIf e.KeyCode = Keys.PageUp Then
            'pression de la touche pageUp
            VarFind3T(False, True)
            e.Handled = True
        ElseIf e.KeyCode = Keys.PageDown Or e.KeyCode = Keys.Down And e.Control _
        Or e.KeyCode = Keys.F3 Then
            'pression de la touche pageDown ou (ctrl + fleche du bas) ou F3
            VarFind3T(False, False)
            e.Handled = True
        End If

    End Sub

#End Region


#Region " click "

    Private Sub BtFermer_Click(sender As System.Object, e As System.EventArgs) Handles BtFermer.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Focus goes back to the text box after a button click so that the new selection is visible
    ''' and the keyboard shortcuts keep working.
    ''' </summary>
    Private Sub btnSuivant_Click(sender As System.Object, e As System.EventArgs) Handles btnSuivant.Click
        VarFind3T(False, False)
        tbTextBox.Focus()
    End Sub
    Private Sub btnPrecedent_Click(sender As System.Object, e As System.EventArgs) Handles btnPrecedent.Click
        VarFind3T(False, True)
        tbTextBox.Focus()
    End Sub

#End Region

#Region " Methodes "


    ''' <summary>
    ''' Selects the next "---" marker and returns whether one was found. When none is found, the
    ''' current selection stays unchanged.
    ''' </summary>
    Private Function VarFind3T(ByVal pAtStart As Boolean, ByVal pVersLeHaut As Boolean) As Boolean
        Dim pos As Integer

        If pAtStart Then
            pos = Me.tbTextBox.Text.IndexOf("---")
        ElseIf pVersLeHaut Then
            ' Backward search scans toward the start of the text from the selection start.
            pos = Me.tbTextBox.Text.LastIndexOf("---", Me.tbTextBox.SelectionStart)
        Else
            ' Forward search begins just past the current selection, so the marker that is already
            ' selected is skipped. For "a---b---", with 1..3 selected, it starts at 4 and selects
            ' 5..7.
            pos = Me.tbTextBox.Text.IndexOf("---", Me.tbTextBox.SelectionStart + Me.tbTextBox.SelectionLength)
        End If

        If pos >= 0 Then
            Me.tbTextBox.Select(pos, 3)
            Return True
        Else
            Return False

        End If

    End Function

#End Region

    Private Sub FenMaxiTextBox_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        VarFind3T(True, False)
        tbTextBox.Focus()
    End Sub
End Class
