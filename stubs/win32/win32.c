/*
 * Stand-in for the Windows API (user32, gdi32, kernel32, UxTheme, imm32, ole32) for running the
 * SelraVex library and its programs under Mono on Linux. The per-assembly Mono dll maps
 * (SelraVex.dll.config, CSDemo.exe.config, VBDemo.exe.config, reader.exe.config) send those DLL
 * names here. It exports the entry points that the code calls, with those its missing wrappers
 * are to call (cell storage, clipboard copy); ole32 has none, as StgCreateDocfile is never called.
 *
 * Real work: memory (Heap*, Global*, RtlMoveMemory, lstrlenA), GetTickCount, MulDiv, temp file
 * names, INI files, a process-local clipboard, GetSystemMetrics, key state.
 * Plain: there is no renderer, window system, theme or input method here. Drawing, region,
 * window, theme and IME calls return success values and draw nothing. DrawText and
 * GetTextExtentPoint32A measure text from the height of the font selected into the DC.
 *
 * Handles are positive 31-bit numbers (the Declares take Integer handles) that carry their kind
 * in bits 24-29, so they are never 0 where the callers check for failure. They do not point at
 * anything: Graphics.FromHdc must never see one, because libgdiplus reads them as its own
 * structures and crashes. A memory DC here has no surface, so CreateCompatibleDC of a memory DC
 * gives 0; that sends Grid.PaintRange's selection overlay down its failure path (a plain copy) instead
 * of into Graphics.FromHdc.
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>
#include <unistd.h>

typedef struct { int left, top, right, bottom; } RECT;
typedef struct { int cx, cy; } SIZE;
typedef struct { int size, width, height; short planes, bitcount; int compression, sizeimage; } BIH;

/* ---- handles and the font selected into each DC ---- */
enum { K_DC = 1, K_MEMDC, K_FONT, K_PEN, K_BRUSH, K_BITMAP, K_RGN, K_STOCK };
#define BASE(k) (0x40000000 | (k) << 24)
#define KIND(h) (((h) & 0xC0000000) == 0x40000000 ? ((h) >> 24) & 0x3F : 0)
/* A font handle holds its line height in its low 12 bits; the default font is 16 pixels high. */
#define DEF_FONT (BASE(K_FONT) | 16)
static int serial;
static struct { int dc, font; } dcs[32];

static int mk(int kind) { return BASE(kind) | (++serial & 0xFFFFFF); }

static int slot(int dc, int add)
{
    int i, free = -1;
    if (!dc) return -1;
    for (i = 0; i < 32; i++) {
        if (dcs[i].dc == dc) return i;
        if (!dcs[i].dc && free < 0) free = i;
    }
    if (!add) return -1;
    if (free < 0) free = dc & 31;
    dcs[free].dc = dc;
    dcs[free].font = 0;
    return free;
}

static void forget(int dc)
{
    int i = slot(dc, 0);
    if (i >= 0) dcs[i].dc = 0;
}

static int lineheight(int dc)
{
    int i = slot(dc, 0);
    return i >= 0 && dcs[i].font ? dcs[i].font & 0xFFF : 16;
}

/* A negative height is the em height; the line is a fifth taller. A positive one is the line. */
static int font(int height)
{
    int lh = height < 0 ? (-height * 6 + 2) / 5 : height ? height : 16;
    return BASE(K_FONT) | (++serial & 0xFFF) << 12 | (lh > 0xFFF ? 0xFFF : lh);
}

int CreateFontA(int height) { return font(height); }
int CreateFontW(int height) { return font(height); }
int GetDC() { return mk(K_DC); }
int ReleaseDC(int wnd, int dc) { forget(dc); return 1; }
int CreateCompatibleDC(int dc) { return KIND(dc) == K_MEMDC ? 0 : mk(K_MEMDC); }
int DeleteDC(int dc) { forget(dc); return 1; }
int CreateCompatibleBitmap() { return mk(K_BITMAP); }
int CreatePen() { return mk(K_PEN); }
int CreateSolidBrush() { return mk(K_BRUSH); }
int CreateRectRgn() { return mk(K_RGN); }
int CreatePolygonRgn() { return mk(K_RGN); }
int GetStockObject(int i) { return BASE(K_STOCK) | i; }
int GetCurrentObject(int dc, int type) { return BASE(K_STOCK) | type; }

/* Returns the object of the same kind selected before: the DC's font, or a default object. */
int SelectObject(int dc, int obj)
{
    int k = KIND(obj), i, old;
    if (k == K_RGN) return 2; /* SIMPLEREGION */
    if (k != K_FONT) return BASE(k ? k : K_STOCK);
    if ((i = slot(dc, 1)) < 0) return DEF_FONT;
    old = dcs[i].font ? dcs[i].font : DEF_FONT;
    dcs[i].font = obj;
    return old;
}

