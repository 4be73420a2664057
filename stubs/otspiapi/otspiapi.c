/* Stand-in for otspiapi.dll, the OpenTrust smart-card middleware (a device): the entry points that
 * 005's ModOpenTrust declares, over a card reader kept in the run folder, $RUN_FOLDER/C:/otspiapi:
 *   code-saisi.txt   the PIN the holder types when the middleware asks for it (absent: prompt closed)
 *   carte/           the inserted card (no folder: no card in the reader), holding
 *     dn.txt           the certificate's subject DN (UTF-8)
 *     certificat.der   the certificate (DER)
 *     politiques.txt   the certificate's policies, one OID a line
 *     pin.txt          the card's PIN
 *     GRAPHSIG, SCEAU  the data objects stored on the card under those labels (the images)
 * The PIN is asked once a session (selecting the certificate, reading data with authentication,
 * signing) until otSecLogoutAll. Signing puts into the node of the document whose Id is the target
 * node id (the root when none) an enveloped signature element naming the signer's DN, profile, role,
 * place and time; verifying finds the signature by its Id and reads the signer's DN back.
 * Handles are small numbers, as the callers keep some of them in 32-bit integers. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <stdint.h>
#include <time.h>

#define OT_E_OK 0
#define OT_E_OPERATION_NOT_IMPLEMENTED 0x10002
#define OT_E_OPERATION_CANCELED 0x20000
#define OT_E_ILLEGAL_ARGUMENT 0x30000
#define OT_E_ILLEGAL_DATA 0x30001
#define OT_E_INVALID_HANDLE 0x30003
#define OT_E_INVALID_DATA_LEN 0x30004
#define OT_E_INVALID_PROFILE 0x30007
#define OT_E_INCOMPLETE_CONTEXT 0x30008
#define OT_E_INSTALLATION_ERROR 0x40004
#define OT_E_CRYPTO_BAD_PASSWORD 0x50000
#define OT_E_CRYPTO_CERTIFICATE_NOT_FOUND 0x50001
#define OT_E_CRYPTO_DATA_NOT_FOUND 0x50004
#define ENVELOPED 3
#define CERT 1   /* the one certificate of the card */
#define TOKEN 1  /* the card itself */

static char lastError[1024];
static int loggedIn;
static char city[256], code[64], country[64];

static int fail(int err, const char *fmt, const char *arg)
{
    snprintf(lastError, sizeof lastError, fmt, arg ? arg : "");
    return err;
}

/* ---- the reader and the card ---- */

static const char *path(const char *name)
{
    static char p[4096];
    const char *run = getenv("RUN_FOLDER");
    snprintf(p, sizeof p, "%s/C:/otspiapi/%s", run ? run : ".", name);
    return p;
}

/* Reads a whole file, NUL added; NULL when it is missing. */
static char *readFile(const char *name, int *size)
{
    FILE *f = fopen(path(name), "rb");
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *data = malloc(n + 1);
    if (fread(data, 1, n, f) != (size_t)n) n = 0;
    fclose(f);
    data[n] = 0;
    if (size) *size = (int)n;
    return data;
}

static char *readLine(const char *name)
{
    char *s = readFile(name, NULL);
    if (s) s[strcspn(s, "\r\n")] = 0;
    return s;
}

static int cardInserted(void)
{
    FILE *f = fopen(path("carte/certificat.der"), "rb");
    if (f) { fclose(f); return 1; }
    loggedIn = 0;
    return 0;
}

/* The middleware asks the holder for the card's PIN once a session. */
static int login(void)
{
    if (!cardInserted()) return fail(OT_E_CRYPTO_CERTIFICATE_NOT_FOUND, "Aucune carte dans le lecteur.", NULL);
    if (loggedIn) return OT_E_OK;
    char *typed = readLine("code-saisi.txt"), *pin = readLine("carte/pin.txt");
    int err = !typed ? fail(OT_E_OPERATION_CANCELED, "Saisie du code PIN annulée.", NULL)
            : !pin || strcmp(typed, pin) ? fail(OT_E_CRYPTO_BAD_PASSWORD, "Code PIN incorrect.", NULL)
            : OT_E_OK;
    loggedIn = err == OT_E_OK;
    free(typed);
    free(pin);
    return err;
}

/* ---- requests and responses ---- */

typedef struct {
    int used, cert, attach;
    char *profile, *role, *nodeId, *sigId, *doc, *dn;
    int docLen;
} Request;

static Request requests[64];
static int nextRequest;

