/* Part of the stand-in for the player engine "mpegplayer.dll" (see engine.c): the engine's video window. The
   engine is given a window (P_ParentWindow), whose handle under Mono's Windows Forms is an X window (Mono's
   client window of the control, inside its "whole" window). While a clip is loaded the engine keeps a black
   child window of its own there, filling the given window, and hands the mouse messages made in it on to the
   window that holds the given one, as a video window hands them to its message drain: WM_xBUTTONDOWN, UP and
   DBLCLK (Windows' double-click time and distance) of the left, middle and right buttons, with the coordinates
   in the video window. A message from outside reaches a Mono window as an X ClientMessage of Mono's
   "_SWF_PostMessageAtom" (hwnd, message, wParam, lParam), which Mono posts to the window's queue. The wheel is
   not the video window's: its X button events go on to the given window. libX11 is loaded at run time. */
#include <dlfcn.h>
#include <poll.h>
#include <pthread.h>
#include <stdlib.h>

typedef unsigned long XID;
typedef struct { int type; unsigned long serial; int send_event; void *display; XID window, root, subwindow;
                 unsigned long time; int x, y, x_root, y_root; unsigned state, button; int same_screen; } XButton;
typedef struct { int type; unsigned long serial; int send_event; void *display; XID event, window;
                 int x, y, width, height; } XConfigure; /* also DestroyNotify's start */
typedef struct { int type; unsigned long serial; int send_event; void *display; XID window, atom; int format;
                 long l[5]; } XClient;
typedef union { int type; XButton b; XConfigure c; XClient m; long pad[24]; } XEv;
enum { ButtonPress = 4, ButtonRelease = 5, DestroyNotify = 17, ConfigureNotify = 22, ClientMessage = 33 };

static struct {
  void *(*OpenDisplay)(const char *); int (*CloseDisplay)(void *); int (*ConnectionNumber)(void *);
  int (*DefaultScreen)(void *); unsigned long (*BlackPixel)(void *, int);
  XID (*CreateSimpleWindow)(void *, XID, int, int, unsigned, unsigned, unsigned, unsigned long, unsigned long);
  int (*SelectInput)(void *, XID, long); int (*MapWindow)(void *, XID); int (*UnmapWindow)(void *, XID);
  int (*ResizeWindow)(void *, XID, unsigned, unsigned);
  int (*GetGeometry)(void *, XID, XID *, int *, int *, unsigned *, unsigned *, unsigned *, unsigned *);
  int (*QueryTree)(void *, XID, XID *, XID *, XID **, unsigned *); int (*Free)(void *);
  XID (*InternAtom)(void *, const char *, int); int (*SendEvent)(void *, XID, int, long, XEv *);
  int (*Flush)(void *); int (*Pending)(void *); int (*NextEvent)(void *, XEv *);
} X;

typedef struct VideoWindow {
  void *dpy;
  XID given, win, post;
  volatile int shown, quit;
  int mapped;
  pthread_t thread;
  XButton last; /* the last press, for double clicks */
  int last_double;
} VideoWindow;

static int load_x11(void) {
  static const char *names[] = { "XOpenDisplay", "XCloseDisplay", "XConnectionNumber", "XDefaultScreen",
    "XBlackPixel", "XCreateSimpleWindow", "XSelectInput", "XMapWindow", "XUnmapWindow", "XResizeWindow",
    "XGetGeometry", "XQueryTree", "XFree", "XInternAtom", "XSendEvent", "XFlush", "XPending", "XNextEvent" };
  void *lib = dlopen("libX11.so.6", RTLD_NOW);
  for (unsigned i = 0; lib && i < sizeof names / sizeof *names; i++)
    if (!(((void **)&X)[i] = dlsym(lib, names[i]))) return 0;
  return lib != NULL;
}

static XID parent_of(void *dpy, XID w) {
  XID root, parent = 0, *kids = NULL;
  unsigned n;
  if (X.QueryTree(dpy, w, &root, &parent, &kids, &n) && kids) X.Free(kids);
  return parent;
}

/* A button event in the video window: a message to the drain, the control that holds the given window (the
   parent of the given window's whole window); the wheel goes on to the given window. */
