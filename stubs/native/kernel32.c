/* Stand-in for Windows' kernel32.dll: temp folder and files, INI files (read and written for
   real), locale id, file attributes, disk space, memory blocks (token addresses), the old
   _l* file calls. Answers come from this machine. */
#include "native.h"
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <unistd.h>
#include <fcntl.h>
#include <sys/stat.h>
#include <sys/statvfs.h>
#include <sys/sysinfo.h>

const char *unix_path(const char *p)
{
    static __thread char b[4096];
    char *q;
    if (!p) return "";
    if (isalpha((U1)p[0]) && p[1] == ':') p += 2;
    put_str(b, sizeof b, p);
    for (q = b; *q; q++) if (*q == '\\') *q = '/';
    return b;
}

void put_str(char *dst, int size, const char *src)
{
    size_t n = src ? strlen(src) : 0;
    if (!dst || size <= 0) return;
    if (n >= (size_t)size) n = size - 1;
    memcpy(dst, src ? src : "", n);
    dst[n] = 0;
}

API I4 GetTempPathA(I4 n, char *buf)
{
    const char *t = getenv("TMPDIR");
    char p[1024];
    snprintf(p, sizeof p, "%s/", t && *t ? t : "/tmp");
    put_str(buf, n, p);
    return (I4)strlen(p);
}

API I4 GetTempFileNameA(const char *dir, const char *pre, I4 unique, char *out)
{
    char p[4096];
    unsigned u = unique ? (unsigned)unique : (unsigned)getpid() & 0xFFFF;
    for (;; u = (u + 1) & 0xFFFF) {
        const char *d = unix_path(dir);
        snprintf(p, sizeof p, "%s%s%.3s%X.tmp", d, *d && d[strlen(d) - 1] == '/' ? "" : "/", pre ? pre : "", u);
        if (unique) break;
        int fd = open(p, O_CREAT | O_EXCL | O_WRONLY, 0644);
        if (fd >= 0) { close(fd); break; }
    }
    put_str(out, 260, p);
    return (I4)u;
}

/* Locale id from LANG (el_GR -> 0x408 ...), US English otherwise. */
API I4 GetSystemDefaultLCID(void)
{
    static const struct { const char *l; I4 id; } t[] = {
        {"el", 0x408}, {"de", 0x407}, {"fr", 0x40C}, {"it", 0x410}, {"es", 0xC0A}, {"pt", 0x816},
        {"nl", 0x413}, {"en_GB", 0x809}, {"ru", 0x419}, {"tr", 0x41F}};
    const char *l = getenv("LC_ALL");
    if (!l || !*l) l = getenv("LANG");
    for (size_t i = 0; l && i < sizeof t / sizeof t[0]; i++)
        if (!strncmp(l, t[i].l, strlen(t[i].l))) return t[i].id;
    return 0x409;
}

/* ---- INI files: the whole file is read, changed and written back. ---- */
static char *ini_read(const char *file)
{
    FILE *f = fopen(unix_path(file), "rb");
    long n;
    char *s;
    if (!f) return calloc(1, 1);
    fseek(f, 0, SEEK_END); n = ftell(f); rewind(f);
    s = calloc(1, n + 1);
    if (fread(s, 1, n, f) != (size_t)n) s[0] = 0;
    fclose(f);
    return s;
}
static const char *trim(const char *s, const char *e, int *len)
{
    while (s < e && isspace((U1)*s)) s++;
    while (e > s && isspace((U1)e[-1])) e--;
    *len = (int)(e - s);
    return s;
}
/* Walks lines; calls back on [section] and key=value lines. */
typedef int (*ini_cb)(void *ctx, const char *sec, int sl, const char *key, int kl,
                      const char *val, int vl, const char *line, const char *eol);
