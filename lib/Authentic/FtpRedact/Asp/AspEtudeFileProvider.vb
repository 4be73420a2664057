Imports System.IO
Imports Authentic.IO.FtpRedact
Imports Authentic.Utile.IO
Imports Zone = Asp.ModAsp.E_ASP_ZONE

Namespace Authentic.FtpRedact.Asp

    ''' <summary>
    ''' Les fichiers de rédaction d'une étude, tenus à jour depuis le serveur de fichiers. La matière
    ''' juridique est dans la zone programme, par version : Arbor/, Pelvimex/Produit/, Clauses/, Paradi/,
    ''' Calcul/, Fisc/, Preselection/, VarTeleactes.txt. Ce que l'étude s'est fait est dans la zone des
    ''' modèles, sous Model/ : ClausesPerso.txt et Clauses/, ClausesParticulieres.txt, Preselection/,
    ''' Etiquette.rtf, SModel/. Chaque fichier est posé sous son nom dans le répertoire de travail, les
    ''' clauses sous Clauses\ et ClausesPerso\.
    ''' </summary>
    Public Class AspEtudeFileProvider
        Implements IEtudeFileProvider

        ''' <summary>
        ''' Code page 28591 is ISO-8859-1. It is the encoding of the clause list and of both clause
        ''' loaders, and LoadClauseContent falls back to it when pEncodage is Nothing.
        ''' </summary>
        Private Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

        Private mFtpRedact As AspFtpRedactFileProvider
        Private mModele As String

        ''' <param name="pEtude">L'étude ("" : celle de la session), répertoire de ses modèles sur le serveur.</param>
        Public Sub New(ByVal pFtpRedact As AspFtpRedactFileProvider, ByVal pEtude As String)
            mFtpRedact = pFtpRedact
            ' Remote prefix in the model zone: an empty or missing pEtude gives "Model/", and "E1"
            ' gives "E1/Model/", so Etiquette.rtf is then fetched from "E1/Model/Etiquette.rtf".
            mModele = If(String.IsNullOrEmpty(pEtude), "", pEtude & "/") & "Model/"
        End Sub

        Public Function GetArbor(ByVal pNature As String, ByVal vFinal As Boolean, ByVal binaryVersion As String) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetArbor
            ' The program-zone path carries the nature, but the local copy is just "<nature>.txt"
            ' at the root of the working directory, since Juridique keeps only the file name.
            Return Juridique("Arbor/" & pNature & ".txt", binaryVersion, vFinal)
        End Function

        Public Function GetProduit(ByVal pNature As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetProduit
            ' An empty version asks the server for the current one.
            Return Juridique("Pelvimex/Produit/" & pNature & ".txt", "", vFinal)
        End Function

        ''' <summary>
        ''' Unlike GetFisc, the local name carries the version, so Calcul.txt of version 12 lands as
        ''' CALCUL12 and copies of different versions do not overwrite each other.
        ''' </summary>
        Public Function GetCalcul(ByVal binaryVersion As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetCalcul
            ' RaoVB reads the calculations of that version as Fichiers\CALCUL<version> (ChargeFicCalcul).
            Return Juridique("Calcul/Calcul.txt", binaryVersion, vFinal, "CALCUL" & binaryVersion)
        End Function

        Public Function GetFisc(ByVal binaryVersion As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetFisc
            ' All versions share the local name Fisc.txt, so the copy on disk is the last version
            ' fetched.
            Return Juridique("Fisc/Fisc.txt", binaryVersion, vFinal)
        End Function

        Public Function GetFiscTaxDep(ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetFiscTaxDep
            Return Juridique("Fisc/FiscTaxDep.txt", "", vFinal)
        End Function

        Public Function GetParadi(ByVal pNom As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetParadi
            ' Nothing is appended to pNom, so it names the file with its extension, as in
            ' Paradi.xml.
            Return Juridique("Paradi/" & pNom, "", vFinal)
        End Function

        Public Function GetVarTeleactes() As AutoRefreshFileInfo Implements IEtudeFileProvider.GetVarTeleactes
            ' vFinal is fixed to True, so every call downloads the current version first.
            Return Juridique("VarTeleactes.txt", "", True)
        End Function

        Public Function GetPreselectionFichorga(ByVal pNature As String, ByVal pNumero As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetPreselectionFichorga
            ' GetPreselectionEtude uses the same relative path, so nature "VEN" and number "2"
            ' give the local file VEN_2.txt for both; the copy on disk is whichever was fetched
            ' last.
            Return Juridique("Preselection/" & pNature & "_" & pNumero & ".txt", "", vFinal)
        End Function

        Public Function GetPreselectionEtude(ByVal pNature As String, ByVal pNumero As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetPreselectionEtude
            Return Etude("Preselection/" & pNature & "_" & pNumero & ".txt", vFinal)
        End Function

        Public Function GetListeClausesPerso(ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetListeClausesPerso
            Return Etude("ClausesPerso.txt", vFinal)
        End Function

        Public Function GetListeClausesParticulieres(ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetListeClausesParticulieres
            Return Etude("ClausesParticulieres.txt", vFinal)
        End Function

        ''' <summary>Chaque ligne de la liste nomme une clause : "ABC:Clause_s" est /A/ABC/Clause_s.rtf.</summary>
        Public Function GetModeleClausesPerso(ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetModeleClausesPerso
            Dim lListe As AutoRefreshFileInfo = GetListeClausesPerso(vFinal)
            ' Nothing is downloaded when vFinal is False or the list is absent; only the list file
            ' itself is returned.
            If vFinal AndAlso lListe.Exists Then
                For Each lLigne As String In File.ReadAllLines(lListe.FullName, Latin1).Where(Function(l) l.Trim() <> "")
                    ' Lines are trimmed and blank ones skipped; the first letter makes the top
                    ' directory, so "ABC:Clause_s" becomes "/A/ABC/Clause_s.rtf".
                    Dim lNom As String = "/" & lLigne.Trim().Substring(0, 1) & "/" & lLigne.Trim().Replace(":", "/") & ".rtf"
                    ' The clause is fetched from <model prefix>Clauses/A/ABC/Clause_s.rtf into
                    ' ClausesPerso\A\ABC\Clause_s.rtf. The result of GetFile is ignored, so a
                    ' clause missing from the server does not stop the loop.
                    mFtpRedact.Asp.GetFile(mModele & "Clauses" & lNom, mFtpRedact.GetFichier("ClausesPerso" & lNom).FullName, Zone._1_modele, Session())
                Next
            End If
            Return lListe
        End Function

        Public Function GetModeleEtiquette(ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetModeleEtiquette
            Return Etude("Etiquette.rtf", vFinal)
        End Function

        Public Function GetSmodel(ByVal pModele As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo Implements IEtudeFileProvider.GetSmodel
            Return Etude("SModel/" & pModele, vFinal)
        End Function

        ''' <exception cref="FileNotFoundException">La clause n'est pas sur le serveur.</exception>
        Public Function LoadClauseContent(ByVal pNom As String, ByVal pVersion As String, ByVal pEncodage As Text.Encoding) As String Implements IEtudeFileProvider.LoadClauseContent
            ' The leading slash is trimmed so that "/A/ABC/C.rtf" and "A/ABC/C.rtf" map to the
            ' same remote and local paths under Clauses.
            Dim lLocal As AutoRefreshFileInfo = mFtpRedact.GetFichier("Clauses/" & pNom.TrimStart("/"c))
            ' Unlike the Get methods, there is no vFinal: the clause is always downloaded first,
            ' in pVersion. A failed download throws, with the local path as the file name.
            If Not mFtpRedact.Asp.GetFileHisto("Clauses/" & pNom.TrimStart("/"c), lLocal.FullName, Zone.ZONE_PROGRAMME, Session(), pVersion) Then
                Throw New FileNotFoundException("Clause absente du serveur : " & pNom, lLocal.FullName)
            End If
            Return File.ReadAllText(lLocal.FullName, If(pEncodage, Latin1))
        End Function

        ''' <exception cref="FileNotFoundException">La clause n'est pas sur le serveur.</exception>
        Public Function LoadClausePersoContent(ByVal pNom As String) As String Implements IEtudeFileProvider.LoadClausePersoContent
            ' The clause is stored locally under ClausesPerso, the same place
            ' GetModeleClausesPerso fills. It is fetched from the study's model zone under
            ' Clauses, without a version.
            Dim lLocal As AutoRefreshFileInfo = mFtpRedact.GetFichier("ClausesPerso/" & pNom.TrimStart("/"c))
            If Not mFtpRedact.Asp.GetFile(mModele & "Clauses/" & pNom.TrimStart("/"c), lLocal.FullName, Zone._1_modele, Session()) Then
                Throw New FileNotFoundException("Clause personnelle absente du serveur : " & pNom, lLocal.FullName)
            End If
            Return File.ReadAllText(lLocal.FullName, Latin1)
        End Function

        Public Function CreateDossierProvider(ByVal pDossier As String, ByVal pContainer As String) As IDossierFileProvider Implements IEtudeFileProvider.CreateDossierProvider
            Return New AspDossierFileProvider(mFtpRedact, pDossier, pContainer)
        End Function

        ''' <summary>Un fichier de la matière juridique, dans la version donnée ("" : la courante).</summary>
        Private Function Juridique(ByVal pDistant As String, ByVal pVersion As String, ByVal vFinal As Boolean, Optional ByVal pLocal As String = Nothing) As AutoRefreshFileInfo
            ' pLocal overrides the local name; otherwise subdirectories are dropped, so
            ' "Pelvimex/Produit/X.txt" is stored as X.txt.
            Dim lLocal As AutoRefreshFileInfo = mFtpRedact.GetFichier(If(pLocal, Path.GetFileName(pDistant)))
            ' The download's outcome is not passed on; callers learn of a failure only through the
            ' local file, which may be absent or left from an earlier fetch.
            If vFinal Then mFtpRedact.Asp.GetFileHisto(pDistant, lLocal.FullName, Zone.ZONE_PROGRAMME, Session(), pVersion)
            Return lLocal
        End Function

        ''' <summary>Un fichier des modèles de l'étude.</summary>
        Private Function Etude(ByVal pDistant As String, ByVal vFinal As Boolean) As AutoRefreshFileInfo
            Dim lLocal As AutoRefreshFileInfo = mFtpRedact.GetFichier(Path.GetFileName(pDistant))
            ' This works like Juridique, but in the model zone under mModele and with no version.
            If vFinal Then mFtpRedact.Asp.GetFile(mModele & pDistant, lLocal.FullName, Zone._1_modele, Session())
            Return lLocal
        End Function

        Private Shared Function Session() As String
            ' The session is read on every call rather than kept, so each download uses the
            ' session that is current at that moment.
            Return Global.Asp.AccesAsp.GetIdSessionAuthV2()
        End Function

    End Class

End Namespace