/* ---- text measuring: narrow characters are half the line height wide, CJK ones a full one ---- */
static int measure(int dc, const void *text, int count, int wide, RECT *r, unsigned fmt)
{
    const unsigned char *a = text;
    const uint16_t *w = text;
    int lh = lineheight(dc), narrow = (lh + 1) / 2, i = 0, c, k, cw, x = 0, maxw = 0, lines = 0, any = 0;
    int limit = (fmt & 0x10) && !(fmt & 0x20) && r ? r->right - r->left : 0; /* DT_WORDBREAK */
    if (!text) return 0;
    for (;;) {
        if (count >= 0 && i >= count) break;
        c = wide ? w[i++] : a[i++];
        if (!c && count < 0) break;
        if (!wide && c >= 0xC0) { /* UTF-8 */
            k = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : 1;
            c &= 0x3F >> k;
            while (k-- && (count < 0 || i < count) && (a[i] & 0xC0) == 0x80) c = c << 6 | (a[i++] & 0x3F);
        }
        if (c == '\r' || (wide && c >= 0xDC00 && c < 0xE000)) continue;
        if (c == '\n' && !(fmt & 0x20)) { /* not DT_SINGLELINE */
            lines++;
            if (x > maxw) maxw = x;
            x = 0;
            continue;
        }
        cw = c == '\t' && (fmt & 0x40) ? 8 * narrow : c >= 0x2E80 ? lh : narrow;
        if (limit > 0 && x > 0 && x + cw > limit) {
            lines++;
            if (x > maxw) maxw = x;
            x = 0;
        }
        x += cw;
        any = 1;
    }
    if (any || lines) lines++;
    if (x > maxw) maxw = x;
    if ((fmt & 0x400) && r) { /* DT_CALCRECT */
        r->right = r->left + maxw;
        r->bottom = r->top + lines * lh;
    }
    return lines * lh;
}

int DrawTextA(int dc, const char *s, int n, RECT *r, unsigned fmt) { return measure(dc, s, n, 0, r, fmt); }
int DrawTextW(int dc, const uint16_t *s, int n, RECT *r, unsigned fmt) { return measure(dc, s, n, 1, r, fmt); }

int GetTextExtentPoint32A(int dc, const char *s, int n, SIZE *sz)
{
    RECT r = {0, 0, 0, 0};
    sz->cy = measure(dc, s, n, 0, &r, 0x420);
    if (!sz->cy) sz->cy = lineheight(dc);
    sz->cx = r.right;
    return 1;
}

int SetRect(RECT *r, int left, int top, int right, int bottom)
{
    r->left = left, r->top = top, r->right = right, r->bottom = bottom;
    return 1;
}

/* GetDIBits reads a blank white bitmap: the pixels were never drawn. */
int GetDIBits(int dc, int bmp, unsigned start, unsigned lines, void *bits, BIH *bi, unsigned usage)
{
    int h = bi->height < 0 ? -bi->height : bi->height, stride = (bi->width * bi->bitcount + 31) / 32 * 4;
    if (stride <= 0 || start >= (unsigned)h) return 0;
    if (lines > h - start) lines = h - start;
    if (!bits) {
        bi->sizeimage = stride * h;
        return 1;
    }
    memset(bits, 0xFF, (size_t)stride * lines);
    return lines;
}

int SetDIBitsToDevice(int dc, int x, int y, int w, int h, int sx, int sy, unsigned start, unsigned lines) { return lines; }
int GetDeviceCaps(int dc, int index) { return index == 88 || index == 90 ? 96 : 0; } /* LOGPIXELSX/Y */
int GetTextAlign() { return 0; }
int SetTextAlign() { return 0; }        /* previous: TA_LEFT | TA_TOP */
int SetBkMode() { return 2; }           /* previous: OPAQUE */
int SetROP2() { return 13; }            /* previous: R2_COPYPEN */
int SetStretchBltMode() { return 1; }   /* previous: BLACKONWHITE */
int SetTextColor() { return 0; }        /* previous: black */
int GetClipRgn() { return 0; }          /* no clip region */
int SelectClipRgn() { return 2; }       /* SIMPLEREGION */
int CombineRgn() { return 2; }
#define DONE(f) int f() { return 1; }
DONE(BitBlt) DONE(StretchBlt) DONE(Rectangle) DONE(Pie) DONE(MoveToEx) DONE(LineTo) DONE(SetPixelV) DONE(DeleteObject)
DONE(FillRect) DONE(DrawEdge) DONE(DrawFocusRect) DONE(DrawIconEx) DONE(SetTextJustification)

