''' <summary>
''' Question asked when the deed holds clauses twice: Oui (gRetBeforeClose = 6) opens FenClauseDouble
''' to treat them, Non leaves the deed as it is.
''' </summary>
Public Class MsgClauseDouble
    Inherits MsgRao

    Public Sub New()
        MyBase.New()
        TextMsg = "Des clauses sont présentes en double dans l'acte." & vbCrLf & "Voulez-vous traiter les doublons ?"
        AsBtAnnul = E_BT.JAMAIS
    End Sub

End Class
