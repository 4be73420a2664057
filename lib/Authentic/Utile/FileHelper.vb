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

        ''' <summary>Le texte du fichier dans l'encodage donné (sa marque d'ordre l'emporte).</summary>
        Public Shared Function GetFic(ByVal pNomFichier As String, ByVal pEncodage As Text.Encoding) As String
            Return File.ReadAllText(pNomFichier, pEncodage)
        End Function

        ''' <summary>Écrit le texte (UTF-8) dans le fichier, qu'il remplace s'il existe.</summary>
        Public Shared Sub SetFic(ByVal pNomFichier As String, ByVal pTexte As String)
            File.WriteAllText(pNomFichier, pTexte)
        End Sub

        ''' <summary>Écrit les octets dans le fichier, qu'il remplace s'il existe.</summary>
        Public Shared Sub SetFicBytes(ByVal pNomFichier As String, ByVal pOctets As Byte())
            File.WriteAllBytes(pNomFichier, pOctets)
        End Sub

        ''' <summary>Le nom de fichier où chaque caractère qu'un nom de fichier Windows refuse devient "_".</summary>
        Public Shared Function CleanFileName(ByVal pNomFichier As String) As String
            Return Text.RegularExpressions.Regex.Replace(pNomFichier, "[\x00-\x1F\\/:*?""<>|]", "_")
        End Function

    End Class

End Namespace