/* ---- windows, input, themes, input method ---- */
int GetSystemMetrics(int i) { return i == 2 || i == 3 || i == 20 || i == 21 ? 17 : 0; } /* scroll bar sizes */
short GetKeyState() { return 0; }
short GetAsyncKeyState() { return 0; }
void keybd_event() {}
int SendMessageA(int wnd, int msg) { return msg == 186; } /* EM_GETLINECOUNT: one line; others 0 */
int SetCapture() { return 0; }          /* the previous capture, parent, long values: none */
int SetParent() { return 0; }
int SetWindowLongA() { return 0; }
int GetClassLongW() { return 0; }
intptr_t GetClassLongPtrW() { return 0; }
int SetClassLongW() { return 0; }
intptr_t SetClassLongPtrW() { return 0; }
DONE(ReleaseCapture) DONE(SetWindowPos) DONE(SetWindowRgn)
int IsAppThemed() { return 0; }         /* no visual styles, so OpenThemeData gives no theme */
intptr_t OpenThemeData() { return 0; }
int CloseThemeData() { return 0; }      /* S_OK */
int DrawThemeBackground() { return 0; }
intptr_t ImmGetContext() { return 0; }  /* no input method context */
DONE(ImmReleaseContext) DONE(ImmAssociateContextEx) DONE(ImmSetOpenStatus) DONE(ImmSetCompositionWindow)

/* ---- memory: a block has a header; a heap keeps its blocks in a ring so HeapDestroy frees them ---- */
typedef struct blk { struct blk *prev, *next; size_t size, magic; } blk;
#define GLOBAL_MAGIC 0x476C6F62616C4D65u
static blk process_heap = {&process_heap, &process_heap, 0, 0};

static void link_in(blk *heap, blk *b)
{
    heap = heap ? heap : &process_heap;
    b->next = heap->next, b->prev = heap;
    heap->next->prev = b, heap->next = b;
}

static void link_out(blk *b) { b->prev->next = b->next, b->next->prev = b->prev; }

static blk *grow(blk *b, int size, int zero)
{
    size_t old = b ? b->size : 0;
    blk *n = size < 0 ? NULL : realloc(b, sizeof *n + size);
    if (!n) return NULL;
    if (zero && (size_t)size > old) memset((char *)(n + 1) + old, 0, size - old);
    n->size = size;
    return n;
}

void *HeapCreate()
{
    blk *h = malloc(sizeof *h);
    if (h) h->prev = h->next = h;
    return h;
}

void *HeapAlloc(void *heap, int flags, int size)
{
    blk *b = grow(NULL, size, flags & 8); /* HEAP_ZERO_MEMORY */
    if (!b) return NULL;
    b->magic = 0;
    link_in(heap, b);
    return b + 1;
}

void *HeapReAlloc(void *heap, int flags, void *p, int size)
{
    blk *b, *n;
    if (!p) return NULL;
    b = (blk *)p - 1;
    link_out(b);
    n = grow(b, size, flags & 8);
    link_in(heap, n ? n : b);
    return n ? n + 1 : NULL;
}

int HeapFree(void *heap, int flags, void *p)
{
    if (p) {
        link_out((blk *)p - 1);
        free((blk *)p - 1);
    }
    return 1;
}

intptr_t HeapSize(void *heap, int flags, void *p) { return p ? (intptr_t)((blk *)p - 1)->size : -1; }

int HeapDestroy(blk *heap)
{
    if (!heap) return 0;
    while (heap->next != heap) {
        blk *b = heap->next;
        link_out(b);
        free(b);
    }
    free(heap);
    return 1;
}

/* Global memory is fixed: the handle is the pointer, as the clipboard paste reads it directly. */
static blk *global(void *h) { return h && ((blk *)h - 1)->magic == GLOBAL_MAGIC ? (blk *)h - 1 : NULL; }

void *GlobalAlloc(unsigned flags, int size)
{
    blk *b = grow(NULL, size, flags & 0x40); /* GMEM_ZEROINIT */
    if (!b) return NULL;
    b->magic = GLOBAL_MAGIC;
    return b + 1;
}

void *GlobalReAlloc(void *h, int size, unsigned flags)
{
    blk *b = global(h), *n;
    if (!b) return NULL;
    if (flags & 0x80) return h; /* GMEM_MODIFY */
    n = grow(b, size, flags & 0x40);
    return n ? n + 1 : NULL;
}

void *GlobalFree(void *h)
{
    blk *b = global(h);
    if (!b) return h;
    b->magic = 0;
    free(b);
    return NULL;
}

