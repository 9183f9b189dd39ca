/* Stand-in for Windows' gdi32.dll (and msimg32's AlphaBlend): objects and device contexts are
   handles that keep what later calls read back (selected objects, colours, modes, bitmap
   sizes, region outlines, font heights); device caps from this machine's display, or for a
   printer DC from its CUPS queue (winspool.c); drawing calls paint nothing. */
#include "native.h"
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define NOBJ 4096
#define HBASE 0x1000
#define STOCK 0x800                   /* STOCK + type: the object a new DC starts with */
typedef struct {
    int type;
    I4 hself;                         /* the handle given out */
    I4 sel[10];                       /* DC: selected object per type */
    I4 bk, fg, bkmode, align, rop2, mapmode, stretch, fill, saved;
    I4 w, h, bpp;                     /* bitmap; font height in h */
    I4 bits;                          /* DIB section: the token of its pixels, freed with it */
    I4 r[4];                          /* region bounds */
    I4 *pts; int npts;                /* polygon region */
    I4 prn[8];                        /* printer DC: prn_caps */
} obj_t;
static obj_t objs[NOBJ];
static int onext;
static unsigned uses;                 /* handles carry a reuse count, as Windows' do: a deleted one names no later object */

I4 gdi_new(int type)
{
    for (int i = 0; i < NOBJ; i++) {
        int k = (onext + i) % NOBJ;
        if (!objs[k].type) {
            onext = k + 1;
            memset(&objs[k], 0, sizeof objs[k]);
            objs[k].type = type;
            objs[k].bk = 0xFFFFFF; objs[k].bkmode = 2; objs[k].rop2 = 13; objs[k].mapmode = 1;
            return objs[k].hself = HBASE + 4 * k + ((I4)(++uses & 0xFFF) << 16);
        }
    }
    return 0;
}
static obj_t *O(I4 h)
{
    unsigned k = (unsigned)((h & 0xFFFF) - HBASE) / 4;
    return h >= HBASE && k < NOBJ && objs[k].type && objs[k].hself == h ? &objs[k] : 0;
}
static I4 dc_font_h(I4 hdc)
{
    obj_t *d = O(hdc), *f = d ? O(d->sel[OBJ_FONT]) : 0;
    I4 h = f && f->h ? abs(f->h) : 16;
    return h;
}
I4 text_width(I4 hdc, int n, I4 *height)
{
    I4 h = dc_font_h(hdc);
    if (height) *height = h;
    return (I4)(n * h * 0.5 + 0.5);
}

API I4 GetDeviceCaps(I4 hdc, I4 i)
{
    obj_t *d = O(hdc);
    const I4 *p = d && d->prn[0] ? d->prn : 0;
    if (p) switch (i) {
    case 88: case 90: return p[i == 90];                       /* LOGPIXELSX/Y */
    case 110: case 111: case 112: case 113: return p[i - 108]; /* PHYSICALWIDTH/HEIGHT/OFFSETX/Y */
    case 8: case 10: return p[i == 10 ? 7 : 6];                /* HORZRES/VERTRES */
    case 4: case 6: return (I4)(p[i == 6 ? 7 : 6] * 25.4 / p[i == 6] + 0.5);  /* HORZSIZE/VERTSIZE mm */
    case 2: return 2;                                          /* TECHNOLOGY: raster printer */
    }
    switch (i) {
    case 8: case 110: return screen_size(0);                   /* HORZRES, PHYSICALWIDTH */
    case 10: case 111: return screen_size(1);                  /* VERTRES, PHYSICALHEIGHT */
    case 4: return screen_size(0) * 254 / 960;                 /* HORZSIZE mm at 96 dpi */
    case 6: return screen_size(1) * 254 / 960;
    case 88: case 90: return 96;                               /* LOGPIXELSX/Y */
    case 12: return 24;                                        /* BITSPIXEL */
    case 14: return 1;                                         /* PLANES */
    case 24: return -1;                                        /* NUMCOLORS */
    case 38: return 0x7E99;                                    /* RASTERCAPS */
    case 2: return 1;                                          /* TECHNOLOGY: raster display */
    default: return 0;                                         /* offsets, palette size ... */
    }
}

