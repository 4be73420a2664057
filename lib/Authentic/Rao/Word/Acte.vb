Namespace Authentic.Rao.Word

    ''' <summary>
    ''' L'acte en cours de rédaction dans Word : le document (son Authentic.Word.DocManager) qui le tient.
    ''' </summary>
    Public Class Acte

        ''' <param name="pDocManager">L'Authentic.Word.DocManager du document de l'acte.</param>
        Public Sub New(ByVal pDocManager As Object)
            DocManager = pDocManager
        End Sub

        Public ReadOnly Property DocManager As Object

    End Class

End Namespace
