/* Stand-in for winspool.drv and the page of a printer DC: the printers are this machine's CUPS
   queues (libcups, loaded at run time); a DEVMODE carries the paper and orientation, and the
   page size, margins and resolution come from what CUPS says the queue offers. */
#include "native.h"
#include <dlfcn.h>
#include <string.h>

typedef struct { char *name, *instance; int is_default, num_options; void *options; } cups_dest_t;
typedef struct { char media[128]; int width, length, bottom, left, right, top; } cups_size_t;   /* 1/100 mm */
static struct {
    int ok;
    cups_dest_t *(*named)(void *, const char *, const char *);
    void (*free_dests)(int, cups_dest_t *);
    void *(*info)(void *, cups_dest_t *);
    void (*free_info)(void *);
    int (*media_default)(void *, cups_dest_t *, void *, unsigned, cups_size_t *);
    int (*media_name)(void *, cups_dest_t *, void *, const char *, unsigned, cups_size_t *);
    void *(*find_default)(void *, cups_dest_t *, void *, const char *);
    int (*resolution)(void *, int, int *, int *);
    const char *(*string)(void *, int, const char **);
} cups;

static int cups_load(void)
{
    void *l;
    if (cups.ok) return cups.ok > 0;
    cups.ok = -1;
    if (!(l = dlopen("libcups.so.2", RTLD_NOW))) return 0;
    cups.named = dlsym(l, "cupsGetNamedDest"); cups.free_dests = dlsym(l, "cupsFreeDests");
    cups.info = dlsym(l, "cupsCopyDestInfo"); cups.free_info = dlsym(l, "cupsFreeDestInfo");
    cups.media_default = dlsym(l, "cupsGetDestMediaDefault"); cups.media_name = dlsym(l, "cupsGetDestMediaByName");
    cups.find_default = dlsym(l, "cupsFindDestDefault"); cups.resolution = dlsym(l, "ippGetResolution");
    cups.string = dlsym(l, "ippGetString");
    if (cups.named && cups.free_dests && cups.info && cups.free_info && cups.media_default && cups.media_name
        && cups.find_default && cups.resolution && cups.string) cups.ok = 1;
    return cups.ok > 0;
}
static cups_dest_t *dest_of(const char *name)
{
    return name && *name && cups_load() ? cups.named(0, name, 0) : 0;
}

/* Windows paper numbers (DMPAPER_*) of the sizes the engine prints on, by their PWG names. */
static const struct { int code; const char *pwg; } papers[] = {
    {1, "na_letter_8.5x11in"}, {5, "na_legal_8.5x14in"}, {8, "iso_a3_297x420mm"},
    {9, "iso_a4_210x297mm"}, {11, "iso_a5_148x210mm"}};
#define NPAPERS (int)(sizeof papers / sizeof papers[0])

/* DEVMODEA, by byte offset: 0 dmDeviceName, 36 dmSize, 40 dmFields, 44 dmOrientation,
   46 dmPaperSize, 48 dmPaperLength, 50 dmPaperWidth (1/10 mm), 58 dmPrintQuality,
   64 dmYResolution; 156 bytes. */
#define DEVMODE_SIZE 156
#define F(dm, off, t) (*(t *)((U1 *)(dm) + (off)))
enum { DM_ORIENTATION = 1, DM_PAPERSIZE = 2, DM_PAPERLENGTH = 4, DM_PAPERWIDTH = 8, DM_PRINTQUALITY = 0x400, DM_YRESOLUTION = 0x2000 };

/* The queue's default paper (media-default) and resolution, with what dm sets over them. */
static int page_of(cups_dest_t *d, const U1 *dm, cups_size_t *sz, int *dpix, int *dpiy, int *land)
{
    void *info = cups.info(0, d), *res;
    int fields = dm ? F(dm, 40, I4) : 0, units = 0, code = fields & DM_PAPERSIZE ? F(dm, 46, I2) : 0, i;
    const char *media = 0;
    if (!info) return 0;
    if ((res = cups.find_default(0, d, info, "media"))) media = cups.string(res, 0, 0);
    for (i = 0; i < NPAPERS; i++)
        if (papers[i].code == code) media = papers[i].pwg;
    if (!(media && cups.media_name(0, d, info, media, 0, sz)) && !cups.media_default(0, d, info, 0, sz)) {
        cups.free_info(info);
        return 0;
    }
    *dpix = *dpiy = 300;
    if ((res = cups.find_default(0, d, info, "printer-resolution"))) {
        *dpix = cups.resolution(res, 0, dpiy, &units);
        if (units == 4) { *dpix = *dpix * 254 / 100; *dpiy = *dpiy * 254 / 100; }   /* per cm */
    }
    *land = (fields & DM_ORIENTATION) && F(dm, 44, I2) == 2;
    if (fields & DM_PRINTQUALITY && F(dm, 58, I2) > 0) *dpix = *dpiy = F(dm, 58, I2);
    if (fields & DM_YRESOLUTION && F(dm, 64, I2) > 0) *dpiy = F(dm, 64, I2);
    if (code == 256 && F(dm, 50, I2) > 0 && F(dm, 48, I2) > 0) {   /* DMPAPER_USER */
        sz->width = F(dm, 50, I2) * 10;
        sz->length = F(dm, 48, I2) * 10;
    }
    cups.free_info(info);
    return 1;
}

