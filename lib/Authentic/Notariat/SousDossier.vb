Namespace Authentic.Notariat

    ''' <summary>
    ''' Un sous-dossier d'un dossier client : le répertoire qui range les fichiers d'un acte.
    ''' </summary>
    Public Class SousDossier

        ''' <param name="pNom">Le répertoire du sous-dossier dans son dossier ("Sous3").</param>
        Public Sub New(ByVal pNom As String)
            Nom = pNom
        End Sub

        Public ReadOnly Property Nom As String

        ''' <summary>Le dossier qui le contient, posé par Dossier.AddSousDossier.</summary>
        Public Property Dossier As Dossier

        ''' <summary>"\Container1\Dossier2\Sous3\" ; "\Sous3\" tant qu'il n'est rattaché à aucun dossier.</summary>
        Public ReadOnly Property CheminComplet As String
            Get
                If Dossier Is Nothing Then Return "\" & Nom & "\"
                Return Dossier.CheminComplet & Nom & "\"
            End Get
        End Property

    End Class

End Namespace
