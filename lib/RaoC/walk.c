/* RaoC: the drafting. The answers (DtChoix) and the index occurrences (DtIndexa) the deed holds, and
 * the pass RaoVB drives through the tree: each step leaves the next task in VBCWhatToDo (README.md,
 * "The drafting protocol"). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "RaoC.h"

typedef struct { char *nom; int occ, rn, au, pn; } Answer;
static Answer *gAns;
static int gNAns, gCAns;
typedef struct { int code, occ, fl; } Occ;
static Occ *gOccs;
static int gNOccs, gCOccs;
static I32 gSumOld, gSumNew;
static int gSumNewSet;

/* the pass: the step it stands on and the occurrence of its block, per block the next recorded
 * occurrence to replay and whether the drafter closed it, the menus asked or replayed in order */
static int gPos = -1, gOcc, gWalkBlocks, gIdxBlock = -1, gIdxOcc;
static int *gReplay;
static char *gClosed;
typedef struct { int pos, occ, au; } Hist;
static Hist *gHist;
static int gNHist, gCHist;
enum { SKIP = -1 };
#define ST gArbor.steps
#define NST gArbor.nsteps

/* ---- answers ---- */

static Answer *ansFind(const char *nom, int occ)
{
    for (int i = 0; i < gNAns; i++)
        if (gAns[i].occ == occ && strcmp(gAns[i].nom, nom) == 0) return &gAns[i];
    return NULL;
}

static Answer *ansAdd(const char *nom, int occ)
{
    gAns = xgrow(gAns, &gCAns, gNAns, sizeof *gAns);
    Answer *a = &gAns[gNAns++];
    *a = (Answer){ xstrdup(nom), occ, 0, 0, 0 };
    return a;
}

static void ansSet(int m, int occ, int rn, int au)
{
    Menu *M = &gArbor.menus[m];
    Answer *a = ansFind(M->nom, occ);
    if (!a) a = ansAdd(M->nom, occ);
    a->rn = rn;
    a->au = au;
    a->pn = M->part;
}

static void ansDel(Answer *a)
{
    free(a->nom);
    *a = gAns[--gNAns];
}

int answerOf(int menu, int occ)
{
    Answer *a = ansFind(gArbor.menus[menu].nom, occ);
    return a ? a->rn : 0;
}

int answeredAnyOcc(int menu, int want)
{
    for (int i = 0; i < gNAns; i++)
        if (strcmp(gAns[i].nom, gArbor.menus[menu].nom) == 0 && (!want || gAns[i].rn == want)) return 1;
    return 0;
}

/* ---- index occurrences, in the order they were given ---- */

static int occCount(int code)
{
    int n = 0;
    for (int i = 0; i < gNOccs; i++) n += gOccs[i].code == code;
    return n;
}

static Occ *occNth(int code, int k)
{
    for (int i = 0; i < gNOccs; i++)
        if (gOccs[i].code == code && k-- == 0) return &gOccs[i];
    return NULL;
}

static Occ *occFind(int code, int occ)
{
    for (int i = 0; i < gNOccs; i++)
        if (gOccs[i].code == code && gOccs[i].occ == occ) return &gOccs[i];
    return NULL;
}

static Occ *occLast(int code)
{
    int n = occCount(code);
    return n ? occNth(code, n - 1) : NULL;
}

static int occRank(int code, int occ)
{
    for (int k = 0, n = occCount(code); k < n; k++)
        if (occNth(code, k)->occ == occ) return k;
    return -1;
}

static void occAdd(int code, int occ)
{
    gOccs = xgrow(gOccs, &gCOccs, gNOccs, sizeof *gOccs);
    gOccs[gNOccs++] = (Occ){ code, occ, 0 };
}

/* An occurrence goes with the answers of its block's menus for it. */
static void occRemove(int code, int occ)
{
    Occ *o = occFind(code, occ);
    if (!o) return;
    memmove(o, o + 1, (size_t)(gOccs + --gNOccs - o) * sizeof *o);
    int b = blockByCode(code);
    for (int s = b >= 0 ? gArbor.blocks[b].stepA : NST; s < NST && s < gArbor.blocks[b].stepF; s++) {
        Answer *a = ST[s].kind == K_MENU ? ansFind(gArbor.menus[ST[s].idx].nom, occ) : NULL;
        if (a) ansDel(a);
    }
}

/* ---- the tree's rules ---- */

static int menuConcerned(int m, int occ)
{
    Menu *M = &gArbor.menus[m];
    return condHolds(M->cond, m, occ, 1) && !condHolds(M->incomp, m, occ, 0);
}

static int repOk(int m, int k, int occ)
{
    Rep *R = &gArbor.menus[m].rep[k];
    return condHolds(R->cond, m, occ, 1) && !condHolds(R->incomp, m, occ, 0);
}

static int repAuto(int m, int k, int occ)
{
    Rep *R = &gArbor.menus[m].rep[k];
    return condHolds(R->acond, m, occ, 0) && !condHolds(R->aincomp, m, occ, 0);
}

/* The clauses an answer inserts: the menu's, then the answer's, those whose condition holds. */
static int clausesOf(int m, int k, int occ, char ***out)
{
    Menu *M = &gArbor.menus[m];
    Rep *R = &M->rep[k];
    int n = 0;
    *out = malloc(sizeof **out * (size_t)(M->ncl + R->ncl + 1));
    for (int pass = 0; pass < 2; pass++) {
        Clause *cl = pass ? R->cl : M->cl;
        for (int i = 0, nc = pass ? R->ncl : M->ncl; i < nc; i++)
            if (condHolds(cl[i].cond, m, occ, 1) && !condHolds(cl[i].incomp, m, occ, 0)) (*out)[n++] = xstrdup(cl[i].nom);
    }
    return n;
}

static int curMenu(void)
{
    return gPos >= 0 && gPos < NST && ST[gPos].kind == K_MENU ? ST[gPos].idx : -1;
}

static int curBlock(void)
{
    return gPos >= 0 && gPos < NST ? ST[gPos].block : -1;
}

/* The block an index call is about: the one whose start is VbPosHistMenu, else the pass's. */
static int blockSel(XVBC *r)
{
    int p = r->VBCIndex.VbPosHistMenu;
    return p >= 0 && p < NST && ST[p].kind == K_IDXA ? ST[p].block : curBlock();
}

