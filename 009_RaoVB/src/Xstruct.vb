''' <summary>
''' Root of the menu tree, which runs from parts to menus, answers and clauses. Structures copy by
''' value, but the arrays inside them are shared by reference.
''' </summary>
Public Structure XRAO
    Dim RaoLib As String ' Libellé du RAO
    Dim RaoPartieCour As Integer ' Partie courante
    Dim RaoIndexCour As Integer ' Index courant
    Dim RaoMenuCour As Integer ' Menu courant
    Dim RaoSMenuCour As Integer ' SousMenu courant
    ''' <summary>
    ''' Nothing until ReDim, so check it before indexing.
    ''' </summary>
    Dim RaoTabPartie() As XTABPARTIE ' tableau des parties
End Structure

Public Structure XTABPARTIE
''' <summary>
''' The count is held apart from TabPartie and nothing here ties the two together, so update both at
''' once.
''' </summary>
Dim TabPartieNb As Integer ' Nombre de partie
Dim TabPartie() As XPARTIE ' Tableau des parties
End Structure

Public Structure XPARTIE
''' <summary>
''' Equals this part's position in TabPartie; for example, TabPartie(2) holds PartieNum 2.
''' </summary>
Dim PartieNum As Integer ' Numéro de la partie correspondant au numéro du tableau
Dim PartieLib As String ' Libellé de la partie (EX: CONDAMNATION,CONCESSION,RESOLUTION,FIN)
Dim PartieTabMenu() As XTABMENU  ' Tableau des menus D'UNE PARTIE
End Structure

Public Structure XTABMENU
Dim TabMenuNb As Integer ' Nombre de Menus
Dim TabMenu() As XMENU  ' Tableau des menus D'UNE PARTIE
End Structure

Public Structure XMENU
Dim MenuNom As String ' Nom du menu
Dim MenuLib As String ' Libellé du menu
Dim MenuCond As String ' Condition 
Dim MenuIncomp As String ' Incompatibilité
' Stock le type et le sous-type du menu pour gérer les changement de saisie
Dim MenuIdxType As Integer ' Index de la position sur la pile du type de repère (voir RepereType() dans Cbv_le_RAO).
Dim MenuIdxSType As Integer ' Index de la position sur la pile du sous-type de repère (voir RepereSType() dans Cbv_le_RAO).
''' <summary>
''' Clauses attached at menu level, apart from the per-answer clauses held in XREP.
''' </summary>
Dim MenuTabClause As XTABCLAUSE
Dim MenuTabRep As XTABREP
''' <summary>
''' Recursive through XTABMENU, since each menu can hold level-2 submenus of the same shape.
''' </summary>
Dim MenuTabSMenu As XTABMENU ' tableau des sous menus de niveau 2
End Structure

Public Structure XTABREP
Dim TabRepNb As Integer ' Nombre de réponses
Dim TabRep() As XREP ' Tableau des réponses D'UN menu
End Structure

