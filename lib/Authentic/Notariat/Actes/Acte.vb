Namespace Authentic.Notariat.Actes

    ''' <summary>
    ''' Un acte notarié : son identifiant, sa nature, le sous-dossier du dossier client qui le range et sa date de signature.
    ''' </summary>
    Public Class Acte

        Public Sub New(ByVal pId As String)
            Id = pId
        End Sub

        Public ReadOnly Property Id As String

        Public Property Nature As New NatureActe

        ''' <summary>Le sous-dossier qui range l'acte ; le dossier le rattache par Dossier.AddSousDossier.</summary>
        Public Property SousDossier As SousDossier

        ''' <summary>Vide tant que l'acte n'est pas signé.</summary>
        Public Property DateSignature As Date?

        ''' <summary>Le chemin du sous-dossier sur le serveur de fichiers ("\Container1\Dossier2\Sous3\"), Nothing sans sous-dossier.</summary>
        Public ReadOnly Property CheminCompletSousDossier As String
            Get
                Return SousDossier?.CheminComplet
            End Get
        End Property

    End Class

End Namespace