static void clear(Request *r)
{
    free(r->profile); free(r->role); free(r->nodeId); free(r->sigId); free(r->doc); free(r->dn);
    memset(r, 0, sizeof *r);
}

static void *newRequest(void)
{
    int i = nextRequest++ % 64;
    clear(&requests[i]);
    requests[i].used = 1;
    return (void *)(intptr_t)(i + 1);
}

static Request *get(void *h)
{
    intptr_t i = (intptr_t)h - 1;
    return i >= 0 && i < 64 && requests[i].used ? &requests[i] : NULL;
}

static char *copy(const char *s) { return s ? strdup(s) : NULL; }

static int freeRequest(void *h)
{
    Request *r = get(h);
    if (!r) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    clear(r);
    return OT_E_OK;
}

/* ---- certificate ---- */

void *otCertCreateCertificateRequest(void) { return newRequest(); }

int otCertSetSignatureProfile(void *req, const char *profile)
{
    Request *r = get(req);
    if (!r) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    if (!profile || !*profile) return fail(OT_E_INVALID_PROFILE, "Profil de signature absent.", NULL);
    free(r->profile);
    r->profile = copy(profile);
    return OT_E_OK;
}

int otCertAskInsertToken(void *req)
{
    if (!get(req)) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    return cardInserted() ? OT_E_OK : fail(OT_E_OPERATION_CANCELED, "Aucune carte insérée dans le lecteur.", NULL);
}

int otCertSelectCertificate(void *req, int *cert)
{
    Request *r = get(req);
    if (!r) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    if (!r->profile) return fail(OT_E_INCOMPLETE_CONTEXT, "Aucun profil de signature.", NULL);
    int err = login();
    if (err) return err;
    *cert = CERT;
    return OT_E_OK;
}

int otCertFreeRequest(void *req) { return freeRequest(req); }

int otCertListCertificates(int req, int **certs)
{
    if (!get((void *)(intptr_t)req)) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    static int list[2];
    int n = 0;
    if (cardInserted()) list[n++] = CERT;
    list[n] = -1;
    *certs = list;
    return OT_E_OK;
}

static int checkCert(int cert)
{
    if (cert != CERT) return fail(OT_E_INVALID_HANDLE, "Certificat invalide.", NULL);
    return cardInserted() ? OT_E_OK : fail(OT_E_CRYPTO_CERTIFICATE_NOT_FOUND, "Aucune carte dans le lecteur.", NULL);
}

/* The DN comes back in UTF-16, as the Windows middleware's wide strings. */
int otCertGetSubjectDN(int cert, uint16_t **dn)
{
    int err = checkCert(cert);
    if (err) return err;
    unsigned char *s = (unsigned char *)readLine("carte/dn.txt");
    if (!s) return fail(OT_E_CRYPTO_DATA_NOT_FOUND, "DN absent du certificat.", NULL);
    uint16_t *w = malloc((strlen((char *)s) + 1) * 2 * sizeof *w), *o = w;
    for (unsigned char *p = s; *p;) {
        uint32_t c = *p++;
        int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        if (more) c &= 0x3F >> more;
        while (more-- && (*p & 0xC0) == 0x80) c = (c << 6) | (*p++ & 0x3F);
        if (c >= 0x10000) { c -= 0x10000; *o++ = 0xD800 | (c >> 10); c = 0xDC00 | (c & 0x3FF); }
        *o++ = (uint16_t)c;
    }
    *o = 0;
    free(s);
    *dn = w;
    return OT_E_OK;
}

int otCertGetCertificatePolicies(int cert, char ***policies)
{
    int err = checkCert(cert);
    if (err) return err;
    char *s = readFile("carte/politiques.txt", NULL);
    char **list = calloc(64, sizeof *list);
    int n = 0;
    for (char *line = s ? strtok(s, "\r\n") : NULL; line && n < 63; line = strtok(NULL, "\r\n"))
        if (*line) list[n++] = strdup(line);
    free(s);
    *policies = list;
    return OT_E_OK;
}

int otCertGetToken(int cert, void **token)
{
    int err = checkCert(cert);
    if (err) return err;
    *token = (void *)(intptr_t)TOKEN;
    return OT_E_OK;
}

int otCertGetDerCert(int cert, void **buffer, int *size)
{
    int err = checkCert(cert);
    if (err) return err;
    *buffer = readFile("carte/certificat.der", size);
    return *buffer ? OT_E_OK : fail(OT_E_CRYPTO_CERTIFICATE_NOT_FOUND, "Certificat absent de la carte.", NULL);
}

