Imports Common.Logging

Public Class FenAffClause

    Private Shared log As ILog = LogManager.GetLogger(GetType(FenAffClause))

    Private _texteClause As System.Windows.Forms.RichTextBox

    Public Property TexteClause() As String
        Get
            ' Reads the hidden RichTextBox, not the visible editor, so edits made in
            ' RichEditTextClause never come back through this getter.
            Return Me._texteClause.Rtf
        End Get

        Set(ByVal value As String)
            ' The same RTF goes to both the visible editor and the hidden box, so right after a
            ' set, the getter returns exactly the text that was assigned.
            Me.RichEditTextClause.RtfText = value
            Me._texteClause.Rtf = value
        End Set
    End Property


    Public Sub New()

        InitializeComponent()
        ' The hidden box is never added to the form's controls, so the form does not dispose it;
        ' the Disposed handler does that instead.
        _texteClause = New System.Windows.Forms.RichTextBox

    End Sub

    Private Sub FenAffClause_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        If _texteClause IsNot Nothing Then
            _texteClause.Dispose()
        End If

    End Sub

    Private Sub btnFermer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFermer.Click

        ' Close runs first so the closing events fire, and then Dispose releases the form, which
        ' triggers the handler above.
        Me.Close()
        Me.Dispose()

    End Sub

End Class
