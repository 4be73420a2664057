/* RaoC: strings, files and the lock every entry point takes (RaoVB also calls the engine from a
 * file watcher's thread). */
#define _GNU_SOURCE
#include <pthread.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include "RaoC.h"

static pthread_mutex_t gLock = PTHREAD_RECURSIVE_MUTEX_INITIALIZER_NP;

int raocLock(void)
{
    pthread_mutex_lock(&gLock);
    return 0;
}

void raocUnlock(int *unused)
{
    (void)unused;
    pthread_mutex_unlock(&gLock);
}

char *xstrdup(const char *s)
{
    return strdup(s ? s : "");
}

char *xprintf(const char *fmt, ...)
{
    char *s;
    va_list ap;
    va_start(ap, fmt);
    if (vasprintf(&s, fmt, ap) < 0) s = NULL;
    va_end(ap);
    return s;
}

void *xgrow(void *p, int *cap, int n, int size)
{
    if (n < *cap) return p;
    *cap = *cap ? *cap * 2 : 16;
    p = realloc(p, (size_t)*cap * size);
    memset((char *)p + (size_t)n * size, 0, (size_t)(*cap - n) * size);
    return p;
}

void copyOut(char *dst, I32 lgMax, const char *src)
{
    if (!dst) return;
    snprintf(dst, lgMax > 0 ? (size_t)lgMax + 1 : 1, "%s", src ? src : "");
}

int hasPrefix(const char *s, const char *prefix)
{
    return strncmp(s, prefix, strlen(prefix)) == 0;
}

static int validUtf8(const unsigned char *s)
{
    while (*s) {
        int n = *s < 0x80 ? 0 : (*s & 0xE0) == 0xC0 ? 1 : (*s & 0xF0) == 0xE0 ? 2 : (*s & 0xF8) == 0xF0 ? 3 : -1;
        if (n < 0) return 0;
        for (s++; n > 0; n--, s++)
            if ((*s & 0xC0) != 0x80) return 0;
    }
    return 1;
}

char *readText(const char *path)
{
    FILE *f = path && *path ? fopen(path, "rb") : NULL;
    if (!f) return NULL;
    size_t n = 0, cap = 4096;
    unsigned char *b = malloc(cap);
    for (size_t r; (r = fread(b + n, 1, cap - n - 1, f)) > 0;)
        if ((n += r) == cap - 1) b = realloc(b, cap *= 2);
    fclose(f);
    b[n] = 0;
    if (validUtf8(b)) return (char *)b;
    unsigned char *u = malloc(2 * n + 1), *o = u;
    for (size_t i = 0; i < n; i++) {
        if (b[i] < 0x80) *o++ = b[i];
        else { *o++ = 0xC0 | b[i] >> 6; *o++ = 0x80 | (b[i] & 0x3F); }
    }
    *o = 0;
    free(b);
    return (char *)u;
}

int writeText(const char *path, const char *utf8)
{
    FILE *f = fopen(path, "wb");
    if (!f) return -1;
    for (const unsigned char *s = (const unsigned char *)utf8; *s; s++) {
        if (*s < 0x80) fputc(*s, f);
        else if ((*s == 0xC2 || *s == 0xC3) && (s[1] & 0xC0) == 0x80) { fputc((*s & 0x1F) << 6 | (s[1] & 0x3F), f); s++; }
        else { fputc('?', f); while ((s[1] & 0xC0) == 0x80) s++; }
    }
    return fclose(f);
}

long fileStamp(const char *path)
{
    struct stat st;
    if (!path || !*path || stat(path, &st) != 0) return -1;
    return (long)st.st_mtim.tv_sec * 1000000 + st.st_mtim.tv_nsec / 1000 + (long)st.st_size * 7;
}

char *nextLine(char **cur)
{
    char *s = *cur;
    if (!s || !*s) return NULL;
    char *e = strchr(s, '\n');
    *cur = e ? e + 1 : s + strlen(s);
    if (e) *e = 0;
    size_t n = strlen(s);
    if (n && s[n - 1] == '\r') s[n - 1] = 0;
    return s;
}
