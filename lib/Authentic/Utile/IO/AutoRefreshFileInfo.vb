Imports System.IO
Imports System.Threading

Namespace Authentic.Utile.IO

    ''' <summary>
    ''' Un FileInfo relu sur le disque à chaque appel : un autre programme peut créer ou supprimer le fichier entre deux lectures.
    ''' </summary>
    Public Class AutoRefreshFileInfo

        Private ReadOnly mFileInfo As FileInfo

        Public Sub New(ByVal pChemin As String)
            mFileInfo = New FileInfo(pChemin)
        End Sub

        Public ReadOnly Property FileInfo As FileInfo
            Get
                mFileInfo.Refresh()
                Return mFileInfo
            End Get
        End Property

        Public ReadOnly Property Exists As Boolean
            Get
                Return FileInfo.Exists
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return mFileInfo.FullName
            End Get
        End Property

        Public Function Open(ByVal pMode As FileMode, ByVal pAcces As FileAccess, ByVal pPartage As FileShare) As FileStream
            Return FileInfo.Open(pMode, pAcces, pPartage)
        End Function

        Public Sub Delete()
            FileInfo.Delete()
        End Sub

        ''' <summary>Supprime le fichier en essayant jusqu'à pNbEssais fois (un fichier encore ouvert ailleurs) ; vrai s'il n'existe plus.</summary>
        Public Function TryDelete(ByVal pNbEssais As Integer) As Boolean
            For i As Integer = 1 To pNbEssais
                Try
                    Delete()
                    Return True
                Catch ex As IOException
                    Thread.Sleep(100)
                Catch ex As UnauthorizedAccessException
                    Thread.Sleep(100)
                End Try
            Next
            Return Not Exists
        End Function

    End Class

End Namespace
