/* RaoC, the drafting engine RaoVB's ModC.vb declares (RaoC.dll): the exchange structures as RaoVB
 * marshals them (sequential, Integer 32 bits, IntPtr and String pointer-sized), the entry points a
 * RaoVB line calls (with their stdcall names, which RaoVB's App.config maps to these symbols), and
 * what the engine's files share. The formats and the drafting protocol: README.md. */
#ifndef RAOC_H
#define RAOC_H
#include <stdint.h>

typedef int32_t I32;

typedef struct { I32 VBCActe0, VBCActe0Old; } XVBCGlo;
typedef struct { char *nom, *etat, *val, *id; } XVBCVAR;            /* one entry of a variable table */
typedef struct { I32 VbNbVar; XVBCVAR *VbTabVar; } XVBCTABVARIABLE;
typedef struct {
    I32 VbLgString; char *VbMenuNom, *VbMenuLib; I32 VbIsTheLastMenu, VbLastRep, VbNbRep;
    char **VbTabRep; I32 *VbTabPosRepRao, *VbTabNumRepRao;
} XVBCMENU;
typedef struct { char *VbClauseNomMenu; I32 vbClauseIndex, VbClauseNb; char **VbClauseTab; } XVBCCLAUSE;
typedef struct { I32 VbPartieSelectBon, VbPartieNb, VbPartieNumMaxStart; char **VbPartieTab; } XVBCPARTIE;
typedef struct {
    I32 VbMenuRepSelect; char *VbMenuRepPartieLib; I32 VbMenuRepNb; I32 *VbMenuRepTabIdx;
    char **VbMenuRepTabMenu, **VbMenuRepTabMenuNom, **VbMenuRepTabRep;
    I32 *VbMenuRepTabPosMenu, *VbMenuRepTabNumIdx, *VbMenuRepTabAuto;
} XVBCMENUREP;
typedef struct {
    I32 VbIdxComplet, VbPosMenu, VbPosHistMenu, VbIdxExist, VbNbIdx, VbIdxNum, VbPosHistMenuINDEXA,
        VbMenuTypeIdx, VbMenuSTypeIdx, VbIdxId, VbIcode;
} XVBCINDEX;
typedef struct { I32 EvtCode; char *EvtMenuNom; I32 EvtRet; } XEVENT;
typedef struct {
    char *VBCLib; I32 VBCRao, VBCWhatToDo;
    XVBCMENU VBCWhatToAff; XVBCCLAUSE VBCClause; XVBCPARTIE VBCPartie; XVBCMENUREP VBCMenuRep;
    XVBCINDEX VBCIndex; XEVENT VBCEvent;
} XVBC;