int otSecGetDataOnToken(void *token, const char *label, void **data, int *size, int authenticate)
{
    if ((intptr_t)token != TOKEN) return fail(OT_E_INVALID_HANDLE, "Handle de carte invalide.", NULL);
    if (!label || !*label || strchr(label, '/')) return fail(OT_E_ILLEGAL_ARGUMENT, "Libellé invalide.", NULL);
    int err = authenticate ? login() : cardInserted() ? OT_E_OK : fail(OT_E_CRYPTO_CERTIFICATE_NOT_FOUND, "Aucune carte dans le lecteur.", NULL);
    if (err) return err;
    char name[256];
    snprintf(name, sizeof name, "carte/%s", label);
    *data = readFile(name, size);
    return *data ? OT_E_OK : fail(OT_E_CRYPTO_DATA_NOT_FOUND, "Aucune donnée %s sur la carte.", label);
}

int otSecLogoutAll(void)
{
    loggedIn = 0;
    return OT_E_OK;
}

int otFree(void *data)
{
    free(data);
    return OT_E_OK;
}

const char *otGetLastErrorMessage(void) { return lastError; }

/* ---- XML signature ---- */

void *otXmlCreateSignatureRequest(void) { return newRequest(); }
int otXmlFreeRequest(void *req) { return freeRequest(req); }
int otXmlFreeResponse(void *resp) { return freeRequest(resp); }

int otSetDefaultSignatureLocation(const char *c, const char *state, const char *postal, const char *ctry)
{
    snprintf(city, sizeof city, "%s", c ? c : "");
    snprintf(code, sizeof code, "%s", postal ? postal : "");
    snprintf(country, sizeof country, "%s", ctry ? ctry : "");
    return OT_E_OK;
}

#define SETTER(fn, field, err, msg) \
    int fn(void *req, const char *value) \
    { \
        Request *r = get(req); \
        if (!r) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL); \
        if (err && (!value || !*value)) return fail(err, msg, NULL); \
        free(r->field); \
        r->field = copy(value); \
        return OT_E_OK; \
    }
SETTER(otXmlSetSignatureProfile, profile, OT_E_INVALID_PROFILE, "Profil de signature absent.")
SETTER(otXmlSetClaimedRole, role, 0, "")
SETTER(otXmlSetSignatureId, sigId, 0, "")

int otXmlSetSignatureAttachType(void *req, int type)
{
    Request *r = get(req);
    if (!r) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    if (type != ENVELOPED) return fail(OT_E_OPERATION_NOT_IMPLEMENTED, "Seule la signature enveloppée est disponible.", NULL);
    r->attach = type;
    return OT_E_OK;
}

int otXmlSetSignerByCert(void *req, int cert)
{
    Request *r = get(req);
    if (!r) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    int err = checkCert(cert);
    if (err) return err;
    r->cert = cert;
    return OT_E_OK;
}

int otXmlAddInputDocByBuffer(void *req, const char *uri, const char *nodeId, const char *buffer, int size)
{
    Request *r = get(req);
    if (!r) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    if (!buffer || size <= 0) return fail(OT_E_INVALID_DATA_LEN, "Document vide.", NULL);
    free(r->doc);
    r->doc = malloc(size + 1);
    memcpy(r->doc, buffer, size);
    r->doc[size] = 0;
    r->docLen = (int)strlen(r->doc);
    free(r->nodeId);
    r->nodeId = copy(nodeId);
    return OT_E_OK;
}

/* A start tag of the document: where it begins, ends (after '>'), its name and whether it is empty. */
typedef struct { const char *start, *end, *name; int nameLen, empty; } Tag;

/* The next start or end tag from p (end tags have name starting after '/'); 0 at the end. */
static int nextTag(const char *p, Tag *t)
{
    while ((p = strchr(p, '<'))) {
        if (!strncmp(p, "<!--", 4)) { p = strstr(p, "-->"); if (!p) return 0; continue; }
        if (!strncmp(p, "<![CDATA[", 9)) { p = strstr(p, "]]>"); if (!p) return 0; continue; }
        if (p[1] == '?' || p[1] == '!') { p++; continue; }
        const char *e = p + 1;
        char quote = 0;
        for (; *e && (quote || *e != '>'); e++)
            if (quote ? *e == quote : *e == '"' || *e == '\'') quote = quote ? 0 : *e;
        if (!*e) return 0;
        t->start = p;
        t->end = e + 1;
        t->empty = e[-1] == '/';
        t->name = p + 1;
        t->nameLen = (int)strcspn(t->name, " \t\r\n/>");
        return 1;
    }
    return 0;
}

