Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports Authentic.Utile.IO

Namespace Authentic.Utile

    ''' <summary>
    ''' Lecture, écriture et copie de fichiers entiers (méthodes d'extension de FileInfo).
    ''' </summary>
    Public Module FileEx

        ''' <summary>
        ''' Le texte du fichier, lu dans pEncodage ; sans encodage, en UTF-8 ou selon sa marque d'ordre.
        ''' </summary>
        <Extension()>
        Public Function GetTextContent(ByVal pFichier As FileInfo, Optional ByVal pEncodage As Encoding = Nothing) As String
            Return File.ReadAllText(pFichier.FullName, If(pEncodage, Encoding.UTF8))
        End Function

        <Extension()>
        Public Function GetTextContent(ByVal pFichier As AutoRefreshFileInfo, Optional ByVal pEncodage As Encoding = Nothing) As String
            Return GetTextContent(pFichier.FileInfo, pEncodage)
        End Function

        ''' <summary>Écrit pTexte (UTF-8) dans le fichier, à sa suite si pAjouter est vrai, sinon à sa place.</summary>
        <Extension()>
        Public Sub SetContent(ByVal pFichier As FileInfo, ByVal pTexte As String, ByVal pAjouter As Boolean)
            If pAjouter Then
                File.AppendAllText(pFichier.FullName, pTexte)
            Else
                File.WriteAllText(pFichier.FullName, pTexte)
            End If
            pFichier.Refresh()
        End Sub

        ''' <summary>Copie le fichier sur pDestination, qu'il remplace si pEcraser est vrai ; rend la copie.</summary>
        <Extension()>
        Public Function CopyTo(ByVal pFichier As FileInfo, ByVal pDestination As FileInfo, ByVal pEcraser As Boolean) As FileInfo
            Dim lCopie As FileInfo = pFichier.CopyTo(pDestination.FullName, pEcraser)
            pDestination.Refresh()
            Return lCopie
        End Function

    End Module

End Namespace
