Imports Common.Logging

''' <summary>
''' Variables tab of the drafting window (and of FenSaisieVar): lists the variables of the active
''' document with their values; the text typed for the selected one is put back into the document
''' on Enter or Valider, and the next variable is selected.
''' </summary>
Public Class OngletVar

    Private Shared log As ILog = LogManager.GetLogger(GetType(OngletVar))

    ''' <summary>
    ''' Name, state, value and id of each variable, in the order of VBGetTabVarFromC; the list rows
    ''' follow the same index.
    ''' </summary>
    Private cTabNomVar() As String
    Private cTabEtatVar() As String
    Private cTabValVar() As String
    Private cTabIdVar() As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Charger()
        lvListeVariables.Items.Clear()
        tbTexteVariable.Text = ""
        VarFromDoc(gMonWord.ActiveDocument.Name, cTabNomVar, cTabEtatVar, cTabValVar, cTabIdVar)
        If cTabNomVar Is Nothing Then Exit Sub
        For i As Integer = 0 To UBound(cTabNomVar)
            lvListeVariables.Items.Add(New ListViewItem(New String() {cTabNomVar(i), cTabValVar(i)}))
        Next
    End Sub

    ''' <summary>
    ''' Moves to the row after the selected one, or back to the first after the last.
    ''' </summary>
    Public Sub SelectionnerSuivante()
        If lvListeVariables.Items.Count = 0 Then Exit Sub
        Dim lIndex As Integer = 0
        If lvListeVariables.SelectedIndices.Count > 0 Then
            lIndex = (lvListeVariables.SelectedIndices(0) + 1) Mod lvListeVariables.Items.Count
        End If
        lvListeVariables.Items(lIndex).Selected = True
        lvListeVariables.Items(lIndex).EnsureVisible()
    End Sub

    Private Sub lvListeVariables_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvListeVariables.SelectedIndexChanged
        If lvListeVariables.SelectedIndices.Count > 0 Then
            tbTexteVariable.Text = cTabValVar(lvListeVariables.SelectedIndices(0))
            tbTexteVariable.SelectAll()
        End If
    End Sub

    Private Sub tbTexteVariable_KeyDown(sender As Object, e As KeyEventArgs) Handles tbTexteVariable.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Valider()
        End If
    End Sub

    Private Sub btnValider_Click(sender As Object, e As EventArgs) Handles btnValider.Click
        Valider()
    End Sub

    ''' <summary>
    ''' Writes the new value of the selected variable into the document the way ModEvt puts values
    ''' back (state 2 through MajDocAfterMonteFic), then goes to the next variable.
    ''' </summary>
    Private Sub Valider()
        If lvListeVariables.SelectedIndices.Count = 0 Then Exit Sub
        Dim i As Integer = lvListeVariables.SelectedIndices(0)
        cTabValVar(i) = tbTexteVariable.Text
        lvListeVariables.Items(i).SubItems(1).Text = tbTexteVariable.Text
        WriteTrace("Modification de la variable " & cTabNomVar(i))
        MajDocAfterMonteFic(gMonWord.ActiveDocument.Name, "", New String() {cTabNomVar(i)}, New String() {"2"},
                            New String() {cTabValVar(i)}, New String() {cTabIdVar(i)}, 1, 0)
        SelectionnerSuivante()
        tbTexteVariable.Focus()
    End Sub

End Class