static void button(VideoWindow *v, XButton *b) {
  static const int down[] = { 0, 0x201, 0x207, 0x204 }, up[] = { 0, 0x202, 0x208, 0x205 };
  if (b->button > 3) {
    b->window = v->given; b->subwindow = 0;
    X.SendEvent(v->dpy, v->given, 0, b->type == ButtonPress ? 1L << 2 : 1L << 3, (XEv *)b);
    return;
  }
  int msg = b->type == ButtonPress ? down[b->button] : up[b->button];
  if (b->type == ButtonPress) {
    int dbl = !v->last_double && v->last.button == b->button && b->time - v->last.time < 500 &&
              abs(b->x - v->last.x) <= 2 && abs(b->y - v->last.y) <= 2;
    if (dbl) msg += 2;
    v->last = *b; v->last_double = dbl;
  }
  unsigned st = b->state ^ (0x80u << b->button); /* the keys and buttons after the event */
  long wp = (st & 1 ? 4 : 0) | (st & 4 ? 8 : 0) | (st & 0x100 ? 1 : 0) | (st & 0x400 ? 2 : 0) | (st & 0x200 ? 0x10 : 0);
  XID drain = parent_of(v->dpy, parent_of(v->dpy, v->given));
  XEv m = { .m = { .type = ClientMessage, .window = drain, .atom = v->post, .format = 32,
                   .l = { (long)drain, msg, wp, (b->y & 0xFFFF) << 16 | (b->x & 0xFFFF) } } };
  if (drain) X.SendEvent(v->dpy, drain, 0, 0, &m);
}

static void *events(void *arg) {
  VideoWindow *v = arg;
  struct pollfd p = { X.ConnectionNumber(v->dpy), POLLIN, 0 };
  while (!v->quit) {
    if (v->win && v->mapped != v->shown) {
      if (v->shown) X.MapWindow(v->dpy, v->win); else X.UnmapWindow(v->dpy, v->win);
      v->mapped = v->shown;
    }
    X.Flush(v->dpy);
    poll(&p, 1, 50);
    while (X.Pending(v->dpy)) {
      XEv e;
      X.NextEvent(v->dpy, &e);
      if (!v->win) continue;
      if ((e.type == ButtonPress || e.type == ButtonRelease) && e.b.window == v->win) button(v, &e.b);
      else if (e.type == ConfigureNotify && e.c.window == v->given) X.ResizeWindow(v->dpy, v->win, e.c.width, e.c.height);
      else if (e.type == DestroyNotify && e.c.window == v->given) v->win = 0; /* gone with the given window */
    }
  }
  return NULL;
}

static void close_window(VideoWindow *v) {
  v->quit = 1;
  pthread_join(v->thread, NULL);
  X.CloseDisplay(v->dpy); /* destroys the window */
  free(v);
}

/* Called by the engine (its lock held) whenever a value is set, and with 0 on release: keeps the video window in
   the given window, shown while a clip is loaded. */
void video_window(void **state, unsigned long given, int shown) {
  static int loaded = -1;
  VideoWindow *v = *state;
  if (v && v->given != given) { close_window(v); *state = v = NULL; }
  if (!v && given) {
    void *dpy;
    XID root;
    int x, y, scr;
    unsigned w = 1, h = 1, bw, depth;
    if (loaded < 0) loaded = load_x11();
    if (!loaded || !(dpy = X.OpenDisplay(NULL))) return;
    X.GetGeometry(dpy, given, &root, &x, &y, &w, &h, &bw, &depth);
    scr = X.DefaultScreen(dpy);
    v = calloc(1, sizeof *v);
    v->dpy = dpy; v->given = given;
    v->win = X.CreateSimpleWindow(dpy, given, 0, 0, w, h, 0, X.BlackPixel(dpy, scr), X.BlackPixel(dpy, scr));
    v->post = X.InternAtom(dpy, "_SWF_PostMessageAtom", 0);
    X.SelectInput(dpy, v->win, 1L << 2 | 1L << 3);  /* ButtonPress, ButtonRelease */
    X.SelectInput(dpy, given, 1L << 17);            /* StructureNotify: its size, its end */
    pthread_create(&v->thread, NULL, events, v);
    *state = v;
  }
  if (v) v->shown = shown;
}