/* ---- entry points (stdcall name) ---- */
/* files.c */
I32 LitParam(XVBCGlo *g, I32 aiRao);                                                   /* _LitParam@8 */
I32 VBCGetParamsFtp(I32 lgMax, char *srv, char *login, char *pwd, char *file, XVBCGlo *g, I32 type); /* _VBCGetParamsFtp@28 */
I32 VBCGetParamsDS(I32 lgMax, char *params, XVBCGlo *g);                              /* _VBCGetParamsDS@12 */
I32 VBCGetNameLocal(I32 lgMax, char *file, XVBCGlo *g, I32 type);                     /* _VBCGetNameLocal@16 */
I32 VBCGetA0SecFiche(I32 lgMax, char *text, XVBCGlo *g, I32 num);                     /* _VBCGetA0SecFiche@16 */
I32 VBCGetArboFileName(XVBCGlo *g, char *file, I32 lgMax, I32 typeArbor, I32 numProd); /* _VBCGetArboFileName@20 */
I32 VBCStrSum(char *text);                                                             /* _VBCStrSum@4 */
I32 VideMessage(void);                                                                 /* _VideMessage@0 */
/* var.c */
I32 ChargeFichiers(XVBCGlo *g);                                                        /* _ChargeFichiers@4 */
I32 VBCFreeActe0(XVBCGlo *g);                                                          /* _VBCFreeActe0@4 */
I32 VBCFreeActe0Old(XVBCGlo *g);                                                       /* _VBCFreeActe0Old@4 */
I32 VBCGetDtVar(XVBCGlo *g, I32 flag);                                                 /* _VBCGetDtVar@8 */
I32 VBCGetDtRep(XVBCGlo *g);                                                           /* _VBCGetDtRep@4 */
I32 VBCExportDtVar(XVBCGlo *g);                                                        /* _VBCExportDtVar@4 */
I32 RecupVarVal(XVBCTABVARIABLE *t, XVBCGlo *g, I32 memo);                             /* _RecupVarVal@12 */
I32 VBCMonteFiche(XVBCTABVARIABLE *t, XVBCGlo *g, const char *nomVar);                 /* _VBCMonteFiche@12 */
I32 VBCVarStartRao(XVBCTABVARIABLE *t, XVBCGlo *g);                                    /* _VBCVarStartRao@8 */
I32 VBCIsSameInterBien(XVBCGlo *g);                                                    /* _VBCIsSameInterBien@4 */
I32 VBCVarDefunt(XVBCGlo *g);                                                          /* _VBCVarDefunt@4 */
I32 VBCVarDp(XVBCGlo *g);                                                              /* _VBCVarDp@4 */
I32 VBCVarDiv(XVBCGlo *g);                                                             /* _VBCVarDIV@4 */
I32 VBCGenCadastre(char **out, XVBCGlo *g, I32 classe, I32 index);                     /* _VBCGenCadastre@16 */
I32 GetTabBienOfClasse(XVBCTABVARIABLE *t, XVBCGlo *g, I32 classe);                    /* _GetTabBienOfClasse@12 */
I32 GetTabIntervenantOfClasse(XVBCTABVARIABLE *t, XVBCGlo *g, I32 classe);             /* _GetTabIntervenantOfClasse@12 */
/* walk.c */
I32 VBCGetDtChoix(XVBCGlo *g, XVBC *r);                                                /* _VBCGetDtChoix@8 */
I32 VBCGetDtIndexa(XVBCGlo *g, XVBC *r);                                               /* _VBCGetDtIndexa@8 */
I32 VBCExportDtChoix(XVBCGlo *g, XVBC *r);                                             /* _VBCExportDtChoix@8 */
I32 VBCExportDtIndexa(XVBCGlo *g, XVBC *r);                                            /* _VBCExportDtIndexa@8 */
I32 VBCDtChoixCtrlPartie(XVBCGlo *g, XVBC *r);                                         /* _VBCDtChoixCtrlPartie@8 */
I32 VBCDtChoixCtrlPosRep(XVBCGlo *g, XVBC *r);                                         /* _VBCDtChoixCtrlPosRep@8 */
I32 VBCGetSumRaoOld(I32 *sum, XVBCGlo *g);                                             /* _VBCGetSumRaoOld@8 */
I32 VBCSetSumRaoNew(XVBCGlo *g, I32 sum);                                              /* _VBCSetSumRaoNew@8 */
I32 CAllocInit(XVBC *r, XVBCGlo *g, I32 typeArbor, I32 numProd, I32 *sum);           /* _CAllocInit@20 */
I32 CDeAlloc(XVBC *r);                                                                 /* _CDeAlloc@4 */
I32 GetTache(XVBC *r, XVBCGlo *g);                                                     /* _GetTache@8 */
I32 VBCResetRao(XVBC *r);                                                              /* _VBCResetRao@4 */
I32 MenuSuivant(XVBC *r);                                                              /* _MenuSuivant@4 */
I32 MenuPrecedent(XVBC *r);                                                            /* _MenuPrecedent@4 */
I32 ValidReponse(XVBC *r);                                                             /* _ValidReponse@4 */
I32 GetClauseInserer(XVBC *r);                                                         /* _GetClauseInserer@4 */
I32 GetMenuRepClause(XVBC *r, I32 *posRep);                                            /* _GetMenuRepClause@8 */
I32 NewGetMenuRep(XVBC *r);                                                            /* _NewGetMenuRep@4 */
I32 GetMenuNomIdx(XVBC *r);                                                            /* _GetMenuNomIdx@4 */
I32 GetMenuNomIdxPrecedent(XVBC *r);                                                   /* _GetMenuNomIdxPrecedent@4 */
I32 GetMenuLibVB(XVBC *r);                                                             /* _GetMenuLibVB@4 */
I32 GetMenuNomIdxComplet(XVBC *r);                                                     /* _GetMenuNomIdxComplet@4 */
I32 GetMenuNomINDEXAComplet(XVBCGlo *g, XVBC *r);                                      /* _GetMenuNomINDEXAComplet@8 */
I32 IsTheLastMenu(XVBC *r);                                                            /* _IsTheLastMenu@4 */
I32 TesterDtChoix(XVBC *r);                                                            /* _TesterDtChoix@4 */
I32 TesterUntilNextMenu(XVBC *r);                                                      /* _TesterUntilNextMenu@4 */
I32 SansTesterUntilNextIdx(XVBC *r);                                                   /* _SansTesterUntilNextIdx@4 */
I32 ModifPartieCour(XVBC *r);                                                          /* _ModifPartieCour@4 */
I32 ModifMenuCour(XVBC *r);                                                            /* _ModifMenuCour@4 */
I32 SetMenuCourToLastMenu(XVBC *r);                                                    /* _SetMenuCourToLastMenu@4 */
I32 GetPartie(XVBC *r);                                                                /* _GetPartie@4 */
I32 GetPartieMenuRepDtChoix(XVBCGlo *g, XVBC *r);                                      /* _GetPartieMenuRepDtChoix@8 */
I32 GetNumPartieOfMenu(XVBC *r, const char *nomMenu);                                  /* _GetNumPartieOfMenu@8 */
I32 SupprPartie(XVBC *r);                                                              /* _SupprPartie@4 */
I32 SupprRaoMenu(XVBC *r, I32 numPartie, I32 posMenu, I32 numIdx);                     /* _SupprRaoMenu@16 */
I32 SupprRaoMenuVisu(XVBC *r, I32 numPartie, I32 posMenu, I32 numIdx);                 /* _SupprRaoMenuVisu@16 */
I32 GetRestRao(XVBCGlo *g, XVBC *r, I32 multiChoice);                                  /* _GetRestRao@12 */
I32 GetINDEXAFCode(XVBC *r);                                                           /* _GetINDEXAFCode@4 */
I32 AjoutIndex(XVBC *r, I32 lastIdx);                                                  /* _AjoutIndex@8 */
I32 ResetIndex(XVBC *r);                                                               /* _ResetIndex@4 */
I32 GetNbIdx(XVBC *r);                                                                 /* _GetNbIdx@4 */
I32 GetNbIdxMax(XVBC *r);                                                              /* _GetNbIdxMax@4 */
I32 GetLastIdxNum(XVBC *r);                                                            /* _GetLastIdxNum@4 */
I32 GetNextNumIdx(XVBC *r);                                                            /* _GetNextNumIdx@4 */
I32 NewSupprDtIdx(XVBC *r);                                                            /* _NewSupprDtIdx@4 */
I32 NewSetPosMenuINDEXFOfHistMenu(XVBC *r);                                            /* _NewSetPosMenuINDEXFOfHistMenu@4 */
I32 ResetFlgLastDtIndexaNumICode(XVBC *r, I32 icode);                                  /* _ResetFlgLastDtIndexaNumICode@8 */
I32 NewDeleteDtIndexaIntervBien(XVBCGlo *g, XVBC *r);                                  /* _NewDeleteDtIndexaIntervBien@8 */
I32 GetTabInterve(XVBCTABVARIABLE *t, XVBCGlo *g, XVBC *r);                            /* _GetTabInterve@12 */
I32 GetTabBien(XVBCTABVARIABLE *t, XVBCGlo *g, XVBC *r);                               /* _GetTabBien@12 */
I32 GetTabContact(XVBCTABVARIABLE *t, XVBCGlo *g, XVBC *r);                            /* _GetTabContact@12 */

