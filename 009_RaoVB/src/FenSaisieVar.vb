' Hosts the variable-entry tab: loading calls its Charger, Activer selects the first listed
' variable, and closing clears the global gwDialVar.
Imports System.Windows.Forms
Public Class FenSaisieVar
    Private Shared log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(FenSaisieVar))

    Private Sub FenSaisieVar_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        gwDialVar = Nothing
    End Sub

    Private Sub FenSaisieVar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ongletSaisieVar.Charger()
    End Sub

    ''' <summary>
    ''' Does nothing when the variable list is empty.
    ''' </summary>
    Public Sub Activer()
        If ongletSaisieVar.lvListeVariables.Items.Count > 0 Then
            ongletSaisieVar.lvListeVariables.Items.Item(0).Selected = True
        End If
    End Sub
End Class
