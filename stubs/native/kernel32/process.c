/* Stand-in for kernel32's CreateProcess: starts the program imageName with the arguments in
 * cmdLine (split at blanks, "..." kept together) and fills PROCESS_INFORMATION with the process id, which
 * also serves as its handle. The start-up block and the other parameters are ignored. */
#include <spawn.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

extern char **environ;

typedef struct { intptr_t hProcess, hThread; int dwProcessId, dwThreadId; } PROCESS_INFORMATION;

int CreateProcess(const char *image, const char *cmdLine, void *pa, void *ta, int inherit, int flags,
                  void *env, void *dir, void *si, PROCESS_INFORMATION *pi)
{
    char *buf = strdup(cmdLine ? cmdLine : ""), *p = buf, *argv[64];
    int argc = 0, ok;
    pid_t pid;
    argv[argc++] = (char *)image;
    while (*p && argc < 63) {
        while (*p == ' ' || *p == '\t') p++;
        if (!*p) break;
        if (*p == '"') { argv[argc++] = ++p; p += strcspn(p, "\""); }
        else { argv[argc++] = p; p += strcspn(p, " \t"); }
        if (*p) *p++ = 0;
    }
    argv[argc] = NULL;
    ok = image && posix_spawnp(&pid, image, NULL, NULL, argv, environ) == 0;
    if (ok && pi) { pi->hProcess = pid; pi->hThread = 0; pi->dwProcessId = pid; pi->dwThreadId = 0; }
    free(buf);
    return ok;
}
