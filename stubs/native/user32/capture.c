/* Stand-in for Windows user32 GetWindowRect, for the TV capture preview (part 005 MiravelBox) under Mono's
 * X11 Windows Forms: the screen rectangle of the window, whose handle is Mono's X client window and whose
 * parent (Mono's "whole" window, unless that is the root) carries the outer size. libX11 is loaded at run time. */
#include <dlfcn.h>
#include <pthread.h>

typedef unsigned long XID;
typedef struct { int left, top, right, bottom; } RECT;
static struct {
    void *(*OpenDisplay)(const char *);
    int (*QueryTree)(void *, XID, XID *, XID *, XID **, unsigned *);
    int (*Free)(void *);
    int (*GetGeometry)(void *, XID, XID *, int *, int *, unsigned *, unsigned *, unsigned *, unsigned *);
    int (*TranslateCoordinates)(void *, XID, XID, int, int, int *, int *, XID *);
} cap_x;
static void *cap_dpy;
static pthread_mutex_t cap_lock = PTHREAD_MUTEX_INITIALIZER;

static void *cap_display(void)
{
    static const char *names[] = { "XOpenDisplay", "XQueryTree", "XFree", "XGetGeometry", "XTranslateCoordinates" };
    void *lib;
    unsigned i;
    if (cap_dpy) return cap_dpy;
    if (!(lib = dlopen("libX11.so.6", RTLD_NOW))) return 0;
    for (i = 0; i < sizeof names / sizeof *names; i++)
        if (!(((void **)&cap_x)[i] = dlsym(lib, names[i]))) return 0;
    return cap_dpy = cap_x.OpenDisplay(0);
}

int GetWindowRect(void *hwnd, RECT *rc)
{
    XID w = (XID)hwnd, root = 0, parent = 0, *kids = 0, child;
    unsigned n, width, height, border, depth;
    int x, y, ok = 0;
    pthread_mutex_lock(&cap_lock);
    if (cap_display() && cap_x.QueryTree(cap_dpy, w, &root, &parent, &kids, &n)) {
        if (kids) cap_x.Free(kids);
        if (parent && parent != root) w = parent;
        if (cap_x.GetGeometry(cap_dpy, w, &root, &x, &y, &width, &height, &border, &depth)
            && cap_x.TranslateCoordinates(cap_dpy, w, root, 0, 0, &x, &y, &child)) {
            rc->left = x; rc->top = y; rc->right = x + (int)width; rc->bottom = y + (int)height;
            ok = 1;
        }
    }
    pthread_mutex_unlock(&cap_lock);
    return ok;
}