static void ini_walk(const char *s, ini_cb cb, void *ctx)
{
    const char *sec = "", *p = s;
    int sl = 0;
    while (*p) {
        const char *e = strchr(p, '\n'), *eol, *q;
        int n;
        if (!e) e = p + strlen(p);
        eol = *e ? e + 1 : e;
        q = trim(p, e, &n);
        if (n && *q == '[') {
            const char *r = memchr(q, ']', n);
            sec = q + 1; sl = r ? (int)(r - sec) : n - 1;
            if (cb(ctx, sec, sl, 0, 0, 0, 0, p, eol)) return;
        } else if (n && *q != ';' && memchr(q, '=', n)) {
            const char *eq = memchr(q, '=', n), *k, *v;
            int kl, vl;
            k = trim(q, eq, &kl); v = trim(eq + 1, q + n, &vl);
            if (vl >= 2 && (*v == '"' || *v == '\'') && v[vl - 1] == *v) { v++; vl -= 2; }
            if (cb(ctx, sec, sl, k, kl, v, vl, p, eol)) return;
        }
        p = eol;
    }
}
static int eqn(const char *a, int al, const char *b) { return b && (int)strlen(b) == al && !strncasecmp(a, b, al); }

struct q { const char *app, *key; char *out; int size, used, found; const char *s0, *at, *end, *secend; };
static void out_add(struct q *c, const char *s, int n, int list)
{
    int room = c->size - c->used - (list ? 2 : 1);
    if (room <= 0) return;
    if (n > room) n = room;
    memcpy(c->out + c->used, s, n);
    c->used += n;
    c->out[c->used] = 0;
    if (list) c->out[++c->used] = 0;
}
static int cb_get(void *x, const char *sec, int sl, const char *k, int kl, const char *v, int vl, const char *line, const char *eol)
{
    struct q *c = x;
    (void)line; (void)eol;
    if (!c->app) { if (!k) out_add(c, sec, sl, 1); return 0; }
    if (!eqn(sec, sl, c->app) || !k) return 0;
    if (!c->key) { out_add(c, k, kl, 1); c->found = 1; return 0; }
    if (eqn(k, kl, c->key)) { out_add(c, v, vl, 0); c->found = 1; return 1; }
    return 0;
}
API I4 GetPrivateProfileString(const char *app, const char *key, const char *def, char *out, I4 size, const char *file)
{
    struct q c = {.app = app, .key = key, .out = out, .size = size};
    char *s;
    if (!out || size <= 0) return 0;
    out[0] = 0;
    if (size > 1) out[1] = 0;
    s = ini_read(file);
    ini_walk(s, cb_get, &c);
    free(s);
    if (!c.found && app && key) { c.used = 0; out_add(&c, def ? def : "", def ? (int)strlen(def) : 0, 0); }
    return c.used;
}
API I4 GetPrivateProfileStringA(const char *a, const char *k, const char *d, char *o, I4 n, const char *f)
{ return GetPrivateProfileString(a, k, d, o, n, f); }

