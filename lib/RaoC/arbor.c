/* RaoC: the deed's tree of parts, menus, answers and clauses (README.md, "The tree"), as steps the
 * drafting walks: each menu, and the start and the end of each index block. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "RaoC.h"

Arbor gArbor;

static void arborFree(void)
{
    for (int i = 0; i < gArbor.nparts; i++) free(gArbor.parts[i]);
    for (int i = 0; i < gArbor.nmenus; i++) {
        Menu *m = &gArbor.menus[i];
        for (int k = 0; k < m->ncl; k++) { free(m->cl[k].nom); free(m->cl[k].cond); free(m->cl[k].incomp); }
        for (int j = 0; j < m->nrep; j++) {
            Rep *r = &m->rep[j];
            for (int k = 0; k < r->ncl; k++) { free(r->cl[k].nom); free(r->cl[k].cond); free(r->cl[k].incomp); }
            free(r->cl); free(r->lib); free(r->cond); free(r->incomp); free(r->acond); free(r->aincomp);
        }
        free(m->cl); free(m->rep); free(m->nom); free(m->lib); free(m->cond); free(m->incomp);
    }
    for (int i = 0; i < gArbor.nblocks; i++) free(gArbor.blocks[i].lib);
    free(gArbor.parts); free(gArbor.menus); free(gArbor.blocks); free(gArbor.steps); free(gArbor.path);
    memset(&gArbor, 0, sizeof gArbor);
}

static void addStep(int kind, int idx, int part, int block)
{
    gArbor.steps = xgrow(gArbor.steps, &gArbor.csteps, gArbor.nsteps, sizeof *gArbor.steps);
    gArbor.steps[gArbor.nsteps] = (Step){ kind, idx, part, block };
    gArbor.nsteps++;
}

static int indexType(const char *s)
{
    if (strcmp(s, "AUTRE") == 0) return T_INDEXAUTRE;
    if (strcmp(s, "CONTACT") == 0) return T_CONTACT;
    if (strcmp(s, "BIEN") == 0) return T_BIEN;
    if (strcmp(s, "INTERVENANT") == 0) return T_INTERV;
    return atoi(s);
}

static void addClause(Clause **cl, int *n, int *cap, char **f)
{
    *cl = xgrow(*cl, cap, *n, sizeof **cl);
    (*cl)[(*n)++] = (Clause){ xstrdup(f[1]), xstrdup(f[2]), xstrdup(f[3]) };
}

static void arborParse(char *text)
{
    int block = -1;
    char *cur = text, *line;
    while ((line = nextLine(&cur))) {
        while (*line == ' ' || *line == '\t') line++;
        if (!*line || *line == '#') continue;
        char *f[7] = { 0 };
        int nf = 0;
        for (char *p = line; nf < 7; nf++) {
            f[nf] = p;
            p = strchr(p, '|');
            if (!p) { nf++; break; }
            *p++ = 0;
        }
        for (int i = nf; i < 7; i++) f[i] = "";
        int part = gArbor.nparts;
        Menu *m = gArbor.nmenus ? &gArbor.menus[gArbor.nmenus - 1] : NULL;
        if (strcmp(f[0], "PARTIE") == 0) {
            gArbor.parts = xgrow(gArbor.parts, &gArbor.cparts, gArbor.nparts, sizeof *gArbor.parts);
            gArbor.parts[gArbor.nparts++] = xstrdup(f[1]);
        } else if (strcmp(f[0], "INDEX") == 0 && part) {
            gArbor.blocks = xgrow(gArbor.blocks, &gArbor.cblocks, gArbor.nblocks, sizeof *gArbor.blocks);
            Block *b = &gArbor.blocks[block = gArbor.nblocks++];
            *b = (Block){ atoi(f[1]), indexType(f[2]), atoi(f[3]), atoi(f[4]), part, gArbor.nsteps, -1, xstrdup(f[5]), "" };
            snprintf(b->nom, sizeof b->nom, "INDEXA%02d", b->code);
            addStep(K_IDXA, block, part, block);
        } else if (strcmp(f[0], "FININDEX") == 0 && block >= 0) {
            gArbor.blocks[block].stepF = gArbor.nsteps;
            addStep(K_IDXF, block, part, block);
            block = -1;
        } else if (strcmp(f[0], "MENU") == 0 && part) {
            gArbor.menus = xgrow(gArbor.menus, &gArbor.cmenus, gArbor.nmenus, sizeof *gArbor.menus);
            m = &gArbor.menus[gArbor.nmenus];
            *m = (Menu){ .nom = xstrdup(f[1]), .lib = xstrdup(f[2]), .cond = xstrdup(f[3]), .incomp = xstrdup(f[4]),
                         .part = part, .block = block, .step = gArbor.nsteps };
            addStep(K_MENU, gArbor.nmenus++, part, block);
        } else if (strcmp(f[0], "REP") == 0 && m) {
            m->rep = xgrow(m->rep, &m->crep, m->nrep, sizeof *m->rep);
            m->rep[m->nrep++] = (Rep){ xstrdup(f[1]), xstrdup(f[2]), xstrdup(f[3]), xstrdup(f[4]), xstrdup(f[5]), NULL, 0, 0 };
        } else if (strcmp(f[0], "CLAUSE") == 0 && m) {
            if (m->nrep) addClause(&m->rep[m->nrep - 1].cl, &m->rep[m->nrep - 1].ncl, &m->rep[m->nrep - 1].ccl, f);
            else addClause(&m->cl, &m->ncl, &m->ccl, f);
        }
    }
    if (block >= 0) {   /* a block left open ends with its part */
        gArbor.blocks[block].stepF = gArbor.nsteps;
        addStep(K_IDXF, block, gArbor.nparts, block);
    }
}

