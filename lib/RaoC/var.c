/* RaoC: the deed's variables. The fiches (constants, dossier, clients, buildings, contacts, deed
 * variables, imports) as ChargeFichiers loads them, DtRep (the values typed in the document, written
 * by RaoVB), DtVar (the engine's export, read back as the state of the last access); one variable a
 * line, <NAME.i>value</NAME.i>. RaoVB names them with a leading ':' (":1H_4.1"). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "RaoC.h"

VarSet gFiches;
static VarSet gOld, gDtVar, gDtRep;
static const int gFicheTypes[] = { 2, 12, 14, 15, 16, 18, 19, 20, 26 };
#define NFICHES (int)(sizeof gFicheTypes / sizeof *gFicheTypes)
static long gStamps[NFICHES];
static int gFichesLoaded;

/* ---- sets of variables, kept sorted by name ---- */

static int varFind(VarSet *s, const char *name, int *at)
{
    int lo = 0, hi = s->n - 1;
    while (lo <= hi) {
        int mid = (lo + hi) / 2, c = strcmp(s->v[mid].name, name);
        if (c == 0) { *at = mid; return 1; }
        if (c < 0) lo = mid + 1; else hi = mid - 1;
    }
    *at = lo;
    return 0;
}

static void varSet(VarSet *s, const char *name, const char *val)
{
    int at;
    if (varFind(s, name, &at)) { free(s->v[at].val); s->v[at].val = xstrdup(val); return; }
    s->v = xgrow(s->v, &s->cap, s->n, sizeof *s->v);
    memmove(s->v + at + 1, s->v + at, (size_t)(s->n - at) * sizeof *s->v);
    s->v[at].name = xstrdup(name);
    s->v[at].val = xstrdup(val);
    s->n++;
}

const char *varGet(VarSet *s, const char *name)
{
    int at;
    return varFind(s, name, &at) ? s->v[at].val : NULL;
}

static void varClear(VarSet *s)
{
    for (int i = 0; i < s->n; i++) { free(s->v[i].name); free(s->v[i].val); }
    free(s->v);
    memset(s, 0, sizeof *s);
}

static void varCopy(VarSet *to, VarSet *from)
{
    for (int i = 0; i < from->n; i++) varSet(to, from->v[i].name, from->v[i].val);
}

/* Adds the variables of a file's text: <NAME>value</NAME>, a value possibly over several lines. */
static int varParse(VarSet *s, const char *text)
{
    int n = 0;
    for (const char *p = text ? strchr(text, '<') : NULL; p; p = strchr(p, '<')) {
        const char *e = strchr(p, '>');
        if (!e) break;
        if (p[1] == '/' || e == p + 1) { p = e; continue; }
        char *name = strndup(p + 1, (size_t)(e - p - 1)), *close = xprintf("</%s>", name);
        const char *stop = strstr(e + 1, close);
        if (stop) {
            char *val = strndup(e + 1, (size_t)(stop - e - 1));
            varSet(s, name, val);
            free(val);
            n++;
            p = stop + strlen(close);
        } else p = e;
        free(name);
        free(close);
    }
    return n;
}

static int varWrite(VarSet *s, const char *path)
{
    size_t len = 1;
    for (int i = 0; i < s->n; i++) len += 2 * strlen(s->v[i].name) + strlen(s->v[i].val) + 8;
    char *text = malloc(len), *o = text;
    *o = 0;
    for (int i = 0; i < s->n; i++) o += sprintf(o, "<%s>%s</%s>\r\n", s->v[i].name, s->v[i].val, s->v[i].name);
    int rc = writeText(path, text);
    free(text);
    return rc;
}

/* ---- the fiches ---- */

static void fichesLoad(void)
{
    varClear(&gFiches);
    for (int i = 0; i < NFICHES; i++) {
        const char *path = localName(gFicheTypes[i]);
        gStamps[i] = fileStamp(path);
        char *text = readText(path);
        varParse(&gFiches, text);
        free(text);
    }
    gFichesLoaded = 1;
}