/* Where the section (and key) lie in the text. */
static int cb_find(void *x, const char *sec, int sl, const char *k, int kl, const char *v, int vl, const char *line, const char *eol)
{
    struct q *c = x;
    (void)v; (void)vl;
    if (!eqn(sec, sl, c->app)) { if (c->found && !k) return 1; return 0; }
    if (!k) { c->found = 1; c->at = line; c->end = eol; c->secend = eol; return 0; }
    c->secend = eol;
    if (c->key && eqn(k, kl, c->key)) { c->found = 2; c->at = line; c->end = eol; }
    return 0;
}
static I4 ini_write(const char *app, const char *key, const char *val, int delsect, const char *body, const char *file)
{
    struct q c = {.app = app, .key = key};
    char *s = ini_read(file), *cut0, *cut1, add[8192] = "";
    FILE *f;
    if (!app) { free(s); return 0; }
    ini_walk(s, cb_find, &c);
    if (delsect || body) {                      /* whole section removed or replaced */
        cut0 = c.found ? (char *)c.at : s + strlen(s); cut1 = c.found ? (char *)c.secend : cut0;
        if (body) {
            int n = snprintf(add, sizeof add, "[%s]\n", app);
            for (const char *p = body; *p && n < (int)sizeof add - 2; p += strlen(p) + 1) n += snprintf(add + n, sizeof add - n, "%s\n", p);
        }
    } else if (c.found == 2) {                  /* key replaced or removed */
        cut0 = (char *)c.at; cut1 = (char *)c.end;
        if (val) snprintf(add, sizeof add, "%s=%s\n", key, val);
    } else if (c.found == 1) {                  /* key added at the section's end */
        cut0 = cut1 = (char *)c.secend;
        if (val && key) snprintf(add, sizeof add, "%s%s=%s\n", cut0 > s && cut0[-1] != '\n' ? "\n" : "", key, val);
    } else {                                    /* new section at the end */
        cut0 = cut1 = s + strlen(s);
        if (val && key) snprintf(add, sizeof add, "%s[%s]\n%s=%s\n", cut0 > s && cut0[-1] != '\n' ? "\n" : "", app, key, val);
    }
    f = fopen(unix_path(file), "wb");
    if (!f) { free(s); return 0; }
    fwrite(s, 1, cut0 - s, f); fputs(add, f); fputs(cut1, f);
    fclose(f);
    free(s);
    return 1;
}
API I4 WritePrivateProfileStringA(const char *app, const char *key, const char *val, const char *file)
{ return app ? ini_write(app, key, val, key == NULL, 0, file) : 0; }   /* no section: the cache flush, FALSE */
API I4 WritePrivateProfileSectionA(const char *app, const char *body, const char *file)
{ return ini_write(app, 0, 0, 0, body ? body : "", file); }

/* The Windows folder stands in as the home folder, where win.ini lives. */
static const char *windir(void) { return getenv("HOME") ? getenv("HOME") : "/tmp"; }
static const char *win_ini(void)
{
    static char p[1024];
    snprintf(p, sizeof p, "%s/win.ini", windir());
    return p;
}
API I4 GetProfileStringA(const char *a, const char *k, const char *d, char *o, I4 n)
{ return GetPrivateProfileString(a, k, d, o, n, win_ini()); }
API I4 WriteProfileStringA(const char *a, const char *k, const char *v)
{ return WritePrivateProfileStringA(a, k, v, win_ini()); }

/* ---- files and folders ---- */
API I4 GetFileAttributesA(const char *f)
{
    struct stat st;
    if (stat(unix_path(f), &st)) return -1;
    return S_ISDIR(st.st_mode) ? 0x10 : (access(unix_path(f), W_OK) ? 0x01 : 0x80);
}
API I4 SetFileAttributesA(const char *f, I4 a) { (void)a; return access(unix_path(f), F_OK) == 0; }
API I4 GetShortPathName(const char *l, char *s, I4 n) { put_str(s, n, l); return l ? (I4)strlen(l) : 0; }
/* The long name as a UTF-16 string address (StrPtr); the short one (the same) as UTF-8. */
API I4 GetShortPathNameA(intptr_t wide, char *out, I4 n)
{
    uint16_t *w = tok_addr(wide);
    int k = 0, c = 0;
    for (; w && *w && out && k + 3 < n; w++, c++)
        if (*w < 0x80) out[k++] = (char)*w;
        else if (*w < 0x800) { out[k++] = 0xC0 | (*w >> 6); out[k++] = 0x80 | (*w & 0x3F); }
        else { out[k++] = 0xE0 | (*w >> 12); out[k++] = 0x80 | ((*w >> 6) & 0x3F); out[k++] = 0x80 | (*w & 0x3F); }
    if (out && k < n) out[k] = 0;
    return c;                                   /* characters, as the caller cuts with Left */
}
API I4 GetWindowsDirectoryA(char *b, I4 n) { put_str(b, n, windir()); return (I4)strlen(windir()); }
API I4 GetSystemDirectoryA(char *b, I4 n) { put_str(b, n, "/usr/lib"); return 8; }
API I4 GetModuleFileNameA(I4 h, char *b, I4 n)
{
    char p[4096];
    ssize_t k = readlink("/proc/self/exe", p, sizeof p - 1);
    (void)h;
    p[k > 0 ? k : 0] = 0;
    put_str(b, n, p);
    return (I4)strlen(b ? b : "");
}
API I4 GetModuleHandle(const char *n) { (void)n; return 0x400000; }
API I4 GetDiskFreeSpaceA(const char *root, I4 *spc, I4 *bps, I4 *freec, I4 *total)
{
    struct statvfs v;
    if (statvfs(root && *root ? unix_path(root) : "/", &v)) return 0;
    unsigned long long cl = 4096ULL * 8, fr = (unsigned long long)v.f_bavail * v.f_frsize / cl,
                       to = (unsigned long long)v.f_blocks * v.f_frsize / cl;
    *spc = 8; *bps = 4096;
    *freec = fr > 0x7FFFFFFF ? 0x7FFFFFFF : (I4)fr; *total = to > 0x7FFFFFFF ? 0x7FFFFFFF : (I4)to;
    return 1;
}

