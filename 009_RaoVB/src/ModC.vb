Imports System.Runtime.InteropServices

Module ModC

    ''' <summary>
    ''' One instance is shared by every caller. ByRef structures are marshalled in and out, so
    ''' whatever the native side writes into it is visible in this field once the call returns.
    ''' Passing a local copy instead leaves this field without those changes.
    ''' </summary>
    Public gpxRao As XVBC

    ''' <summary>
    ''' The same sharing rule as gpxRao applies. The argument order beside XVBC is not uniform: most
    ''' bindings take XVBCGlo first, while CAllocInit, GetTache and VBCDtModeleExport take XVBC
    ''' first, so follow each declaration.
    ''' </summary>
    Public gpxGlo As XVBCGlo

    ' Decl Inst
    ' ---------


    ' function Test
    <DllImport("RaoC", EntryPoint:="_Test@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function Test(ByRef gMonWord As Microsoft.Office.Interop.Word.Application) As Integer
    End Function

    ' Reset la sturcture XVBC
    <DllImport("RaoC", EntryPoint:="_VBCResetRao@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCResetRao(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Récup data choix du menu
    <DllImport("RaoC", EntryPoint:="_VBCGetDtChoix@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetDtChoix(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    ' Récup data variable interactive aiFlag = VAR_WORD, VAR_WORD_LIMITE, ...
    <DllImport("RaoC", EntryPoint:="_VBCGetDtVar@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetDtVar(ByRef apxVbCGlo As XVBCGlo, aiFlag As Integer) As Integer
    End Function

    ' Récup data variable de représentation
    <DllImport("RaoC", EntryPoint:="_VBCGetDtRep@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetDtRep(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Export  Choix
    <DllImport("RaoC", EntryPoint:="_VBCExportDtChoix@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCExportDtChoix(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    ' Récup data Indexées
    <DllImport("RaoC", EntryPoint:="_VBCGetDtIndexa@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetDtIndexa(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    ' Export Indexées    
    <DllImport("RaoC", EntryPoint:="_VBCExportDtIndexa@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCExportDtIndexa(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    ' Export variable interactive et de représentation
    <DllImport("RaoC", EntryPoint:="_VBCExportDtVar@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCExportDtVar(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Allocation et initialisation Sucture
    <DllImport("RaoC", EntryPoint:="_CAllocInit@20", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function CAllocInit(ByRef apxVbC As XVBC, ByRef apxVbCGlo As XVBCGlo, aiTypeArbor As Integer, aiNumProd As Integer, ByRef apiSum As Integer) As Integer
    End Function

    ' Libére la Structure XVBC
    <DllImport("RaoC", EntryPoint:="_CDeAlloc@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function CDeAlloc(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Recherche  tous les menus concernés par la réponse 
    <DllImport("RaoC", EntryPoint:="_GetMenuRep@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetMenuRep(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Recherche  tous les menus concernés par la réponse 
    <DllImport("RaoC", EntryPoint:="_NewGetMenuRep@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function NewGetMenuRep(ByRef apxVbC As XVBC) As Integer
    End Function


    ' recup prochain partie Concernée par la réponse 
    <DllImport("RaoC", EntryPoint:="_GetPartie@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetPartie(ByRef apxVbC As XVBC) As Integer
    End Function

    ' function GetTache
    <DllImport("RaoC", EntryPoint:="_GetTache@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetTache(ByRef apxVbC As XVBC, ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_ValidReponse@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function ValidReponse(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Saut de la présentation normal
    <DllImport("RaoC", EntryPoint:="_MenuSuivant@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function MenuSuivant(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Premier menu a afficher 
    <DllImport("RaoC", EntryPoint:="_GetMenuAff@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetMenuAff(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Clause a inserer 
    <DllImport("RaoC", EntryPoint:="_GetClauseInserer@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetClauseInserer(ByRef apxVbC As XVBC) As Integer
    End Function

    ' recuperer première menu ou sont les reponses
    <DllImport("RaoC", EntryPoint:="_GetPartieMenuRep@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetPartieMenuRep(ByRef apxVbC As XVBC) As Integer
    End Function

    ' recuperer première menu ou sont les reponses
    <DllImport("RaoC", EntryPoint:="_GetPartieMenuRepDtChoix@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetPartieMenuRepDtChoix(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    ' recup index pour menu sans index 
    <DllImport("RaoC", EntryPoint:="_GetIndexMenuRep@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetIndexMenuRep(ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_GetPartieCour@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetPartieCour(ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_ModifPartieCour@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function ModifPartieCour(ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_ModifMenuCour@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function ModifMenuCour(ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_GetMenuNomIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetMenuNomIdx(ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_GetMenuNomIdxPrecedent@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetMenuNomIdxPrecedent(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Nom de l'INDEX de la page précédente
    <DllImport("RaoC", EntryPoint:="_GetMenuNomINDEXAComplet@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetMenuNomINDEXAComplet(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function


    <DllImport("RaoC", EntryPoint:="_GetMenuNomIdxComplet@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetMenuNomIdxComplet(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Voir bug avec menu qui rappele le libelle de la page
    <DllImport("RaoC", EntryPoint:="_GetMenuLibVB@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetMenuLibVB(ByRef apxVbC As XVBC) As Integer
    End Function

    ' recup premier index de la partie courante 
    <DllImport("RaoC", EntryPoint:="_GetMenuNomIdxFirstOfPartie@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetMenuNomIdxFirstOfPartie(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Retour menu precedent
    <DllImport("RaoC", EntryPoint:="_MenuPrecedent@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function MenuPrecedent(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Test si Menu Précedent  Ok ,sinon Annule 
    <DllImport("RaoC", EntryPoint:="_IsMenuPrecedentOk@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function IsMenuPrecedentOk(ByRef apxVbC As XVBC) As Integer
    End Function

    ' AJOUT Ds TABLEAU INDEX AVEC LES DONNEES DE DEPART 
    <DllImport("RaoC", EntryPoint:="_AjoutIndex@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function AjoutIndex(ByRef apxVbC As XVBC, aiLastIdx As Integer) As Integer
    End Function


    ' AJOUT Dt idx ds TABLEAU INDEX AVEC LES DONNEES DE DEPART 
    <DllImport("RaoC", EntryPoint:="_NewAjoutIndex@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function NewAjoutIndex(ByRef apxVbC As XVBC, aiLastIdx As Integer) As Integer
    End Function

    ' Supprimer ds Dtidx 
    <DllImport("RaoC", EntryPoint:="_ResetIndex@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function ResetIndex(ByRef apxVbC As XVBC) As Integer
    End Function

    ' AJOUT DtCourante ds TABLEAU Dtidx
    <DllImport("RaoC", EntryPoint:="_AjoutDtIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function AjoutDtIdx(ByRef apxVbC As XVBC) As Integer
    End Function

    ' AJOUT DtCourante ds TABLEAU Dtidx
    <DllImport("RaoC", EntryPoint:="_NewAjoutDtIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function NewAjoutDtIdx(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Nombre de ligne d'INDEX  
    <DllImport("RaoC", EntryPoint:="_GetNbIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetNbIdx(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Récup dernier num Idx 
    <DllImport("RaoC", EntryPoint:="_GetLastIdxNum@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetLastIdxNum(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Nombre INDEx max pour INDEX de donné vrai 
    <DllImport("RaoC", EntryPoint:="_GetNbIdxMax@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetNbIdxMax(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Si reponse sur INDEX a.. pas d'autre menu ,  pas de retour sur une autre partie 
    <DllImport("RaoC", EntryPoint:="_IsIdxModif@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function IsIdxModif(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Supprimer ligne INDEX / index courant
    <DllImport("RaoC", EntryPoint:="_SupprDtIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SupprDtIdx(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Supprimer ligne INDEX / index courant
    <DllImport("RaoC", EntryPoint:="_NewSupprDtIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function NewSupprDtIdx(ByRef apxVbC As XVBC) As Integer
    End Function


    ' Si l'index suivant existe ds réponse
    <DllImport("RaoC", EntryPoint:="_IsNumIdxExist@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function IsNumIdxExist(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Si existe Idx suivant Ds DtIdx donne son numIdx
    <DllImport("RaoC", EntryPoint:="_GetNextNumIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetNextNumIdx(ByRef apxVbC As XVBC) As Integer
    End Function

    ' recupère le premier  numIdx dans Dtidx 
    <DllImport("RaoC", EntryPoint:="_GetFirstNumIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetFirstNumIdx(ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_IsLastIndexeComplet@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function IsLastIndexeComplet(ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_TesterDtChoix@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function TesterDtChoix(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Test jusqu'au Prochain Menu aff 
    <DllImport("RaoC", EntryPoint:="_TesterUntilNextMenu@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function TesterUntilNextMenu(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Test jusqu'au Prochain  idx 
    <DllImport("RaoC", EntryPoint:="_TesterUntilNextIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function TesterUntilNextIdx(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Test jusqu'au Prochain  idx 
    <DllImport("RaoC", EntryPoint:="_SansTesterUntilNextIdx@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SansTesterUntilNextIdx(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Test jusqu'au Prochain Partie 
    <DllImport("RaoC", EntryPoint:="_TesterUntilNextPartie@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function TesterUntilNextPartie(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Test tout jusqu'à la fin de Rao 
    <DllImport("RaoC", EntryPoint:="_TesterAllRao@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function TesterAllRao(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Saisir les idx pour test rapide a allRao "idx=(n,p,i)" dans XVBC.vbVal
    <DllImport("RaoC", EntryPoint:="_RaoSaisirIdxSelection@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function RaoSaisirIdxSelection(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Set  Gi_NumPartieCour = PartieCour , Gi_NumMenuCour = Last Menu ( Pas Index )
    <DllImport("RaoC", EntryPoint:="_SetMenuCourToLastMenu@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SetMenuCourToLastMenu(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Si c'est le dernier menu de la partie courrant  -> 1 si ok 
    <DllImport("RaoC", EntryPoint:="_IsTheLastMenu@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function IsTheLastMenu(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Supprime Partie courante 
    <DllImport("RaoC", EntryPoint:="_SupprPartie@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SupprPartie(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Explorer le tableau des variables TESTEES d'intervenant , recupérer de la fiche Belle
    <DllImport("RaoC", EntryPoint:="_GetTabInterve@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetTabInterve(ByRef apxTabVar As XVBCTABVARIABLE, ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    ' Explorer le tableau des variables TESTEES  de Bien, recupérer de la fiche Belle
    <DllImport("RaoC", EntryPoint:="_GetTabBien@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetTabBien(ByRef apxTabVar As XVBCTABVARIABLE, ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    ' Explorer le tableau des variables TESTEES  de Bien, recupérer de la fiche Belle
    <DllImport("RaoC", EntryPoint:="_GetTabBienOfClasse@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetTabBienOfClasse(ByRef apxTabVar As XVBCTABVARIABLE, ByRef apxVbCGlo As XVBCGlo, aNumClasse As Integer) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_GetTabIntervenantOfClasse@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetTabIntervenantOfClasse(ByRef apxTabVar As XVBCTABVARIABLE, ByRef apxVbCGlo As XVBCGlo, aNumClasse As Integer) As Integer
    End Function

    ' Explorer le tableau des variables TESTEES  de contact, recupérer de la fiche 
    <DllImport("RaoC", EntryPoint:="_GetTabContactOfClasse@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetTabContactOfClasse(ByRef apxTabVar As XVBCTABVARIABLE, ByRef apxVbCGlo As XVBCGlo, aNumClasse As Integer) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_GetTabContact@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetTabContact(ByRef apxTabVar As XVBCTABVARIABLE, ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    ' Type de l'INDEX courant compte 0, INDIVISION , NO Vente, ...
    <DllImport("RaoC", EntryPoint:="_GetIdxType@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetIdxType(ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_SetPosMenuOfHistMenu@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SetPosMenuOfHistMenu(ByRef apxVbC As XVBC) As Integer
    End Function


    <DllImport("RaoC", EntryPoint:="_SetPosMenuINDEXFOfHistMenu@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SetPosMenuINDEXFOfHistMenu(ByRef apxVbC As XVBC) As Integer
    End Function


    ''' <summary>
    ''' Same signature as SetPosMenuINDEXFOfHistMenu but a distinct export. Switching between them
    ''' changes which native code runs, not the marshalling.
    ''' </summary>
    <DllImport("RaoC", EntryPoint:="_NewSetPosMenuINDEXFOfHistMenu@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function NewSetPosMenuINDEXFOfHistMenu(ByRef apxVbC As XVBC) As Integer
    End Function

    ' Get code Fiche Typo de l'INDEXA 
    <DllImport("RaoC", EntryPoint:="_GetINDEXAFCode@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetINDEXAFCode(ByRef apxVbC As XVBC) As Integer
    End Function

    ' cntrole si option acte signe coche 
    <DllImport("RaoC", EntryPoint:="_CtrlActeSigne@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function CtrlActeSigne(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Recup menu depuis fichier prototype voir pMenuRepClause dans XVBC ( menu de rep Repetitif avece clause )
    <DllImport("RaoC", EntryPoint:="_GetMenuRepClause@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetMenuRepClause(ByRef apxVbC As XVBC, ByRef aiPosRep As Integer) As Integer
    End Function

    ' Lecture des  Parametre de rao contenu ds ini 
    <DllImport("RaoC", EntryPoint:="_LitParam@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function LitParam(ByRef apxVbCGlo As XVBCGlo, aiRao As Integer) As Integer
    End Function

    ' Chargement des fichier indispensable a l'utilisation de RaoC
    <DllImport("RaoC", EntryPoint:="_ChargeFichiers@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function ChargeFichiers(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Récup les Params Ftp 
    <DllImport("RaoC", EntryPoint:="_VBCGetParamsFtp@28", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetParamsFtp(aiLgMax As Integer, aSrvNom As IntPtr, asLogin As IntPtr, asPassword As IntPtr, asFileName As IntPtr, ByRef apxVbCGlo As XVBCGlo, aA0PT_BIBLE As Integer) As Integer
    End Function

    ' Récup les Param de serveur DosSup ( système log )
    <DllImport("RaoC", EntryPoint:="_VBCGetParamsDS@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetParamsDS(aiLgMax As Integer, aParams As IntPtr, ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ''' <summary>
    ''' aParams is a raw pointer, so the marshaller neither allocates nor converts anything. The
    ''' caller allocates and frees that memory and reads any text back itself, for example with
    ''' Marshal.PtrToStringAnsi. It has the same shape as VBCGetParamsDS.
    ''' </summary>
    <DllImport("RaoC", EntryPoint:="_VBCGetParamsDP@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetParamsDP(aiLgMax As Integer, aParams As IntPtr, ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Récupère les descriptifs contenus dans l'INI
    <DllImport("RaoC", EntryPoint:="_VBCGetNameLocal@16", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetNameLocal(aiLgMax As Integer, asFileName As IntPtr, ByRef apxVbCGlo As XVBCGlo, aA0PT_BIBLE As Integer) As Integer
    End Function

    ' recup des variable de aiFlag = 0 mémo , 1 = test Valeur 
    <DllImport("RaoC", EntryPoint:="_RecupVarVal@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function RecupVarVal(ByRef apxTabVar As XVBCTABVARIABLE, ByRef apxVbCGlo As XVBCGlo, abMemo As Integer) As Integer
    End Function

    ' Libére la structure globale 
    <DllImport("RaoC", EntryPoint:="_VBCFreeActe0@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCFreeActe0(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Libére la structure globale 
    <DllImport("RaoC", EntryPoint:="_VBCFreeActe0Old@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCFreeActe0Old(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Libére la structure variable interactiff 
    <DllImport("RaoC", EntryPoint:="_VBCVarDefunt@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCVarDefunt(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Libére la structure variable d possessions 
    <DllImport("RaoC", EntryPoint:="_VBCVarDp@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCVarDp(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Libére la structure variable de divers
    <DllImport("RaoC", EntryPoint:="_VBCVarDIV@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCVarDiv(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Libére la structure variable de bloc
    <DllImport("RaoC", EntryPoint:="_VBCVarBloc@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCVarBloc(ByRef apxVbCGlo As XVBCGlo, aiNumBloc As Integer) As Integer
    End Function

    ' Controle Saisis on Declasst Succession = auteur des biens 
    <DllImport("RaoC", EntryPoint:="_CtrlDeclaSucc@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function CtrlDeclaSucc(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Monter la fiche en Mémoire
    <DllImport("RaoC", EntryPoint:="_VBCMonteFiche@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCMonteFiche(ByRef apxTabVar As XVBCTABVARIABLE, ByRef apxVbCGlo As XVBCGlo, aNomVar As IntPtr) As Integer
    End Function

    ' VBC Vars  Start Rao Programaticaly 
    <DllImport("RaoC", EntryPoint:="_VBCVarStartRao@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCVarStartRao(ByRef apxTabVar As XVBCTABVARIABLE, ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Récupère les descriptifs contenus dans l'INI
    <DllImport("RaoC", EntryPoint:="_VBCGetA0SecFiche@16", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetA0SecFiche(aiLgMax As Integer, asFileName As IntPtr, ByRef apxVbCGlo As XVBCGlo, aA0PT_BIBLE As Integer) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_VBCGetArboFileName@20", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetArboFileName(ByRef apxVbCGlo As XVBCGlo, apStrFicRao As IntPtr, aiLgMax As Integer, aiTypeArbor As Integer, aiNumProd As Integer) As Integer
    End Function


    ''' <summary>
    ''' Both StringBuilder arguments go out as ANSI character buffers sized from their Capacity, and
    ''' text the native side writes into them is copied back. The native side receives no length for
    ''' either, so set the Capacity large enough before the call.
    ''' </summary>
    <DllImport("RaoC", EntryPoint:="_VBCDtModeleExport@16", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCDtModeleExport(asFileName As System.Text.StringBuilder, asProtoName As System.Text.StringBuilder, ByRef apxVbC As XVBC, ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function

    ' Cadastre select
    <DllImport("RaoC", EntryPoint:="_VBCGenCadastre@16", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGenCadastre(ByRef aStrCadastre As IntPtr, ByRef apxVbCGlo As XVBCGlo, aiClasse As Integer, aiIndex As Integer) As Integer
    End Function


    <DllImport("RaoC", EntryPoint:="_IsMenuInArbo@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function IsMenuInArbo(asMenuDoc As System.Text.StringBuilder, ByRef apxVbC As XVBC) As Integer
    End Function

    ''' <summary>
    ''' Here apiSum is passed by value, so the native side can only read it. CAllocInit and
    ''' VBCGetSumRaoOld take it ByRef and can write it.
    ''' </summary>
    <DllImport("RaoC", EntryPoint:="_VBCSetSumRaoNew@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCSetSumRaoNew(ByRef apxVbCGlo As XVBCGlo, apiSum As Integer) As Integer
    End Function

    ''' <summary>
    ''' The sum comes back through apiSum, which is why it is ByRef here, apart from the return
    ''' value. The sum comes before the structure, the reverse of VBCSetSumRaoNew, and the arguments
    ''' bind by position.
    ''' </summary>
    <DllImport("RaoC", EntryPoint:="_VBCGetSumRaoOld@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetSumRaoOld(ByRef apiSum As Integer, ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function


    <DllImport("RaoC", EntryPoint:="_VBCIsSameInterBien@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCIsSameInterBien(ByRef apxVbCGlo As XVBCGlo) As Integer
    End Function


    ' Test si menu courant est avant le menu ( l'index doit etre Bon )
    <DllImport("RaoC", EntryPoint:="_IsCurMenuBefore@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function IsCurMenuBefore(ByRef apxVbC As XVBC, asNomMenu As IntPtr, aIndexe As Integer) As Integer
    End Function


    ' Retour ligne derniere index normal , pas de csc 
    <DllImport("RaoC", EntryPoint:="_ResetFlgLastDtIndexa@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function ResetFlgLastDtIndexa(ByRef apxVbC As XVBC) As Integer
    End Function


    ' Retour ligne derniere index normal , pas de csc 
    <DllImport("RaoC", EntryPoint:="_ResetFlgLastDtIndexaNumICode@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function ResetFlgLastDtIndexaNumICode(ByRef apxVbC As XVBC, aNumICode As Integer) As Integer
    End Function


    <DllImport("RaoC", EntryPoint:="_DeleteDtIndexaIntervBien@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function DeleteDtIndexaIntervBien(ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_NewDeleteDtIndexaIntervBien@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function NewDeleteDtIndexaIntervBien(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_VideMessage@0", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VideMessage() As Integer
    End Function


    ' publipostage 
    ' -------------

    ' Récupère les donne du presse papier format RTF  du Word 
    <DllImport("RaoC", EntryPoint:="_VBCGetRtfClip@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCGetRtfClip(ByRef asBlocRtf As IntPtr, aClipFormat As Integer) As Integer
    End Function

    ' retour de donne du rich edit pour le presse papier  
    <DllImport("RaoC", EntryPoint:="_VBCSetRtfClip@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCSetRtfClip(ByRef asBlocRtf As IntPtr, aClipFormat As Integer, Lg As Integer) As Integer
    End Function

    ' vide le presse papier
    <DllImport("RaoC", EntryPoint:="_VBCClearClip@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCClearClip(aClipFormat As Integer) As Integer
    End Function

    ' Supprime un menu inclu un partie
    <DllImport("RaoC", EntryPoint:="_SupprRaoMenu@16", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SupprRaoMenu(ByRef apxVbC As XVBC, aNumPartie As Integer, aPosMenu As Integer, aNumIdx As Integer) As Integer
    End Function

    ' Visu de Tout Suppr Rao 
    <DllImport("RaoC", EntryPoint:="_SupprRaoMenuVisu@16", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SupprRaoMenuVisu(ByRef apxVbC As XVBC, aNumPartie As Integer, aPosMenu As Integer, aNumIdx As Integer) As Integer
    End Function


    ' Récup num partie d'un menu ( Menu unique pas utilise DtPartie )
    <DllImport("RaoC", EntryPoint:="_GetNumPartieOfMenu@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetNumPartieOfMenu(ByRef apxVbC As XVBC, asNomMenu As IntPtr) As Integer
    End Function


    <DllImport("RaoC", EntryPoint:="_VBCDtChoixCtrlPartie@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCDtChoixCtrlPartie(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    ''' <summary>
    ''' The text reaches native code converted to the system ANSI code page. Characters that code
    ''' page cannot represent arrive replaced, so the native side never sees them as typed.
    ''' </summary>
    <DllImport("RaoC", EntryPoint:="_VBCStrSum@4", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCStrSum(aBlocTxt As System.Text.StringBuilder) As Integer
    End Function

    ' Trace pour C 
    <DllImport("RaoC", EntryPoint:="_WriteTraceC@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function WriteTraceC(Fic As IntPtr, text As IntPtr) As Integer
    End Function

    ' Controle Position and Repetitif after CALout
    <DllImport("RaoC", EntryPoint:="_VBCDtChoixCtrlPosRep@8", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function VBCDtChoixCtrlPosRep(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC) As Integer
    End Function

    <DllImport("RaoC", EntryPoint:="_GetRestRao@12", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function GetRestRao(ByRef apxVbCGlo As XVBCGlo, ByRef apxVbC As XVBC, aMultiChoice As Integer) As Integer
    End Function


End Module