/* Loads the tree at the first step of a drafting, and again when its file changed. */
void arborEnsure(void)
{
    const char *path = arborPath();
    long stamp = fileStamp(path);
    if (gArbor.path && strcmp(gArbor.path, path) == 0 && stamp == gArbor.stamp) return;
    arborFree();
    gArbor.path = xstrdup(path);
    gArbor.stamp = stamp;
    char *text = readText(path);
    if (text) arborParse(text);
    free(text);
}

int menuByName(const char *nom)
{
    for (int i = 0; nom && i < gArbor.nmenus; i++)
        if (strcmp(gArbor.menus[i].nom, nom) == 0) return i;
    return -1;
}

int blockByCode(int code)
{
    for (int i = 0; i < gArbor.nblocks; i++)
        if (gArbor.blocks[i].code == code) return i;
    return -1;
}

int blockByName(const char *nom)
{
    if (!nom || (!hasPrefix(nom, "INDEXA") && !hasPrefix(nom, "INDEXE") && !hasPrefix(nom, "INDEXF"))) return -1;
    return blockByCode(atoi(nom + 6));
}

/* One term: "MENU=n" (answer n given in MENU) or "MENU" (MENU answered), "*" always. */
static int termHolds(const char *term, int menu, int occ)
{
    if (strcmp(term, "*") == 0) return 1;
    char name[256];
    const char *eq = strchr(term, '=');
    snprintf(name, sizeof name, "%.*s", eq ? (int)(eq - term) : (int)strlen(term), term);
    int tm = menuByName(name), want = eq ? atoi(eq + 1) : 0;
    if (tm < 0) return 0;
    int tb = gArbor.menus[tm].block, mb = menu >= 0 ? gArbor.menus[menu].block : -1;
    if (tb >= 0 && tb != mb) return answeredAnyOcc(tm, want);
    int got = answerOf(tm, tb >= 0 ? occ : 0);
    return want ? got == want : got != 0;
}

int condHolds(const char *cond, int menu, int occ, int emptyValue)
{
    int any = 0;
    char *copy = xstrdup(cond), *save, *term;
    for (term = strtok_r(copy, " \t", &save); term; term = strtok_r(NULL, " \t", &save)) {
        any = 1;
        if (termHolds(term, menu, occ)) { free(copy); return 1; }
    }
    free(copy);
    return any ? 0 : emptyValue;
}
