/* Stand-in for the player engine "mpegplayer.dll" (an outside MPEG player SDK that renders a clip into a
   window), which part 010 (ConfigClasses) loads and drives through its native IModuleConfig interface.
   It renders nothing: it keeps the parameters by GUID, plays a clock (state, a position that advances with
   the rate while running) and notifies the registered callbacks with the graph event codes on a state
   change, every 100 ms while a clip is loaded (idle) and on completion. The clip's duration, size, aspect
   and decoders come from ffprobe, a grabbed frame from ffmpeg. Values travel as VARIANTs; a string that
   GetParamValue hands out is a BSTR the caller frees. */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;
typedef struct { uint16_t vt, r1, r2, r3; union { int32_t l; double d; uint16_t *s; void *p; }; void *rec; } VARIANT;
enum { VT_EMPTY = 0, VT_I4 = 3, VT_R8 = 5, VT_BSTR = 8, VT_BOOL = 11 };
enum { E_FAIL = (int)0x80004005, E_NOTIMPL = (int)0x80004001 };

/* The parameters in the order of their GUIDs below. */
enum { P_Input, P_Run, P_Pause, P_Stop, P_Position, P_Duration, P_Volume, P_Grab, P_GrabMode, P_GrabFormat,
       P_ShowGraph, P_Rate, P_AvailableAudio, P_ParentWindow, P_UpdatePos, P_UpdateSize, P_VideoDecoder,
       P_AudioDecoder, P_Width, P_Height, P_AspectX, P_AspectY, P_Brightness, P_Contrast, P_Gamma,
       P_Saturation, P_Hue, P_GraphEvent, P_GraphState, P_FiltersCount, P_FilterGuid, P_Unlock, P_COUNT };
static const char *guid_text[P_COUNT] = {
  "0E53E8E4-F558-48e7-921D-106205BDF7D5", "D6F1D09A-D007-4429-84EC-8DA34396CE06", "A7690E5D-EA5A-4389-A459-8D97F71754DB",
  "D9C285C8-6075-4f4d-889C-3BBDF646551B", "45F592ED-DEAF-46ae-9A8B-FBCC21341DA9", "D6D78DD7-0CA9-45fc-AAED-DEC49E9CD603",
  "B770D577-3DFA-44ba-8D65-B66DDE7737EE", "B419AE93-B76D-400d-A744-C546DA5F33EC", "6417BB26-18B8-4318-9783-A081CBF01D09",
  "C1E87419-6136-438d-8F2C-4AC78A360469", "B517512C-10EF-4a15-B09D-9B0A1EE4B3AA", "B5D52232-DBDD-4aa6-98D7-FDB9202617E1",
  "880DEEA9-6453-46c9-8D6E-6BBBD4E21509", "E1ED126E-767A-4b41-A252-B8B064945DA4", "7BB8098F-A205-4d33-B525-21EA9B63B418",
  "18A98085-3107-4115-9089-3128C832F72A", "79DCC8C6-087C-4fd1-82D1-01A9FF1CC604", "3E6BEE64-11CA-4577-A4B4-56DCD97D484D",
  "1071C63E-7CCA-4d2c-A46E-D0ADA3B22C91", "BEB1FB46-3A1C-4402-8B84-3134ED3AAED4", "9387FFBD-80D1-45b0-8CEB-5A07FCAB504D",
  "55B0C94E-EF60-4e70-8221-1BA9864766FB", "6DEEF5AD-09BD-4097-B3B7-AF7440FCE507", "EAA26ED6-01FD-487c-8870-1C786EF0A6BA",
  "2CBE9EE2-6A15-4794-AE6F-4DBF4ED4E1E2", "987D7EEE-A00A-490c-BFF3-3500D958D794", "9ED61A52-D270-4b1e-8391-AB502D757B19",
  "CC83E045-D8A6-4a06-AC8B-1CEA6E5AC2EC", "502A2BFE-EBCF-4602-96C1-9F5EC7AF2C6C", "B89B002E-648D-49c8-8631-6D3D2A2EF1D6",
  "9083A41A-7F0F-4e21-83CD-DE8850955623", "A2CC7FAE-FFBB-A44F-D06F-44E81EC4C939" };