Public Structure XREP
''' <summary>
''' Same rule as PartieNum: it equals its position in TabRep.
''' </summary>
Dim RepNum As Integer ' Numéro de la rép correspondant au numéro du tableau
Dim RepLib As String ' Libellé de la rép
Dim RepCond As String ' Condition pour l'affichage de la réponse
Dim RepIncomp As String ' Incompatibilité de la réponse
Dim RepAutoCond As String ' Condition automatique de la réponse
Dim RepAutoIncomp As String ' Incompatibilité automatique de la réponse
' Un clause particulière permettant de saisir les variables liées à cette réponse
' Le tableau est complété dans le module Cbv_lecorps.vb grace à TabVariable() la variable publique 
Dim RepTabClause As XTABCLAUSE
End Structure

' la structure des clauses
Public Structure XTABCLAUSE
Dim TabClauseNb As Integer ' Nombre de clause
Dim TabClause() As XCLAUSE ' Tableau des clauses D'UNE REPONSE
End Structure

Public Structure XCLAUSE
Dim ClauseNom As String ' Libellé de la clause
Dim ClauseCond As String ' Condition d'utilisation de la clause
Dim ClauseIncomp As String ' Incompatibilité de la clause
End Structure


' A partir d'icic sont déclarées les variables VBA 
' ou VBC désignent le fichier source contenant la variable
Public Structure XVBCTABVARIABLE
    Dim VbNbVar As Integer ' nombre de variable dans le tableau
    ''' <summary>
    ''' An IntPtr holds an address only, so copying the structure copies the pointer and not the
    ''' variables it points to.
    ''' </summary>
    Dim VbTabVar As IntPtr ' tableau
End Structure

Public Structure XVBCGlo
    Dim VBCActe0 As Integer
    Dim VBCActe0Old As Integer
End Structure

''' <summary>
''' Structures default to sequential layout, so if this is passed to native code the field order and
''' types must match the native side.
''' </summary>
Public Structure XVBC
    Dim VBCLib As String
    Dim VBCRao As Integer ' dans le fichier Cbv_le_RAO
    Dim VBCWhatToDo As Integer
    Dim VBCWhatToAff As XVBCMENU
    Dim VBCClause As XVBCCLAUSE
    Dim VBCPartie As XVBCPARTIE
    Dim VBCMenuRep As XVBCMENUREP
    Dim VBCIndex As XVBCINDEX
	Dim VBCEvent As XEVENT
End Structure

Public Structure XVBCMENU
    Dim VbLgString As Integer
    Dim VbMenuNom As IntPtr ' Libéllé élément VBA du module Cbv_le_RAO.vb
    Dim VbMenuLib As IntPtr ' Libéllé élément VBC
    Dim VbIsTheLastMenu As Integer
    Dim VbLastRep As Integer
    Dim VbNbRep As Integer
    Dim VbTabRep As IntPtr
    Dim VbTabPosRepRao As IntPtr
    Dim VbTabNumRepRao As IntPtr ' Pour la sauvegarde des num réponse appelé depuis RAO   ' XStruct
End Structure

Public Structure XVBCCLAUSE
    Dim VbClauseNomMenu As IntPtr ' Libéllé élément VBA
    Dim vbClauseIndex As Integer ' Num de l'index
    Dim VbClauseNb As Integer ' Nb de clauses  ' XStruct
    Dim VbClauseTab As IntPtr ' TabStruct
End Structure

' Le status class permet de gérer les sous menus d'un menu avant et après sauvegarde
Public Structure XVBCPARTIE
    ''' <summary>
    ''' An Integer flag rather than a Boolean, where 1 means selected.
    ''' </summary>
    Dim VbPartieSelectBon As Integer 'si 1 alors on la sélectionne
    Dim VbPartieNb As Integer ' Nb de parties de VBC
    ''' <summary>
    ''' Always one above the part count; for example, 3 parts give 4.
    ''' </summary>
    Dim VbPartieNumMaxStart As Integer ' vaut 1 partie de plus que le nb de parties (VBC ou RAO)
    Dim VbPartieTab As IntPtr
End Structure ' TabLe status est utile lors de l'ajout de clause

' Le status class permet de gérer les sous menus d'un menu avant et après sauvegarde
Public Structure XVBCMENUREP ' Les nom des parties
    ''' <summary>
    ''' Same 1-means-selected convention as VbPartieSelectBon.
    ''' </summary>
    Dim VbMenuRepSelect As Integer 'si 1 alors on la sélectionne
    Dim VbMenuRepPartieLib As IntPtr ' Id de partie
    Dim VbMenuRepNb As Integer ' Nb de menu d'unepartie
    Dim VbMenuRepTabIdx As IntPtr ' index de chaque menu ' pas dans XStruct
    Dim VbMenuRepTabMenu As IntPtr ' Nom du menu dans la table ' idem
    Dim VbMenuRepTabMenuNom As IntPtr ' Nom du menu dans la table ' idem
    Dim VbMenuRepTabRep As IntPtr ' Id de reponse ou nom du menu ' idem
    Dim VbMenuRepTabPosMenu As IntPtr ' Info texte ... dans la structure
    Dim VbMenuRepTabNumIdx As IntPtr 'num de l'index dans le table ' pas dans XStruct
    Dim VbMenuRepTabAuto As IntPtr 'si Repétée : si Repétée alors Activer == false
End Structure

' Le status class permet de gérer les 1er menus d'une partie avant et après sauvegarde
Public Structure XVBCINDEX ' Les nom des parties
    Dim VbIdxComplet As Integer 'valeur sauvegardée à l'ouverture contrôle si on met un point ap rép simple
    Dim VbPosMenu As Integer
    Dim VbPosHistMenu As Integer ' Position du menu où il faut insérer modif
    Dim VbIdxExist As Integer 'index sélectionné dans la zone de saisie
    Dim VbNbIdx As Integer 'nb d'index dans la zone de saisie
    Dim VbIdxNum As Integer 'index courant dans la zone de saisie
    Dim VbPosHistMenuINDEXA As Integer 'pour gestion index asso, sauvegarde provisoire de la position de l'intru index asso
    Dim VbMenuTypeIdx As Integer
    Dim VbMenuSTypeIdx As Integer  'type et sous type de l'index d'un intru de type associatif
    Dim VbIdxId As Integer
    Dim VbIcode As Integer

End Structure
