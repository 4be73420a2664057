Namespace Authentic.Notariat

    ''' <summary>
    ''' Un dossier client de l'étude, rangé dans un container du serveur de fichiers ; il regroupe des sous-dossiers, qui rangent les actes.
    ''' </summary>
    Public Class Dossier

        ''' <param name="pContainer">Le container du serveur qui range le dossier ("Container1").</param>
        ''' <param name="pNom">Le répertoire du dossier dans son container ("Dossier2").</param>
        Public Sub New(ByVal pContainer As String, ByVal pNom As String)
            Container = pContainer
            Nom = pNom
        End Sub

        Public ReadOnly Property Container As String

        Public ReadOnly Property Nom As String

        Public ReadOnly Property SousDossiers As New List(Of SousDossier)

        ''' <summary>"\Container1\Dossier2\".</summary>
        Public ReadOnly Property CheminComplet As String
            Get
                Return "\" & Container & "\" & Nom & "\"
            End Get
        End Property

        ''' <summary>Rattache le sous-dossier à ce dossier (une fois).</summary>
        Public Sub AddSousDossier(ByVal pSousDossier As SousDossier)
            pSousDossier.Dossier = Me
            If Not SousDossiers.Contains(pSousDossier) Then SousDossiers.Add(pSousDossier)
        End Sub

    End Class

End Namespace
