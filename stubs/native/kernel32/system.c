/* Stand-in for Windows kernel32's SearchPath and QueryPerformanceCounter/Frequency on Linux.
 * SearchPath (A form) looks in the given folders (';'-separated), or without them in the current folder and then
 * the folders of $PATH, appends the extension to a name that has none, and answers like Windows: the
 * length of the full path, or the buffer size needed when the buffer is too small, 0 when not found.
 * The performance counter is the monotonic clock in nanoseconds. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <time.h>
#include <unistd.h>

static int try_dir(const char *dir, size_t dn, const char *file, const char *ext, char *out, size_t outn)
{
    const char *base = strrchr(file, '/');
    int noext = ext && !strchr(base ? base : file, '.');
    if (dn) snprintf(out, outn, "%.*s/%s%s", (int)dn, dir, file, noext ? ext : "");
    else snprintf(out, outn, "%s%s", file, noext ? ext : "");
    return access(out, F_OK) == 0;
}

unsigned SearchPathA(const char *path, const char *file, const char *ext, unsigned n, char *buf, char **part)
{
    char full[4096], cwd[2048];
    const char *list = path, *p, *e;
    size_t len;
    int found = 0;
    char sep = ';';
    if (!file) return 0;
    if (file[0] == '/') found = try_dir("", 0, file, ext, full, sizeof full);
    else {
        if (!list) {
            const char *env = getenv("PATH");
            if (!getcwd(cwd, sizeof cwd)) cwd[0] = 0;
            found = try_dir(cwd, strlen(cwd), file, ext, full, sizeof full);
            list = env ? env : "";
            sep = ':';
        }
        for (p = list; !found && *p; p = *e ? e + 1 : e) {
            e = strchr(p, sep);
            if (!e) e = p + strlen(p);
            if (e > p) found = try_dir(p, e - p, file, ext, full, sizeof full);
        }
    }
    if (!found) return 0;
    len = strlen(full);
    if (len + 1 > n || !buf) return len + 1;
    strcpy(buf, full);
    if (part) *part = strrchr(buf, '/') + 1;
    return len;
}

int QueryPerformanceCounter(int64_t *count)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    *count = (int64_t)ts.tv_sec * 1000000000 + ts.tv_nsec;
    return 1;
}

int QueryPerformanceFrequency(int64_t *freq)
{
    *freq = 1000000000;
    return 1;
}
