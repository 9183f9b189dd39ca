/* Stand-in for Windows' user32.dll: screen metrics and system colours of this machine, DCs
   from gdi32.c, window properties kept per window, the window under a point and the held Shift,
   Ctrl and Alt keys from the X display; other window, cursor, keyboard and clipboard calls are
   accepted without a Windows desktop behind them. */
#include "native.h"
#include <string.h>
#include <stdlib.h>
#include <dlfcn.h>
#include <time.h>

/* This machine's X display (its own connection), opened once; NULL without one. */
static void *X(const char *sym)
{
    static void *lib;
    if (!lib) lib = dlopen("libX11.so.6", RTLD_LAZY);
    return lib ? dlsym(lib, sym) : 0;
}
static void *xdpy(void)
{
    static void *d;
    static int tried;
    void *(*open_)(const char *) = X("XOpenDisplay");
    if (!tried++ && open_) d = open_(NULL);
    return d;
}
I4 screen_size(int height)
{
    int (*ds)(void *) = X("XDefaultScreen");
    int (*dim)(void *, int) = X(height ? "XDisplayHeight" : "XDisplayWidth");
    void *d = xdpy();
    return d && ds && dim ? dim(d, ds(d)) : height ? 768 : 1024;
}

API I4 GetDC(I4 hwnd) { (void)hwnd; return gdi_new(OBJ_DC); }
API I4 ReleaseDC(I4 hwnd, I4 hdc) { extern I4 DeleteDC(I4); (void)hwnd; return DeleteDC(hdc); }
API I4 GetDesktopWindow(void) { return 0x10010; }

API I4 GetSystemMetrics(I4 i)
{
    switch (i) {
    case 0: case 16: case 78: return screen_size(0);           /* CXSCREEN, CXFULLSCREEN, CXVIRTUALSCREEN */
    case 1: case 17: case 79: return screen_size(1);
    case 2: case 3: case 20: case 21: return 17;               /* scroll bar sizes */
    case 4: return 23;                                         /* CYCAPTION */
    case 5: case 6: return 1;                                  /* borders */
    case 7: case 8: case 32: case 33: return 4;                /* frames */
    case 11: case 12: return 32;                               /* icons */
    case 13: case 14: return 32;                               /* cursors */
    case 15: return 20;                                        /* CYMENU */
    case 36: case 37: return 4;                                /* double-click area */
    case 43: return 3;                                         /* mouse buttons */
    default: return 0;
    }
}

/* Windows' standard colours (COLOR_* indexes), as BGR values. */
API I4 GetSysColor(I4 i)
{
    static const I4 c[] = {0xC8D0D4, 0xA56E3A, 0x6A240A, 0x808080, 0xF0F0F0, 0xFFFFFF, 0x000000,
        0x000000, 0x000000, 0xFFFFFF, 0xD4D0C8, 0xD4D0C8, 0x808080, 0x6A240A, 0xFFFFFF, 0xF0F0F0,
        0xA0A0A0, 0x808080, 0x000000, 0x000000, 0xFFFFFF, 0x696969, 0xE3E3E3, 0x000000, 0xE1FFFF};
    return i >= 0 && i < (I4)(sizeof c / sizeof c[0]) ? c[i] : 0;
}
API I4 SetSysColors(I4 n, I4 a, I4 b) { (void)n; (void)a; (void)b; return 1; }

static void screen_rect(I4 *r) { r[0] = r[1] = 0; r[2] = screen_size(0); r[3] = screen_size(1); }
API I4 GetClientRect(I4 hwnd, I4 *r) { (void)hwnd; screen_rect(r); return 1; }
API I4 GetWindowRect(I4 hwnd, I4 *r) { (void)hwnd; screen_rect(r); return 1; }
/* Each answer from the X server costs a round trip, where Windows answers within the process.
   An answer got in the last 2 ms is given again, so the engine's many calls in one tick of its
   10 ms timer cost one round trip each, and the tick stays shorter than the timer's interval. */