intptr_t GlobalSize(void *h) { return global(h) ? (intptr_t)global(h)->size : 0; }
void *GlobalLock(void *h) { return global(h) ? h : NULL; }
int GlobalUnlock() { return 0; } /* 0 with no error: no longer locked */

void RtlMoveMemory(void *dst, const void *src, int n) { if (n > 0) memmove(dst, src, n); }
int lstrlenA(const char *s) { return s ? (int)strlen(s) : 0; }

int GetTickCount()
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return (int)(unsigned)(t.tv_sec * 1000 + t.tv_nsec / 1000000);
}

/* a * b / c with a 64-bit product, rounded half away from zero; -1 on a zero divisor or overflow */
int MulDiv(int a, int b, int c)
{
    long long p = (long long)a * b, r;
    if (!c) return -1;
    r = (llabs(p) + llabs(c) / 2) / llabs(c);
    if ((p < 0) != (c < 0)) r = -r;
    return r > 0x7FFFFFFF || r < -0x7FFFFFFFLL - 1 ? -1 : (int)r;
}

/* ---- clipboard: a store in this process that owns the global blocks handed to it ---- */
static struct { unsigned format; void *data; } clip[16];
static char *format_names[16];
static int clip_open;

static int clip_slot(unsigned format, int add)
{
    int i;
    for (i = 0; i < 16; i++) if (clip[i].data && clip[i].format == format) return i;
    for (i = 0; add && i < 16; i++) if (!clip[i].data) return i;
    return -1;
}

int OpenClipboard() { return clip_open = 1; }

int CloseClipboard()
{
    int was = clip_open;
    clip_open = 0;
    return was;
}

int EmptyClipboard()
{
    int i;
    if (!clip_open) return 0;
    for (i = 0; i < 16; i++) {
        GlobalFree(clip[i].data);
        clip[i].data = NULL;
    }
    return 1;
}

intptr_t SetClipboardData(unsigned format, void *data)
{
    int i = clip_slot(format, 1);
    if (!clip_open || i < 0 || !data) return 0;
    if (clip[i].data && clip[i].data != data) GlobalFree(clip[i].data);
    clip[i].format = format, clip[i].data = data;
    return (intptr_t)data;
}

void *GetClipboardData(unsigned format)
{
    int i = clip_slot(format, 0);
    return clip_open && i >= 0 ? clip[i].data : NULL;
}

int IsClipboardFormatAvailable(unsigned format) { return clip_slot(format, 0) >= 0; }

unsigned RegisterClipboardFormatA(const char *name)
{
    int i;
    if (!name || !*name) return 0;
    for (i = 0; i < 16; i++) {
        if (!format_names[i]) format_names[i] = strdup(name);
        if (format_names[i] && !strcasecmp(format_names[i], name)) return 0xC000 + i;
    }
    return 0;
}

/* ---- temp files ---- */
static void unix_path(char *dst, const char *src)
{
    snprintf(dst, 4096, "%s", src ? src : "");
    for (; *dst; dst++) if (*dst == '\\') *dst = '/';
}

unsigned GetTempPathA(unsigned size, char *buf)
{
    const char *d = getenv("TMPDIR");
    char p[4096];
    size_t n;
    snprintf(p, sizeof p, "%s", d && *d ? d : "/tmp");
    n = strlen(p);
    if (p[n - 1] != '/') p[n++] = '/', p[n] = 0;
    if (!buf || n + 1 > size) return n + 1;
    memcpy(buf, p, n + 1);
    return n;
}

/* path + up to 3 prefix characters + hex number + ".TMP"; with unique 0 the file is created */
unsigned GetTempFileNameA(const char *path, const char *prefix, unsigned unique, char *out)
{
    char dir[4096];
    unsigned u = unique ? unique & 0xFFFF : (unsigned)(time(NULL) ^ getpid()) & 0xFFFF, i;
    size_t n;
    int fd;
    unix_path(dir, path);
    n = strlen(dir);
    if (n && dir[n - 1] != '/' && n < sizeof dir - 1) dir[n++] = '/', dir[n] = 0;
    for (i = 0; i < 0x10000; i++, u = (u + 1) & 0xFFFF) {
        if (!u) continue;
        snprintf(out, 260, "%s%.3s%X.TMP", dir, prefix ? prefix : "", u);
        if (unique) return unique;
        if ((fd = open(out, O_CREAT | O_EXCL | O_WRONLY, 0600)) >= 0) {
            close(fd);
            return u;
        }
        if (errno != EEXIST) return 0;
    }
    return 0;
}

