/*
 * Test-only wrapper over the Windows API stand-in (stubs/win32), built by DrawLog.vb as libwin32.so in a test's
 * temp folder over the real stand-in renamed libwin32real.so. It logs each drawing call to the file named by
 * DRAWLOG, one line a call, and hands the calls that return something on to the real stand-in:
 *   Rectangle dc l t r b pen brush | FillRect dc l t r b brush | LineTo dc x0 y0 x1 y1 pen
 *   DrawText dc l t r b text | BitBlt dc x y w h | StretchBlt dc x y w h | DrawIconEx dc x y w h
 * Colours are RRGGBB in hex (the pen and brush selected last), ffffffff for none or a stock object.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

typedef struct { int l, t, r, b; } RECT;
enum { PEN = 1, BRUSH };
static struct { int handle, kind, colour; } objs[4096];
static int count, pen = -1, brush = -1, x0, y0;

static void put(const char *fmt, ...)
{
    static FILE *out;
    va_list args;
    if (!out && !(out = fopen(getenv("DRAWLOG"), "a"))) return;
    va_start(args, fmt);
    vfprintf(out, fmt, args);
    va_end(args);
    fflush(out);
}

static int find(int handle)
{
    int i;
    for (i = count - 1; i >= 0 && i >= count - 4096; i--)
        if (objs[i % 4096].handle == handle) return i % 4096;
    return -1;
}

static int keep(int handle, int kind, int colour)
{
    int i = count++ % 4096;
    objs[i].handle = handle, objs[i].kind = kind;
    objs[i].colour = colour < 0 ? -1 : (colour & 0xFF) << 16 | (colour & 0xFF00) | (colour >> 16 & 0xFF);
    return handle;
}

#define REAL(type, name) ((type)dlsym(RTLD_NEXT, name))
int CreatePen(int style, int width, int c) { return keep(REAL(int (*)(int, int, int), "CreatePen")(style, width, c), PEN, c); }
int CreateSolidBrush(int c) { return keep(REAL(int (*)(int), "CreateSolidBrush")(c), BRUSH, c); }
int GetStockObject(int i) { return keep(REAL(int (*)(int), "GetStockObject")(i), i < 6 ? BRUSH : i < 9 ? PEN : 0, -1); }

int SelectObject(int dc, int handle)
{
    int i = find(handle);
    if (i >= 0 && objs[i].kind == PEN) pen = objs[i].colour;
    if (i >= 0 && objs[i].kind == BRUSH) brush = objs[i].colour;
    return REAL(int (*)(int, int), "SelectObject")(dc, handle);
}

int Rectangle(int dc, int l, int t, int r, int b) { put("Rectangle %d %d %d %d %d %06x %06x\n", dc, l, t, r, b, pen, brush); return 1; }

int FillRect(int dc, RECT *r, int handle)
{
    int i = find(handle);
    put("FillRect %d %d %d %d %d %06x\n", dc, r->l, r->t, r->r, r->b, i < 0 ? -1 : objs[i].colour);
    return 1;
}

int MoveToEx(int dc, int x, int y) { x0 = x, y0 = y; return 1; }
int LineTo(int dc, int x, int y) { put("LineTo %d %d %d %d %d %06x\n", dc, x0, y0, x, y, pen); x0 = x, y0 = y; return 1; }

int DrawTextA(int dc, const char *s, int n, RECT *r, unsigned flags)
{
    if (!(flags & 0x400)) put("DrawText %d %d %d %d %d %s\n", dc, r->l, r->t, r->r, r->b, s); /* not DT_CALCRECT */
    return REAL(int (*)(int, const char *, int, RECT *, unsigned), "DrawTextA")(dc, s, n, r, flags);
}

int BitBlt(int dc, int x, int y, int w, int h) { put("BitBlt %d %d %d %d %d\n", dc, x, y, w, h); return 1; }
int StretchBlt(int dc, int x, int y, int w, int h) { put("StretchBlt %d %d %d %d %d\n", dc, x, y, w, h); return 1; }
int DrawIconEx(int dc, int x, int y, intptr_t icon, int w, int h) { put("DrawIconEx %d %d %d %d %d\n", dc, x, y, w, h); return 1; }