static GUID guids[P_COUNT];
enum { EV_COMPLETED = 1, EV_IDLE = 32772, EV_STATECHANGED = 32773 };
enum { ST_STOPPED, ST_PAUSED, ST_RUNNING };

/* The callback object of ConfigClasses: QueryInterface, AddRef, Release, Notify(guid, value). */
typedef struct Callback { struct { void *qi, *addref, *release; void (*notify)(struct Callback *, GUID *, VARIANT *); } *vtbl; } Callback;

typedef struct Engine {
  const struct EngineVtbl *vtbl;
  int refs;
  pthread_mutex_t mx;
  pthread_t clock;
  int quit;
  Callback *cbs[8];
  int ncb;
  VARIANT vals[P_COUNT]; /* values kept as set; strings as UTF-8 in .p */
  char file[4096], vcodec[128], acodec[128];
  int loaded, state, width, height;
  double pos, duration, aspect_x, aspect_y;
  double since; /* when pos was last taken */
  void *win; /* the video window in the given window (window.c) */
} Engine;
void video_window(void **state, unsigned long given, int shown);

static double now(void) { struct timespec t; clock_gettime(CLOCK_MONOTONIC, &t); return t.tv_sec + t.tv_nsec / 1e9; }
static double num(const VARIANT *v) { return v->vt == VT_R8 ? v->d : v->vt == VT_EMPTY ? 0 : v->l; }

static char *utf8(const uint16_t *w) { /* BSTR -> UTF-8 */
  size_t n = 0, o = 0; while (w && w[n]) n++;
  char *s = malloc(n * 3 + 1);
  for (size_t i = 0; i < n; i++) {
    uint32_t c = w[i];
    if (c >= 0xD800 && c < 0xDC00 && i + 1 < n) c = 0x10000 + ((c - 0xD800) << 10) + (w[++i] - 0xDC00);
    if (c < 0x80) s[o++] = c;
    else if (c < 0x800) { s[o++] = 0xC0 | c >> 6; s[o++] = 0x80 | (c & 63); }
    else if (c < 0x10000) { s[o++] = 0xE0 | c >> 12; s[o++] = 0x80 | (c >> 6 & 63); s[o++] = 0x80 | (c & 63); }
    else { s[o++] = 0xF0 | c >> 18; s[o++] = 0x80 | (c >> 12 & 63); s[o++] = 0x80 | (c >> 6 & 63); s[o++] = 0x80 | (c & 63); }
  }
  s[o] = 0; return s;
}

static uint16_t *bstr(const char *s) { /* UTF-8 text -> BSTR (length prefix in bytes) */
  size_t n = strlen(s), o = 0;
  uint32_t *p = malloc(4 + 2 * n + 2);
  uint16_t *w = (uint16_t *)(p + 1);
  for (const unsigned char *u = (const unsigned char *)s; *u;) {
    uint32_t c = *u++;
    int k = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
    if (k) c &= 0x3F >> k;
    while (k-- > 0 && (*u & 0xC0) == 0x80) c = c << 6 | (*u++ & 63);
    if (c >= 0x10000) { w[o++] = 0xD800 + ((c - 0x10000) >> 10); c = 0xDC00 + (c & 0x3FF); }
    w[o++] = c;
  }
  w[o] = 0; *p = (uint32_t)(2 * o);
  return w;
}

static char *quote(const char *s) { /* for the shell: 'it'\''s' */
  char *q = malloc(strlen(s) * 4 + 3), *o = q;
  *o++ = '\'';
  for (; *s; s++) { if (*s == '\'') { memcpy(o, "'\\''", 4); o += 4; } else *o++ = *s; }
  *o++ = '\''; *o = 0; return q;
}