static I4 newdc(I4 like) { I4 h = gdi_new(OBJ_DC); (void)like; return h; }
API I4 CreateCompatibleDC(I4 hdc) { return newdc(hdc); }
/* A printer DC when dev names a CUPS queue; WINSPOOL with no such queue gives none. */
API I4 CreateDCA(const char *drv, const char *dev, const char *out, intptr_t init)
{
    I4 caps[8], h;
    (void)out;
    if ((drv && !strcasecmp(drv, "DISPLAY")) || !prn_caps(dev, init, caps)) return drv && !strcasecmp(drv, "WINSPOOL") ? 0 : newdc(0);
    if ((h = newdc(0))) memcpy(O(h)->prn, caps, sizeof caps);
    return h;
}
API I4 CreateMetaFileA(const char *f) { (void)f; return gdi_new(OBJ_METADC); }
API I4 DeleteDC(I4 h) { obj_t *o = O(h); if (o) o->type = 0; return o != 0; }
API I4 DeleteObject(intptr_t h)
{
    obj_t *o = O((I4)h);
    if (!o) return (I4)h > STOCK && (I4)h < STOCK + 10;
    free(o->pts); o->pts = 0;
    if (o->bits) tok_free(o->bits);
    o->type = 0;
    return 1;
}
API I4 DeleteMetaFile(I4 h) { return DeleteObject(h); }

API I4 CreatePen(I4 style, I4 w, I4 c) { (void)style; (void)w; (void)c; return gdi_new(OBJ_PEN); }
API I4 CreateSolidBrush(I4 c) { (void)c; return gdi_new(OBJ_BRUSH); }
API I4 CreateHatchBrush(I4 i, I4 c) { (void)i; (void)c; return gdi_new(OBJ_BRUSH); }
API I4 CreateFontIndirectA(const I4 *lf) { I4 h = gdi_new(OBJ_FONT); if (O(h) && lf) O(h)->h = lf[0]; return h; }
static I4 newbmp(I4 w, I4 hh, I4 bpp) { I4 h = gdi_new(OBJ_BITMAP); obj_t *o = O(h); if (o) { o->w = w; o->h = hh; o->bpp = bpp; } return h; }
API I4 CreateCompatibleBitmap(I4 hdc, I4 w, I4 h) { (void)hdc; return newbmp(w, h, 32); }
/* The bits live in a token block whose address goes to *lplpVoid. */
API I4 CreateDIBSection(I4 hdc, const I4 *bi, I4 usage, I4 ppv, I4 sect, I4 off)
{
    I4 w = bi ? bi[1] : 0, h = bi ? abs(bi[2]) : 0, bpp = bi ? ((const I2 *)bi)[7] : 32;
    I4 bits = tok_alloc((size_t)((w * bpp + 31) / 32 * 4) * h);
    (void)hdc; (void)usage; (void)sect; (void)off;
    I4 hb = newbmp(w, h, bpp);
    if (ppv) *(I4 *)tok_addr(ppv) = bits;
    if (O(hb)) O(hb)->bits = bits;
    return hb;
}
API I4 GetDIBits(I4 hdc, I4 hbm, I4 start, I4 n, void *bits, I4 *bi, I4 usage)
{
    obj_t *o = O(hbm);
    (void)hdc; (void)start; (void)bits; (void)usage;
    if (!o) return 0;
    if (bi && bi[0] >= 40) { bi[1] = o->w; bi[2] = o->h; ((I2 *)bi)[6] = 1; ((I2 *)bi)[7] = (I2)o->bpp; bi[5] = (o->w * o->bpp + 31) / 32 * 4 * o->h; }
    return n;
}
API I4 GetObjectA(I4 h, I4 n, I4 *out)
{
    obj_t *o = O(h);
    I4 bm[6];
    if (!o || !out) return 0;
    if (o->type != OBJ_BITMAP) { memset(out, 0, n); return n; }
    bm[0] = 0; bm[1] = o->w; bm[2] = o->h; bm[3] = (o->w * o->bpp + 15) / 16 * 2;
    bm[4] = 1 | (o->bpp << 16); bm[5] = 0;
    memcpy(out, bm, n < 24 ? n : 24);
    return n < 24 ? n : 24;
}

API intptr_t SelectObject(intptr_t hdc, intptr_t h)
{
    obj_t *d = O((I4)hdc), *o = O((I4)h);
    int type = o ? o->type : (I4)h > STOCK && (I4)h < STOCK + 10 ? (I4)h - STOCK : 0;
    I4 old;
    if (!d || !type) return 0;
    if (type == OBJ_REGION) return 2;                  /* SIMPLEREGION */
    old = d->sel[type];
    d->sel[type] = (I4)h;
    return old ? old : STOCK + type;
}
API I4 GetCurrentObject(I4 hdc, I4 type)
{
    static const int map[] = {0, OBJ_PEN, OBJ_BRUSH, OBJ_DC, 0, OBJ_PAL, OBJ_FONT, OBJ_BITMAP};
    obj_t *d = O(hdc);
    return d && type > 0 && type < 8 && map[type] ? (d->sel[map[type]] ? d->sel[map[type]] : STOCK + map[type]) : 0;
}