static int blockClosed(int b)
{
    Occ *last = occLast(gArbor.blocks[b].code);
    return gClosed[b] || (last && last->fl);
}

static void setIndexFields(XVBC *r, int b)
{
    Block *B = &gArbor.blocks[b];
    r->VBCIndex.VbPosHistMenu = B->stepA;
    r->VBCIndex.VbMenuTypeIdx = B->type;
    r->VBCIndex.VbMenuSTypeIdx = B->stype;
    r->VBCIndex.VbIcode = B->code;
}

static char *occLabel(int b, int occ)
{
    Block *B = &gArbor.blocks[b];
    Entity *e;
    char *label = NULL;
    int n = entities(B->type, B->classe, &e);
    for (int k = 0; k < n && !label; k++)
        if (e[k].num == occ) label = xstrdup(e[k].label);
    entitiesFree(e, n);
    return label ? label : xprintf("n°%d", occ);
}

/* ---- the pass ---- */

static void walkArrays(void)
{
    arborEnsure();
    if (gWalkBlocks == gArbor.nblocks && gReplay) return;
    free(gReplay);
    free(gClosed);
    gReplay = calloc((size_t)gArbor.nblocks + 1, sizeof *gReplay);
    gClosed = calloc((size_t)gArbor.nblocks + 1, 1);
    gWalkBlocks = gArbor.nblocks;
}

static void histPush(int au)
{
    if (gNHist && gHist[gNHist - 1].pos == gPos && gHist[gNHist - 1].occ == gOcc) gNHist--;
    gHist = xgrow(gHist, &gCHist, gNHist, sizeof *gHist);
    gHist[gNHist++] = (Hist){ gPos, gOcc, au };
}

/* Puts the pass on step p, occurrence o: the blocks before it are replayed, those after it not yet. */
static void setPosition(XVBC *r, int p, int o)
{
    walkArrays();
    gPos = p;
    gOcc = o;
    for (int b = 0; b < gArbor.nblocks; b++) {
        Block *B = &gArbor.blocks[b];
        int n = occCount(B->code), k = occRank(B->code, o);
        if (p < B->stepA) gReplay[b] = gClosed[b] = 0;
        else if (p > B->stepF) gReplay[b] = n;
        else { gReplay[b] = k >= 0 ? k + 1 : n; gIdxBlock = b; gIdxOcc = o; }
    }
    int h = gNHist - 1;
    while (h >= 0 && !(gHist[h].pos == p && gHist[h].occ == o)) h--;
    if (h >= 0) gNHist = h;
    else while (gNHist && gHist[gNHist - 1].pos >= p) gNHist--;
    if (p >= 0 && p < NST) r->VBCPartie.VbPartieSelectBon = ST[p].part;
}

static int taskMenu(XVBC *r)
{
    int m = ST[gPos].idx, any = 0;
    Menu *M = &gArbor.menus[m];
    Answer *a = ansFind(M->nom, gOcc);
    r->VBCIndex.VbPosMenu = gPos;
    r->VBCIndex.VbIdxNum = gOcc;
    r->VBCWhatToAff.VbLastRep = -1;
    if (!menuConcerned(m, gOcc)) {
        if (a) ansDel(a);
        return 3;
    }
    for (int k = 0; k < M->nrep; k++) any |= repOk(m, k, gOcc);
    if (!any) {
        if (a) ansDel(a);
        return 4;
    }
    if (a && a->rn >= 1 && a->rn <= M->nrep && repOk(m, a->rn - 1, gOcc)) {
        r->VBCWhatToAff.VbLastRep = a->rn - 1;
        histPush(a->au);
        return 2;
    }
    if (a) ansDel(a);
    for (int k = 0; k < M->nrep; k++)
        if (repOk(m, k, gOcc) && repAuto(m, k, gOcc)) {
            ansSet(m, gOcc, k + 1, 1);
            r->VBCWhatToAff.VbLastRep = k;
            histPush(1);
            return 2;
        }
    histPush(0);
    return 1;
}

static int taskBlock(XVBC *r, int b)
{
    Block *B = &gArbor.blocks[b];
    setIndexFields(r, b);
    r->VBCIndex.VbIdxNum = 0;
    if (gReplay[b] < occCount(B->code)) {
        gOcc = occNth(B->code, gReplay[b]++)->occ;
        r->VBCIndex.VbIdxNum = gOcc;
        gIdxBlock = b;
        gIdxOcc = gOcc;
        return 12;
    }
    if (blockClosed(b)) {
        if (gReplay[b]++ != occCount(B->code)) return SKIP;
        gPos = B->stepF;   /* the end of a closed block, once its occurrences are replayed (task 13) */
        gOcc = 0;
        return 13;
    }
    gOcc = 0;
    return B->type;
}

/* The next step that asks something of RaoVB, from the step the pass stands on; the end of an
 * occurrence leads back to its block's start (the next occurrence, or past the block). */
static I32 advance(XVBC *r)
{
    walkArrays();
    int next = gPos + 1;
    if (gPos >= 0 && gPos < NST && ST[gPos].kind == K_IDXF) next = gArbor.blocks[ST[gPos].block].stepA;
    for (;;) {
        gPos = next;
        if (gPos >= NST) {
            gPos = NST;
            gOcc = 0;
            return r->VBCWhatToDo = 5;
        }
        Step *s = &ST[gPos];
        r->VBCPartie.VbPartieSelectBon = s->part;
        if (s->kind == K_MENU) {
            if (s->block < 0) gOcc = 0;
            return r->VBCWhatToDo = taskMenu(r);
        }
        if (s->kind == K_IDXF) {
            next = gArbor.blocks[s->block].stepA;
            continue;
        }
        int t = taskBlock(r, s->block);
        if (t != SKIP) return r->VBCWhatToDo = t;
        gOcc = 0;
        next = gArbor.blocks[s->block].stepF + 1;
    }
}

/* Task 1 on step p, occurrence o: the menu is shown again. */
static I32 askAt(XVBC *r, int p, int o)
{
    setPosition(r, p, o);
    Answer *a = ansFind(gArbor.menus[ST[p].idx].nom, o);
    r->VBCIndex.VbPosMenu = p;
    r->VBCIndex.VbIdxNum = o;
    r->VBCWhatToAff.VbLastRep = -1;
    histPush(a ? a->au : 0);
    return r->VBCWhatToDo = 1;
}

