/* Stand-in for the Windows user32 calls that the basics library's Win32 helpers compose (GetSystemMetrics,
 * SetWindowPos, GetWindow, SendMessage with WM_GETTEXTLENGTH/WM_GETTEXT), for Mono's X11 Windows Forms.
 * A Mono window handle is the X client window, whose parent (Mono's "whole" window) carries the title and
 * position, so the calls work on that X window through libX11, loaded at run time. */
#include <dlfcn.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <pthread.h>

typedef unsigned long XID;
typedef struct { void *(*OpenDisplay)(const char *); int (*DefaultScreen)(void *); int (*DisplayWidth)(void *, int);
    int (*DisplayHeight)(void *, int); int (*QueryTree)(void *, XID, XID *, XID *, XID **, unsigned *);
    int (*FetchName)(void *, XID, char **); int (*Free)(void *); int (*MoveResizeWindow)(void *, XID, int, int, unsigned, unsigned);
    int (*MoveWindow)(void *, XID, int, int); int (*ResizeWindow)(void *, XID, unsigned, unsigned);
    int (*RaiseWindow)(void *, XID); int (*Sync)(void *, int);
    XID (*InternAtom)(void *, const char *, int);
    int (*GetWindowProperty)(void *, XID, XID, long, long, int, XID, XID *, int *, unsigned long *, unsigned long *, unsigned char **);
} x11_t;
static x11_t X;
static void *dpy;
static pthread_mutex_t x_lock = PTHREAD_MUTEX_INITIALIZER;

static void *display(void)
{
    static const char *names[] = { "XOpenDisplay", "XDefaultScreen", "XDisplayWidth", "XDisplayHeight", "XQueryTree",
        "XFetchName", "XFree", "XMoveResizeWindow", "XMoveWindow", "XResizeWindow", "XRaiseWindow", "XSync",
        "XInternAtom", "XGetWindowProperty" };
    void *lib;
    unsigned i;
    if (dpy) return dpy;
    if (!(lib = dlopen("libX11.so.6", RTLD_NOW))) return NULL;
    for (i = 0; i < sizeof names / sizeof *names; i++)
        if (!(((void **)&X)[i] = dlsym(lib, names[i]))) return NULL;
    return dpy = X.OpenDisplay(NULL);
}

static XID parent_of(XID w, XID *root)
{
    XID parent = 0, *kids = NULL;
    unsigned n;
    if (!X.QueryTree(dpy, w, root, &parent, &kids, &n)) return 0;
    if (kids) X.Free(kids);
    return parent;
}

/* Mono's whole window of a handle: its parent, unless that is the root */
static XID whole(XID h)
{
    XID root = 0, p = parent_of(h, &root);
    return p && p != root ? p : h;
}

int GetSystemMetrics(int index)
{
    int r = 0;
    pthread_mutex_lock(&x_lock);
    if (display() && (index == 0 || index == 1))
        r = index == 0 ? X.DisplayWidth(dpy, X.DefaultScreen(dpy)) : X.DisplayHeight(dpy, X.DefaultScreen(dpy));
    pthread_mutex_unlock(&x_lock);
    return r;
}

int SetWindowPos(void *hwnd, void *after, int x, int y, int cx, int cy, unsigned flags)
{
    XID w;
    pthread_mutex_lock(&x_lock);
    if (!display()) { pthread_mutex_unlock(&x_lock); return 0; }
    w = whole((XID)hwnd);
    if (!(flags & 1) && !(flags & 2)) X.MoveResizeWindow(dpy, w, x, y, cx, cy);   /* SWP_NOSIZE 1, SWP_NOMOVE 2 */
    else if (!(flags & 2)) X.MoveWindow(dpy, w, x, y);
    else if (!(flags & 1)) X.ResizeWindow(dpy, w, cx, cy);
    if (!(flags & 4) && (intptr_t)after == 0) X.RaiseWindow(dpy, w);            /* HWND_TOP unless SWP_NOZORDER */
    X.Sync(dpy, 0);
    pthread_mutex_unlock(&x_lock);
    return 1;
}

