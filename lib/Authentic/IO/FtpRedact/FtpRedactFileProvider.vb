Imports Authentic.Utile.IO

Namespace Authentic.IO.FtpRedact

    ''' <summary>
    ''' Les fichiers de rédaction dans le répertoire de travail du poste
    ''' (C:\Pelvimex\Authentic\Fichiers\), chacun sous son nom.
    ''' </summary>
    Public Class FtpRedactFileProvider

        Public Sub New(ByVal pRepertoire As System.IO.DirectoryInfo)
            Repertoire = pRepertoire
        End Sub

        Public ReadOnly Property Repertoire As System.IO.DirectoryInfo

        ''' <summary>Le fichier du répertoire de travail au chemin pNom ("Etiquette.rtf", "Clauses/A/ABC/C.rtf").</summary>
        Public Function GetFichier(ByVal pNom As String) As AutoRefreshFileInfo
            Return New AutoRefreshFileInfo(System.IO.Path.Combine(Repertoire.FullName, pNom.TrimStart("/"c, "\"c)))
        End Function

    End Class

End Namespace
