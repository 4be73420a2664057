Imports Common.Logging

''' <summary>
''' Modelling tab of the drafting window, shown before a first drafting: the drafting mode
''' (manual, default answers or sixth sense, one at a time) and the preselection models to apply,
''' which OngletRaoModif.Charger reads.
''' </summary>
Public Class OngletModele

    Private Shared log As ILog = LogManager.GetLogger(GetType(OngletModele))

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Number of the preselection model typed for its box, or -1 when none is typed, which
    ''' OngletRaoModif.Charger reports.
    ''' </summary>
    Public ReadOnly Property gPreselectionsPelvimex() As Integer
        Get
            Return NumeroPreselection(tbPreselectionPelvimex)
        End Get
    End Property

    Public ReadOnly Property gPreselectionsEtude() As Integer
        Get
            Return NumeroPreselection(tbPreselectionEtude)
        End Get
    End Property

    Private Function NumeroPreselection(ByVal pTb As TextBox) As Integer
        Dim lNumero As Integer
        If Integer.TryParse(pTb.Text.Trim, lNumero) Then Return lNumero
        Return -1
    End Function

    ''' <summary>
    ''' Ticking one drafting mode unticks the two others.
    ''' </summary>
    Private Sub cbMode_CheckedChanged(sender As Object, e As EventArgs) Handles cbRedactionManuelle.CheckedChanged, cbChoixDefaut.CheckedChanged, cb6sens.CheckedChanged
        Dim lCoche As CheckBox = CType(sender, CheckBox)
        If Not lCoche.Checked Then Exit Sub
        For Each lMode As CheckBox In New CheckBox() {cbRedactionManuelle, cbChoixDefaut, cb6sens}
            If lMode IsNot lCoche Then lMode.Checked = False
        Next
    End Sub

End Class