/* Loads the fiches again when one changed on disk (RaoVB fetches a fiche again when it changed on the
 * server); the values held before become the last access's when no DtVar gave one. */
void fichesEnsure(void)
{
    int changed = !gFichesLoaded;
    for (int i = 0; i < NFICHES && !changed; i++) changed = fileStamp(localName(gFicheTypes[i])) != gStamps[i];
    if (!changed) return;
    VarSet before = gFiches;
    memset(&gFiches, 0, sizeof gFiches);
    fichesLoad();
    if (gOld.n == 0 && before.n) gOld = before;
    else varClear(&before);
}

static const char *plain(const char *name)
{
    return name && name[0] == ':' ? name + 1 : name ? name : "";
}

const char *varValue(const char *name)
{
    const char *v;
    name = plain(name);
    if ((v = varGet(&gDtRep, name)) || (v = varGet(&gFiches, name)) || (v = varGet(&gDtVar, name))) return v;
    return "";
}

/* 0 unknown, 1 known, 2 a fiche's value that changed since the last access. */
static const char *varState(const char *name)
{
    name = plain(name);
    if (varGet(&gDtRep, name)) return "1";
    const char *v = varGet(&gFiches, name);
    if (v) {
        const char *old = gOld.n ? varGet(&gOld, name) : v;
        return old && strcmp(old, v) == 0 ? "1" : "2";
    }
    return varGet(&gDtVar, name) ? "1" : "0";
}

/* The entity a variable belongs to: "1B" and "3" for "1B_41_2.3". */
static int entityOf(const char *name, char *prefix, char *idx)
{
    name = plain(name);
    const char *u = strchr(name, '_'), *d = strrchr(name, '.');
    if (!u || !d || d < u || u == name || u - name > 8) return 0;
    snprintf(prefix, 9, "%.*s", (int)(u - name), name);
    snprintf(idx, 16, "%s", d + 1);
    return 1;
}

static const char *varId(const char *name)
{
    char prefix[9], idx[16], id[40];
    if (!entityOf(name, prefix, idx)) return "";
    snprintf(id, sizeof id, "%s_0.%s", prefix, idx);
    return varValue(id);
}

/* ---- variable tables handed to RaoVB ---- */

typedef struct { XVBCVAR *e; int n, cap; } Table;

static void tableAdd(Table *t, char *nom)
{
    t->e = xgrow(t->e, &t->cap, t->n, sizeof *t->e);
    t->e[t->n].nom = nom;
    t->e[t->n].etat = xstrdup(varState(nom));
    t->e[t->n].val = xstrdup(varValue(nom));
    t->e[t->n++].id = xstrdup(varId(nom));
}

static I32 tableOut(XVBCTABVARIABLE *t, Table *out)
{
    t->VbTabVar = out->e;
    return t->VbNbVar = out->n;
}

static int rowOf(const char *name, const char *base, const char *idx)
{
    size_t b = strlen(base);
    if (strncmp(name, base, b) != 0 || name[b] != '_') return 0;
    char *end;
    long r = strtol(name + b + 1, &end, 10);
    return end > name + b + 1 && *end == '.' && strcmp(end + 1, idx) == 0 ? (int)r : 0;
}

static int byRow(const void *a, const void *b)
{
    return ((const int *)a)[0] - ((const int *)b)[0];
}

/* The rows of a variable (":1B_41.1" has ":1B_41_1.1", ":1B_41_2.1", ...), in row order. */
static int rows(const char *name, char ***out)
{
    name = plain(name);
    const char *d = strrchr(name, '.');
    *out = NULL;
    if (!d) return 0;
    char *base = strndup(name, (size_t)(d - name));
    VarSet seen = { 0 };
    VarSet *sets[] = { &gFiches, &gDtRep, &gDtVar };
    for (int k = 0; k < 3; k++)
        for (int i = 0; i < sets[k]->n; i++)
            if (rowOf(sets[k]->v[i].name, base, d + 1)) varSet(&seen, sets[k]->v[i].name, "");
    int (*order)[2] = malloc(sizeof *order * (seen.n + 1));
    for (int i = 0; i < seen.n; i++) { order[i][0] = rowOf(seen.v[i].name, base, d + 1); order[i][1] = i; }
    qsort(order, seen.n, sizeof *order, byRow);
    *out = malloc(sizeof **out * (seen.n + 1));
    for (int i = 0; i < seen.n; i++) (*out)[i] = xprintf(":%s", seen.v[order[i][1]].name);
    int n = seen.n;
    free(order);
    free(base);
    varClear(&seen);
    return n;
}

