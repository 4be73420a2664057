Imports Common.Logging

Public Class FenBlocageActe

    Private Shared log As ILog = LogManager.GetLogger(GetType(FenBlocageActe))

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fonction permettant d'afficher les informations de Blocage de l'acte
    ''' </summary>
    ''' <param name="pMode">
    ''' Definit sur quel mode l'utilisateur est bloqué
    ''' Mode1 : Lit seulement de force
    ''' Mode 2 : Lecture/Ecriture
    ''' </param>
    ''' <param name="pProfile">
    ''' Nom de l'utilisateur qui a bloqué l'acte
    ''' </param>
    ''' <param name="pPoste">
    ''' Nom du poste sur lequel est effectue
    ''' </param>
    ''' <param name="pLibelle">
    ''' Libelle du poste (qui permet d'identifier le bureau)
    ''' </param>
    Public Sub AfficherInfos(pMode As Integer, pProfile As String, pPoste As String, pLibelle As String)
        lblUtilisateur.Text = pProfile
        lblPoste.Text = pPoste
        ' Mode 1 shows only the OK button, and any other value shows Ouvrir/Abandonner. Both
        ' panels start hidden at the same spot.
        If pMode = 1 Then
            pnlBtnMode1.Visible = True
        Else
            pnlBtnMode2.Visible = True
        End If
    End Sub

    Private Sub BtnAbandonner_Click(sender As System.Object, e As System.EventArgs) Handles BtnAbandonner.Click
        gRetBeforeClose = 6
        Me.Close()
    End Sub

    Private Sub BtnOuvrir_Click(sender As System.Object, e As System.EventArgs) Handles BtnOuvrir.Click
        ' 7 is set only here, and the other buttons leave 6 in gRetBeforeClose.
        gRetBeforeClose = 7
        Me.Close()
    End Sub

    ''' <summary>
    ''' OK records the same code as Abandonner, so acknowledging is treated like abandoning.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        gRetBeforeClose = 6
        Me.Close()
    End Sub

End Class
