''' <summary>
''' Gathers integer codes, folder paths and sizes as Const values, which the compiler copies into
''' each caller, so changing one means rebuilding the code that uses it. Values overlap between
''' groups: KFTP, KNULLEVT, KIDXAUTRE and KSIDXSELECT are all 0. A number therefore has meaning only
''' together with the group it came from.
''' </summary>
Public Class KConst

    Public Const KFTP As Integer = 0
    Public Const KHTTP As Integer = 1

    ' Constantes Messages

    ' Messages Commande
    Public Const KUNLOAD As Integer = 10000
    Public Const KQUITTER As Integer = 9999

    ' Messages PicOpere*
    Public Const KNULLEVT As Integer = 0
    Public Const KVALIDER As Integer = 1
    Public Const KRETOUR As Integer = 2
    Public Const KTOUTINSERER As Integer = 3
    Public Const KINITIALISER As Integer = 4
    Public Const KMODIF As Integer = 5
    Public Const KPARTIE As Integer = 6
    Public Const KMODIFMENU As Integer = 7
    Public Const KTRAITEINDEX As Integer = 8
    Public Const KSUIVANT As Integer = 9
    Public Const KBALISERIDX As Integer = 10
    Public Const KBALISERIDXF As Integer = 11

    ' Messages PicOperRep
    Public Const KIGNORER As Integer = 20

    ' Types de Menu
    Public Const KMENUAFF As Integer = 1
    Public Const KMENUVAL As Integer = 2
    Public Const KMENUSUIV As Integer = 3
    Public Const KMENUERR As Integer = 4
    Public Const KMODIFAFF As Integer = 5
    Public Const KDEMANDEINDEXAUTRE As Integer = 6
    Public Const KDEMANDEINDEXCONTACT As Integer = 7
    Public Const KDEMANDEINDEXBIEN As Integer = 8
    Public Const KDEMANDEINDEXINTERVE As Integer = 11
    Public Const KGETNEXTTACHE As Integer = 9
    Public Const KPARTIEFAFF As Integer = 10
    Public Const KBALISEIDX As Integer = 12
    Public Const KBALISEIDXF As Integer = 13
    Public Const KMENUNONREPONDU As Integer = -1

    ' Gestion des Fenetres
    Public Const KLARGEURFEN As Integer = 320
    Public Const KLARGEURFENMAX As Integer = 896

    ' Gestion Dir & Fichier
    Public Const KFDir As String = "C:\Pelvimex\Authentic\exe\"
    Public Const KFDirExe As String = "C:\Pelvimex\Authentic\exe\"
    Public Const KFDirEvt As String = "C:\Pelvimex\Authentic\exe\Evt\"
    Public Const KFDirFic As String = "C:\Pelvimex\Authentic\Fichiers\"
    Public Const KFDirImpExp As String = "C:\Pelvimex\Authentic\Fichiers"
    Public Const KFDirImage As String = "C:\Pelvimex\Authentic\exe\Images\"

    Public Const KFLibProtoRao As String = "LibProtoRao.txt"

    ' Modes de passage Saisie Contact

    Public Const KIDXAUTRE As Integer = 0
    Public Const KIDXINTERV As Integer = 1
    Public Const KIDXBIEN As Integer = 2
    Public Const KIDXCONTACT As Integer = 3

    ' Modes d'affichage de la liste d'index

    Public Const KSIDXSELECT As Integer = 0
    Public Const KSIDXTOUS As Integer = 1
    Public Const KSIDXPREM As Integer = 2
    Public Const KSIDXNEWOLDPREM As Integer = 3

    ' Constante de temps
    Public Const KTIMETOSLEEP As Integer = 80
    Public Const KTIMESHORTTOSLEEP As Integer = 200

    ' Status Connections Internet

    Public Const KIVUNCHANGED As Integer = 1
    Public Const KIVUPDATED As Integer = 2
    Public Const KIVNEW As Integer = 3
    Public Const KIVDELETED As Integer = 4
    Public Const KIVFORCED As Integer = 5

    ' Gestion des structures d'echange systimes
    Public Const KTAILLESTRUCTTABVARIABLE As Integer = 16
    Public Const KNBTABVARIABLE As Integer = 4

    '   Niveaux de criticites des structures d'echanges entre le socle et les taches
    Public Const A0_TACHE_RAO_ACTE As Integer = 0
    Public Const A0_TACHE_RAO_SPD As Integer = 1
    Public Const A0_TACHE_RAO_APD As Integer = 2
    Public Const A0_TACHE_NORAO_SPD As Integer = 3
    Public Const A0_TACHE_NORAO_APD As Integer = 4

    Public Const MAX_LG_VAR_NOM As Integer = 20
    Public Const TypeClauseBible As Integer = 0
    Public Const TypeClauseOption As Integer = 1
    Public Const TypeClauseSyste As Integer = 2

End Class