/* recup des variable: each name asked (RaoVB's strings, kept) with its state, value and id, then its rows. */
I32 RecupVarVal(XVBCTABVARIABLE *t, XVBCGlo *g, I32 memo)
{
    LOCKED;
    (void)g; (void)memo;
    fichesEnsure();
    Table out = { 0 };
    XVBCVAR *in = t->VbTabVar;
    for (int i = 0; in && i < t->VbNbVar; i++) {
        char **r, *nom = in[i].nom ? in[i].nom : xstrdup("");
        tableAdd(&out, nom);
        int n = rows(nom, &r);
        for (int k = 0; k < n; k++) tableAdd(&out, r[k]);
        free(r);
    }
    free(in);
    return tableOut(t, &out);
}

/* Monter la fiche en Mémoire: every variable of the entity nomVar belongs to (":1H_3.1": client 1 of class 1, a man). */
I32 VBCMonteFiche(XVBCTABVARIABLE *t, XVBCGlo *g, const char *nomVar)
{
    LOCKED;
    (void)g;
    fichesEnsure();
    free(t->VbTabVar);
    Table out = { 0 };
    char prefix[9], idx[16], p2[9], i2[16];
    if (entityOf(nomVar, prefix, idx))
        for (int i = 0; i < gFiches.n; i++)
            if (entityOf(gFiches.v[i].name, p2, i2) && strcmp(p2, prefix) == 0 && strcmp(i2, idx) == 0)
                tableAdd(&out, xprintf(":%s", gFiches.v[i].name));
    return tableOut(t, &out);
}

/* The deed's variables as the drafting left them at the last access (DtVar). */
I32 VBCVarStartRao(XVBCTABVARIABLE *t, XVBCGlo *g)
{
    LOCKED;
    (void)g;
    fichesEnsure();
    free(t->VbTabVar);
    Table out = { 0 };
    for (int i = 0; i < gDtVar.n; i++) tableAdd(&out, xprintf(":%s", gDtVar.v[i].name));
    return tableOut(t, &out);
}

/* Chargement des fichier indispensable a l'utilisation de RaoC: the fiches. */
I32 ChargeFichiers(XVBCGlo *g)
{
    LOCKED;
    fichesLoad();
    if (g) g->VBCActe0 = gFiches.n;
    return 0;
}

I32 VBCFreeActe0Old(XVBCGlo *g)
{
    LOCKED;
    varClear(&gOld);
    if (g) g->VBCActe0Old = 0;
    return 0;
}

I32 VBCFreeActe0(XVBCGlo *g)
{
    LOCKED;
    varClear(&gFiches); varClear(&gOld); varClear(&gDtVar); varClear(&gDtRep);
    gFichesLoaded = 0;
    if (g) g->VBCActe0 = g->VBCActe0Old = 0;
    return 0;
}

/* Récup data variable interactive: DtVar, the variables as the last access left them. */
I32 VBCGetDtVar(XVBCGlo *g, I32 flag)
{
    LOCKED;
    (void)flag;
    char *text = readText(localName(23));
    varClear(&gDtVar);
    varClear(&gOld);
    varParse(&gDtVar, text);
    varCopy(&gOld, &gDtVar);
    free(text);
    if (g) g->VBCActe0Old = gOld.n;
    return gDtVar.n;
}

/* Récup data variable de représentation: DtRep, as RaoVB wrote it. */
I32 VBCGetDtRep(XVBCGlo *g)
{
    LOCKED;
    (void)g;
    char *text = readText(localName(24));
    varClear(&gDtRep);
    varParse(&gDtRep, text);
    free(text);
    return gDtRep.n;
}

