Namespace Authentic.Data

    ''' <summary>
    ''' L'étude notariale pour laquelle on travaille ; ses objets (actes, contacts) sont rangés dans son entrepôt.
    ''' </summary>
    Public Class Etude

        ''' <summary>Une étude avec un entrepôt neuf.</summary>
        Public Sub New()
            Me.New(New Entrepot)
        End Sub

        Public Sub New(ByVal pEntrepot As Entrepot)
            Entrepot = pEntrepot
        End Sub

        Public ReadOnly Property Entrepot As Entrepot

    End Class

End Namespace
