Imports System.IO

Namespace Authentic.Utile

    ''' <summary>
    ''' Lecture et écriture de fichiers entiers.
    ''' </summary>
    Public Class FileHelper

        ''' <summary>Le texte du fichier (UTF-8 ou l'encodage de sa marque d'ordre).</summary>
        Public Shared Function GetFic(ByVal pFichier As FileInfo) As String
            Return File.ReadAllText(pFichier.FullName)
        End Function

        ''' <summary>Écrit les octets dans le fichier, qu'il remplace s'il existe.</summary>
        Public Shared Sub SetFicBytes(ByVal pNomFichier As String, ByVal pOctets As Byte())
            File.WriteAllBytes(pNomFichier, pOctets)
        End Sub

    End Class

End Namespace