/* Old-style file handles are the machine's descriptors. */
API I4 _lopen(const char *p, I4 mode) { return open(unix_path(p), (mode & 3) == 1 ? O_WRONLY : (mode & 3) == 2 ? O_RDWR : O_RDONLY); }
API I4 _lcreat(const char *p, I4 a) { (void)a; return open(unix_path(p), O_CREAT | O_TRUNC | O_RDWR, 0644); }
API I4 _lclose(I4 h) { return close(h) ? -1 : 0; }
API I4 _llseek(I4 h, I4 off, I4 org) { return (I4)lseek(h, off, org == 1 ? SEEK_CUR : org == 2 ? SEEK_END : SEEK_SET); }
API I4 _lread(I4 h, void *buf, I4 n) { return (I4)read(h, buf, n); }
API I4 _hread(I4 h, I4 buf, I4 n) { return (I4)read(h, tok_addr(buf), n); }
API I4 _hwrite(I4 h, void *buf, I4 n) { return (I4)write(h, buf, n); }

/* ---- memory blocks: handle, locked address and token are one value ---- */
API I4 GlobalAlloc(I4 flags, I4 n) { (void)flags; return n < 0 ? 0 : tok_alloc((size_t)n); }
API I4 GlobalLock(I4 h) { return h; }
API I4 GlobalUnlock(I4 h) { (void)h; return 0; }
API I4 GlobalFree(I4 h) { tok_free(h); return 0; }
API void GlobalMemoryStatus(I4 *m)
{
    struct sysinfo si;
    unsigned long long t, a;
    sysinfo(&si);
    t = (unsigned long long)si.totalram * si.mem_unit; a = (unsigned long long)si.freeram * si.mem_unit;
#define CAP(x) ((x) > 0x7FFFFFFFULL ? 0x7FFFFFFF : (I4)(x))
    m[0] = 32; m[1] = t ? (I4)(100 - a * 100 / t) : 0; m[2] = CAP(t); m[3] = CAP(a);
    m[4] = CAP((unsigned long long)si.totalswap * si.mem_unit); m[5] = CAP((unsigned long long)si.freeswap * si.mem_unit);
    m[6] = 0x7FFE0000; m[7] = 0x7FFE0000;
}
API I4 lstrlenW(I4 p) { uint16_t *s = tok_addr(p); I4 n = 0; if (s) while (s[n]) n++; return n; }

/* No Windows programs to start here. */
API I4 CreateProcessA(I4 app, const char *cmd, I4 pa, I4 ta, I4 inh, I4 fl, I4 env, I4 dir, void *si, void *pi)
{ (void)app; (void)cmd; (void)pa; (void)ta; (void)inh; (void)fl; (void)env; (void)dir; (void)si; (void)pi; return 0; }
API I4 WaitForSingleObject(I4 h, I4 ms) { (void)h; (void)ms; return 0; }
API I4 CloseHandle(I4 h) { (void)h; return 1; }
