''' <summary>
''' Fenêtre d'attente partagée par les lectures et les classements de mails (gRaoTermo2). Chaque
''' traitement la termine par Fin, qui la remet à zéro pour le suivant.
''' </summary>
Public Class FormTermo2
    Inherits FormTermo

    ''' <summary>Cache la fenêtre et remet la barre de progression à zéro.</summary>
    Public Sub Fin()
        HideMe()
        ProgressBar1.Value = ProgressBar1.Minimum
    End Sub

End Class
