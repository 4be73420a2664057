Imports System.IO
Imports System.Runtime.CompilerServices

Namespace Authentic.Utile

    Public Module FileNameEx

        ''' <summary>Le nom du fichier (sans son dossier), par exemple AC_12.doc pour C:\X\AC_12.doc.</summary>
        <Extension()>
        Public Function GetFileName(ByVal pFichier As FileInfo) As FileName
            Return New FileName(Path.GetFileName(pFichier.FullName))
        End Function

    End Module

End Namespace