/* The exchange structure without a pass: what RaoVB reads of it is empty (the engine's strings and
 * tables it handed out are RaoVB's to free). */
static void xvbcClear(XVBC *r)
{
    memset(&r->VBCWhatToAff, 0, sizeof r->VBCWhatToAff);
    memset(&r->VBCClause, 0, sizeof r->VBCClause);
    memset(&r->VBCPartie, 0, sizeof r->VBCPartie);
    memset(&r->VBCMenuRep, 0, sizeof r->VBCMenuRep);
    memset(&r->VBCIndex, 0, sizeof r->VBCIndex);
    r->VBCWhatToAff.VbLastRep = -1;
}

/* The drafting's answers, occurrences, checksums and pass, all dropped. */
static void walkFree(void)
{
    while (gNAns) ansDel(&gAns[gNAns - 1]);
    free(gAns); free(gOccs); free(gHist); free(gReplay); free(gClosed);
    gAns = NULL; gOccs = NULL; gHist = NULL; gReplay = NULL; gClosed = NULL;
    gCAns = gNOccs = gCOccs = gNHist = gCHist = gWalkBlocks = 0;
    gPos = gIdxBlock = -1;
    gOcc = gIdxOcc = 0;
    gSumOld = gSumNew = gSumNewSet = 0;
}

/* Allocation et initialisation Sucture: the tree of the deed's nature (typeArbor 0) or of product
 * numProd is loaded for the drafting, with no answer nor occurrence yet (VBCGetDtChoix and
 * VBCGetDtIndexa read the deed's); *sum is its checksum (RaoVB's new sum, VBCSetSumRaoNew).
 * 0 when the tree was read. */
I32 CAllocInit(XVBC *r, XVBCGlo *g, I32 typeArbor, I32 numProd, I32 *sum)
{
    LOCKED;
    int rc = VBCGetArboFileName(g, NULL, 0, typeArbor, numProd);
    walkFree();
    arborFree();
    walkArrays();
    xvbcClear(r);
    r->VBCWhatToDo = 0;
    if (sum) *sum = gArbor.sum;
    return rc || !gArbor.nsteps;
}

/* Libére la Structure XVBC: what CAllocInit and the drafting hold goes; a later call loads the tree again. */
I32 CDeAlloc(XVBC *r)
{
    LOCKED;
    walkFree();
    arborFree();
    if (r) {
        xvbcClear(r);
        r->VBCWhatToDo = 0;
    }
    return 0;
}

/* Reset la sturcture XVBC: a new pass from the tree's first step. */
I32 VBCResetRao(XVBC *r)
{
    LOCKED;
    walkArrays();
    xvbcClear(r);
    gNHist = 0;
    gIdxBlock = -1;
    setPosition(r, -1, 0);
    return advance(r);
}

/* The task after the step the pass was put on (VBCWhatToDo 9, KGETNEXTTACHE, left by ResetIndex,
 * SetMenuCourToLastMenu and NewSetPosMenuINDEXFOfHistMenu): the same as MenuSuivant from there. */
I32 GetTache(XVBC *r, XVBCGlo *g)
{
    LOCKED;
    (void)g;
    return advance(r);
}

/* Saut de la présentation normal: the next step. */
I32 MenuSuivant(XVBC *r)
{
    LOCKED;
    return advance(r);
}

/* Retour menu precedent: the menu asked or replayed before the current one, automatic answers passed over. */
I32 MenuPrecedent(XVBC *r)
{
    LOCKED;
    walkArrays();
    int cur = gNHist;
    if (gNHist) gNHist--;
    while (gNHist && gHist[gNHist - 1].au) gNHist--;
    if (!gNHist) {
        gNHist = cur;
        return curMenu() >= 0 ? (r->VBCWhatToDo = 1) : advance(r);
    }
    return askAt(r, gHist[gNHist - 1].pos, gHist[gNHist - 1].occ);
}

/* The answer RaoVB chose (VbLastRep, its position; else the row EvtRet among those shown) is kept:
 * 1 when it replaces another answer of the menu. */
I32 ValidReponse(XVBC *r)
{
    LOCKED;
    int m = curMenu(), k = r->VBCWhatToAff.VbLastRep;
    if (m < 0 || !menuConcerned(m, gOcc)) return -1;
    Menu *M = &gArbor.menus[m];
    if (k < 0 || k >= M->nrep)
        for (int i = 0, row = r->VBCEvent.EvtRet; i < M->nrep; i++)
            if (repOk(m, i, gOcc) && row-- == 0) k = i;
    if (k < 0 || k >= M->nrep) return -1;
    Answer *a = ansFind(M->nom, gOcc);
    int changed = a && a->rn != k + 1, au = a && a->rn == k + 1 ? a->au : 0;
    ansSet(m, gOcc, k + 1, au);
    if (gNHist) gHist[gNHist - 1].au = au;
    return changed;
}

/* Clause a inserer: the clauses of the current menu's answer. */
I32 GetClauseInserer(XVBC *r)
{
    LOCKED;
    int m = curMenu();
    Answer *a = m >= 0 ? ansFind(gArbor.menus[m].nom, gOcc) : NULL;
    char **tab = NULL;
    int n = a && a->rn >= 1 && a->rn <= gArbor.menus[m].nrep ? clausesOf(m, a->rn - 1, gOcc, &tab) : 0;
    r->VBCClause.VbClauseNomMenu = xstrdup(m >= 0 ? gArbor.menus[m].nom : "");
    r->VBCClause.vbClauseIndex = gOcc;
    r->VBCClause.VbClauseNb = n;
    r->VBCClause.VbClauseTab = tab;
    return n;
}

/* The clauses answer *posRep of the current menu would insert. */
I32 GetMenuRepClause(XVBC *r, I32 *posRep)
{
    LOCKED;
    int m = curMenu(), k = posRep ? *posRep : -1;
    char **tab = NULL;
    int n = m >= 0 && k >= 0 && k < gArbor.menus[m].nrep ? clausesOf(m, k, gOcc, &tab) : 0;
    r->VBCClause.VbClauseNb = n;
    r->VBCClause.VbClauseTab = tab;
    return n;
}

