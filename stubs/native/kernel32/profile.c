/* Stand-in for Windows kernel32's INI ("private profile") functions, A and W forms, for Mono on Linux.
 * Reads and writes real INI files line by line as Windows does: sections and keys without regard to
 * case, values trimmed and stripped of one pair of surrounding quotes, defaults, NUL-separated lists
 * ended by a double NUL, Windows' return values and truncation. Comment and other lines are kept on
 * write. A strings are UTF-8 (Mono's marshalling), their counts in characters as the caller's string holds
 * them; W strings UTF-16. A file's text is UTF-16LE when it starts with its BOM, else UTF-8 when it is valid
 * UTF-8, else Windows-1252 (the ANSI code page Windows reads such a file in); a file is written back in the
 * encoding it was read in. The file name is used as given. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <stdint.h>
#include <pthread.h>

typedef uint16_t WCHAR;
static pthread_mutex_t ini_lock = PTHREAD_MUTEX_INITIALIZER;

/* ---- UTF-8 <-> UTF-16 ---- */
static char *w2u(const WCHAR *w)
{
    size_t n = 0, i, o = 0;
    char *s;
    if (!w) return NULL;
    while (w[n]) n++;
    s = malloc(n * 3 + 1);
    for (i = 0; i < n; i++) {
        uint32_t c = w[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < n && w[i + 1] >= 0xDC00 && w[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (w[++i] - 0xDC00);
        if (c < 0x80) s[o++] = c;
        else if (c < 0x800) { s[o++] = 0xC0 | c >> 6; s[o++] = 0x80 | (c & 63); }
        else if (c < 0x10000) { s[o++] = 0xE0 | c >> 12; s[o++] = 0x80 | (c >> 6 & 63); s[o++] = 0x80 | (c & 63); }
        else { s[o++] = 0xF0 | c >> 18; s[o++] = 0x80 | (c >> 12 & 63); s[o++] = 0x80 | (c >> 6 & 63); s[o++] = 0x80 | (c & 63); }
    }
    s[o] = 0;
    return s;
}

/* converts n bytes of UTF-8 (NULs included) to UTF-16; returns the count of units */
static size_t u2w(const char *s, size_t n, WCHAR *w)
{
    size_t i = 0, o = 0;
    while (i < n) {
        unsigned char b = s[i];
        uint32_t c = b;
        int k = b >= 0xF0 ? 3 : b >= 0xE0 ? 2 : b >= 0xC0 ? 1 : 0;
        if (k) c = b & (0x3F >> k);
        for (i++; k > 0 && i < n; k--, i++) c = c << 6 | (s[i] & 63);
        if (c >= 0x10000) { w[o++] = 0xD800 + ((c - 0x10000) >> 10); w[o++] = 0xDC00 + (c & 0x3FF); }
        else w[o++] = c;
    }
    return o;
}

/* Windows-1252's characters 0x80-0x9F (the five it lacks stay as they are, as Windows reads them) */
static const WCHAR cp1252[32] = { 0x20AC, 0x81, 0x201A, 0x192, 0x201E, 0x2026, 0x2020, 0x2021, 0x2C6, 0x2030, 0x160,
    0x2039, 0x152, 0x8D, 0x17D, 0x8F, 0x90, 0x2018, 0x2019, 0x201C, 0x201D, 0x2022, 0x2013, 0x2014, 0x2DC, 0x2122,
    0x161, 0x203A, 0x153, 0x9D, 0x17E, 0x178 };

static int is_utf8(const unsigned char *s)
{
    int k;
    while (*s) {
        k = *s < 0x80 ? 0 : *s >= 0xC2 && *s < 0xE0 ? 1 : *s >= 0xE0 && *s < 0xF0 ? 2 : *s >= 0xF0 && *s < 0xF5 ? 3 : -1;
        if (k < 0) return 0;
        for (s++; k > 0; k--, s++) if ((*s & 0xC0) != 0x80) return 0;
    }
    return 1;
}

/* a UTF-8 line in Windows-1252, '?' for what it lacks */
static char *u2a(const char *s)
{
    size_t n = strlen(s), i, k;
    WCHAR *w = malloc((n + 1) * sizeof(WCHAR));
    char *a;
    n = u2w(s, n, w);
    a = malloc(n + 1);
    for (i = 0; i < n; i++) {
        for (k = 0; k < 32 && cp1252[k] != w[i]; k++) ;
        a[i] = w[i] < 0x80 || (w[i] >= 0xA0 && w[i] < 0x100) ? w[i] : k < 32 ? 0x80 + k : '?';
    }
    a[n] = 0;
    free(w);
    return a;
}

/* UTF-16 units of n bytes of UTF-8 */
static size_t units(const char *s, size_t n)
{
    size_t i, u = 0;
    for (i = 0; i < n; i++)
        if (((unsigned char)s[i] & 0xC0) != 0x80) u += (unsigned char)s[i] >= 0xF0 ? 2 : 1;
    return u;
}

/* ---- the file as lines ---- */
typedef struct { char **l; int n; int utf16, ansi; const char *eol; } ini_t;

static void ini_load(ini_t *f, const char *path)
{
    FILE *fp = fopen(path, "rb");
    char *buf = NULL, *p;
    long len = 0;
    f->l = NULL; f->n = 0; f->utf16 = f->ansi = 0; f->eol = "\r\n";
    if (!fp) return;
    fseek(fp, 0, SEEK_END); len = ftell(fp); fseek(fp, 0, SEEK_SET);
    buf = malloc(len + 2);
    len = fread(buf, 1, len, fp);
    fclose(fp);
    buf[len] = buf[len + 1] = 0;
    p = buf;
    if (len >= 2 && (unsigned char)buf[0] == 0xFF && (unsigned char)buf[1] == 0xFE) {
        WCHAR *w = calloc(len / 2 + 1, sizeof(WCHAR));
        memcpy(w, buf + 2, (len - 2) & ~1L);
        free(buf);
        p = buf = w2u(w);
        free(w);
        f->utf16 = 1;
    } else if (len >= 3 && !memcmp(buf, "\xEF\xBB\xBF", 3)) p += 3;
    else if (!is_utf8((unsigned char *)buf)) {
        WCHAR *w = calloc(len + 1, sizeof(WCHAR));
        long i;
        for (i = 0; i < len; i++) w[i] = (unsigned char)buf[i] >= 0x80 && (unsigned char)buf[i] < 0xA0 ? cp1252[buf[i] & 31] : (unsigned char)buf[i];
        free(buf);
        p = buf = w2u(w);
        free(w);
        f->ansi = 1;
    }
    if (len > 0 && !strstr(p, "\r\n") && strchr(p, '\n')) f->eol = "\n";
    while (*p) {
        size_t k = strcspn(p, "\r\n");
        f->l = realloc(f->l, (f->n + 1) * sizeof(char *));
        f->l[f->n++] = strndup(p, k);
        p += k;
        if (*p == '\r') p++;
        if (*p == '\n') p++;
    }
    free(buf);
}

static int ini_save(ini_t *f, const char *path)
{
    FILE *fp = fopen(path, "wb");
    int i;
    if (!fp) return 0;
    if (f->utf16) {
        fwrite("\xFF\xFE", 1, 2, fp);
        for (i = 0; i < f->n; i++) {
            size_t n = strlen(f->l[i]);
            WCHAR *w = malloc((n + 3) * sizeof(WCHAR));
            n = u2w(f->l[i], n, w);
            n += u2w(f->eol, strlen(f->eol), w + n);
            fwrite(w, sizeof(WCHAR), n, fp);
            free(w);
        }
    } else
        for (i = 0; i < f->n; i++) {
            char *a = f->ansi ? u2a(f->l[i]) : strdup(f->l[i]);
            fprintf(fp, "%s%s", a, f->eol);
            free(a);
        }
    return fclose(fp) == 0;
}

static void ini_free(ini_t *f)
{
    int i;
    for (i = 0; i < f->n; i++) free(f->l[i]);
    free(f->l);
}

static const char *skipws(const char *s) { while (*s == ' ' || *s == '\t') s++; return s; }

/* length of s without trailing blanks */
static size_t trimlen(const char *s, size_t n) { while (n && (s[n - 1] == ' ' || s[n - 1] == '\t')) n--; return n; }

/* the section name of a "[name]" line, or NULL; *len gets its length */
static const char *sec_name(const char *line, size_t *len)
{
    const char *s = skipws(line), *e;
    if (*s != '[') return NULL;
    s = skipws(s + 1);
    e = strchr(s, ']');
    *len = trimlen(s, e ? (size_t)(e - s) : strlen(s));
    return s;
}

/* the key of a key line, or NULL for blank, comment and section lines; *len gets its length */
static const char *key_name(const char *line, size_t *len)
{
    const char *s = skipws(line);
    size_t dummy;
    if (!*s || *s == ';' || sec_name(line, &dummy)) return NULL;
    *len = trimlen(s, strcspn(s, "="));
    return s;
}

static int eqi(const char *a, size_t n, const char *b) { return strlen(b) == n && !strncasecmp(a, b, n); }

/* index of the section's header line or -1; *end gets the index after its last line */
static int find_sec(ini_t *f, const char *sec, int *end)
{
    int i, j;
    size_t n;
    const char *s;
    for (i = 0; i < f->n; i++)
        if ((s = sec_name(f->l[i], &n)) && eqi(s, n, sec)) {
            for (j = i + 1; j < f->n && !sec_name(f->l[j], &n); j++) ;
            *end = j;
            return i;
        }
    return -1;
}

static int find_key(ini_t *f, int from, int to, const char *key)
{
    size_t n;
    const char *k;
    for (; from < to; from++)
        if ((k = key_name(f->l[from], &n)) && eqi(k, n, key)) return from;
    return -1;
}

/* ---- building results: a growing byte list ---- */
typedef struct { char *b; size_t n; } out_t;
static void out_add(out_t *o, const char *s, size_t n)
{
    o->b = realloc(o->b, o->n + n + 1);
    memcpy(o->b + o->n, s, n);
    o->n += n;
    o->b[o->n++] = 0;
}

/* value of a key line, trimmed and without one pair of surrounding quotes */
static void value_of(const char *line, const char **v, size_t *n)
{
    const char *e = strchr(line, '=');
    if (!e) { *v = ""; *n = 0; return; }
    *v = skipws(e + 1);
    *n = trimlen(*v, strlen(*v));
    if (*n >= 2 && ((*v)[0] == '"' || (*v)[0] == '\'') && (*v)[*n - 1] == (*v)[0]) { (*v)++; *n -= 2; }
}

/* what a GetPrivateProfileString call gives, as UTF-8; returns 1 when it is a list */
static int get_string(const char *sec, const char *key, const char *def, const char *file, out_t *o)
{
    ini_t f;
    int i, s, end, list = 0;
    size_t n;
    const char *p;
    ini_load(&f, file);
    if (!sec) {
        list = 1;
        for (i = 0; i < f.n; i++) if ((p = sec_name(f.l[i], &n))) out_add(o, p, n);
    } else if ((s = find_sec(&f, sec, &end)) >= 0 && !key) {
        list = 1;
        for (i = s + 1; i < end; i++) if ((p = key_name(f.l[i], &n))) out_add(o, p, n);
    } else if (s >= 0 && (i = find_key(&f, s + 1, end, key)) >= 0) {
        value_of(f.l[i], &p, &n);
        out_add(o, p, n);
    } else if (!key) list = 1;
    else {
        if (!def) def = "";
        out_add(o, def, trimlen(def, strlen(def)));
    }
    ini_free(&f);
    return list;
}

/* the section's lines as "key=value" */
static void get_section(const char *sec, const char *file, out_t *o)
{
    ini_t f;
    int i, s, end;
    size_t n, vn;
    const char *k, *v;
    ini_load(&f, file);
    if (sec && (s = find_sec(&f, sec, &end)) >= 0)
        for (i = s + 1; i < end; i++)
            if ((k = key_name(f.l[i], &n))) {
                char *line = malloc(strlen(f.l[i]) + 2);
                memcpy(line, k, n);
                if (strchr(f.l[i], '=')) {
                    v = skipws(strchr(f.l[i], '=') + 1);
                    vn = trimlen(v, strlen(v));
                    line[n++] = '=';
                    memcpy(line + n, v, vn);
                    n += vn;
                }
                out_add(o, line, n);
                free(line);
            }
    ini_free(&f);
}

/* copies a result into the caller's buffer (size units of 1 byte or 2) as Windows does; an A result is cut
 * between characters and its count is in characters */
static unsigned copy_out(out_t *o, int list, void *buf, unsigned size, int wide)
{
    size_t n = o->n;
    WCHAR *w = NULL;
    const void *src = o->b;
    unsigned ret;
    if (wide) { w = malloc((n + 1) * sizeof(WCHAR)); n = u2w(o->b, n, w); src = w; }
    if (!buf || !size) { free(w); return 0; }
    /* n counts the units with their NULs: a string holds one, a list one per name */
    if (list) {
        if (n + 1 <= size) ret = n;
        else ret = size >= 2 ? size - 2 : 0;
        if (!wide) while (ret && ret < n && (o->b[ret] & 0xC0) == 0x80) ret--;
        if (wide) { memcpy(buf, src, ret * 2); ((WCHAR *)buf)[ret] = 0; if (ret + 1 < size) ((WCHAR *)buf)[ret + 1] = 0; }
        else { memcpy(buf, src, ret); ((char *)buf)[ret] = 0; if (ret + 1 < size) ((char *)buf)[ret + 1] = 0; }
    } else {
        ret = n - 1 < size ? n - 1 : size - 1;
        if (!wide) while (ret && (o->b[ret] & 0xC0) == 0x80) ret--;
        if (wide) { memcpy(buf, src, ret * 2); ((WCHAR *)buf)[ret] = 0; }
        else { memcpy(buf, src, ret); ((char *)buf)[ret] = 0; }
    }
    free(w);
    return wide ? ret : units(o->b, ret);
}

/* replaces the key's value, deletes the key (value NULL) or the section (key NULL) */
static int write_string(const char *sec, const char *key, const char *val, const char *file)
{
    ini_t f;
    int s, end, i, ok = 1;
    if (!sec) return 0;
    ini_load(&f, file);
    s = find_sec(&f, sec, &end);
    if (!key) {
        if (s >= 0) {
            for (i = s; i < end; i++) free(f.l[i]);
            memmove(f.l + s, f.l + end, (f.n - end) * sizeof(char *));
            f.n -= end - s;
        }
    } else if (!val) {
        if (s >= 0 && (i = find_key(&f, s + 1, end, key)) >= 0) {
            free(f.l[i]);
            memmove(f.l + i, f.l + i + 1, (f.n - i - 1) * sizeof(char *));
            f.n--;
        }
    } else {
        char *line;
        size_t n;
        if (s >= 0 && (i = find_key(&f, s + 1, end, key)) >= 0) {
            const char *k = key_name(f.l[i], &n);
            line = malloc(n + strlen(val) + 2);
            sprintf(line, "%.*s=%s", (int)n, k, val);
            free(f.l[i]);
            f.l[i] = line;
        } else {
            f.l = realloc(f.l, (f.n + 2) * sizeof(char *));
            if (s < 0) {
                s = f.n;
                line = malloc(strlen(sec) + 3);
                sprintf(line, "[%s]", sec);
                f.l[f.n++] = line;
                end = f.n;
            }
            while (end > s + 1 && !*skipws(f.l[end - 1])) end--;
            memmove(f.l + end + 1, f.l + end, (f.n - end) * sizeof(char *));
            line = malloc(strlen(key) + strlen(val) + 2);
            sprintf(line, "%s=%s", key, val);
            f.l[end] = line;
            f.n++;
        }
    }
    ok = ini_save(&f, file);
    ini_free(&f);
    return ok;
}

/* replaces all lines of a section by the double-NUL list of lines (or deletes it, list NULL) */
static int write_section(const char *sec, const char *list, const char *file)
{
    ini_t f;
    int s, end, i, cnt = 0, ok;
    const char *p;
    if (!sec) return 0;
    ini_load(&f, file);
    s = find_sec(&f, sec, &end);
    if (list) for (p = list; *p; p += strlen(p) + 1) cnt++;
    if (s < 0) {
        if (!list) { ini_free(&f); return 1; }
        f.l = realloc(f.l, (f.n + 1) * sizeof(char *));
        s = f.n;
        f.l[f.n] = malloc(strlen(sec) + 3);
        sprintf(f.l[f.n++], "[%s]", sec);
        end = f.n;
    }
    for (i = s + 1; i < end; i++) free(f.l[i]);
    i = list ? s + 1 : s;
    if (!list) free(f.l[s]);
    f.l = realloc(f.l, (f.n + cnt + 1) * sizeof(char *));
    memmove(f.l + i + cnt, f.l + end, (f.n - end) * sizeof(char *));
    f.n += i + cnt - end;
    if (list) for (p = list; *p; p += strlen(p) + 1) f.l[i++] = strdup(p);
    ok = ini_save(&f, file);
    ini_free(&f);
    return ok;
}

static const char *fname(const char *f) { return f ? f : "win.ini"; }

/* ---- exported A forms ---- */
unsigned GetPrivateProfileStringA(const char *sec, const char *key, const char *def, char *buf, unsigned size, const char *file)
{
    out_t o = { NULL, 0 };
    unsigned r;
    int list;
    pthread_mutex_lock(&ini_lock);
    list = get_string(sec, key, def, fname(file), &o);
    pthread_mutex_unlock(&ini_lock);
    r = copy_out(&o, list, buf, size, 0);
    free(o.b);
    return r;
}

unsigned GetPrivateProfileIntA(const char *sec, const char *key, int def, const char *file)
{
    char buf[64];
    const char *p = buf;
    long v;
    int neg;
    if (!GetPrivateProfileStringA(sec, key, "", buf, sizeof buf, file)) return def;
    neg = *p == '-';
    if (neg || *p == '+') p++;
    v = (p[0] == '0' && (p[1] == 'x' || p[1] == 'X')) ? strtoul(p + 2, NULL, 16) : strtoul(p, NULL, 10);
    return (unsigned)(neg ? -v : v);
}

unsigned GetPrivateProfileSectionA(const char *sec, char *buf, unsigned size, const char *file)
{
    out_t o = { NULL, 0 };
    unsigned r;
    pthread_mutex_lock(&ini_lock);
    get_section(sec, fname(file), &o);
    pthread_mutex_unlock(&ini_lock);
    r = copy_out(&o, 1, buf, size, 0);
    free(o.b);
    return r;
}

unsigned GetPrivateProfileSectionNamesA(char *buf, unsigned size, const char *file)
{
    return GetPrivateProfileStringA(NULL, NULL, NULL, buf, size, file);
}

int WritePrivateProfileStringA(const char *sec, const char *key, const char *val, const char *file)
{
    int r;
    pthread_mutex_lock(&ini_lock);
    r = write_string(sec, key, val, fname(file));
    pthread_mutex_unlock(&ini_lock);
    return r;
}

int WritePrivateProfileSectionA(const char *sec, const char *list, const char *file)
{
    int r;
    pthread_mutex_lock(&ini_lock);
    r = write_section(sec, list, fname(file));
    pthread_mutex_unlock(&ini_lock);
    return r;
}

/* ---- exported W forms: converted to UTF-8 and back ---- */
unsigned GetPrivateProfileStringW(const WCHAR *sec, const WCHAR *key, const WCHAR *def, WCHAR *buf, unsigned size, const WCHAR *file)
{
    char *s = w2u(sec), *k = w2u(key), *d = w2u(def), *f = w2u(file);
    out_t o = { NULL, 0 };
    unsigned r;
    int list;
    pthread_mutex_lock(&ini_lock);
    list = get_string(s, k, d, fname(f), &o);
    pthread_mutex_unlock(&ini_lock);
    r = copy_out(&o, list, buf, size, 1);
    free(o.b); free(s); free(k); free(d); free(f);
    return r;
}

unsigned GetPrivateProfileIntW(const WCHAR *sec, const WCHAR *key, int def, const WCHAR *file)
{
    char *s = w2u(sec), *k = w2u(key), *f = w2u(file);
    unsigned r = GetPrivateProfileIntA(s, k, def, f);
    free(s); free(k); free(f);
    return r;
}

unsigned GetPrivateProfileSectionW(const WCHAR *sec, WCHAR *buf, unsigned size, const WCHAR *file)
{
    char *s = w2u(sec), *f = w2u(file);
    out_t o = { NULL, 0 };
    unsigned r;
    pthread_mutex_lock(&ini_lock);
    get_section(s, fname(f), &o);
    pthread_mutex_unlock(&ini_lock);
    r = copy_out(&o, 1, buf, size, 1);
    free(o.b); free(s); free(f);
    return r;
}

unsigned GetPrivateProfileSectionNamesW(WCHAR *buf, unsigned size, const WCHAR *file)
{
    return GetPrivateProfileStringW(NULL, NULL, NULL, buf, size, file);
}

int WritePrivateProfileStringW(const WCHAR *sec, const WCHAR *key, const WCHAR *val, const WCHAR *file)
{
    char *s = w2u(sec), *k = w2u(key), *v = w2u(val), *f = w2u(file);
    int r = WritePrivateProfileStringA(s, k, v, f);
    free(s); free(k); free(v); free(f);
    return r;
}

int WritePrivateProfileSectionW(const WCHAR *sec, const WCHAR *list, const WCHAR *file)
{
    char *s = w2u(sec), *f = w2u(file), *l = NULL;
    size_t n = 0, o = 0;
    int r;
    if (list) {   /* the double-NUL list, item by item */
        const WCHAR *p;
        for (p = list; *p; p += n + 1) {
            char *u = w2u(p);
            for (n = 0; p[n]; n++) ;
            l = realloc(l, o + strlen(u) + 2);
            strcpy(l + o, u);
            o += strlen(u) + 1;
            free(u);
        }
        l = realloc(l, o + 1);
        l[o] = 0;
    }
    r = WritePrivateProfileSectionA(s, l, f);
    free(s); free(f); free(l);
    return r;
}