#define DCSET(name, field) API I4 name(I4 hdc, I4 v) { obj_t *d = O(hdc); I4 o; if (!d) return 0; o = d->field; d->field = v; return o; }
#define DCGET(name, field) API I4 name(I4 hdc) { obj_t *d = O(hdc); return d ? d->field : 0; }
DCSET(SetBkColor, bk) DCSET(SetTextColor, fg) DCSET(SetBkMode, bkmode) DCSET(SetTextAlign, align)
DCSET(SetPolyFillMode, fill) DCSET(SetMapMode, mapmode) DCSET(SetStretchBltMode, stretch)
DCGET(GetBkColor, bk) DCGET(GetTextColor, fg) DCGET(GetBkMode, bkmode) DCGET(GetTextAlign, align)
/* The mix mode, also of a DC that is none of these handles (a Graphics' GetHdc): kept per
   handle, R2_COPYPEN (13) until SetROP2 gives another, as Windows does. */
static I4 *rop2_of(I4 hdc)
{
    static I4 h[64], v[64];
    obj_t *d = O(hdc);
    int i;
    if (d || !hdc) return d ? &d->rop2 : 0;
    for (i = 0; i < 64 && h[i] && h[i] != hdc; i++) ;
    if (i == 64) i = (unsigned)hdc % 64;
    if (h[i] != hdc) { h[i] = hdc; v[i] = 13; }
    return &v[i];
}
API I4 SetROP2(I4 hdc, I4 v) { I4 *p = rop2_of(hdc), o; if (!p) return 0; o = *p; *p = v; return o; }
API I4 GetROP2(I4 hdc) { I4 *p = rop2_of(hdc); return p ? *p : 0; }
API I4 SaveDC(I4 hdc) { obj_t *d = O(hdc); return d ? ++d->saved : 0; }
API I4 RestoreDC(I4 hdc, I4 n) { obj_t *d = O(hdc); if (!d) return 0; d->saved = n < 0 ? d->saved + n : n - 1; return 1; }
API I4 GetPixel(I4 hdc, I4 x, I4 y) { obj_t *d = O(hdc); (void)x; (void)y; return d ? d->bk : -1; }
API I4 GetNearestColor(I4 hdc, I4 c) { (void)hdc; return c & 0xFFFFFF; }
API I4 SetPixel(I4 hdc, I4 x, I4 y, I4 c) { (void)hdc; (void)x; (void)y; return c; }
API I4 GetTextExtentPoint32A(I4 hdc, const char *s, I4 n, I4 *size)
{
    (void)s;
    size[0] = text_width(hdc, n, &size[1]);
    return 1;
}

/* Regions: rectangles and polygons, with bounds; PtInRegion tests the outline. */
static I4 rgn(I4 x1, I4 y1, I4 x2, I4 y2)
{
    I4 h = gdi_new(OBJ_REGION);
    obj_t *o = O(h);
    if (o) { o->r[0] = x1; o->r[1] = y1; o->r[2] = x2; o->r[3] = y2; }
    return h;
}
API I4 CreateRectRgn(I4 x1, I4 y1, I4 x2, I4 y2) { return rgn(x1, y1, x2, y2); }
API I4 CreatePolygonRgn(const I4 *p, I4 n, I4 mode)
{
    I4 h = rgn(0, 0, 0, 0);
    obj_t *o = O(h);
    (void)mode;
    if (!o || n <= 0) return h;
    o->pts = malloc(sizeof(I4) * 2 * n);
    memcpy(o->pts, p, sizeof(I4) * 2 * n);
    o->npts = n;
    o->r[0] = o->r[2] = p[0]; o->r[1] = o->r[3] = p[1];
    for (int i = 1; i < n; i++) {
        if (p[2 * i] < o->r[0]) o->r[0] = p[2 * i];
        if (p[2 * i] > o->r[2]) o->r[2] = p[2 * i];
        if (p[2 * i + 1] < o->r[1]) o->r[1] = p[2 * i + 1];
        if (p[2 * i + 1] > o->r[3]) o->r[3] = p[2 * i + 1];
    }
    return h;
}
API I4 PtInRegion(I4 h, I4 x, I4 y)
{
    obj_t *o = O(h);
    int in = 0;
    if (!o || x < o->r[0] || y < o->r[1] || x >= o->r[2] || y >= o->r[3]) return 0;
    if (!o->pts) return 1;
    for (int i = 0, j = o->npts - 1; i < o->npts; j = i++) {
        I4 xi = o->pts[2 * i], yi = o->pts[2 * i + 1], xj = o->pts[2 * j], yj = o->pts[2 * j + 1];
        if ((yi > y) != (yj > y) && x < (double)(xj - xi) * (y - yi) / (yj - yi) + xi) in = !in;
    }
    return in;
}
API I4 CombineRgn(I4 d, I4 a, I4 b, I4 mode)
{
    obj_t *D = O(d), *A = O(a), *Bo = O(b);
    (void)mode;
    if (!D || !A) return 0;
    memcpy(D->r, A->r, sizeof D->r);
    if (Bo && mode != 5) {                             /* not RGN_COPY: union of bounds */
        if (Bo->r[0] < D->r[0]) D->r[0] = Bo->r[0];
        if (Bo->r[1] < D->r[1]) D->r[1] = Bo->r[1];
        if (Bo->r[2] > D->r[2]) D->r[2] = Bo->r[2];
        if (Bo->r[3] > D->r[3]) D->r[3] = Bo->r[3];
    }
    free(D->pts); D->pts = 0;
    return 2;
}
API I4 GetRgnBox(I4 h, I4 *r) { obj_t *o = O(h); if (!o) return 0; memcpy(r, o->r, 16); return 2; }