/* The current menu as RaoVB shows it: name, question, the answers that may be given, the recorded one's row. */
I32 NewGetMenuRep(XVBC *r)
{
    LOCKED;
    int m = curMenu(), n = 0;
    Menu *M = m >= 0 ? &gArbor.menus[m] : NULL;
    XVBCMENU *w = &r->VBCWhatToAff;
    Answer *a = M ? ansFind(M->nom, gOcc) : NULL;
    w->VbMenuNom = xstrdup(M ? M->nom : "");
    w->VbMenuLib = xstrdup(M ? M->lib : "");
    w->VbTabRep = malloc(sizeof *w->VbTabRep * (size_t)(M ? M->nrep + 1 : 1));
    w->VbTabPosRepRao = malloc(sizeof(I32) * (size_t)(M ? M->nrep + 1 : 1));
    w->VbTabNumRepRao = malloc(sizeof(I32) * (size_t)(M ? M->nrep + 1 : 1));
    w->VbLastRep = -1;
    for (int k = 0; M && k < M->nrep; k++) {
        if (!repOk(m, k, gOcc)) continue;
        if (a && a->rn == k + 1) w->VbLastRep = n;
        w->VbTabRep[n] = xstrdup(M->rep[k].lib);
        w->VbTabPosRepRao[n] = k;
        w->VbTabNumRepRao[n++] = k + 1;
    }
    return w->VbNbRep = n;
}

static const char *stepName(int p)
{
    if (p < 0 || p >= NST) return "";
    return ST[p].kind == K_MENU ? gArbor.menus[ST[p].idx].nom : gArbor.blocks[ST[p].block].nom;
}

I32 GetMenuNomIdx(XVBC *r)
{
    LOCKED;
    r->VBCWhatToAff.VbMenuNom = xstrdup(stepName(gPos));
    r->VBCIndex.VbIdxNum = gOcc;
    return 0;
}

I32 GetMenuNomIdxPrecedent(XVBC *r)
{
    LOCKED;
    Hist *h = gNHist >= 2 ? &gHist[gNHist - 2] : NULL;
    r->VBCWhatToAff.VbMenuNom = xstrdup(h ? stepName(h->pos) : "");
    r->VBCIndex.VbIdxNum = h ? h->occ : 0;
    return h ? 0 : 1;
}

/* The current menu's question (an index's at a block's start). */
I32 GetMenuLibVB(XVBC *r)
{
    LOCKED;
    int m = curMenu(), b = curBlock();
    r->VBCWhatToAff.VbMenuLib = xstrdup(m >= 0 ? gArbor.menus[m].lib : b >= 0 ? gArbor.blocks[b].lib : "");
    return 0;
}

/* ---- the answers as lists ---- */

typedef struct { int pos, occ, block, menu; } Row;   /* menu -1: the index line of an occurrence */

static void rowAdd(Row **rows, int *n, int *cap, Row row)
{
    *rows = xgrow(*rows, cap, *n, sizeof **rows);
    (*rows)[(*n)++] = row;
}

/* The answers in the tree's order, each occurrence's index line before its menus. With check, the
 * answers whose menu is no longer concerned or whose answer can no longer be given are dropped. */
static int evalRows(Row **out, int check)
{
    Row *rows = NULL;
    int n = 0, cap = 0;
    for (int s = 0; s < NST; s++) {
        int b = ST[s].block, nocc = b >= 0 ? occCount(gArbor.blocks[b].code) : 1;
        if (ST[s].kind == K_MENU && b >= 0) continue;
        for (int k = 0; k < nocc; k++) {
            int occ = b >= 0 ? occNth(gArbor.blocks[b].code, k)->occ : 0, from = s, to = s + 1;
            if (b >= 0) {
                rowAdd(&rows, &n, &cap, (Row){ s, occ, b, -1 });
                from = s + 1;
                to = gArbor.blocks[b].stepF;
            }
            for (int t = from; t < to; t++) {
                if (ST[t].kind != K_MENU) continue;
                int m = ST[t].idx;
                Answer *a = ansFind(gArbor.menus[m].nom, occ);
                if (!a) continue;
                if (check && (!menuConcerned(m, occ) || a->rn < 1 || a->rn > gArbor.menus[m].nrep || !repOk(m, a->rn - 1, occ))) {
                    ansDel(a);
                    continue;
                }
                rowAdd(&rows, &n, &cap, (Row){ t, occ, b, m });
            }
        }
        if (b >= 0) s = gArbor.blocks[b].stepF;
    }
    *out = rows;
    return n;
}

static void menuRepClear(XVBC *r)
{
    memset(&r->VBCMenuRep, 0, sizeof r->VBCMenuRep);
}

/* The lines of a part, as RaoVB's answers list reads them. */
static void menuRepFill(XVBC *r, Row *rows, int n, int part)
{
    XVBCMENUREP *p = &r->VBCMenuRep;
    p->VbMenuRepSelect = part;
    p->VbMenuRepPartieLib = xstrdup(part >= 1 && part <= gArbor.nparts ? gArbor.parts[part - 1] : "");
    p->VbMenuRepNb = n;
    p->VbMenuRepTabIdx = calloc((size_t)n + 1, sizeof(I32));
    p->VbMenuRepTabNumIdx = calloc((size_t)n + 1, sizeof(I32));
    p->VbMenuRepTabPosMenu = calloc((size_t)n + 1, sizeof(I32));
    p->VbMenuRepTabAuto = calloc((size_t)n + 1, sizeof(I32));
    p->VbMenuRepTabMenu = calloc((size_t)n + 1, sizeof(char *));
    p->VbMenuRepTabMenuNom = calloc((size_t)n + 1, sizeof(char *));
    p->VbMenuRepTabRep = calloc((size_t)n + 1, sizeof(char *));
    for (int i = 0; i < n; i++) {
        Row *w = &rows[i];
        p->VbMenuRepTabNumIdx[i] = w->occ;
        p->VbMenuRepTabPosMenu[i] = w->pos;
        if (w->menu < 0) {
            Block *B = &gArbor.blocks[w->block];
            char *label = occLabel(w->block, w->occ);
            p->VbMenuRepTabIdx[i] = B->code;
            p->VbMenuRepTabMenu[i] = xprintf("%s : %s", B->lib, label);
            p->VbMenuRepTabMenuNom[i] = xstrdup(B->nom);
            p->VbMenuRepTabRep[i] = label;
            r->VBCIndex.VbPosHistMenuINDEXA = B->stepA;
            r->VBCIndex.VbMenuTypeIdx = B->type;
            r->VBCIndex.VbMenuSTypeIdx = B->stype;
        } else {
            Menu *M = &gArbor.menus[w->menu];
            Answer *a = ansFind(M->nom, w->occ);
            p->VbMenuRepTabMenu[i] = xstrdup(M->lib);
            p->VbMenuRepTabMenuNom[i] = xstrdup(M->nom);
            p->VbMenuRepTabRep[i] = xstrdup(a && a->rn >= 1 && a->rn <= M->nrep ? M->rep[a->rn - 1].lib : "");
            p->VbMenuRepTabAuto[i] = a ? a->au : 0;
        }
    }
}