#define FRESH_MS 2.0
static double ms_now(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1e3 + t.tv_nsec / 1e6;
}
API I4 GetCursorPos(I4 *p)
{
    static double at = -1e9;
    static I4 last[2];
    unsigned long (*root)(void *) = X("XDefaultRootWindow"), r, c;
    int (*q)(void *, unsigned long, unsigned long *, unsigned long *, int *, int *, int *, int *, unsigned *) = X("XQueryPointer");
    int wx, wy;
    unsigned m;
    void *d = xdpy();
    if (ms_now() - at < FRESH_MS) { p[0] = last[0]; p[1] = last[1]; return 1; }
    p[0] = p[1] = 0;
    if (d && root && q) q(d, root(d), &r, &c, &p[0], &p[1], &wx, &wy, &m);
    last[0] = p[0]; last[1] = p[1]; at = ms_now();
    return 1;
}
/* Shift, Ctrl and Alt (VK_SHIFT, VK_CONTROL, VK_MENU, either side) held now on the X display
   (XQueryKeymap) answer 0x8000; any other key or button 0. */
API I2 GetAsyncKeyState(I4 k)
{
    static const unsigned long sym[3][2] = {{0xffe1, 0xffe2}, {0xffe3, 0xffe4}, {0xffe9, 0xffea}};
    int (*qk)(void *, char *) = X("XQueryKeymap");
    unsigned char (*kc)(void *, unsigned long) = X("XKeysymToKeycode");
    void *d = xdpy();
    char keys[32];
    int i;
    if (k < 0x10 || k > 0x12 || !d || !qk || !kc) return 0;
    qk(d, keys);
    for (i = 0; i < 2; i++) {
        unsigned c = kc(d, sym[k - 0x10][i]);
        if (c && (keys[c >> 3] & (1 << (c & 7)))) return (I2)0x8000;
    }
    return 0;
}
API I4 GetKeyboardState(U1 *k) { memset(k, 0, 256); return 1; }
API I4 GetCapture(void) { return 0; }
/* The window under a screen point, and screen to client points, from the X display: the
   engine's window handles are this toolkit's X windows. A bad handle fails without an X error:
   the request waits for its reply, so its error reaches the quiet handler before it returns. */
static int x_quiet(void *d, void *e) { (void)d; (void)e; return 0; }
static int x_translate_now(unsigned long w, I4 x, I4 y, I4 *cx, I4 *cy, unsigned long *child)
{
    unsigned long (*root)(void *) = X("XDefaultRootWindow");
    int (*tr)(void *, unsigned long, unsigned long, int, int, int *, int *, unsigned long *) = X("XTranslateCoordinates");
    void *(*seh)(void *) = X("XSetErrorHandler");
    void *d = xdpy(), *old;
    int ok;
    if (!d || !root || !tr || !seh) return 0;
    old = seh((void *)x_quiet);
    ok = tr(d, root(d), w ? w : root(d), x, y, cx, cy, child);
    seh(old);
    return ok;
}
/* The last eight answers, each given again for FRESH_MS to the same window and point. */
static int x_translate(unsigned long w, I4 x, I4 y, I4 *cx, I4 *cy, unsigned long *child)
{
    static struct { double at; unsigned long w, child; I4 x, y, cx, cy; int ok; } c[8];
    static int next;
    double t = ms_now();
    int i;
    for (i = 0; i < 8; i++)
        if (t - c[i].at < FRESH_MS && c[i].w == w && c[i].x == x && c[i].y == y) {
            *cx = c[i].cx; *cy = c[i].cy; *child = c[i].child;
            return c[i].ok;
        }
    i = next++ % 8;
    c[i].ok = x_translate_now(w, x, y, cx, cy, child);
    c[i].at = ms_now(); c[i].w = w; c[i].x = x; c[i].y = y; c[i].cx = *cx; c[i].cy = *cy; c[i].child = *child;
    return c[i].ok;
}
API I4 ScreenToClient(I4 hwnd, I4 *p)
{
    unsigned long c;
    return x_translate((unsigned)hwnd, p[0], p[1], &p[0], &p[1], &c);
}
API I4 WindowFromPoint(I4 x, I4 y)
{
    unsigned long w = 0, c;
    I4 cx, cy;
    while (x_translate(w, x, y, &cx, &cy, &c) && c) w = c;
    return (I4)w;
}
API I4 ChildWindowFromPoint(I4 h, I4 x, I4 y) { (void)x; (void)y; return h; }
API I4 ShowCursor(I4 show) { static I4 n; return n += show ? 1 : -1; }
API I4 SwapMouseButton(I4 s) { (void)s; return 0; }
API I4 SetCursorPos(I4 x, I4 y) { (void)x; (void)y; return 1; }
API I4 ClipCursor(void *r) { (void)r; return 1; }
API I4 SetGestureConfig(I4 h, I4 r, I4 n, void *c, I4 sz) { (void)h; (void)r; (void)n; (void)c; (void)sz; return 1; }
API I4 SetWindowPos(I4 h, I4 a, I4 x, I4 y, I4 cx, I4 cy, I4 f) { (void)h; (void)a; (void)x; (void)y; (void)cx; (void)cy; (void)f; return 1; }
API I4 CreateWindowExA(I4 ex, const char *cls, const char *name, I4 st, I4 x, I4 y, I4 w, I4 h, I4 p, I4 m, I4 i, I4 l)
{ (void)ex; (void)cls; (void)name; (void)st; (void)x; (void)y; (void)w; (void)h; (void)p; (void)m; (void)i; (void)l; static I4 n = 0x20000; return n += 2; }
API I4 DestroyWindow(I4 h) { (void)h; return 1; }
API I4 GetClassNameA(I4 h, char *b, I4 n) { (void)h; put_str(b, n, "WindowsForms10.Window"); return b ? (I4)strlen(b) : 0; }
API I4 SendMessageA(I4 h, I4 m, intptr_t w, intptr_t l) { (void)h; (void)m; (void)w; (void)l; return 0; }
API I4 LoadImageA(I4 inst, const char *name, I4 type, I4 w, I4 h, I4 fl)
{ (void)inst; (void)name; (void)type; (void)w; (void)h; (void)fl; return gdi_new(OBJ_BITMAP); }