/* The value of the tag's Id attribute (any letter case), copied into buf; 0 when it has none. */
static int tagId(const Tag *t, char *buf, int size)
{
    for (const char *a = t->name + t->nameLen; a < t->end; a++) {
        if (strchr(" \t\r\n", a[-1]) && !strncasecmp(a, "id", 2)) {
            const char *q = a + 2;
            while (*q == ' ') q++;
            if (*q++ != '=') continue;
            while (*q == ' ') q++;
            char quote = *q++;
            const char *v = q;
            while (q < t->end && *q != quote) q++;
            if (q - v >= size) return 0;
            memcpy(buf, v, q - v);
            buf[q - v] = 0;
            return 1;
        }
    }
    return 0;
}

static int localNameIs(const Tag *t, const char *name)
{
    const char *colon = memchr(t->name, ':', t->nameLen);
    const char *n = colon ? colon + 1 : t->name;
    int len = t->nameLen - (int)(n - t->name);
    return len == (int)strlen(name) && !strncmp(n, name, len);
}

/* Finds the element whose Id is id (the root element when id is NULL), and with a local name
 * when one is given; *close is where its end tag starts (NULL for an empty element). */
static int findElement(const char *doc, const char *id, const char *local, Tag *found, const char **close)
{
    Tag t;
    char value[512];
    for (const char *p = doc; nextTag(p, &t); p = t.end) {
        if (t.name[0] == '/') continue;
        if (local && !localNameIs(&t, local)) continue;
        if (id && !(tagId(&t, value, sizeof value) && !strcmp(value, id))) continue;
        *found = t;
        *close = NULL;
        if (t.empty) return 1;
        int depth = 1;
        for (const char *q = t.end; nextTag(q, &t); q = t.end) {
            depth += t.name[0] == '/' ? -1 : t.empty ? 0 : 1;
            if (!depth) { *close = t.start; return 1; }
        }
        return 0;
    }
    return 0;
}

/* Appends s to the growing buffer, escaped for XML when asked. */
static void put(char **buf, size_t *len, size_t *cap, const char *s, int escape)
{
    for (; s && *s; s++) {
        const char *x = !escape ? NULL : *s == '&' ? "&amp;" : *s == '<' ? "&lt;" : *s == '>' ? "&gt;" : *s == '"' ? "&quot;" : NULL;
        size_t n = x ? strlen(x) : 1;
        if (*len + n + 1 > *cap) *buf = realloc(*buf, *cap = (*cap + n) * 2);
        memcpy(*buf + *len, x ? x : s, n);
        *len += n;
    }
    (*buf)[*len] = 0;
}