/* The current menu's line once answered: 1, else 0 and nothing handed back. */
I32 GetMenuNomIdxComplet(XVBC *r)
{
    LOCKED;
    int m = curMenu();
    menuRepClear(r);
    if (m < 0 || !ansFind(gArbor.menus[m].nom, gOcc)) return 0;
    Row row = { gPos, gOcc, ST[gPos].block, m };
    menuRepFill(r, &row, 1, gArbor.menus[m].part);
    return 1;
}

/* Nom de l'INDEX: the line of the occurrence the pass entered last. */
I32 GetMenuNomINDEXAComplet(XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g;
    menuRepClear(r);
    if (gIdxBlock < 0 || gIdxBlock >= gArbor.nblocks || gIdxOcc <= 0) return 0;
    Block *B = &gArbor.blocks[gIdxBlock];
    Row row = { B->stepA, gIdxOcc, gIdxBlock, -1 };
    menuRepFill(r, &row, 1, B->part);
    setIndexFields(r, gIdxBlock);
    r->VBCIndex.VbPosHistMenuINDEXA = B->stepA;
    return 1;
}

/* The answered lines of part VbPartieSelectBon (from 1). */
I32 GetPartieMenuRepDtChoix(XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g;
    walkArrays();
    int part = r->VBCPartie.VbPartieSelectBon, n = 0;
    Row *rows, *mine;
    int all = evalRows(&rows, 0);
    mine = malloc(sizeof *mine * (size_t)(all + 1));
    for (int i = 0; i < all; i++)
        if (ST[rows[i].pos].part == part) mine[n++] = rows[i];
    menuRepFill(r, mine, n, part);
    free(rows);
    free(mine);
    return n;
}

I32 GetPartie(XVBC *r)
{
    LOCKED;
    arborEnsure();
    r->VBCPartie.VbPartieNb = gArbor.nparts;
    r->VBCPartie.VbPartieNumMaxStart = gArbor.nparts + 1;
    r->VBCPartie.VbPartieTab = malloc(sizeof(char *) * (size_t)(gArbor.nparts + 1));
    for (int i = 0; i < gArbor.nparts; i++) r->VBCPartie.VbPartieTab[i] = xstrdup(gArbor.parts[i]);
    return gArbor.nparts;
}

/* Before the answers are listed without a pass: the tree as it is now. */
I32 SansTesterUntilNextIdx(XVBC *r)
{
    LOCKED;
    (void)r;
    walkArrays();
    return gNAns;
}

/* Drops the answers that the current answers no longer reach: how many went. */
I32 TesterDtChoix(XVBC *r)
{
    LOCKED;
    (void)r;
    walkArrays();
    Row *rows;
    int before = gNAns, n = evalRows(&rows, 1);
    for (int i = gNAns - 1; i >= 0; i--) {
        int kept = 0;
        for (int k = 0; k < n && !kept; k++)
            kept = rows[k].menu >= 0 && rows[k].occ == gAns[i].occ && strcmp(gArbor.menus[rows[k].menu].nom, gAns[i].nom) == 0;
        if (!kept) ansDel(&gAns[i]);
    }
    free(rows);
    return before - gNAns;
}

/* The current menu's answer still holds (1), or it went (0). */
I32 TesterUntilNextMenu(XVBC *r)
{
    LOCKED;
    (void)r;
    int m = curMenu();
    Answer *a = m >= 0 ? ansFind(gArbor.menus[m].nom, gOcc) : NULL;
    if (a && (!menuConcerned(m, gOcc) || a->rn < 1 || a->rn > gArbor.menus[m].nrep || !repOk(m, a->rn - 1, gOcc))) {
        ansDel(a);
        return 0;
    }
    return a != NULL;
}

/* 1 when no concerned menu follows the current one in its part. */
I32 IsTheLastMenu(XVBC *r)
{
    LOCKED;
    int last = 1;
    for (int s = gPos + 1; last && gPos >= 0 && s < NST && ST[s].part == ST[gPos].part; s++)
        if (ST[s].kind == K_MENU) last = !menuConcerned(ST[s].idx, ST[s].block == curBlock() ? gOcc : 0);
    return r->VBCWhatToAff.VbIsTheLastMenu = last;
}

I32 ModifPartieCour(XVBC *r)
{
    LOCKED;
    arborEnsure();
    int p = r->VBCPartie.VbPartieSelectBon;
    return p >= 1 && p <= gArbor.nparts ? p : 0;
}

/* The menu VbPosMenu, occurrence VbIdxNum, is asked again. */
I32 ModifMenuCour(XVBC *r)
{
    LOCKED;
    walkArrays();
    int p = r->VBCIndex.VbPosMenu;
    if (p < 0 || p >= NST || ST[p].kind != K_MENU) return -1;
    return askAt(r, p, ST[p].block >= 0 ? r->VBCIndex.VbIdxNum : 0);
}

/* The pass stands on the last answered menu (not an index); GetTache or MenuSuivant goes on from there. */
I32 SetMenuCourToLastMenu(XVBC *r)
{
    LOCKED;
    walkArrays();
    Row *rows;
    int n = evalRows(&rows, 0), k = n - 1;
    while (k >= 0 && rows[k].menu < 0) k--;
    setPosition(r, k >= 0 ? rows[k].pos : -1, k >= 0 ? rows[k].occ : 0);
    free(rows);
    return r->VBCWhatToDo = T_GETNEXTTACHE;
}

