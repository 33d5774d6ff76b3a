/* Stand-in for the sending side of Windows kernel32 mailslots (CreateFile on "\\.\mailslot\NAME", WriteFile,
 * CloseHandle). The receiving program, the debug monitor, is not here: each message written to a slot is
 * appended, in the form the monitor shows it, to the text file ${TMPDIR:-/tmp}/NAME.log. Text messages
 * (command 0: command, 0, indent, 0, text) become one line indented by the given count; the other
 * commands (1 clear, 2 watch value, ...) a line naming them. CloseHandle closes the slots made here and the events of engine.c (an eventfd is its own handle). */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <stdint.h>
#include <pthread.h>
#include <unistd.h>

#define MAX_SLOTS 64
static char *slots[MAX_SLOTS];   /* an open handle is the address of its slot entry: the log file's path */
static pthread_mutex_t slot_lock = PTHREAD_MUTEX_INITIALIZER;

static void *open_slot(const char *name)
{
    const char *p = strrchr(name, '\\'), *tmp = getenv("TMPDIR");
    void *h = (void *)(intptr_t)-1;
    int i;
    if (strncasecmp(name, "\\\\", 2) || !strcasestr(name, "\\mailslot\\")) return h;
    if (!tmp || !*tmp) tmp = "/tmp";
    pthread_mutex_lock(&slot_lock);
    for (i = 0; i < MAX_SLOTS; i++)
        if (!slots[i]) {
            slots[i] = malloc(strlen(tmp) + strlen(p) + 6);
            sprintf(slots[i], "%s/%s.log", tmp, p + 1);
            h = &slots[i];
            break;
        }
    pthread_mutex_unlock(&slot_lock);
    return h;
}

static int is_slot(void *h) { return (char **)h >= slots && (char **)h < slots + MAX_SLOTS && *(char **)h; }

void *CreateFileA(const char *name, unsigned access, unsigned share, void *sa, unsigned disp, unsigned flags, void *tmpl)
{
    return open_slot(name);
}

int WriteFile(void *h, const unsigned char *data, unsigned n, unsigned *written, void *ov)
{
    FILE *fp;
    int ok = 0;
    if (written) *written = 0;
    pthread_mutex_lock(&slot_lock);
    if (is_slot(h) && n >= 2 && (fp = fopen(*(char **)h, "a"))) {
        if (data[0] == 0 && n >= 4) fprintf(fp, "%*s%.*s\n", data[2], "", (int)(n - 4), data + 4);
        else if (data[0] == 1) fprintf(fp, "---- clear ----\n");
        else if (data[0] == 2 && n >= 3) fprintf(fp, "watch %d: %.*s\n", data[2], (int)(n - 3), data + 3);
        else fprintf(fp, "---- command %d ----\n", data[0]);
        ok = fclose(fp) == 0;
        if (ok && written) *written = n;
    }
    pthread_mutex_unlock(&slot_lock);
    return ok;
}

int CloseHandle(void *h)
{
    int ok = 0;
    pthread_mutex_lock(&slot_lock);
    if (is_slot(h)) {
        free(*(char **)h);
        *(char **)h = NULL;
        ok = 1;
    } else {
        char link[64], target[32];
        ssize_t n;
        snprintf(link, sizeof link, "/proc/self/fd/%ld", (long)(intptr_t)h);
        n = readlink(link, target, sizeof target - 1);
        if (n > 0 && (target[n] = 0, !strcmp(target, "anon_inode:[eventfd]")))
            ok = close((int)(intptr_t)h) == 0;
    }
    pthread_mutex_unlock(&slot_lock);
    return ok;
}
