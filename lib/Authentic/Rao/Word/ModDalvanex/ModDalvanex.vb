Namespace Authentic.Rao.Word.ModDalvanex

    ''' <summary>
    ''' Les modules du complément Word de rédaction pour un document : ModAglae (l'état des styles Aglaé) et ModNewRao
    ''' (les traitements du document de l'acte).
    ''' </summary>
    Public Class ModDalvanex

        ''' <param name="pDocManager">L'Authentic.Word.DocManager du document.</param>
        Public Sub New(ByVal pDocManager As Object)
            DocManager = pDocManager
            ModAglae = New ModAglae
            ModNewRao = New ModNewRao(pDocManager)
        End Sub

        Public ReadOnly Property DocManager As Object

        Public ReadOnly Property ModAglae As ModAglae

        Public ReadOnly Property ModNewRao As ModNewRao

    End Class

End Namespace
