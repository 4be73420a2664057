Imports System.ComponentModel

Namespace Authentic.Windows.Forms

    ''' <summary>
    ''' Un panneau qui ne défile que verticalement : les contrôles qui dépassent à droite sont ramenés
    ''' à la largeur visible, de sorte qu'aucune barre horizontale n'apparaît. SuspendDrawing et
    ''' ResumeDrawing encadrent un remplissage pour qu'il ne soit mis en page et redessiné qu'une fois.
    ''' </summary>
    Public Class VerticalScrollPanel
        Inherits System.Windows.Forms.Panel

        Private mSuspensions As Integer

        Public Sub New(ByVal pConteneur As IContainer)
            pConteneur.Add(Me)
        End Sub

        Public Sub SuspendDrawing()
            mSuspensions += 1
            SuspendLayout()
        End Sub

        Public Sub ResumeDrawing()
            If mSuspensions = 0 Then Return
            mSuspensions -= 1
            ResumeLayout(True)
            If mSuspensions = 0 Then Refresh()
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As System.Windows.Forms.LayoutEventArgs)
            Dim lLargeur As Integer = ClientSize.Width
            For Each lControle As System.Windows.Forms.Control In Controls
                If lControle.Right > lLargeur AndAlso lControle.Left < lLargeur Then
                    lControle.Width = lLargeur - lControle.Left
                End If
            Next
            MyBase.OnLayout(e)
        End Sub

    End Class

End Namespace
