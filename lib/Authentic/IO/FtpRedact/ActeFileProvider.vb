Imports Authentic.Utile.IO

Namespace Authentic.IO.FtpRedact

    ''' <summary>
    ''' Les fichiers d'un acte dans le répertoire de travail : les clauses d'origine de propriété
    ''' (ORI) et d'effet relatif (EFF) de chacun de ses immeubles. Ses fichiers de télé@ctes sont les siens.
    ''' </summary>
    Public Class ActeFileProvider
        Implements IActeFileProvider, ITeleacteFileProvider

        Private mFtpRedact As FtpRedactFileProvider
        Private mActe As String

        Public Sub New(ByVal pFtpRedact As FtpRedactFileProvider, ByVal pActe As String)
            mFtpRedact = pFtpRedact
            mActe = pActe
        End Sub

        Public ReadOnly Property TeleacteFileProvider As ITeleacteFileProvider Implements IActeFileProvider.TeleacteFileProvider
            Get
                Return Me
            End Get
        End Property

        ''' <summary>L'origine de propriété de l'immeuble : ORI_&lt;acte&gt;_&lt;immeuble&gt;_&lt;classe&gt;_&lt;index&gt;.doc.</summary>
        ''' <param name="pExtension">".doc" sans extension donnée.</param>
        Public Function GetOri(ByVal pImmeuble As String, ByVal pClasse As String, ByVal pIndex As String, ByVal pExtension As String) As AutoRefreshFileInfo
            Return Fichier("ORI", pImmeuble, pClasse, pIndex, pExtension)
        End Function

        ''' <summary>L'effet relatif de l'immeuble : EFF_&lt;acte&gt;_&lt;immeuble&gt;_&lt;classe&gt;_&lt;index&gt;.doc.</summary>
        Public Function GetEff(ByVal pImmeuble As String, ByVal pClasse As String, ByVal pIndex As String, ByVal pExtension As String) As AutoRefreshFileInfo
            Return Fichier("EFF", pImmeuble, pClasse, pIndex, pExtension)
        End Function

        Private Function Fichier(ByVal pGenre As String, ByVal pImmeuble As String, ByVal pClasse As String, ByVal pIndex As String, ByVal pExtension As String) As AutoRefreshFileInfo
            Return mFtpRedact.GetFichier(String.Join("_", pGenre, mActe, pImmeuble, pClasse, pIndex) & If(String.IsNullOrEmpty(pExtension), ".doc", pExtension))
        End Function

    End Class

End Namespace
