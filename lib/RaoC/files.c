/* RaoC: the deed's parameters (Fichiers\Fparam.txt, tagged lines <Tag>value</Tag>) and the files
 * they name: per file type (ModGlo's A0PT_* numbers) <Fn>server|login|password|server path|local path</Fn>. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "RaoC.h"

typedef struct { char *tag, *val; } Tag;
static Tag *gTags;
static int gNbTags, gCapTags, gLoaded;
static char gArborPath[1024];

static void fparamLoad(void)
{
    for (int i = 0; i < gNbTags; i++) { free(gTags[i].tag); free(gTags[i].val); }
    gNbTags = 0;
    gLoaded = 1;
    *gArborPath = 0;
    char *text = readText(FICHIERS "Fparam.txt"), *cur = text, *line;
    while ((line = nextLine(&cur))) {
        char *open = strchr(line, '<'), *end = open ? strchr(open, '>') : NULL;
        if (!end || open[1] == '/') continue;
        *end = 0;
        char *close = xprintf("</%s>", open + 1), *stop = strstr(end + 1, close);
        if (stop) *stop = 0;
        gTags = xgrow(gTags, &gCapTags, gNbTags, sizeof *gTags);
        gTags[gNbTags].tag = xstrdup(open + 1);
        gTags[gNbTags++].val = xstrdup(end + 1);
        free(close);
    }
    free(text);
}

const char *fparamTag(const char *tag)
{
    if (!gLoaded) fparamLoad();
    for (int i = 0; i < gNbTags; i++)
        if (strcmp(gTags[i].tag, tag) == 0) return gTags[i].val;
    return NULL;
}

int fileField(int type, int field, char *out, int lgMax)
{
    char tag[16];
    snprintf(tag, sizeof tag, "F%d", type);
    const char *v = fparamTag(tag);
    copyOut(out, lgMax, "");
    if (!v) return 1;
    for (; field > 0 && v; field--) {
        v = strchr(v, '|');
        if (v) v++;
    }
    if (!v) return 1;
    size_t n = strcspn(v, "|");
    char *s = strndup(v, n);
    copyOut(out, lgMax, s);
    free(s);
    return 0;
}

const char *localName(int type)
{
    static char name[1100], server[1024];
    if (fileField(type, 4, name, sizeof name - 1) == 0 && *name) return name;
    fileField(type, 3, server, sizeof server - 1);
    const char *last = strrchr(server, '\\');
    last = last ? last + 1 : server;
    if (!*last) return "";
    snprintf(name, sizeof name, "%s%s", FICHIERS, last);
    return name;
}

/* Lecture des Parametre de rao contenu ds ini (whichever drafting asks, aiRao). */
I32 LitParam(XVBCGlo *g, I32 aiRao)
{
    LOCKED;
    (void)aiRao;
    fparamLoad();
    if (g) g->VBCActe0 = g->VBCActe0Old = 0;
    return gNbTags ? 0 : 1;
}

I32 VBCGetParamsFtp(I32 lgMax, char *srv, char *login, char *pwd, char *file, XVBCGlo *g, I32 type)
{
    LOCKED;
    (void)g;
    fileField(type, 0, srv, lgMax);
    fileField(type, 1, login, lgMax);
    fileField(type, 2, pwd, lgMax);
    return fileField(type, 3, file, lgMax);
}

/* Renvoie la valeur de AUTHENTIC_LOCAL: 0 when the file type has a local name. */
I32 VBCGetNameLocal(I32 lgMax, char *file, XVBCGlo *g, I32 type)
{
    LOCKED;
    (void)g;
    const char *name = localName(type);
    copyOut(file, lgMax, name);
    return *name ? 0 : 1;
}

I32 VBCGetParamsDS(I32 lgMax, char *params, XVBCGlo *g)
{
    LOCKED;
    (void)g;
    const char *v = fparamTag("ParamsDS");
    copyOut(params, lgMax, v);
    return v ? 0 : 1;
}

I32 VBCGetA0SecFiche(I32 lgMax, char *text, XVBCGlo *g, I32 num)
{
    LOCKED;
    (void)g;
    char tag[32];
    snprintf(tag, sizeof tag, "SecFiche%d", num);
    const char *v = fparamTag(tag);
    copyOut(text, lgMax, v);
    return v ? 0 : 1;
}

static void arborName(int typeArbor, int numProd)
{
    const char *nature = fparamTag("Nature"), *sous = fparamTag("SousNature");
    if (typeArbor != 0) snprintf(gArborPath, sizeof gArborPath, FICHIERS "PROD%d.txt", numProd);
    else if (!nature || !*nature) *gArborPath = 0;
    else if (sous && *sous) snprintf(gArborPath, sizeof gArborPath, FICHIERS "%s_%s.txt", nature, sous);
    else snprintf(gArborPath, sizeof gArborPath, FICHIERS "%s.txt", nature);
}

const char *arborPath(void)
{
    if (!*gArborPath) arborName(0, 0);
    return gArborPath;
}

/* The tree of the deed's nature (typeArbor 0) or of product numProd; the drafting then walks that tree. */
I32 VBCGetArboFileName(XVBCGlo *g, char *file, I32 lgMax, I32 typeArbor, I32 numProd)
{
    LOCKED;
    (void)g;
    arborName(typeArbor, numProd);
    copyOut(file, lgMax, gArborPath);
    return *gArborPath ? 0 : 1;
}

/* A checksum of a text, not a digest: each character rotated in by its place, kept positive. */
I32 VBCStrSum(char *text)
{
    LOCKED;
    uint32_t sum = 0;
    for (const unsigned char *s = (const unsigned char *)(text ? text : ""); *s; s++)
        sum = ((sum << 5) | (sum >> 27)) ^ *s;
    return (I32)(sum & 0x7FFFFFFF);
}

/* Empties the engine's pending window messages: the engine keeps none here, so nothing waits. */
I32 VideMessage(void)
{
    return 0;
}