static int probe(Engine *e, const char *file) { /* fills duration, size, aspect and decoders; 0 without video */
  char *q = quote(file), cmd[8400], line[512], name[128] = "";
  snprintf(cmd, sizeof cmd, "ffprobe -v error -show_entries stream=codec_long_name,codec_type,width,height,"
           "display_aspect_ratio:format=duration -of default=nw=1 %s 2>/dev/null", q);
  free(q);
  FILE *f = popen(cmd, "r");
  if (!f) return 0;
  int video = 0, ax = 0, ay = 0;
  e->duration = 0; e->width = e->height = 0; e->vcodec[0] = e->acodec[0] = 0;
  while (fgets(line, sizeof line, f)) {
    line[strcspn(line, "\r\n")] = 0;
    if (!strncmp(line, "codec_long_name=", 16)) snprintf(name, sizeof name, "%.127s", line + 16);
    else if (!strcmp(line, "codec_type=video") && !video) { video = 1; snprintf(e->vcodec, sizeof e->vcodec, "%s", name); }
    else if (!strcmp(line, "codec_type=audio") && !e->acodec[0]) snprintf(e->acodec, sizeof e->acodec, "%s", name);
    else if (video == 1 && !strncmp(line, "width=", 6)) e->width = atoi(line + 6);
    else if (video == 1 && !strncmp(line, "height=", 7)) e->height = atoi(line + 7);
    else if (video == 1 && sscanf(line, "display_aspect_ratio=%d:%d", &ax, &ay) == 2) video = 2;
    else if (!strncmp(line, "duration=", 9)) e->duration = atof(line + 9);
  }
  if (pclose(f) != 0 || !video || e->width <= 0) return 0;
  if (ax <= 0 || ay <= 0) { ax = e->width; ay = e->height; }
  e->aspect_x = ax; e->aspect_y = ay;
  return 1;
}

static int grab(Engine *e, const char *out) {
  char *qi = quote(e->file), *qo = quote(out), cmd[8400];
  snprintf(cmd, sizeof cmd, "ffmpeg -v error -y -ss %.3f -i %s -frames:v 1 -f image2 -c:v %s %s </dev/null", e->pos, qi,
           num(&e->vals[P_GrabFormat]) == 0 ? "bmp" : "mjpeg", qo);
  free(qi); free(qo);
  return system(cmd) == 0 && access(out, F_OK) == 0;
}

static void take_pos(Engine *e) { /* advance the clock while running */
  double t = now();
  if (e->state == ST_RUNNING) {
    e->pos += (t - e->since) * num(&e->vals[P_Rate]);
    if (e->pos > e->duration) e->pos = e->duration;
    if (e->pos < 0) e->pos = 0;
  }
  e->since = t;
}

static void notify(Engine *e, int code) { /* called with e->mx held; the callbacks only queue the event */
  VARIANT v = { .vt = VT_I4, .l = code };
  for (int i = 0; i < e->ncb; i++) e->cbs[i]->vtbl->notify(e->cbs[i], &guids[P_GraphEvent], &v);
}

static void set_state(Engine *e, int state) { take_pos(e); e->state = state; notify(e, EV_STATECHANGED); }

static void *clock_proc(void *arg) {
  Engine *e = arg;
  for (;;) {
    usleep(100000);
    pthread_mutex_lock(&e->mx);
    if (e->quit) { pthread_mutex_unlock(&e->mx); return NULL; }
    if (e->loaded) {
      int running = e->state == ST_RUNNING;
      take_pos(e);
      notify(e, EV_IDLE);
      if (running && e->pos >= e->duration && num(&e->vals[P_Rate]) > 0) { e->state = ST_PAUSED; notify(e, EV_COMPLETED); }
    }
    pthread_mutex_unlock(&e->mx);
  }
}