int otXmlSignToBuffer(void *req, void **response, char **output)
{
    Request *r = get(req);
    if (!r) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    if (!r->doc || !r->cert || !r->profile || !r->attach)
        return fail(OT_E_INCOMPLETE_CONTEXT, "Requête de signature incomplète (document, signataire, profil, type).", NULL);
    int err = login();
    if (err) return err;
    char *dn = readLine("carte/dn.txt");
    if (!dn) return fail(OT_E_CRYPTO_DATA_NOT_FOUND, "DN absent du certificat.", NULL);
    Tag node;
    const char *close;
    if (!findElement(r->doc, r->nodeId, NULL, &node, &close)) {
        free(dn);
        return fail(OT_E_ILLEGAL_DATA, "Noeud %s introuvable dans le document.", r->nodeId ? r->nodeId : "racine");
    }

    char now[32];
    time_t t = time(NULL);
    strftime(now, sizeof now, "%Y-%m-%dT%H:%M:%SZ", gmtime(&t));
    size_t len = 0, cap = r->docLen + 4096;
    char *out = malloc(cap);
    out[0] = 0;
    /* the document up to the end of the node, an empty node being opened */
    if (close) {
        char *head = strndup(r->doc, close - r->doc);
        put(&out, &len, &cap, head, 0);
        free(head);
    } else {
        const char *slash = node.end - 2;
        char *head = strndup(r->doc, slash - r->doc);
        put(&out, &len, &cap, head, 0);
        put(&out, &len, &cap, ">", 0);
        free(head);
    }
    put(&out, &len, &cap, "<ds:Signature xmlns:ds=\"http://www.w3.org/2000/09/xmldsig#\" Id=\"", 0);
    put(&out, &len, &cap, r->sigId, 1);
    put(&out, &len, &cap, "\"><ds:SignedInfo><ds:Reference URI=\"", 0);
    if (r->nodeId) { put(&out, &len, &cap, "#", 0); put(&out, &len, &cap, r->nodeId, 1); }
    put(&out, &len, &cap, "\" /></ds:SignedInfo><ds:KeyInfo><ds:X509Data><ds:X509SubjectName>", 0);
    put(&out, &len, &cap, dn, 1);
    put(&out, &len, &cap, "</ds:X509SubjectName></ds:X509Data></ds:KeyInfo><ds:Object>"
        "<xad:QualifyingProperties xmlns:xad=\"http://uri.etsi.org/01903/v1.3.2#\"><xad:SignedProperties>"
        "<xad:SignedSignatureProperties><xad:SigningTime>", 0);
    put(&out, &len, &cap, now, 0);
    put(&out, &len, &cap, "</xad:SigningTime><xad:SignaturePolicyIdentifier><xad:SignaturePolicyId><xad:SigPolicyId><xad:Identifier>", 0);
    put(&out, &len, &cap, r->profile, 1);
    put(&out, &len, &cap, "</xad:Identifier></xad:SigPolicyId></xad:SignaturePolicyId></xad:SignaturePolicyIdentifier>", 0);
    if (*city) {
        put(&out, &len, &cap, "<xad:SignatureProductionPlace><xad:City>", 0);
        put(&out, &len, &cap, city, 1);
        put(&out, &len, &cap, "</xad:City><xad:PostalCode>", 0);
        put(&out, &len, &cap, code, 1);
        put(&out, &len, &cap, "</xad:PostalCode><xad:CountryName>", 0);
        put(&out, &len, &cap, country, 1);
        put(&out, &len, &cap, "</xad:CountryName></xad:SignatureProductionPlace>", 0);
    }
    put(&out, &len, &cap, "<xad:SignerRole><xad:ClaimedRoles><xad:ClaimedRole>", 0);
    put(&out, &len, &cap, r->role, 1);
    put(&out, &len, &cap, "</xad:ClaimedRole></xad:ClaimedRoles></xad:SignerRole></xad:SignedSignatureProperties>"
        "</xad:SignedProperties></xad:QualifyingProperties></ds:Object></ds:Signature>", 0);
    /* the rest of the document, an empty node being closed */
    if (!close) {
        put(&out, &len, &cap, "</", 0);
        char *name = strndup(node.name, node.nameLen);
        put(&out, &len, &cap, name, 0);
        free(name);
        put(&out, &len, &cap, ">", 0);
        put(&out, &len, &cap, node.end, 0);
    } else
        put(&out, &len, &cap, close, 0);

    void *h = newRequest();
    get(h)->dn = dn;
    *response = h;
    *output = out;
    return OT_E_OK;
}

int otXmlVerify(void *req, void **response)
{
    Request *r = get(req);
    if (!r) return fail(OT_E_INVALID_HANDLE, "Handle invalide.", NULL);
    if (!r->doc) return fail(OT_E_INCOMPLETE_CONTEXT, "Aucun document à vérifier.", NULL);
    Tag sig, name;
    const char *close, *nameClose;
    if (!findElement(r->doc, r->sigId, "Signature", &sig, &close) || !close)
        return fail(OT_E_ILLEGAL_DATA, "Signature %s absente du document.", r->sigId);
    char *inside = strndup(sig.start, close - sig.start);
    int ok = findElement(inside, NULL, "X509SubjectName", &name, &nameClose) && nameClose;
    char *dn = ok ? strndup(name.end, nameClose - name.end) : NULL;
    free(inside);
    if (!ok) return fail(OT_E_ILLEGAL_DATA, "Signature %s sans signataire.", r->sigId);
    /* unescapes the five XML entities */
    static const char *entities[][2] = { { "&lt;", "<" }, { "&gt;", ">" }, { "&quot;", "\"" }, { "&apos;", "'" }, { "&amp;", "&" } };
    char *o = dn;
    for (char *p = dn; *p;) {
        int i = 0;
        while (i < 5 && strncmp(p, entities[i][0], strlen(entities[i][0]))) i++;
        if (i < 5) { *o++ = entities[i][1][0]; p += strlen(entities[i][0]); }
        else *o++ = *p++;
    }
    *o = 0;
    void *h = newRequest();
    get(h)->dn = dn;
    *response = h;
    return OT_E_OK;
}

int otXmlGetSignerIdentity(void *response, char **subject, char **issuer, char **serial)
{
    Request *r = get(response);
    if (!r || !r->dn) return fail(OT_E_INVALID_HANDLE, "Réponse invalide.", NULL);
    static char none[] = "";
    *subject = r->dn;
    *issuer = none;
    *serial = none;
    return OT_E_OK;
}
