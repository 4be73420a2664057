/* Stand-in for the Windows file system's path rules, for the suite's programs under Mono on Linux.
 * Preloaded (LD_PRELOAD) by ./start and .ci/run: a path holding a backslash, such as
 * "C:\Pelvimex\Authentic\exe\Debug.txt", is read with "\" as the separator and its folder and
 * file names matched without regard to letter case, as Windows does; any other path is untouched.
 * The drive "C:" is the folder WINPATH_DRIVE, the C: of the run folder (.run/C:) that ./start lays out.
 * It also stands in for the Windows shell's opening of a document: a file of the drive that is no
 * program, started as one (Process.Start of a .pdf, which Mono's shell-execute hands to no opener
 * on Linux), is opened by the run folder's explorer.exe (stubs/Programs), run by the same mono. */
#define _GNU_SOURCE
#include <dirent.h>
#include <dlfcn.h>
#include <fcntl.h>
#include <limits.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/inotify.h>
#include <sys/stat.h>
#include <sys/time.h>
#include <utime.h>
#include <sys/syscall.h>
#include <unistd.h>

/* Where the drive letter of a Windows path begins in p ("C:\x", "/run/C:\x"), or -1. */
static int drive_at(const char *p)
{
    int at = -1;
    for (int i = 1; p[i]; i++)
        if (p[i] == ':' && (p[i + 1] == '/' || p[i + 1] == '\\' || !p[i + 1]) && (i == 1 || p[i - 2] == '/'))
            at = i - 1;
    return at;
}

/* Appends the components of rest to buf, each matched without regard to letter case. */
static void resolve(char *buf, char *rest)
{
    size_t len = strlen(buf);
    char *save, *part = strtok_r(rest, "/", &save);
    while (part) {
        if (len && buf[len - 1] != '/') buf[len++] = '/';
        size_t base = len;
        snprintf(buf + len, PATH_MAX - len, "%s", part);
        struct stat st;
        if (syscall(SYS_newfstatat, AT_FDCWD, buf, &st, AT_SYMLINK_NOFOLLOW) != 0) {
            buf[base] = 0;
            DIR *(*real_opendir)(const char *) = dlsym(RTLD_NEXT, "opendir");
            DIR *d = real_opendir(base ? buf : ".");
            struct dirent *e;
            snprintf(buf + base, PATH_MAX - base, "%s", part);
            while (d && (e = readdir(d)))
                if (strcasecmp(e->d_name, part) == 0) { snprintf(buf + base, PATH_MAX - base, "%s", e->d_name); break; }
            if (d) closedir(d);
        }
        len = strlen(buf);
        part = strtok_r(NULL, "/", &save);
    }
}

/* The Linux path of p in buf, or p itself. A path with a backslash or a drive ("C:\Pelvimex\x",
 * "c:/pelvimex/x") is taken as a Windows path; its drive is the folder WINPATH_DRIVE. An absolute
 * path whose first folder is missing but stands on that drive ("/pelvimex/x", Mono's form of
 * "c:\pelvimex\x" for a program it starts) is read on the drive too. */
static const char *map(const char *p, char *buf)
{
    const char *drive = getenv("WINPATH_DRIVE");
    char in[PATH_MAX];
    if (!p || strlen(p) >= PATH_MAX - 1 || (drive && strlen(drive) >= PATH_MAX / 2)) return p;
    int at = drive_at(p);
    if (strchr(p, '\\') || at >= 0) {
        size_t n = 0;
        for (const char *s = p; *s; s++) in[n++] = *s == '\\' ? '/' : *s;
        in[n] = 0;
        if (at >= 0 && drive) { snprintf(buf, PATH_MAX, "%s", drive); memmove(in, in + at + 2, n - at - 1); }
        else snprintf(buf, PATH_MAX, "%s", in[0] == '/' ? "/" : "");
    } else if (p[0] == '/' && p[1] && drive) {
        snprintf(in, PATH_MAX, "%s", p);
        char *slash = strchr(in + 1, '/');
        if (slash) *slash = 0;
        struct stat st;
        if (syscall(SYS_newfstatat, AT_FDCWD, in, &st, AT_SYMLINK_NOFOLLOW) == 0) return p;
        snprintf(buf, PATH_MAX, "%s", drive);
        resolve(buf, in);
        if (syscall(SYS_newfstatat, AT_FDCWD, buf, &st, AT_SYMLINK_NOFOLLOW) != 0) return p;
        snprintf(buf, PATH_MAX, "%s", drive);
        snprintf(in, PATH_MAX, "%s", p);
    } else return p;
    size_t n = strlen(in);
    int trailing = n && in[n - 1] == '/';
    resolve(buf, in);
    size_t len = strlen(buf);
    if (trailing && len && buf[len - 1] != '/' && len + 1 < PATH_MAX) { buf[len++] = '/'; buf[len] = 0; }
    return buf;
}

