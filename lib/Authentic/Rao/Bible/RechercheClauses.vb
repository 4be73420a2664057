Namespace Authentic.Rao.Bible

    ''' <summary>
    ''' Une recherche de clauses lancée par BibleConsolideeFrtControl.BeginSearch : la suite donnée à OnCompleted
    ''' s'exécute quand elle est finie (tout de suite si elle l'est déjà), avec vrai si elle a été annulée.
    ''' </summary>
    Public Class RechercheClauses

        Private mSuites As New List(Of Action(Of Boolean))
        Private mTerminee As Boolean

        Public Property Clauses As New List(Of Clause)

        Public Property Annulee As Boolean

        Public Sub OnCompleted(ByVal pSuite As Action(Of Boolean))
            If mTerminee Then
                pSuite(Annulee)
            Else
                mSuites.Add(pSuite)
            End If
        End Sub

        Friend Sub Terminer(ByVal pAnnulee As Boolean)
            Annulee = pAnnulee
            mTerminee = True
            For Each lSuite As Action(Of Boolean) In mSuites
                lSuite(pAnnulee)
            Next
            mSuites.Clear()
        End Sub

    End Class

End Namespace