/* Every variable known now, fiches over DtVar and DtRep over both. */
static int exportAll(const char *path)
{
    VarSet all = { 0 };
    varCopy(&all, &gDtVar);
    varCopy(&all, &gFiches);
    varCopy(&all, &gDtRep);
    int rc = *path ? varWrite(&all, path) : -1;
    int n = all.n;
    varClear(&all);
    return rc == 0 ? n : -1;
}

/* Export variable interactive et de représentation: DtVar. */
I32 VBCExportDtVar(XVBCGlo *g)
{
    LOCKED;
    (void)g;
    fichesEnsure();
    return exportAll(localName(23)) < 0 ? -1 : 0;
}

/* The variables handed to the succession, donation and divorce calculators: the deed's variables,
 * written to the exchange file of type 8 (the folder RaoVB gives the calculator). */
I32 VBCVarDefunt(XVBCGlo *g)
{
    LOCKED;
    (void)g;
    fichesEnsure();
    return exportAll(localName(8));
}

I32 VBCVarDp(XVBCGlo *g)
{
    return VBCVarDefunt(g);
}

I32 VBCVarDiv(XVBCGlo *g)
{
    return VBCVarDefunt(g);
}

/* A change in the clients (1) or the buildings (2), or both (7), since the last access. */
I32 VBCIsSameInterBien(XVBCGlo *g)
{
    LOCKED;
    (void)g;
    fichesEnsure();
    int persons = 0, biens = 0;
    VarSet *sets[2] = { &gFiches, &gOld };
    for (int k = 0; k < 2 && gOld.n; k++)
        for (int i = 0; i < sets[k]->n; i++) {
            char prefix[9], idx[16];
            const char *name = sets[k]->v[i].name, *other = varGet(sets[1 - k], name);
            if (!entityOf(name, prefix, idx) || (other && strcmp(other, sets[k]->v[i].val) == 0)) continue;
            char letter = prefix[strlen(prefix) - 1];
            if (prefix[0] < '0' || prefix[0] > '9') continue;
            if (letter == 'B') biens = 1;
            else if (strchr("HFMC", letter)) persons = 1;
        }
    return persons && biens ? 7 : biens ? 2 : persons ? 1 : 0;
}

/* ---- the entities a block runs over ---- */

static char *fullName(const char *nom, const char *prenom)
{
    return *nom && *prenom ? xprintf("%s %s", nom, prenom) : xstrdup(*nom ? nom : prenom);
}

/* What the drafter reads for an entity: a building's description, a contact's or a client's name
 * (the couple's two names, or the company's name). */
static char *entityLabel(int type, int classe, int num)
{
    char a[64], b[64];
    if (type == T_BIEN) {
        snprintf(a, sizeof a, "%dB_1.%d", classe, num);
        return xstrdup(varValue(a));
    }
    if (type == T_CONTACT) {
        snprintf(a, sizeof a, "K_4.%d", num);
        snprintf(b, sizeof b, "K_3.%d", num);
        return fullName(varValue(a), varValue(b));
    }
    snprintf(a, sizeof a, "%dH_4.%d", classe, num);
    snprintf(b, sizeof b, "%dH_3.%d", classe, num);
    char *h = fullName(varValue(a), varValue(b));
    snprintf(a, sizeof a, "%dF_4.%d", classe, num);
    snprintf(b, sizeof b, "%dF_3.%d", classe, num);
    char *f = fullName(varValue(a), varValue(b)), *label;
    snprintf(a, sizeof a, "%dC_1.%d", classe, num);
    snprintf(b, sizeof b, "%dM_5.%d", classe, num);
    if ((*varValue(a) && strcmp(varValue(a), "P") != 0) || (!*h && !*f)) label = xstrdup(varValue(b));
    else label = *h && *f ? xprintf("%s et %s", h, f) : xstrdup(*h ? h : f);
    free(h);
    free(f);
    return label;
}