/* ---- INI files: sections and keys match without regard to case, as on Windows ---- */
typedef struct { const char *s, *e; } span;

static span trim(const char *s, const char *e)
{
    while (s < e && isspace((unsigned char)*s)) s++;
    while (e > s && isspace((unsigned char)e[-1])) e--;
    return (span){s, e};
}

static int same(span a, const char *b) { return b && strlen(b) == (size_t)(a.e - a.s) && !strncasecmp(a.s, b, a.e - a.s); }

/* The line [s, e) as a section header (1, name) or a key=value line (2, name and value); else 0. */
static int parse(const char *s, const char *e, span *name, span *value)
{
    span l = trim(s, e);
    const char *q;
    if (l.s < l.e && *l.s == '[') {
        for (q = l.s; q < l.e && *q != ']'; q++);
        *name = trim(l.s + 1, q);
        return 1;
    }
    for (q = l.s; q < l.e && *q != '='; q++);
    if (q == l.e) return 0;
    *name = trim(l.s, q);
    *value = trim(q + 1, l.e);
    return 2;
}

static char *read_ini(const char *file, char *path, size_t *len)
{
    FILE *f;
    char *t;
    long n = 0;
    unix_path(path, file);
    if ((f = fopen(path, "rb"))) {
        fseek(f, 0, SEEK_END);
        n = ftell(f);
        rewind(f);
    }
    t = calloc(n + 1, 1);
    if (f) {
        if (t) n = fread(t, 1, n, f);
        fclose(f);
    }
    if (t) t[n] = 0, *len = strlen(t);
    return t;
}

static const char *line_end(const char *p)
{
    const char *e = strchr(p, '\n');
    return e ? e : p + strlen(p);
}

/* Copies the value (quotes stripped) or else the default; returns the characters copied. */
unsigned GetPrivateProfileStringA(const char *sec, const char *key, const char *def, char *buf, unsigned size, const char *file)
{
    char path[4096], *t;
    const char *p, *e, *s = def ? def : "";
    size_t len, n = strlen(s);
    span name, value;
    int kind, in = 0;
    if (!buf || !size) return 0;
    while (n && s[n - 1] == ' ') n--;
    if (!(t = read_ini(file, path, &len))) return 0;
    for (p = t; *p; p = *e ? e + 1 : e) {
        e = line_end(p);
        kind = parse(p, e, &name, &value);
        if (kind == 1) in = same(name, sec);
        else if (kind == 2 && in && same(name, key)) {
            s = value.s, n = value.e - value.s;
            if (n >= 2 && (*s == '"' || *s == '\'') && s[n - 1] == *s) s++, n -= 2;
            break;
        }
    }
    if (n >= size) n = size - 1;
    memcpy(buf, s, n);
    buf[n] = 0;
    free(t);
    return n;
}

/* Sets the key (a NULL value deletes it, a NULL key deletes the section); nonzero on success. */
int WritePrivateProfileStringA(const char *sec, const char *key, const char *val, const char *file)
{
    char path[4096], *t;
    const char *p, *e, *nl;
    size_t len, next, none = (size_t)-1, a = none, b = none, start = 0, end = 0, ins = 0;
    span name, value;
    int kind, in = 0, seen = 0, ok;
    FILE *f;
    if (!sec || !(t = read_ini(file, path, &len))) return 0;
    nl = strstr(t, "\r\n") ? "\r\n" : "\n";
    for (p = t; *p; p = *e ? e + 1 : e) {
        e = line_end(p);
        next = (*e ? e + 1 : e) - t;
        kind = parse(p, e, &name, &value);
        if (kind == 1) {
            if (in) end = p - t;
            in = !seen && same(name, sec);
            if (in) seen = 1, start = p - t, ins = next;
        } else if (in) {
            if (kind == 2 && a == none && same(name, key)) a = p - t, b = next;
            if (trim(p, e).s < e) ins = next; /* after the section's last line that is not blank */
        }
    }
    if (in) end = len;
    if ((!key && !seen) || (key && !val && a == none)) {
        free(t);
        return 1;
    }
    if (!key) a = start, b = end;
    else if (a == none) a = b = seen ? ins : len;
    if (!(f = fopen(path, "wb"))) {
        free(t);
        return 0;
    }
    fwrite(t, 1, a, f);
    if (key && val) {
        if (a && a == len && t[a - 1] != '\n') fputs(nl, f);
        if (!seen) fprintf(f, "[%s]%s", sec, nl);
        fprintf(f, "%s=%s%s", key, val, nl);
    }
    fwrite(t + b, 1, len - b, f);
    ok = !ferror(f);
    free(t);
    return fclose(f) == 0 && ok;
}
