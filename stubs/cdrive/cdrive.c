/*
 * Stand-in for drive C: and for the modem lines of serial ports (LD_PRELOAD library).
 *
 * The programs name Windows paths such as C:\Infinite\Alarm or C:/ProgramData/MyInf/tessdata.
 * Any path holding "C:\" or "C:/" (Mono may have put the working folder before it) is
 * rewritten into the folder named by the environment variable CDRIVE_ROOT, with backslashes
 * turned into '/'. Other paths are left untouched.
 *
 * Mono's SerialPort.Open reads and sets the modem lines (TIOCMGET/TIOCMSET/...), which a
 * pseudo-terminal does not have: on a pty those ioctls are answered here with DSR, CTS and CD
 * raised, so the device stand-ins on /dev/ttyUSB<n> can be opened like real ports.
 *
 * Build: gcc -shared -fPIC -O2 -o libcdrive.so cdrive.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <dirent.h>
#include <errno.h>
#include <fcntl.h>
#include <limits.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/ioctl.h>
#include <sys/stat.h>
#include <sys/sysmacros.h>
#include <sys/types.h>
#include <unistd.h>

#define REAL(name) static __typeof__(name) *real_##name; \
    if (!real_##name) real_##name = (__typeof__(name) *)dlsym(RTLD_NEXT, #name)

/* Returns path itself, or the rewritten path in buf. */
static const char *map(const char *path, char *buf)
{
    const char *c, *root;
    size_t n;
    char *p;

    if (path == NULL)
        return path;
    for (c = path; (c = strchr(c, ':')) != NULL; c++)
        if (c > path && (c[-1] == 'C' || c[-1] == 'c') && (c[1] == '\\' || c[1] == '/'))
            break;
    if (c == NULL)
        return path;
    root = getenv("CDRIVE_ROOT");
    if (root == NULL || *root == '\0')
        root = "/srv/C";
    n = strlen(root);
    if (n + strlen(c + 1) >= PATH_MAX)
        return path;
    memcpy(buf, root, n);
    strcpy(buf + n, c + 1);
    for (p = buf + n; *p; p++)
        if (*p == '\\')
            *p = '/';
    return buf;
}

#define MODE_ARG(flags) mode_t mode = 0; \
    if ((flags) & (O_CREAT | O_TMPFILE)) { va_list ap; va_start(ap, flags); mode = va_arg(ap, int); va_end(ap); }

int open(const char *path, int flags, ...)
{
    char buf[PATH_MAX];
    MODE_ARG(flags);
    REAL(open);
    return real_open(map(path, buf), flags, mode);
}

int open64(const char *path, int flags, ...)
{
    char buf[PATH_MAX];
    MODE_ARG(flags);
    REAL(open64);
    return real_open64(map(path, buf), flags, mode);
}

FILE *fopen(const char *path, const char *m)
{
    char buf[PATH_MAX];
    REAL(fopen);
    return real_fopen(map(path, buf), m);
}

FILE *fopen64(const char *path, const char *m)
{
    char buf[PATH_MAX];
    REAL(fopen64);
    return real_fopen64(map(path, buf), m);
}

int stat(const char *path, struct stat *st)
{
    char buf[PATH_MAX];
    REAL(stat);
    return real_stat(map(path, buf), st);
}

int lstat(const char *path, struct stat *st)
{
    char buf[PATH_MAX];
    REAL(lstat);
    return real_lstat(map(path, buf), st);
}

int stat64(const char *path, struct stat64 *st)
{
    char buf[PATH_MAX];
    REAL(stat64);
    return real_stat64(map(path, buf), st);
}

int lstat64(const char *path, struct stat64 *st)
{
    char buf[PATH_MAX];
    REAL(lstat64);
    return real_lstat64(map(path, buf), st);
}

int access(const char *path, int m)
{
    char buf[PATH_MAX];
    REAL(access);
    return real_access(map(path, buf), m);
}

DIR *opendir(const char *path)
{
    char buf[PATH_MAX];
    REAL(opendir);
    return real_opendir(map(path, buf));
}

int unlink(const char *path)
{
    char buf[PATH_MAX];
    REAL(unlink);
    return real_unlink(map(path, buf));
}

int mkdir(const char *path, mode_t m)
{
    char buf[PATH_MAX];
    REAL(mkdir);
    return real_mkdir(map(path, buf), m);
}

int rename(const char *from, const char *to)
{
    char b1[PATH_MAX], b2[PATH_MAX];
    REAL(rename);
    return real_rename(map(from, b1), map(to, b2));
}

/* A pty slave has a character device major of 136 to 143 (Unix98 ptys). */
static int is_pty(int fd)
{
    struct stat st;
    return fstat(fd, &st) == 0 && S_ISCHR(st.st_mode) && major(st.st_rdev) >= 136 && major(st.st_rdev) <= 143;
}

int ioctl(int fd, unsigned long request, ...)
{
    va_list ap;
    void *arg;
    int r, saved;
    REAL(ioctl);

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    r = real_ioctl(fd, request, arg);
    if (r == -1 && (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        saved = errno;
        if (!is_pty(fd)) {
            errno = saved;
            return r;
        }
        if (request == TIOCMGET && arg != NULL)
            *(int *)arg = TIOCM_DSR | TIOCM_CTS | TIOCM_CD | TIOCM_DTR | TIOCM_RTS;
        return 0;
    }
    return r;
}
