''' <summary>
''' Tab button of the drafting window. One button of a row is selected at a time; a click, or
''' Selectionner(True), on a button not yet selected selects it and raises Click, which shows its
''' tab. Selectionner(False) only marks it, for callers that show the tab themselves, and
''' Deselectionner lets the next Selectionner(True) raise Click again.
''' </summary>
Public Class BoutonOnglet
    Inherits System.Windows.Forms.Button

    Private cSelectionne As Boolean = False

    Public Sub New()
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 0
        Font = New Font("Verdana", 9.0!, FontStyle.Bold)
        Cursor = Cursors.Hand
        Deselectionner()
    End Sub

    Public ReadOnly Property Selectionne() As Boolean
        Get
            Return cSelectionne
        End Get
    End Property

    Public Sub Selectionner(ByVal pAfficherOnglet As Boolean)
        If cSelectionne Then Exit Sub
        If Parent IsNot Nothing Then
            For Each lControle As Control In Parent.Controls
                If TypeOf lControle Is BoutonOnglet AndAlso lControle IsNot Me Then CType(lControle, BoutonOnglet).Deselectionner()
            Next
        End If
        cSelectionne = True
        BackColor = ModNewRao.KCouleurFondTitre
        ForeColor = Color.White
        If pAfficherOnglet Then MyBase.OnClick(EventArgs.Empty)
    End Sub

    Public Sub Deselectionner()
        cSelectionne = False
        BackColor = ModNewRao.KCouleurFondPartiePlus
        ForeColor = ModNewRao.KCouleurFontPartiePlus
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Selectionner(True)
    End Sub

End Class
