Imports System.IO
Imports Authentic.Rao.Bible
Imports Authentic.Utile.IO

Namespace Authentic.Rao.Data.Bible

    ''' <summary>
    ''' Une bible historisée : un dossier par version de la bible ("2.2.13", ou "200613" pour 20.06.13), chacun ne tenant que les
    ''' clauses changées dans cette version (VERSION\CLE\REPERTOIRE\NOM.ext). Une clause se lit dans la plus récente version
    ''' qui l'a, jusqu'à la version courante.
    ''' </summary>
    Public Class RepertoireBibleHistorisee
        Implements IBibleProvider(Of AutoRefreshFileInfo)

        Private ReadOnly mVersions As New SortedDictionary(Of Version, DirectoryInfo)

        ''' <param name="pRepertoire">Le dossier qui tient un dossier par version.</param>
        ''' <param name="pExtension">L'extension des fichiers de clause (".frt").</param>
        Public Sub New(ByVal pRepertoire As DirectoryInfo, ByVal pExtension As String)
            Repertoire = pRepertoire
            Extension = pExtension
            If pRepertoire.Exists Then
                For Each lDossier As DirectoryInfo In pRepertoire.GetDirectories()
                    Dim lVersion As Version = LireVersion(lDossier.Name)
                    If lVersion IsNot Nothing Then mVersions(lVersion) = lDossier
                Next
            End If
            CurrentVersion = MaxVersion
        End Sub

        Public ReadOnly Property Repertoire As DirectoryInfo

        Public ReadOnly Property Extension As String

        Public ReadOnly Property Bible As New Global.Authentic.Rao.Bible.Bible Implements IBibleProvider(Of AutoRefreshFileInfo).Bible

        ''' <summary>La version lue : les versions plus récentes sont ignorées.</summary>
        Public Property CurrentVersion As Version

        ''' <summary>La plus récente version du dossier, Nothing s'il n'en a aucune.</summary>
        Public ReadOnly Property MaxVersion As Version
            Get
                Return mVersions.Keys.LastOrDefault()
            End Get
        End Property

        ''' <summary>Le fichier de la clause dans la plus récente version jusqu'à CurrentVersion qui l'a ; Nothing si aucune ne l'a.</summary>
        Public Function LoadClause(ByVal pClause As Clause) As AutoRefreshFileInfo Implements IBibleProvider(Of AutoRefreshFileInfo).LoadClause
            For Each lVersion As KeyValuePair(Of Version, DirectoryInfo) In mVersions.Reverse()
                If CurrentVersion IsNot Nothing AndAlso lVersion.Key > CurrentVersion Then Continue For
                Dim lFichier As New AutoRefreshFileInfo(Path.Combine(lVersion.Value.FullName, pClause.CheminRelatif & Extension))
                If lFichier.Exists Then Return lFichier
            Next
            Return Nothing
        End Function

        ''' <summary>"2.2.13" ; six chiffres "200613" se lisent 20.06.13 ; Nothing pour un autre nom.</summary>
        Private Shared Function LireVersion(ByVal pNom As String) As Version
            Dim lVersion As Version = Nothing
            If Version.TryParse(pNom, lVersion) Then Return lVersion
            If pNom.Length = 6 AndAlso pNom.All(AddressOf Char.IsDigit) Then Return New Version(pNom.Insert(4, ".").Insert(2, "."))
            Return Nothing
        End Function

    End Class

End Namespace
