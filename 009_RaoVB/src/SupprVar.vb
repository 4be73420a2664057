Imports Common.Logging
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Opened by the SUPPRIMERVAR request of the deed: lists the variables stored in the active Word
''' document and deletes the ticked ones.
''' </summary>
Public Class SupprVar

    Private Shared log As ILog = LogManager.GetLogger(GetType(SupprVar))

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub SupprVar_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        clbVariables.Items.Clear()
        For Each lVariable As Word.Variable In gMonWord.ActiveDocument.Variables
            clbVariables.Items.Add(lVariable.Name)
        Next
    End Sub

    Private Sub BtSupprimer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtSupprimer.Click
        If clbVariables.CheckedItems.Count = 0 Then
            MsgRao.ShowOk("Aucune variable sélectionnée.")
            Exit Sub
        End If
        For Each lNom As String In clbVariables.CheckedItems
            WriteTrace("Suppression de la variable " & lNom)
            gMonWord.ActiveDocument.Variables(lNom).Delete()
        Next
        Me.Close()
    End Sub

    Private Sub BtAnnuler_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtAnnuler.Click
        Me.Close()
    End Sub

End Class
