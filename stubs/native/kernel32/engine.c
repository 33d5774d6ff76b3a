/* Stand-in for the kernel32 functions that part 010 (ConfigClasses) uses around the player engine:
   critical sections (a recursive pthread mutex kept inside the CRITICAL_SECTION's 40 bytes), auto-reset
   events (an eventfd, whose descriptor is the handle) and loading the engine
   DLL (a Windows DLL name is mapped to the stand-in lib<name>.so; where the named folder doesn't hold it,
   the program's folder, where the stand-ins are built, is searched as Windows' DLL search order would). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <libgen.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <sys/eventfd.h>
#include <unistd.h>

_Static_assert(sizeof(pthread_mutex_t) <= 40, "CRITICAL_SECTION holds the mutex");

void InitializeCriticalSection(pthread_mutex_t *cs) {
  pthread_mutexattr_t a;
  pthread_mutexattr_init(&a);
  pthread_mutexattr_settype(&a, PTHREAD_MUTEX_RECURSIVE);
  pthread_mutex_init(cs, &a);
}
void DeleteCriticalSection(pthread_mutex_t *cs) { pthread_mutex_destroy(cs); }
void EnterCriticalSection(pthread_mutex_t *cs) { pthread_mutex_lock(cs); }
void LeaveCriticalSection(pthread_mutex_t *cs) { pthread_mutex_unlock(cs); }

/* Auto-reset events only (the callers ask for no other kind). */
intptr_t CreateEventW(void *attributes, int manualReset, int initialState, const void *name) {
  int fd = eventfd(initialState ? 1 : 0, EFD_NONBLOCK | EFD_CLOEXEC);
  return fd < 0 ? 0 : fd;
}
int SetEvent(intptr_t h) { uint64_t one = 1; return write((int)h, &one, sizeof one) == sizeof one; }
unsigned WaitForSingleObject(intptr_t h, unsigned ms) {
  struct pollfd p = { (int)h, POLLIN, 0 };
  uint64_t n;
  if (poll(&p, 1, ms == 0xFFFFFFFFu ? -1 : (int)ms) == 1 && read((int)h, &n, sizeof n) == sizeof n) return 0;
  return 0x102; /* WAIT_TIMEOUT */
}

void *LoadLibraryA(const char *file) {
  char dir[4096], own[4096], so[8300], *base, *dot;
  Dl_info self;
  snprintf(dir, sizeof dir, "%s", file);
  void *h = dlopen(file, RTLD_NOW);
  if (h || !(dot = strrchr(dir, '.')) || strcasecmp(dot, ".dll")) return h;
  *dot = 0;
  base = strrchr(dir, '/');
  base = base ? (*base = 0, base + 1) : (memmove(dir + 2, dir, strlen(dir) + 1), memcpy(dir, ".", 2), dir + 2);
  snprintf(so, sizeof so, "%s/lib%s.so", dir, base);
  if ((h = dlopen(so, RTLD_NOW))) return h;
  if (!dladdr((void *)LoadLibraryA, &self)) return NULL;
  snprintf(own, sizeof own, "%s", self.dli_fname);
  snprintf(so, sizeof so, "%s/lib%s.so", dirname(own), base);
  return dlopen(so, RTLD_NOW);
}
void *GetProcAddress(void *module, const char *name) { return dlsym(module, name); }