/* Metafiles: an empty Windows metafile (header and end record). */
API I4 CloseMetaFile(I4 hdc) { DeleteDC(hdc); return gdi_new(OBJ_META); }
API I4 SetMetaFileBitsEx(I4 n, intptr_t data) { (void)n; (void)data; return gdi_new(OBJ_META); }
API I4 GetMetaFileBitsEx(I4 h, I4 n, I4 data)
{
    static const U1 wmf[24] = {1, 0, 9, 0, 0, 3, 12, 0, 0, 0, 0, 0, 3, 0, 0, 0, 0, 0, 3, 0, 0, 0, 0, 0};
    if (!O(h)) return 0;
    if (data && n >= 24) memcpy(tok_addr(data), wmf, 24);
    return 24;
}

/* Drawing, paths, clipping, mapping and printing: accepted, nothing painted. */
#define OK(name, ...) API I4 name(__VA_ARGS__) { return 1; }
OK(Arc, I4 a, I4 b, I4 c, I4 d, I4 e, I4 f, I4 g, I4 h, I4 i)
OK(AngleArc, I4 a, I4 b, I4 c, I4 r, float s, float e)
OK(Ellipse, I4 a, I4 b, I4 c, I4 d, I4 e)
OK(Rectangle, I4 a, I4 b, I4 c, I4 d, I4 e)
OK(LineTo, I4 a, I4 b, I4 c)
OK(MoveToEx, I4 a, I4 b, I4 c, void *p)
OK(Polygon, I4 a, void *p, I4 n)
OK(Polyline, I4 a, void *p, I4 n)
OK(PaintRgn, I4 a, I4 b)
OK(BitBlt, I4 a, I4 b, I4 c, I4 d, I4 e, I4 f, I4 g, I4 h, I4 i)
OK(StretchBlt, I4 a, I4 b, I4 c, I4 d, I4 e, I4 f, I4 g, I4 h, I4 i, I4 j, I4 k)
OK(AlphaBlend, I4 a, I4 b, I4 c, I4 d, I4 e, I4 f, I4 g, I4 h, I4 i, I4 j, I4 k)
OK(TextOutA, I4 a, I4 b, I4 c, const char *s, I4 n)
OK(TextOutW, I4 a, I4 b, I4 c, I4 s, I4 n)
OK(PlayMetaFile, I4 a, I4 b)
OK(BeginPath, I4 a) OK(EndPath, I4 a) OK(StrokePath, I4 a)
OK(IntersectClipRect, I4 a, I4 b, I4 c, I4 d, I4 e)
OK(SelectClipRgn, I4 a, I4 b)
OK(SetBrushOrgEx, I4 a, I4 b, I4 c, void *p)
OK(SetViewportExtEx, I4 a, I4 b, I4 c, void *p) OK(SetViewportOrgEx, I4 a, I4 b, I4 c, void *p)
OK(SetWindowExtEx, I4 a, I4 b, I4 c, void *p) OK(SetWindowOrgEx, I4 a, I4 b, I4 c, void *p)
OK(StartDocA, I4 a, void *p) OK(StartPage, I4 a) OK(EndPage, I4 a) OK(EndDoc, I4 a)
OK(SetAbortProc, I4 a, I4 b)
OK(SetPixelV, I4 a, I4 b, I4 c, I4 d)
API I4 StretchDIBits(intptr_t hdc, I4 x, I4 y, I4 dx, I4 dy, I4 sx, I4 sy, I4 sw, I4 sh, void *bits, void *bi, I4 u, I4 rop)
{ (void)hdc; (void)x; (void)y; (void)dx; (void)sx; (void)sy; (void)sw; (void)bits; (void)bi; (void)u; (void)rop; (void)dy; return sh; }