/* Drops the answers from (posMenu, numIdx) to the end: how many answers and occurrences went. */
static int supprFrom(int posMenu, int numIdx)
{
    walkArrays();
    Row *rows;
    int n = evalRows(&rows, 0), from = 0, gone = 0;
    while (from < n && !(rows[from].pos == posMenu && rows[from].occ == numIdx)) from++;
    if (from == n)
        for (from = 0; from < n && rows[from].pos < posMenu; from++);
    for (int i = n - 1; i >= from; i--, gone++) {
        if (rows[i].menu >= 0) ansDel(ansFind(gArbor.menus[rows[i].menu].nom, rows[i].occ));
        else occRemove(gArbor.blocks[rows[i].block].code, rows[i].occ);
    }
    free(rows);
    return gone;
}

I32 SupprRaoMenu(XVBC *r, I32 numPartie, I32 posMenu, I32 numIdx)
{
    LOCKED;
    (void)r; (void)numPartie;
    return supprFrom(posMenu, numIdx);
}

I32 SupprRaoMenuVisu(XVBC *r, I32 numPartie, I32 posMenu, I32 numIdx)
{
    LOCKED;
    (void)r; (void)numPartie;
    return supprFrom(posMenu, numIdx);
}

/* Supprime Partie: the answers of part VbPartieSelectBon, of every part for 0; the pass starts again. */
I32 SupprPartie(XVBC *r)
{
    LOCKED;
    walkArrays();
    int p = r->VBCPartie.VbPartieSelectBon;
    for (int i = gNAns - 1; i >= 0; i--) {
        int m = menuByName(gAns[i].nom);
        if (p == 0 || (m >= 0 ? gArbor.menus[m].part : gAns[i].pn) == p) ansDel(&gAns[i]);
    }
    for (int i = gNOccs - 1; i >= 0; i--) {
        int b = blockByCode(gOccs[i].code);
        if (p == 0 || (b >= 0 && gArbor.blocks[b].part == p)) occRemove(gOccs[i].code, gOccs[i].occ);
    }
    gNHist = 0;
    setPosition(r, -1, 0);
    return 0;
}

I32 GetNumPartieOfMenu(XVBC *r, const char *nomMenu)
{
    LOCKED;
    (void)r;
    arborEnsure();
    int m = menuByName(nomMenu), b = blockByName(nomMenu);
    return m >= 0 ? gArbor.menus[m].part : b >= 0 ? gArbor.blocks[b].part : 0;
}

/* Reste rao: what is left to answer, as "PARTIE-<part>", "MENU-<occurrence>" (MENU-INDEX-0 for an
 * index) and its question, its answers each followed by "CLAUSE-<first clause>" when it inserts one.
 * With multiChoice, the menus answered automatically are left out. */
I32 GetRestRao(XVBCGlo *g, XVBC *r, I32 multiChoice)
{
    LOCKED;
    (void)g;
    walkArrays();
    char **tab = NULL;
    int n = 0, cap = 0, part = 0;
#define PUT(s) (tab = xgrow(tab, &cap, n, sizeof *tab), tab[n++] = (s))
#define PART(p) do { if (part != (p)) { part = (p); PUT(xprintf("PARTIE-%s", gArbor.parts[part - 1])); } } while (0)
    for (int s = 0; s < NST; s++) {
        int b = ST[s].block;
        if (ST[s].kind == K_IDXA && !blockClosed(b)) {
            PART(ST[s].part);
            PUT(xstrdup("MENU-INDEX-0"));
            PUT(xstrdup(gArbor.blocks[b].lib));
        }
        int nocc = b >= 0 ? occCount(gArbor.blocks[b].code) : 1;
        for (int k = 0; ST[s].kind != K_IDXF && (b < 0 || ST[s].kind == K_IDXA) && k < nocc; k++) {
            int occ = b >= 0 ? occNth(gArbor.blocks[b].code, k)->occ : 0;
            for (int t = b >= 0 ? s + 1 : s; t < (b >= 0 ? gArbor.blocks[b].stepF : s + 1); t++) {
                int m = ST[t].kind == K_MENU ? ST[t].idx : -1, autom = 0;
                if (m < 0 || ansFind(gArbor.menus[m].nom, occ) || !menuConcerned(m, occ)) continue;
                for (int j = 0; j < gArbor.menus[m].nrep; j++) autom |= repOk(m, j, occ) && repAuto(m, j, occ);
                if (multiChoice && autom) continue;
                PART(ST[t].part);
                PUT(xprintf("MENU-%d", occ));
                PUT(xstrdup(gArbor.menus[m].lib));
                for (int j = 0; j < gArbor.menus[m].nrep; j++) {
                    if (!repOk(m, j, occ)) continue;
                    char **cl;
                    Menu *M = &gArbor.menus[m];
                    int ncl = clausesOf(m, j, occ, &cl), own = 0;   /* the answer's own first clause, else the menu's */
                    for (int c = 0; c < M->ncl; c++) own += condHolds(M->cl[c].cond, m, occ, 1) && !condHolds(M->cl[c].incomp, m, occ, 0);
                    PUT(xstrdup(M->rep[j].lib));
                    if (ncl) PUT(xprintf("CLAUSE-%s", cl[ncl > own ? own : 0]));
                    for (int c = 0; c < ncl; c++) free(cl[c]);
                    free(cl);
                }
            }
        }
        if (b >= 0) s = gArbor.blocks[b].stepF;
    }
#undef PUT
#undef PART
    r->VBCClause.VbClauseNb = n;
    r->VBCClause.VbClauseTab = tab;
    return n;
}

/* ---- index occurrences ---- */

/* Get code Fiche Typo de l'INDEXA: the code of the pass's block (else VbPosHistMenu's). */
I32 GetINDEXAFCode(XVBC *r)
{
    LOCKED;
    walkArrays();
    int b = curBlock() >= 0 ? curBlock() : blockSel(r);
    if (b < 0) return 0;
    setIndexFields(r, b);
    return gArbor.blocks[b].code;
}

/* AJOUT Ds TABLEAU INDEX: occurrence VbIdxNum of the block asked is given (the last one with
 * lastIdx); the pass goes into it. */
I32 AjoutIndex(XVBC *r, I32 lastIdx)
{
    LOCKED;
    walkArrays();
    int b = curBlock() >= 0 ? curBlock() : blockSel(r), num = r->VBCIndex.VbIdxNum;
    if (b < 0 || num <= 0) return -1;
    int code = gArbor.blocks[b].code;
    if (!occFind(code, num)) occAdd(code, num);
    if (lastIdx) {
        for (int i = 0; i < gNOccs; i++)
            if (gOccs[i].code == code) gOccs[i].fl = 0;
        occFind(code, num)->fl = 1;
    }
    gReplay[b] = occRank(code, num) + 1;
    gPos = gArbor.blocks[b].stepA;
    gOcc = gIdxOcc = num;
    gIdxBlock = b;
    advance(r);
    return 0;
}