#define REAL(name) static __typeof__(name) *real; if (!real) real = dlsym(RTLD_NEXT, #name)
#define ONE(ret, name, params, args)            \
    ret name params {                           \
        REAL(name); char b1[PATH_MAX];          \
        path = map(path, b1); return real args; \
    }
#define TWO(ret, name, params, args)                                       \
    ret name params {                                                      \
        REAL(name); char b1[PATH_MAX], b2[PATH_MAX];                       \
        from = map(from, b1); to = map(to, b2); return real args;          \
    }

/* The shell's opener of the run folder for a document of the drive (mapped, a plain file with no
 * execute bit) in opener, or 0. */
static int document(const char *mapped, const char *path, char *opener)
{
    struct stat st;
    const char *run = getenv("RUN_FOLDER");
    if (mapped == path || !run || syscall(SYS_newfstatat, AT_FDCWD, mapped, &st, 0) != 0 || !S_ISREG(st.st_mode) || (st.st_mode & 0111)) return 0;
    snprintf(opener, PATH_MAX, "%s/explorer.exe", run);
    return syscall(SYS_newfstatat, AT_FDCWD, opener, &st, 0) == 0;
}

int access(const char *path, int mode)
{
    REAL(access); char b1[PATH_MAX], opener[PATH_MAX];
    const char *mapped = map(path, b1);
    if ((mode & X_OK) && document(mapped, path, opener)) mode &= ~X_OK;
    return real(mapped, mode);
}

int execve(const char *path, char *const argv[], char *const envp[])
{
    REAL(execve); char b1[PATH_MAX], opener[PATH_MAX], self[PATH_MAX];
    const char *mapped = map(path, b1);
    ssize_t n = readlink("/proc/self/exe", self, PATH_MAX - 1);
    if (n > 0 && document(mapped, path, opener)) {
        self[n] = 0;
        char *const shell[] = { self, opener, (char *)mapped, NULL };
        return real(self, shell, envp);
    }
    return real(mapped, argv, envp);
}
ONE(int, chdir, (const char *path), (path))
ONE(int, chmod, (const char *path, mode_t mode), (path, mode))
ONE(int, stat, (const char *path, struct stat *st), (path, st))
ONE(int, lstat, (const char *path, struct stat *st), (path, st))
ONE(int, fstatat, (int fd, const char *path, struct stat *st, int flags), (fd, path, st, flags))

/* The code names a whole folder path in one string: make its missing parents as Windows callers expect. */
int mkdir(const char *path, mode_t mode)
{
    REAL(mkdir); char b1[PATH_MAX];
    const char *mapped = map(path, b1);
    if (mapped != path)
        for (char *s = b1 + 1; (s = strchr(s, '/')) && s[1]; s++) { *s = 0; real(b1, mode); *s = '/'; }
    return real(mapped, mode);
}
ONE(int, rmdir, (const char *path), (path))
ONE(int, unlink, (const char *path), (path))
ONE(DIR *, opendir, (const char *path), (path))
ONE(ssize_t, readlink, (const char *path, char *out, size_t size), (path, out, size))
ONE(char *, realpath, (const char *path, char *out), (path, out))
ONE(int, truncate, (const char *path, off_t size), (path, size))
ONE(int, creat, (const char *path, mode_t mode), (path, mode))
ONE(FILE *, fopen, (const char *path, const char *mode), (path, mode))
ONE(FILE *, fopen64, (const char *path, const char *mode), (path, mode))
ONE(int, utime, (const char *path, const struct utimbuf *t), (path, t))
ONE(int, utimes, (const char *path, const struct timeval t[2]), (path, t))
ONE(int, utimensat, (int fd, const char *path, const struct timespec t[2], int flags), (fd, path, t, flags))
ONE(int, inotify_add_watch, (int fd, const char *path, uint32_t mask), (fd, path, mask))
ONE(int, execv, (const char *path, char *const argv[]), (path, argv))
ONE(int, execvp, (const char *path, char *const argv[]), (path, argv))
TWO(int, rename, (const char *from, const char *to), (from, to))
TWO(int, link, (const char *from, const char *to), (from, to))
TWO(int, symlink, (const char *from, const char *to), (from, to))

int open(const char *path, int flags, ...)
{
    REAL(open); char b1[PATH_MAX];
    va_list ap; va_start(ap, flags); mode_t mode = va_arg(ap, mode_t); va_end(ap);
    return real(map(path, b1), flags, mode);
}

int open64(const char *path, int flags, ...)
{
    REAL(open64); char b1[PATH_MAX];
    va_list ap; va_start(ap, flags); mode_t mode = va_arg(ap, mode_t); va_end(ap);
    return real(map(path, b1), flags, mode);
}