/* ---- shared inside the engine ---- */
#pragma GCC visibility push(hidden)
#define FICHIERS "C:\\Pelvimex\\Authentic\\Fichiers\\"
enum { T_INDEXAUTRE = 6, T_CONTACT = 7, T_BIEN = 8, T_GETNEXTTACHE = 9, T_INTERV = 11 };

/* util.c */
int raocLock(void);
void raocUnlock(int *unused);
#define LOCKED int raocLocked __attribute__((cleanup(raocUnlock))) = raocLock(); (void)raocLocked
char *xstrdup(const char *s);
char *xprintf(const char *fmt, ...);
void *xgrow(void *p, int *cap, int n, int size);     /* room for n+1 items */
void copyOut(char *dst, I32 lgMax, const char *src);  /* into a caller's buffer of lgMax chars + NUL */
char *readText(const char *path);                     /* whole file as UTF-8 (read as ISO-8859-1 unless valid UTF-8), NULL if missing */
int writeText(const char *path, const char *utf8);    /* written as ISO-8859-1 */
long fileStamp(const char *path);                     /* modification time, -1 if missing */
char *nextLine(char **cur);                           /* cuts the next line off *cur (CR dropped), NULL at the end */
int hasPrefix(const char *s, const char *prefix);

/* files.c */
const char *fparamTag(const char *tag);               /* the value of <tag> in Fparam.txt, NULL if absent */
int fileField(int type, int field, char *out, int lgMax); /* field 0-4 of <F<type>>, 1 when absent */
const char *localName(int type);                      /* the local path of file type (static buffer), "" if none */
const char *arborPath(void);                          /* the tree VBCGetArboFileName named last, else the nature's */

