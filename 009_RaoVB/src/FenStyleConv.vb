' A dialog that swaps one Word style for another: the caller sets OriginalStyle before showing it,
' and a click on a style in LstStyles passes both names to gMonWord.Run under the name
' "ReplaceStyle", then closes the dialog.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Public Class FenStyleConv

    Private _OriginalStyle As String

    Public Property OriginalStyle() As String
        Get
            Return _OriginalStyle
        End Get
        Set(ByVal value As String)
            _OriginalStyle = value
        End Set
    End Property

    Private Sub LstStyles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LstStyles.Click
        Try

            Dim sLaNewStyle As String = CStr(Me.LstStyles.SelectedItem)

            gMonWord.Run("ReplaceStyle", Me.OriginalStyle, sLaNewStyle)


        Catch ex As Exception

        End Try


        ' Errors from the Run call are swallowed, so the caller gets Yes whether or not the
        ' replacement happened.
        Me.DialogResult = Windows.Forms.DialogResult.Yes

        Me.Close()
    End Sub

    Private Sub FenStyleConv_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