static int qi(Engine *e, GUID *iid, void **pp) { *pp = e; e->refs++; return 0; }
static unsigned add_ref(Engine *e) { return ++e->refs; }
static unsigned release(Engine *e) {
  if (--e->refs > 0) return e->refs;
  pthread_mutex_lock(&e->mx); e->quit = 1; pthread_mutex_unlock(&e->mx);
  pthread_join(e->clock, NULL);
  video_window(&e->win, 0, 0);
  for (int i = 0; i < P_COUNT; i++) if (e->vals[i].vt == VT_BSTR) free(e->vals[i].p);
  pthread_mutex_destroy(&e->mx);
  free(e);
  return 0;
}

static int find(const GUID *g) { for (int i = 0; i < P_COUNT; i++) if (!memcmp(g, &guids[i], sizeof *g)) return i; return -1; }

static int set_value(Engine *e, GUID *g, VARIANT *v) {
  int p = find(g), ok = 1;
  if (p < 0 || p == P_Unlock) return E_FAIL; /* no licence is granted here */
  pthread_mutex_lock(&e->mx);
  char *s = v->vt == VT_BSTR ? utf8(v->s) : NULL;
  switch (p) {
  case P_Input:
    e->loaded = 0; e->state = ST_STOPPED; e->pos = 0;
    e->vals[P_AspectX].vt = e->vals[P_AspectY].vt = VT_EMPTY;
    if (s && *s && (ok = probe(e, s))) { snprintf(e->file, sizeof e->file, "%s", s); e->loaded = 1; }
    break;
  case P_Run: case P_Pause: case P_Stop:
    if (!(ok = e->loaded)) break;
    set_state(e, p == P_Run ? ST_RUNNING : p == P_Pause ? ST_PAUSED : ST_STOPPED);
    if (p == P_Stop) e->pos = 0; /* a stopped player starts again from the beginning */
    break;
  case P_Position:
    take_pos(e);
    e->pos = num(v) < 0 ? 0 : num(v) > e->duration ? e->duration : num(v);
    break;
  case P_Rate: take_pos(e); break;
  case P_Grab: ok = e->loaded && s && (take_pos(e), grab(e, s)); break;
  case P_Duration: case P_VideoDecoder: case P_AudioDecoder: case P_Width: case P_Height: case P_GraphState:
  case P_FiltersCount: case P_FilterGuid: case P_GraphEvent:
    ok = 0; /* read-only */
    break;
  }
  if (ok && p != P_Input && p != P_Grab) {
    if (e->vals[p].vt == VT_BSTR) free(e->vals[p].p);
    e->vals[p] = *v;
    if (s) { e->vals[p].p = s; s = NULL; }
  }
  free(s);
  video_window(&e->win, e->vals[P_ParentWindow].vt == VT_I4 ? (uint32_t)e->vals[P_ParentWindow].l : 0, e->loaded);
  pthread_mutex_unlock(&e->mx);
  return ok ? 0 : E_FAIL;
}

static int get_value(Engine *e, GUID *g, VARIANT *in, VARIANT *out) {
  int p = find(g);
  if (p < 0) return E_FAIL;
  pthread_mutex_lock(&e->mx);
  memset(out, 0, sizeof *out);
  out->vt = VT_R8;
  switch (p) {
  case P_Position: take_pos(e); out->d = e->pos; break;
  case P_Duration: out->d = e->duration; break;
  case P_AspectX: out->d = e->vals[p].vt ? num(&e->vals[p]) : e->aspect_x; break;
  case P_AspectY: out->d = e->vals[p].vt ? num(&e->vals[p]) : e->aspect_y; break;
  case P_Width: out->vt = VT_I4; out->l = e->width; break;
  case P_Height: out->vt = VT_I4; out->l = e->height; break;
  case P_GraphState: out->vt = VT_I4; out->l = e->state; break;
  case P_FiltersCount: out->vt = VT_I4; out->l = e->loaded ? 1 + !!e->acodec[0] : 0; break;
  case P_FilterGuid: case P_VideoDecoder: case P_AudioDecoder:
    out->vt = VT_BSTR;
    out->s = bstr(p == P_AudioDecoder || (p == P_FilterGuid && num(in) == 1) ? e->acodec : e->vcodec);
    break;
  case P_Input: out->vt = VT_BSTR; out->s = bstr(e->loaded ? e->file : ""); break;
  default:
    *out = e->vals[p];
    if (out->vt == VT_BSTR) out->s = bstr(e->vals[p].p);
  }
  pthread_mutex_unlock(&e->mx);
  return 0;
}

