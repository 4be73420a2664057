Namespace Authentic.Windows.Forms

    ''' <summary>
    ''' Les messages montrés à l'utilisateur : une information (OK) ou une question (Oui / Non).
    ''' </summary>
    Public NotInheritable Class CustomMessageBox

        Public Enum typeMsgBox
            Information
            Question
        End Enum

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Montre pMessage, suivi de pDetail s'il n'est pas vide, sous le titre pTitre ; rend le bouton choisi
        ''' (OK pour une information, Yes ou No pour une question).
        ''' </summary>
        Public Shared Function Afficher(ByVal pMessage As String, ByVal pType As typeMsgBox, ByVal pTitre As String, ByVal pDetail As String) As System.Windows.Forms.DialogResult
            Dim lTexte As String = If(String.IsNullOrEmpty(pDetail), pMessage, pMessage & vbCrLf & vbCrLf & pDetail)
            If pType = typeMsgBox.Question Then
                Return System.Windows.Forms.MessageBox.Show(lTexte, pTitre, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
            End If
            Return System.Windows.Forms.MessageBox.Show(lTexte, pTitre, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        End Function

    End Class

End Namespace