static int byNum(const void *a, const void *b)
{
    return ((const Entity *)a)->num - ((const Entity *)b)->num;
}

int entities(int type, int classe, Entity **out)
{
    fichesEnsure();
    Entity *e = NULL;
    int n = 0, cap = 0;
    for (int i = 0; i < gFiches.n; i++) {
        char prefix[9], idx[16], want[9];
        if (!entityOf(gFiches.v[i].name, prefix, idx)) continue;
        char letter = prefix[strlen(prefix) - 1];
        snprintf(want, sizeof want, "%d%c", classe, letter);
        int ok = type == T_CONTACT ? strcmp(prefix, "K") == 0
               : type == T_BIEN ? letter == 'B' && strcmp(prefix, want) == 0
               : type == T_INTERV ? strchr("HFMC", letter) && strcmp(prefix, want) == 0 : 0;
        int num = atoi(idx), k;
        if (!ok || num <= 0) continue;
        for (k = 0; k < n && e[k].num != num; k++);
        if (k < n) continue;
        e = xgrow(e, &cap, n, sizeof *e);
        e[n].num = num;
        e[n++].label = NULL;
    }
    if (n) qsort(e, n, sizeof *e, byNum);
    for (int k = 0; k < n; k++) e[k].label = entityLabel(type, classe, e[k].num);
    *out = e;
    return n;
}

void entitiesFree(Entity *e, int n)
{
    for (int k = 0; k < n; k++) free(e[k].label);
    free(e);
}

/* A building's parcels from its rows 41 (section and number), 42 (place) and 44 (area). */
I32 VBCGenCadastre(char **out, XVBCGlo *g, I32 classe, I32 index)
{
    LOCKED;
    (void)g;
    fichesEnsure();
    char name[64], **r, *text = xstrdup("");
    snprintf(name, sizeof name, "%dB_41.%d", classe, index);
    int n = rows(name, &r);
    for (int k = 0; k < n; k++) {
        int row = atoi(strrchr(r[k], '_') + 1);
        char n42[64], n44[64];
        snprintf(n42, sizeof n42, "%dB_42_%d.%d", classe, row, index);
        snprintf(n44, sizeof n44, "%dB_44_%d.%d", classe, row, index);
        const char *place = varValue(n42), *area = varValue(n44);
        char *line = xprintf("%s%s%s%s%s%s%s%s", text, *text ? "; " : "", varValue(r[k]), *place ? " (" : "",
                             place, *place ? ")" : "", *area ? " : " : "", area);
        free(text);
        text = line;
        free(r[k]);
    }
    free(r);
    *out = text;
    return n;
}

/* A table of labels for RaoVB (the label in each entry's name slot). */
void labelsOut(XVBCTABVARIABLE *t, char **labels, int n)
{
    XVBCVAR *e = calloc((size_t)n + 1, sizeof *e);
    for (int k = 0; k < n; k++) e[k].nom = labels[k];
    t->VbTabVar = e;
    t->VbNbVar = n;
}

/* The clients or buildings of a class, "NNN label". */
static I32 tabOfClasse(XVBCTABVARIABLE *t, int type, I32 classe)
{
    Entity *e;
    int n = entities(type, classe, &e);
    char **labels = malloc(sizeof *labels * (n + 1));
    for (int k = 0; k < n; k++) labels[k] = xprintf("%03d %s", e[k].num, e[k].label);
    labelsOut(t, labels, n);
    free(labels);
    entitiesFree(e, n);
    return n;
}

/* Explorer le tableau des variables de Bien: the buildings of a class. */
I32 GetTabBienOfClasse(XVBCTABVARIABLE *t, XVBCGlo *g, I32 classe)
{
    LOCKED;
    (void)g;
    return tabOfClasse(t, T_BIEN, classe);
}

/* The clients (intervenants) of a class. */
I32 GetTabIntervenantOfClasse(XVBCTABVARIABLE *t, XVBCGlo *g, I32 classe)
{
    LOCKED;
    (void)g;
    return tabOfClasse(t, T_INTERV, classe);
}