static int get_param_config(Engine *e, GUID *g, void **pp) { *pp = NULL; return E_NOTIMPL; }
static int is_supported(Engine *e, GUID *g) { return find(g) >= 0 ? 0 : E_FAIL; }

static void defaults(Engine *e) {
  for (int i = 0; i < P_COUNT; i++) if (e->vals[i].vt == VT_BSTR) free(e->vals[i].p);
  memset(e->vals, 0, sizeof e->vals);
  int ints[] = { P_Volume, P_Brightness, P_Contrast, P_Saturation, P_Hue, P_GrabMode, P_GrabFormat };
  for (size_t i = 0; i < sizeof ints / sizeof *ints; i++) e->vals[ints[i]].vt = VT_I4;
  e->vals[P_Gamma] = (VARIANT){ .vt = VT_R8, .d = 1.0 };
  e->vals[P_Rate] = (VARIANT){ .vt = VT_R8, .d = 1.0 };
}
static int set_def_state(Engine *e) { pthread_mutex_lock(&e->mx); defaults(e); pthread_mutex_unlock(&e->mx); return 0; }

static int enum_params(Engine *e, int *count, GUID *out) { /* out may be NULL to ask for the count */
  if (out) memcpy(out, guids, sizeof guids);
  *count = P_COUNT; return 0;
}
static int commit(Engine *e) { return 0; } /* values apply at once */

static int reg(Engine *e, Callback *cb) {
  pthread_mutex_lock(&e->mx);
  int ok = e->ncb < 8;
  if (ok) e->cbs[e->ncb++] = cb;
  pthread_mutex_unlock(&e->mx);
  return ok ? 0 : E_FAIL;
}
static int unreg(Engine *e, Callback *cb) {
  pthread_mutex_lock(&e->mx);
  int i = 0;
  while (i < e->ncb && e->cbs[i] != cb) i++;
  int ok = i < e->ncb;
  if (ok) e->cbs[i] = e->cbs[--e->ncb];
  pthread_mutex_unlock(&e->mx);
  return ok ? 0 : E_FAIL;
}

static const struct EngineVtbl {
  void *fn[13];
} vtbl = { { qi, add_ref, release, set_value, get_value, get_param_config, is_supported, set_def_state, enum_params,
             commit, commit, reg, unreg } };

/* The engine's entry point: a new player with one reference. */
int CreateModuleConfig(Engine **pp) {
  if (!guids[0].d1)
    for (int i = 0; i < P_COUNT; i++) {
      unsigned b[11];
      sscanf(guid_text[i], "%8x-%4x-%4x-%2x%2x-%2x%2x%2x%2x%2x%2x", &b[0], &b[1], &b[2], &b[3], &b[4], &b[5], &b[6],
             &b[7], &b[8], &b[9], &b[10]);
      guids[i].d1 = b[0]; guids[i].d2 = b[1]; guids[i].d3 = b[2];
      for (int k = 0; k < 8; k++) guids[i].d4[k] = b[3 + k];
    }
  Engine *e = calloc(1, sizeof *e);
  e->vtbl = &vtbl;
  e->refs = 1;
  pthread_mutexattr_t a;
  pthread_mutexattr_init(&a);
  pthread_mutexattr_settype(&a, PTHREAD_MUTEX_RECURSIVE);
  pthread_mutex_init(&e->mx, &a);
  defaults(e);
  pthread_create(&e->clock, NULL, clock_proc, e);
  *pp = e;
  return 0;
}