/* A printer DC's device caps: LOGPIXELSX/Y, PHYSICALWIDTH/HEIGHT, PHYSICALOFFSETX/Y,
   HORZRES/VERTRES (dots); 0 when no such printer. */
int prn_caps(const char *name, intptr_t devmode, I4 caps[8])
{
    cups_dest_t *d = dest_of(name);
    cups_size_t s;
    int dx, dy, land, ok = d && page_of(d, devmode ? tok_addr(devmode) : 0, &s, &dx, &dy, &land);
    if (d) cups.free_dests(1, d);
    if (!ok) return 0;
    if (land) {
        int t = s.width; s.width = s.length; s.length = t;
        t = s.left; s.left = s.bottom; s.bottom = s.right; s.right = s.top; s.top = t;
    }
    caps[0] = dx; caps[1] = dy;
    caps[2] = (I4)(s.width * (double)dx / 2540 + 0.5); caps[3] = (I4)(s.length * (double)dy / 2540 + 0.5);
    caps[4] = (I4)(s.left * (double)dx / 2540 + 0.5); caps[5] = (I4)(s.top * (double)dy / 2540 + 0.5);
    caps[6] = (I4)((s.width - s.left - s.right) * (double)dx / 2540 + 0.5);
    caps[7] = (I4)((s.length - s.top - s.bottom) * (double)dy / 2540 + 0.5);
    return 1;
}

static I4 nprinters;
API I4 OpenPrinterA(const char *n, I4 *h, I4 def)
{
    cups_dest_t *d = dest_of(n);
    (void)def;
    *h = d ? 0x7000 + ++nprinters % 0x1000 : 0;
    if (d) cups.free_dests(1, d);
    return d != 0;
}
API I4 ClosePrinter(I4 h) { return h != 0; }
/* Mode 0 gives the DEVMODE size; DM_OUT_BUFFER (2) writes the queue's defaults, with what a
   DM_IN_BUFFER (8) DEVMODE sets over them. */
API I4 DocumentPropertiesA(I4 w, I4 h, const char *n, intptr_t out, intptr_t in, I4 mode)
{
    cups_dest_t *d = dest_of(n);
    const U1 *dmi = in && (mode & 8) ? tok_addr(in) : 0;
    U1 *dm = out ? tok_addr(out) : 0;
    cups_size_t s;
    int dx, dy, land, ok, i, code = 256;
    (void)w; (void)h;
    if (!d) return -1;
    ok = page_of(d, dmi, &s, &dx, &dy, &land);
    cups.free_dests(1, d);
    if (!ok) return -1;
    if (!mode) return DEVMODE_SIZE;
    if (!(mode & 2) || !dm) return 1;
    memset(dm, 0, DEVMODE_SIZE);
    put_str((char *)dm, 32, n);
    F(dm, 32, I2) = 0x401; F(dm, 36, I2) = DEVMODE_SIZE;
    for (i = 0; i < NPAPERS; i++)
        if (strstr(s.media, papers[i].pwg)) code = papers[i].code;
    F(dm, 40, I4) = DM_ORIENTATION | DM_PAPERSIZE | DM_PAPERLENGTH | DM_PAPERWIDTH | DM_PRINTQUALITY | DM_YRESOLUTION;
    F(dm, 44, I2) = land ? 2 : 1; F(dm, 46, I2) = (I2)code;
    F(dm, 48, I2) = (I2)(s.length / 10); F(dm, 50, I2) = (I2)(s.width / 10);
    F(dm, 54, I2) = 1; F(dm, 58, I2) = (I2)dx; F(dm, 64, I2) = (I2)dy;
    return 1;
}