/* The drafter stops giving occurrences of block VbIcode: the pass stands at the block's end (task 9). */
I32 ResetIndex(XVBC *r)
{
    LOCKED;
    walkArrays();
    int b = blockByCode(r->VBCIndex.VbIcode);
    if (b < 0) b = curBlock();
    if (b < 0) return -1;
    Occ *last = occLast(gArbor.blocks[b].code);
    if (last) last->fl = 1;
    gClosed[b] = 1;
    gReplay[b] = occCount(gArbor.blocks[b].code) + 1;
    gPos = gArbor.blocks[b].stepF;
    gOcc = 0;
    r->VBCWhatToDo = T_GETNEXTTACHE;
    return 0;
}

I32 GetNbIdx(XVBC *r)
{
    LOCKED;
    walkArrays();
    int b = blockSel(r);
    return r->VBCIndex.VbNbIdx = b >= 0 ? occCount(gArbor.blocks[b].code) : 0;
}

/* How many occurrences the block could have: its clients, buildings or contacts. */
I32 GetNbIdxMax(XVBC *r)
{
    LOCKED;
    walkArrays();
    int b = blockSel(r), n = 0;
    if (b >= 0) {
        Entity *e;
        Block *B = &gArbor.blocks[b];
        n = B->type == T_INDEXAUTRE ? occCount(B->code) : entities(B->type, B->classe, &e);
        if (B->type != T_INDEXAUTRE) entitiesFree(e, n);
    }
    return r->VBCIndex.VbNbIdx = n;
}

I32 GetLastIdxNum(XVBC *r)
{
    LOCKED;
    walkArrays();
    int b = blockSel(r);
    Occ *last = b >= 0 ? occLast(gArbor.blocks[b].code) : NULL;
    r->VBCIndex.VbNbIdx = b >= 0 ? occCount(gArbor.blocks[b].code) : 0;
    return r->VBCIndex.VbIdxNum = last ? last->occ : 0;
}

/* The number after the block's highest occurrence. */
I32 GetNextNumIdx(XVBC *r)
{
    LOCKED;
    walkArrays();
    int b = blockSel(r), max = 0;
    for (int i = 0; b >= 0 && i < gNOccs; i++)
        if (gOccs[i].code == gArbor.blocks[b].code && gOccs[i].occ > max) max = gOccs[i].occ;
    return r->VBCIndex.VbIdxNum = max + 1;
}

/* Supprimer ligne INDEX: occurrence VbIdxNum of the block, with its answers. */
I32 NewSupprDtIdx(XVBC *r)
{
    LOCKED;
    walkArrays();
    int b = blockSel(r);
    if (b < 0) return -1;
    occRemove(gArbor.blocks[b].code, r->VBCIndex.VbIdxNum);
    return 0;
}

/* The pass stands at the end of occurrence VbIdxNum of the block; GetTache or MenuSuivant goes on
 * from there (the next occurrence, another one asked, or past the block). */
I32 NewSetPosMenuINDEXFOfHistMenu(XVBC *r)
{
    LOCKED;
    walkArrays();
    int b = blockSel(r);
    if (b < 0) return -1;
    setPosition(r, gArbor.blocks[b].stepF, r->VBCIndex.VbIdxNum);
    return r->VBCWhatToDo = T_GETNEXTTACHE;
}

/* Retour ligne derniere index normal: block icode is open again, its occurrences are asked for once more. */
I32 ResetFlgLastDtIndexaNumICode(XVBC *r, I32 icode)
{
    LOCKED;
    (void)r;
    walkArrays();
    int b = blockByCode(icode);
    Occ *last = occLast(icode);
    if (last) last->fl = 0;
    if (b >= 0) gClosed[b] = 0;
    return 0;
}

/* supprime index inter-bien: the occurrences whose client, building or contact the fiches no longer
 * hold go (listed for RaoVB: code, occurrence); a block closed while the fiches now hold more is open again. */
I32 NewDeleteDtIndexaIntervBien(XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g;
    walkArrays();
    int n = 0;
    I32 *codes = malloc(sizeof(I32) * (size_t)(gNOccs + 1)), *occs = malloc(sizeof(I32) * (size_t)(gNOccs + 1));
    for (int b = 0; b < gArbor.nblocks; b++) {
        Block *B = &gArbor.blocks[b];
        if (B->type == T_INDEXAUTRE) continue;
        Entity *e;
        int ne = entities(B->type, B->classe, &e), more = 0;
        for (int k = occCount(B->code) - 1; k >= 0; k--) {
            int occ = occNth(B->code, k)->occ, found = 0;
            for (int j = 0; j < ne && !found; j++) found = e[j].num == occ;
            if (found) continue;
            codes[n] = B->code;
            occs[n++] = occ;
            occRemove(B->code, occ);
        }
        for (int j = 0; j < ne; j++) more |= !occFind(B->code, e[j].num);
        Occ *last = occLast(B->code);
        if (more && last) last->fl = 0;
        entitiesFree(e, ne);
    }
    menuRepClear(r);
    r->VBCMenuRep.VbMenuRepNb = n;
    if (n) {
        r->VBCMenuRep.VbMenuRepTabIdx = codes;
        r->VBCMenuRep.VbMenuRepTabNumIdx = occs;
    } else {
        free(codes);
        free(occs);
    }
    return n;
}

/* The question (entry 0), then the block's clients, buildings or contacts not given yet, "NNN label". */
static I32 tabEntities(XVBCTABVARIABLE *t, int type)
{
    walkArrays();
    int b = curBlock() >= 0 ? curBlock() : gIdxBlock, classe = b >= 0 ? gArbor.blocks[b].classe : 0, n = 1;
    Entity *e;
    int ne = entities(type, classe, &e);
    char **labels = malloc(sizeof *labels * (size_t)(ne + 2));
    labels[0] = xstrdup(b >= 0 ? gArbor.blocks[b].lib : "");
    for (int k = 0; k < ne; k++)
        if (b < 0 || !occFind(gArbor.blocks[b].code, e[k].num)) labels[n++] = xprintf("%03d %s", e[k].num, e[k].label);
    labelsOut(t, labels, n);
    free(labels);
    entitiesFree(e, ne);
    return n;
}

