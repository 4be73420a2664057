Imports Authentic.IO.FtpRedact
Imports Authentic.FtpRedact.Asp
Imports Authentic.Portail
Imports Authentic.Portail.Services.Rao
Imports Authentic.Portail.Services.Rest.Rao

Imports Common.Logging
Imports Authentic.Utile.Logging

Imports Authentic.Utile.IO

''' <summary>Cette classe permet de centraliser l'ensemble des fournisseur de fichiers présent dans la solution Rao.
''' </summary>
Public Class RaoFileProvider

    ''' <summary>
    ''' Shared and bound to a fixed path when the class is first used.
    ''' </summary>
    Public Shared StyleClause As New AutoRefreshFileInfo("C:\Pelvimex\Telmenia\exe\StyleClause.rtf")

    Private log As ILog = LogManager.GetLogger(GetType(RaoFileProvider))

    ''' <summary>Fournisseur de fichiers FtpRedact.</summary>
    Public ReadOnly Property FtpRedact As IFtpRedactFileProvider

    ''' <summary>Fournisseur de fichiers d'étude.</summary>
    Public ReadOnly Property EtudeProvider As IEtudeFileProvider

    ''' <summary>Fournisseur de fichiers de dossier.</summary>
    Public ReadOnly Property DossierProvider As IDossierFileProvider

    ''' <summary>Fournisseur de fichiers de sous-dossier.</summary>
    Public ReadOnly Property SousDossierProvider As ISousDossierFileProvider

    ''' <summary>Fournisseur de fichiers d'acte.</summary>
    Public ReadOnly Property ActeProvider As IActeFileProvider

    ''' <summary>Fournisseur de fichiers de télé-acte.</summary>
    Public ReadOnly Property TeleacteFileProvider As ITeleacteFileProvider

    ''' <summary>Fournisseur de services Aglaé.</summary>
    Public ReadOnly Property AglaeProvider As IAglaeService

    ''' <summary>Constructeur de fournisseur de fichiers.</summary>
    Private Sub New(ByVal pFtpRedact As IFtpRedactFileProvider,
                    ByVal pEtudeProvider As IEtudeFileProvider,
                    ByVal pAglaeProvider As IAglaeService)

        ' Used by Create; DossierProvider, SousDossierProvider, ActeProvider and
        ' TeleacteFileProvider stay Nothing.
        Me.FtpRedact = pFtpRedact
        Me.EtudeProvider = pEtudeProvider
        Me.AglaeProvider = pAglaeProvider
    End Sub

    ''' <summary>Constructeur de fournisseur de fichiers.</summary>
    Private Sub New(ByVal pFtpRedact As IFtpRedactFileProvider,
                    ByVal pEtudeProvider As IEtudeFileProvider,
                    ByVal pDossierProvider As IDossierFileProvider,
                    ByVal pSousDossierProvider As ISousDossierFileProvider,
                    ByVal pActeProvider As IActeFileProvider,
                    ByVal pTeleacteFileProvider As ITeleacteFileProvider,
                    ByVal pAglaeProvider As IAglaeService)

        ' Used by CreateWithSousActe with a complete provider chain.
        Me.FtpRedact = pFtpRedact
        Me.EtudeProvider = pEtudeProvider
        Me.DossierProvider = pDossierProvider
        Me.SousDossierProvider = pSousDossierProvider
        Me.ActeProvider = pActeProvider
        Me.TeleacteFileProvider = pTeleacteFileProvider
        Me.AglaeProvider = pAglaeProvider

    End Sub

    ''' <summary>Constructeur principal de fournisseur de fichiers.</summary>
    ''' <param name="pContainer">Container actuel.</param>
    ''' <param name="pDossier">Chaîne de caractère de dossier.</param>
    ''' <param name="pSous">Chaîne de caractère permettant de retrouver le sous-dossier.</param>
    ''' <param name="pActe">Clé du fichier Fparam.</param>
    Public Sub New(ByVal pContainer As String,
                   ByVal pDossier As String,
                   ByVal pSous As String,
                   ByVal pActe As String)

        'Construction de FTPREDACT
        Me.FtpRedact = New AspFtpRedactFileProvider(gAsp, New IO.DirectoryInfo(My.MySettings.Default.RepertoireTravail))

        'Construction d'EtudeProvider
        Me.EtudeProvider = Me.FtpRedact.CreateEtudeProvider("")

        'Construction de DossierProvider
        Me.DossierProvider = Me.EtudeProvider.CreateDossierProvider(pDossier, pContainer)

        'Construction de SousDossierProvider
        Me.SousDossierProvider = Me.DossierProvider.CreateSousDossierProvider(pSous)

        'Construction d'ActeProvider
        Me.ActeProvider = Me.SousDossierProvider.CreateActeProvider(pActe)

        'Construction de TeleActeFileProvider
        Me.TeleacteFileProvider = Me.ActeProvider.TeleacteFileProvider

        'Construction d'AglaeProvider
        Dim TelmeniaToken As New AuthenticToken(gAsp.BaseServerUrl, "AGLAE_APP_TOKEN_PLACEHOLDER")
        ' The token uses gAsp's base URL, as does the file provider above.
        Me.AglaeProvider = New AglaeService(TelmeniaToken)

    End Sub

    ''' <summary>Cette fonction permet de construire une instance de RaoFileProvider.</summary>
    ''' <param name="pSousDir">Chemin du sous-dossier.</param>
    ''' <param name="pActe">Nom de l'acte.</param>
    Public Shared Function CreateWithSousActe(ByVal pSousDir As String,
                                              ByVal pActe As String) As RaoFileProvider


        'Ecriture code de construction
        Dim Container As String
        ' Container, Dossier and Sous stay Nothing when no segment matches and are passed on as
        ' they are.
        Dim Dossier As String
        Dim Sous As String

        ' "...\Container12\Dossier345\Sous6" gives Container12, Dossier345 and Sous6. Prefixes are
        ' matched without regard to case, and a later matching segment replaces an earlier one.
        For Each Element As String In Authentic.Utile.StringEx.Split(pSousDir, "\", StringSplitOptions.None)

            ' Checked in this order, so a segment is classed by the first prefix that matches.
            If Element.ToLower.StartsWith("container") Then
                Container = Element
            ElseIf Element.ToLower.StartsWith("dossier") Then
                Dossier = Element
            ElseIf Element.ToLower.StartsWith("sous") Then
                Sous = Element
            End If
        Next

        'Construction de FTPREDACT
        Dim FtpRedact As New AspFtpRedactFileProvider(gAsp, New IO.DirectoryInfo(My.MySettings.Default.RepertoireTravail))

        'Construction d'EtudeProvider
        Dim EtudeProvider As IEtudeFileProvider = FtpRedact.CreateEtudeProvider("")

        'Construction de DossierProvider
        Dim DossierProvider As IDossierFileProvider = EtudeProvider.CreateDossierProvider(Dossier, Container)

        'Construction de SousDossierProvider
        Dim SousDossierProvider As ISousDossierFileProvider = DossierProvider.CreateSousDossierProvider(Sous)

        'Construction d'ActeProvider
        Dim ActeProvider As IActeFileProvider = SousDossierProvider.CreateActeProvider(pActe)

        'Construction de TeleActeFileProvider
        Dim TeleacteFileProvider As ITeleacteFileProvider = ActeProvider.TeleacteFileProvider

        'Construction d'AglaeProvider
        Dim TelmeniaToken As New AuthenticToken(gAsp.BaseServerUrl, "AGLAE_APP_TOKEN_PLACEHOLDER")

        Dim AglaeProvider As New AglaeService(TelmeniaToken)

        ' Builds the same chain as the public constructor, but from a path instead of separate
        ' keys.
        Return New RaoFileProvider(FtpRedact, EtudeProvider, DossierProvider, SousDossierProvider, ActeProvider, TeleacteFileProvider, AglaeProvider)

    End Function

    ''' <summary>Cette fonction permet de construire une instance de RaoFileProvider.</summary>
    ''' <param name="pCheminFparam">Chemin du fichier Fparam.</param>
    Public Shared Function CreateWithFParam(ByVal pCheminFparam As String) As RaoFileProvider

        Dim FparamFileInfo As New IO.FileInfo(pCheminFparam)

        Dim Etude As New Authentic.Data.Etude()
        ' The Fparam file is read with a new default Etude.
        Dim FichierFparam As New Authentic.Data.Rao.Fichiers.Actes.FichierActe(FparamFileInfo, Etude)

        Dim ActeParam As Authentic.Notariat.Actes.Acte = FichierFparam.Lire


        ' The sub-folder path and acte Id read from the file decide the provider chain.
        Return CreateWithSousActe(ActeParam.CheminCompletSousDossier, ActeParam.Id)

    End Function

    ''' <summary>Cette sous fonction permet de construire une instance de RaoFileProvider.</summary>
    ''' <param name="pActe">Fichier acte pour afficher les chemins.</param>
    Public Shared Function CreateWithActe(ByVal pActe As Authentic.Notariat.Actes.Acte) As RaoFileProvider

        ' Same as CreateWithFParam, but without reading a file.
        Return CreateWithSousActe(pActe.CheminCompletSousDossier, pActe.Id)

    End Function

    ''' <summary>Cette fonction permet de construire une instance de RaoFileProvider.</summary>
    ''' <param name="asp"></param>
    Public Shared Function Create(ByVal asp As Asp.AccesAsp) As RaoFileProvider
        ' Uses the given asp and a fixed folder, not gAsp and the RepertoireTravail setting; only
        ' the study-level providers and Aglae are set.
        Dim FtpRedact As New AspFtpRedactFileProvider(asp, New IO.DirectoryInfo("C:\Pelvimex\Authentic\Fichiers\"))
        Dim EtudeProvider As IEtudeFileProvider = FtpRedact.CreateEtudeProvider("")
        Dim TelmeniaToken As New AuthenticToken(asp.BaseServerUrl, "AGLAE_APP_TOKEN_PLACEHOLDER")
        Dim AglaeProvider As New AglaeService(TelmeniaToken)
        Return New RaoFileProvider(FtpRedact, EtudeProvider, AglaeProvider)
    End Function

End Class
