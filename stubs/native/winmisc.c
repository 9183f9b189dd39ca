/* Stand-ins for the smaller Windows DLLs: advapi32 (registry: nothing stored, keys not found),
   comdlg32 (no print dialog; winspool.drv is winspool.c), shell32, ole32 (GUIDs), olepro32 (colours),
   winmm (no sound), hhctrl.ocx (no help viewer), avicap32 (no capture device). */
#include "native.h"
#include <stdio.h>
#include <string.h>
#include <stdlib.h>
#include <fcntl.h>
#include <unistd.h>

#define NOTFOUND 2
API I4 RegOpenKeyExA(I4 k, const char *s, I4 o, I4 sam, I4 *r) { (void)k; (void)s; (void)o; (void)sam; *r = 0; return NOTFOUND; }
API I4 RegCreateKeyExA(I4 k, const char *s, I4 r0, const char *c, I4 o, I4 sam, I4 *sa, I4 *r, I4 *disp)
{ (void)k; (void)s; (void)r0; (void)c; (void)o; (void)sam; (void)sa; *r = 0x80001000; if (disp) *disp = 1; return 0; }
API I4 RegQueryValueExA(I4 k, const char *n, I4 r, I4 *t, void *d, I4 *cb) { (void)k; (void)n; (void)r; (void)t; (void)d; (void)cb; return NOTFOUND; }
API I4 RegSetValueExA(I4 k, const char *n, I4 r, I4 t, void *d, I4 cb) { (void)k; (void)n; (void)r; (void)t; (void)d; (void)cb; return 0; }
API I4 RegDeleteKeyA(I4 k, const char *s) { (void)k; (void)s; return NOTFOUND; }
API I4 RegDeleteValueA(I4 k, const char *s) { (void)k; (void)s; return NOTFOUND; }
API I4 RegEnumKeyA(I4 k, I4 i, char *n, I4 c) { (void)k; (void)i; (void)n; (void)c; return 259; }
API I4 RegEnumValueA(I4 k, I4 i, char *n, I4 *c, I4 r, I4 *t, void *d, I4 *cb) { (void)k; (void)i; (void)n; (void)c; (void)r; (void)t; (void)d; (void)cb; return 259; }
API I4 RegFlushKey(I4 k) { (void)k; return 0; }
API I4 RegCloseKey(I4 k) { (void)k; return 0; }

API I4 PrintDlgA(void *p) { (void)p; return 0; }

API I4 ShellExecuteA(I4 w, const char *op, const char *f, const char *p, const char *d, I4 s)
{ (void)w; (void)op; (void)f; (void)p; (void)d; (void)s; return 31; }   /* SE_ERR_NOASSOC */

/* OLE colours: system colour indexes (high byte 0x80) through GetSysColor. */
API I4 OleTranslateColor(I4 c, I4 pal, I4 *out)
{
    extern I4 GetSysColor(I4);
    (void)pal;
    *out = ((uint32_t)c >> 24) == 0x80 ? GetSysColor(c & 0xFF) : c & 0xFFFFFF;
    return 0;
}

/* GUIDs: 16 random bytes; text "{XXXXXXXX-XXXX-XXXX-XXXX-XXXXXXXXXXXX}" in UTF-16. */
API I4 CoCreateGuid(I4 p)
{
    U1 *g = tok_addr(p);
    int fd = open("/dev/urandom", O_RDONLY);
    if (fd < 0 || read(fd, g, 16) != 16) for (int i = 0; i < 16; i++) g[i] = rand();
    if (fd >= 0) close(fd);
    g[7] = (g[7] & 0x0F) | 0x40; g[8] = (g[8] & 0x3F) | 0x80;
    return 0;
}
API I4 StringFromGUID2(const U1 *g, intptr_t addr, I4 max)
{
    char s[40];
    uint16_t *w = tok_addr(addr);
    snprintf(s, sizeof s, "{%08X-%04X-%04X-%02X%02X-%02X%02X%02X%02X%02X%02X}",
             g[0] | g[1] << 8 | g[2] << 16 | (unsigned)g[3] << 24, g[4] | g[5] << 8, g[6] | g[7] << 8,
             g[8], g[9], g[10], g[11], g[12], g[13], g[14], g[15]);
    if (max < 39) return 0;
    for (int i = 0; i < 39; i++) w[i] = (U1)s[i];
    return 39;
}
API I4 CLSIDFromString(I4 str, I4 id)
{
    uint16_t *w = tok_addr(str);
    char s[40];
    unsigned a, b, c, d[8];
    U1 *g = tok_addr(id);
    int i;
    for (i = 0; i < 39 && w[i]; i++) s[i] = (char)w[i];
    s[i] = 0;
    if (sscanf(s, "{%8x-%4x-%4x-%2x%2x-%2x%2x%2x%2x%2x%2x}", &a, &b, &c, &d[0], &d[1], &d[2], &d[3], &d[4], &d[5], &d[6], &d[7]) != 11)
        return 0x800401F3;                                            /* CO_E_CLASSSTRING */
    memcpy(g, &a, 4); g[4] = b; g[5] = b >> 8; g[6] = c; g[7] = c >> 8;
    for (i = 0; i < 8; i++) g[8 + i] = d[i];
    return 0;
}

API I4 PlaySoundA(I4 n, I4 m, I4 f) { (void)n; (void)m; (void)f; return 1; }
API I4 mciSendStringA(const char *c, char *r, I4 n, I4 cb) { (void)c; (void)cb; put_str(r, n, ""); return 0; }
API I4 HtmlHelpA(I4 w, const char *f, I4 c, void *d) { (void)w; (void)f; (void)c; (void)d; return 0; }
API I4 capCreateCaptureWindowA(const char *n, I4 s, I4 x, I4 y, I4 w, I4 h, I4 p, I4 id)
{ (void)n; (void)s; (void)x; (void)y; (void)w; (void)h; (void)p; (void)id; return 0; }