/* DrawText: with DT_CALCRECT the rectangle is sized to the text; returns the text height. */
static I4 draw_text(I4 hdc, int n, I4 *r, I4 fmt)
{
    I4 h, w = text_width(hdc, n, &h);
    if (fmt & 0x400) { r[2] = r[0] + w; r[3] = r[1] + h; }
    return h;
}
API I4 DrawTextA(I4 hdc, const char *s, I4 n, I4 *r, I4 fmt) { return draw_text(hdc, n < 0 ? (int)strlen(s) : n, r, fmt); }
API I4 DrawTextW(I4 hdc, I4 s, I4 n, I4 *r, I4 fmt)
{
    if (n < 0) { uint16_t *w = tok_addr(s); for (n = 0; w && w[n]; n++) ; }
    return draw_text(hdc, n, r, fmt);
}
API I4 FillRect(I4 hdc, void *r, I4 br) { (void)hdc; (void)r; (void)br; return 1; }

/* Window properties. */
static struct { I4 hwnd; char name[32]; I4 v; } props[64];
API I4 SetPropA(I4 hwnd, const char *name, I4 v)
{
    int i, f = -1;
    for (i = 0; i < 64; i++) {
        if (props[i].hwnd == hwnd && !strncmp(props[i].name, name, 31)) { props[i].v = v; return 1; }
        if (!props[i].hwnd && f < 0) f = i;
    }
    if (f < 0) return 0;
    props[f].hwnd = hwnd; put_str(props[f].name, 32, name); props[f].v = v;
    return 1;
}
API I4 GetPropA(I4 hwnd, const char *name)
{
    for (int i = 0; i < 64; i++) if (props[i].hwnd == hwnd && !strncmp(props[i].name, name, 31)) return props[i].v;
    return 0;
}

/* Clipboard without a Windows clipboard: opens, holds nothing. */
API I4 OpenClipboard(I4 h) { (void)h; return 1; }
API I4 CloseClipboard(void) { return 1; }
API I4 EmptyClipboard(void) { return 1; }
API I4 GetClipboardData(I4 f) { (void)f; return 0; }
API I4 GetClipboardOwner(void) { return 0; }
API I4 SetClipboardData(I4 f, intptr_t h) { (void)f; return (I4)h; }