/* var.c */
typedef struct { char *name, *val; } Var;
typedef struct { Var *v; int n, cap; } VarSet;
const char *varGet(VarSet *s, const char *name);
const char *varValue(const char *name);               /* lookup order DtRep, fiches, DtVar; "" if unknown */
void fichesEnsure(void);
extern VarSet gFiches;
typedef struct { int num; char *label; } Entity;
int entities(int type, int classe, Entity **out);     /* the clients, buildings or contacts a block runs over */
void entitiesFree(Entity *e, int n);
void labelsOut(XVBCTABVARIABLE *t, char **labels, int n); /* labels (kept) in the entries' name slots */

/* arbor.c */
typedef struct { char *nom, *cond, *incomp; } Clause;
typedef struct { char *lib, *cond, *incomp, *acond, *aincomp; Clause *cl; int ncl, ccl; } Rep;
typedef struct { char *nom, *lib, *cond, *incomp; Clause *cl; int ncl, ccl; Rep *rep; int nrep, crep; int part, block, step; } Menu;
typedef struct { int code, type, stype, classe, part, stepA, stepF; char *lib; char nom[16]; } Block;
enum { K_MENU, K_IDXA, K_IDXF };
typedef struct { int kind, idx, part, block; } Step;
typedef struct {
    char *path; long stamp; I32 sum;
    char **parts; int nparts, cparts;
    Menu *menus; int nmenus, cmenus;
    Block *blocks; int nblocks, cblocks;
    Step *steps; int nsteps, csteps;
} Arbor;
extern Arbor gArbor;
void arborEnsure(void);
void arborFree(void);
int menuByName(const char *nom);
int blockByCode(int code);
int blockByName(const char *nom);                     /* INDEXAnn or INDEXEn */
/* conditions: holds(cond) / excludes(incomp) for a menu read at occurrence occ (answers: walk.c) */
int condHolds(const char *cond, int menu, int occ, int emptyValue);
int answerOf(int menu, int occ);                      /* the answer number given, 0 if none (walk.c) */
int answeredAnyOcc(int menu, int want);              /* answer want (0: any) given in some occurrence */
#pragma GCC visibility pop
#endif