/* the window below w (w included) that a window manager marked with WM_STATE as a client, or 0 */
static XID managed(XID w, XID state)
{
    XID root, parent, *kids = NULL, type = 0, r = 0;
    unsigned long n, rest;
    unsigned char *p = NULL;
    unsigned m, i;
    int fmt;
    if (X.GetWindowProperty(dpy, w, state, 0, 0, 0, 0, &type, &fmt, &n, &rest, &p) == 0) { if (p) X.Free(p); if (type) return w; }
    if (X.QueryTree(dpy, w, &root, &parent, &kids, &m) && kids) {
        for (i = 0; i < m && !r; i++) r = managed(kids[i], state);
        X.Free(kids);
    }
    return r;
}

/* the handle of a child of the root: the client window (first child) of Mono's whole window, which is the
 * root's child itself or, under a window manager, the client inside its frame */
static XID handle_of(XID top, XID state)
{
    XID root, parent, *kids = NULL, w = managed(top, state), r;
    unsigned m;
    r = w = w ? w : top;
    if (X.QueryTree(dpy, w, &root, &parent, &kids, &m) && kids) { if (m) r = kids[0]; X.Free(kids); }
    return r;
}

/* GW_HWNDFIRST (0) and GW_HWNDNEXT (2) among the top-level windows, topmost first */
void *GetWindow(void *hwnd, int cmd)
{
    XID root, parent, *kids = NULL, *sub = NULL, h, prev = 0, r = 0, state;
    unsigned n = 0, m, i;
    pthread_mutex_lock(&x_lock);
    if (display() && (cmd == 0 || cmd == 2) && X.QueryTree(dpy, (XID)hwnd, &root, &parent, &sub, &m)) {
        if (sub) X.Free(sub);
        state = X.InternAtom(dpy, "WM_STATE", 0);
        if (X.QueryTree(dpy, root, &root, &parent, &kids, &n) && kids) {
            for (i = n; i-- > 0; prev = h)
                if ((h = handle_of(kids[i], state)) && (cmd == 0 || prev == (XID)hwnd)) { r = h; break; }
            X.Free(kids);
        }
    }
    pthread_mutex_unlock(&x_lock);
    return (void *)r;
}

/* the title of the handle's window (UTF-8), as a malloc'd string */
static char *title(XID h)
{
    XID ws[2] = { h, whole(h) }, type, utf8 = X.InternAtom(dpy, "UTF8_STRING", 0), net = X.InternAtom(dpy, "_NET_WM_NAME", 0);
    unsigned long n, rest;
    unsigned char *p = NULL;
    char *name = NULL, *s;
    int fmt, i;
    for (i = 0; i < 2; i++) {
        if (X.GetWindowProperty(dpy, ws[i], net, 0, 65536, 0, utf8, &type, &fmt, &n, &rest, &p) == 0 && p) {
            s = strndup((char *)p, n);
            X.Free(p);
            if (n) return s;
            free(s);
        }
        if (X.FetchName(dpy, ws[i], &name) && name) {
            s = strdup(name);
            X.Free(name);
            return s;
        }
    }
    return strdup("");
}

/* WM_GETTEXTLENGTH (0x0E) and WM_GETTEXT (0x0D); other messages are not handled and give 0 */
intptr_t SendMessageA(void *hwnd, int msg, intptr_t wparam, void *lparam)
{
    intptr_t r = 0;
    char *t;
    pthread_mutex_lock(&x_lock);
    if (display() && (msg == 0x0E || msg == 0x0D)) {
        t = title((XID)hwnd);
        r = strlen(t);
        if (msg == 0x0D) {
            int n = (int)wparam;
            if (n <= 0) r = 0;
            else {
                if (r > n - 1) r = n - 1;
                memcpy(lparam, t, r);
                ((char *)lparam)[r] = 0;
            }
        }
        free(t);
    }
    pthread_mutex_unlock(&x_lock);
    return r;
}
