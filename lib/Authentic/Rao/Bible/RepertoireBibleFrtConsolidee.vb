Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Authentic.Utile.IO

Namespace Authentic.Rao.Bible

    ''' <summary>
    ''' Un dossier de clauses consolidées au format .frt (CLE\REPERTOIRE\NOM.frt, en UTF-8) : ses clauses passent avant
    ''' celles de la bible de base, qui sert celles qu'il n'a pas.
    ''' </summary>
    Public Class RepertoireBibleFrtConsolidee
        Implements IBibleProvider(Of AutoRefreshFileInfo)

        Public Const Extension As String = ".frt"

        ''' <param name="pRepertoire">La racine du dossier.</param>
        ''' <param name="pBible">La bible que remplissent les clauses trouvées.</param>
        ''' <param name="pBibleBase">La source des clauses que le dossier n'a pas ; Nothing pour aucune.</param>
        ''' <param name="pLectureSeule">Vrai : aucune clause n'y est enregistrée.</param>
        ''' <param name="pCreerRepertoire">Vrai : le dossier est créé s'il manque.</param>
        Public Sub New(ByVal pRepertoire As DirectoryInfo, ByVal pBible As Bible, ByVal pBibleBase As IBibleProvider(Of AutoRefreshFileInfo),
                       ByVal pLectureSeule As Boolean, ByVal pCreerRepertoire As Boolean)
            Repertoire = pRepertoire
            Bible = pBible
            BibleBase = pBibleBase
            LectureSeule = pLectureSeule
            If pCreerRepertoire AndAlso Not pRepertoire.Exists Then pRepertoire.Create()
        End Sub

        Public ReadOnly Property Repertoire As DirectoryInfo

        Public ReadOnly Property Bible As Bible Implements IBibleProvider(Of AutoRefreshFileInfo).Bible

        Public ReadOnly Property BibleBase As IBibleProvider(Of AutoRefreshFileInfo)

        Public ReadOnly Property LectureSeule As Boolean

        ''' <summary>Le fichier de la clause dans ce dossier (qu'il existe ou non).</summary>
        Public Function GetFichier(ByVal pClause As Clause) As AutoRefreshFileInfo
            Return New AutoRefreshFileInfo(Path.Combine(Repertoire.FullName, pClause.CheminRelatif & Extension))
        End Function

        ''' <summary>Le fichier de la clause dans ce dossier, sinon dans la bible de base ; Nothing si aucun ne l'a.</summary>
        Public Function LoadClause(ByVal pClause As Clause) As AutoRefreshFileInfo Implements IBibleProvider(Of AutoRefreshFileInfo).LoadClause
            Dim lFichier As AutoRefreshFileInfo = GetFichier(pClause)
            If lFichier.Exists Then Return lFichier
            Return BibleBase?.LoadClause(pClause)
        End Function

        ''' <summary>Le texte de la clause ("" si personne ne l'a).</summary>
        Public Function LireClause(ByVal pClause As Clause) As String
            Dim lFichier As AutoRefreshFileInfo = LoadClause(pClause)
            If lFichier Is Nothing OrElse Not lFichier.Exists Then Return ""
            Return File.ReadAllText(lFichier.FullName, Encoding.UTF8)
        End Function

        ''' <summary>Écrit la clause dans ce dossier (ses dossiers créés au besoin).</summary>
        Public Sub EnregistrerClause(ByVal pClause As Clause, ByVal pContenu As String)
            If LectureSeule Then Throw New InvalidOperationException("La bible " & Repertoire.FullName & " est en lecture seule.")
            Dim lFichier As AutoRefreshFileInfo = GetFichier(pClause)
            Directory.CreateDirectory(Path.GetDirectoryName(lFichier.FullName))
            File.WriteAllText(lFichier.FullName, pContenu, Encoding.UTF8)
        End Sub

        ''' <summary>
        ''' Les clauses du dossier CLE dont le répertoire et le nom vérifient les expressions, ajoutées à la bible ;
        ''' triées par nom qualifié.
        ''' </summary>
        Public Function Rechercher(ByVal pCle As String, ByVal pRepertoire As Regex, ByVal pNom As Regex) As List(Of Clause)
            Dim lClauses As New List(Of Clause)
            Dim lDossierCle As New DirectoryInfo(Path.Combine(Repertoire.FullName, pCle))
            If lDossierCle.Exists Then
                For Each lDossier As DirectoryInfo In lDossierCle.GetDirectories()
                    If Not pRepertoire.IsMatch(lDossier.Name) Then Continue For
                    For Each lFichier As FileInfo In lDossier.GetFiles("*" & Extension)
                        Dim lNom As String = Path.GetFileNameWithoutExtension(lFichier.Name)
                        If pNom.IsMatch(lNom) Then lClauses.Add(Bible.GetOrAddRepertoire(lDossier.Name).GetOrAddClause(lNom))
                    Next
                Next
            End If
            lClauses.Sort(Function(a, b) String.Compare(a.NomQualifie, b.NomQualifie, StringComparison.OrdinalIgnoreCase))
            Return lClauses
        End Function

    End Class

End Namespace
