Namespace Authentic.Utile

    ''' <summary>Le nom d'un fichier, extension comprise, sans son dossier.</summary>
    Public Class FileName

        Public Sub New(ByVal pNom As String)
            Name = pNom
        End Sub

        Public ReadOnly Property Name As String

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

End Namespace
