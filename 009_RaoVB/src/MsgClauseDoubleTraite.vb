''' <summary>
''' Questions of FenClauseDouble. Mode 1 shows the summary pMsg of the planned actions and asks to go
''' on: Oui (6) applies them. Mode 0 is asked when the treatment is left: Non (7) closes FenClauseDouble
''' without touching the deed, Oui goes back to the list.
''' </summary>
Public Class MsgClauseDoubleTraite
    Inherits MsgRao

    Public Sub New(ByVal pMsg As String, ByVal pMode As Integer)
        MyBase.New()
        If pMode = 1 Then
            TextMsg = pMsg & vbCrLf & vbCrLf & "Voulez-vous continuer ?"
        Else
            TextMsg = "Les doublons n'ont pas été traités." & vbCrLf & "Voulez-vous revenir au traitement des doublons ?"
        End If
        AsBtAnnul = E_BT.JAMAIS
    End Sub

End Class