I32 GetTabInterve(XVBCTABVARIABLE *t, XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g; (void)r;
    return tabEntities(t, T_INTERV);
}

I32 GetTabBien(XVBCTABVARIABLE *t, XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g; (void)r;
    return tabEntities(t, T_BIEN);
}

I32 GetTabContact(XVBCTABVARIABLE *t, XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g; (void)r;
    return tabEntities(t, T_CONTACT);
}

/* ---- DtChoix and DtIndexa ---- */

static int field(const char *line, const char *key, int dflt)
{
    char k[8];
    snprintf(k, sizeof k, "%s=", key);
    for (const char *p = line; p; p = strchr(p, ';') ? strchr(p, ';') + 1 : NULL)
        if (hasPrefix(p, k)) return atoi(p + strlen(k));
    return dflt;
}

/* Récup data choix du menu: the answers of DtChoix. */
I32 VBCGetDtChoix(XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g; (void)r;
    walkArrays();
    while (gNAns) ansDel(&gAns[gNAns - 1]);
    char *text = readText(localName(21)), *cur = text, *line;
    while ((line = nextLine(&cur))) {
        if (!hasPrefix(line, "MN=")) continue;
        char *nom = strndup(line + 3, strcspn(line + 3, ";"));
        Answer *a = ansFind(nom, field(line, "IX", 0));
        if (!a) a = ansAdd(nom, field(line, "IX", 0));
        a->pn = field(line, "PN", 0);
        a->rn = field(line, "RN", 0);
        a->au = field(line, "AU", 0);
        free(nom);
    }
    free(text);
    return gNAns;
}

static int byTree(const void *x, const void *y)
{
    const Answer *a = x, *b = y;
    int ma = menuByName(a->nom), mb = menuByName(b->nom);
    int sa = ma >= 0 ? gArbor.menus[ma].step : NST, sb = mb >= 0 ? gArbor.menus[mb].step : NST;
    return sa != sb ? sa - sb : a->occ - b->occ;
}

/* Export Choix: DtChoix, in the tree's order. */
I32 VBCExportDtChoix(XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g; (void)r;
    walkArrays();
    const char *path = localName(21);
    if (!*path) return -1;
    qsort(gAns, (size_t)gNAns, sizeof *gAns, byTree);
    char *text = xstrdup("");
    for (int i = 0; i < gNAns; i++) {
        int m = menuByName(gAns[i].nom);
        char *t = xprintf("%sMN=%s;PN=%d;IX=%d;RN=%d;AU=%d\r\n", text, gAns[i].nom, m >= 0 ? gArbor.menus[m].part : gAns[i].pn,
                          gAns[i].occ, gAns[i].rn, gAns[i].au);
        free(text);
        text = t;
    }
    int rc = writeText(path, text);
    free(text);
    return rc;
}

/* Récup data Indexées: DtIndexa, the tree's checksum at the last drafting and the occurrences. */
I32 VBCGetDtIndexa(XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g; (void)r;
    gNOccs = 0;
    gSumOld = 0;
    char *text = readText(localName(22)), *cur = text, *line;
    while ((line = nextLine(&cur))) {
        if (hasPrefix(line, "SUM=")) gSumOld = atoi(line + 4);
        else if (hasPrefix(line, "IC=") && !occFind(field(line, "IC", 0), field(line, "IX", 0))) {
            occAdd(field(line, "IC", 0), field(line, "IX", 0));
            gOccs[gNOccs - 1].fl = field(line, "FL", 0);
        }
    }
    free(text);
    return gNOccs;
}

I32 VBCExportDtIndexa(XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g; (void)r;
    const char *path = localName(22);
    if (!*path) return -1;
    char *text = xprintf("SUM=%d\r\n", gSumNewSet ? gSumNew : gSumOld);
    for (int i = 0; i < gNOccs; i++) {
        char *t = xprintf("%sIC=%d;IX=%d;FL=%d\r\n", text, gOccs[i].code, gOccs[i].occ, gOccs[i].fl);
        free(text);
        text = t;
    }
    int rc = writeText(path, text);
    free(text);
    return rc;
}

/* The answers imported (PN=-1, or a part that no longer holds their menu), for RaoVB: menu and
 * occurrence; 1 when every answer is one. */
I32 VBCDtChoixCtrlPartie(XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g;
    walkArrays();
    int n = 0;
    menuRepClear(r);
    r->VBCMenuRep.VbMenuRepTabMenu = malloc(sizeof(char *) * (size_t)(gNAns + 1));
    r->VBCMenuRep.VbMenuRepTabIdx = malloc(sizeof(I32) * (size_t)(gNAns + 1));
    for (int i = 0; i < gNAns; i++) {
        int m = menuByName(gAns[i].nom);
        if (gAns[i].pn != -1 && (m < 0 || gAns[i].pn == gArbor.menus[m].part)) continue;
        r->VBCMenuRep.VbMenuRepTabMenu[n] = xstrdup(gAns[i].nom);
        r->VBCMenuRep.VbMenuRepTabIdx[n++] = gAns[i].occ;
    }
    r->VBCMenuRep.VbMenuRepNb = n;
    return n > 0 && n == gNAns;
}

/* Controle Position and Repetitif: drops the answers the tree cannot hold (unknown menu, answer out of range). */
I32 VBCDtChoixCtrlPosRep(XVBCGlo *g, XVBC *r)
{
    LOCKED;
    (void)g; (void)r;
    walkArrays();
    int gone = 0;
    for (int i = gNAns - 1; i >= 0 && gArbor.nmenus; i--) {
        int m = menuByName(gAns[i].nom);
        if (m < 0 || gAns[i].rn < 1 || gAns[i].rn > gArbor.menus[m].nrep || (gArbor.menus[m].block < 0 && gAns[i].occ != 0)) {
            ansDel(&gAns[i]);
            gone++;
        }
    }
    return gone;
}

I32 VBCGetSumRaoOld(I32 *sum, XVBCGlo *g)
{
    LOCKED;
    (void)g;
    if (sum) *sum = gSumOld;
    return gSumOld;
}

I32 VBCSetSumRaoNew(XVBCGlo *g, I32 sum)
{
    LOCKED;
    (void)g;
    gSumNew = sum;
    gSumNewSet = 1;
    return 0;
}
