/* Stand-in for the maker's avlib32.dll: number format conversions (MBF/IEEE), byte/word access
   and searches on the engine's length-prefixed record buffers, small arithmetic helpers.
   Addresses arrive as 32-bit tokens (see avaxgrph.c). Buffer positions are 1-based, as the
   engine's callers count them (first record at position 1); a record starts with its 2-byte
   length, which counts the whole record, and a zero length ends the buffer. */
#include "native.h"
#include <string.h>

#define B(t, pos) ((U1 *)tok_addr(t) + (pos) - 1)
static int word_at(I4 t, int pos) { I2 w; memcpy(&w, B(t, pos), 2); return w; }

/* Microsoft Binary Format: exponent in the last byte (bias 129, 0 = zero), sign in the top bit
   of the byte before it, then the mantissa without its leading 1. */
static float mbf4_to_ieee(const U1 *m)
{
    uint32_t r;
    float f;
    if (m[3] < 3) return 0;                              /* zero or below IEEE's range */
    r = ((uint32_t)(m[2] & 0x80) << 24) | ((uint32_t)(m[3] - 2) << 23)
        | ((uint32_t)(m[2] & 0x7F) << 16) | ((uint32_t)m[1] << 8) | m[0];
    memcpy(&f, &r, 4);
    return f;
}
static void ieee_to_mbf4(float f, U1 *m)
{
    uint32_t r;
    int e;
    memcpy(&r, &f, 4);
    e = (int)((r >> 23) & 0xFF) + 2;
    if (((r >> 23) & 0xFF) == 0) { memset(m, 0, 4); return; }
    if (e > 255) { e = 255; r |= 0x7FFFFF; }               /* saturate */
    m[0] = r & 0xFF; m[1] = (r >> 8) & 0xFF;
    m[2] = ((r >> 16) & 0x7F) | ((r >> 24) & 0x80); m[3] = (U1)e;
}
static double mbf8_to_ieee(const U1 *m)
{
    uint64_t mant = 0, r;
    double d;
    int i;
    if (!m[7]) return 0;
    for (i = 6; i >= 0; i--) mant = (mant << 8) | (i == 6 ? (m[6] & 0x7F) : m[i]);
    r = ((uint64_t)(m[6] & 0x80) << 56) | ((uint64_t)(m[7] + 894) << 52) | (mant >> 3);
    memcpy(&d, &r, 8);
    return d;
}
static void ieee_to_mbf8(double d, U1 *m)
{
    uint64_t r, mant;
    int e, i;
    memcpy(&r, &d, 8);
    e = (int)((r >> 52) & 0x7FF) - 894;
    if (e <= 0) { memset(m, 0, 8); return; }
    mant = (r & 0xFFFFFFFFFFFFFull) << 3;
    if (e > 255) { e = 255; mant = 0x7FFFFFFFFFFFFFull; }
    for (i = 0; i < 7; i++) m[i] = (mant >> (8 * i)) & 0xFF;
    m[6] = (m[6] & 0x7F) | ((r >> 56) & 0x80);
    m[7] = (U1)e;
}

API void CsMBFtoIEEE(intptr_t src, float *dst) { *dst = mbf4_to_ieee(tok_addr(src)); }
API void CsIEEEtoMBF(float *src, intptr_t dst) { ieee_to_mbf4(*src, tok_addr(dst)); }
API void CdMBFtoIEEE(intptr_t src, double *dst) { *dst = mbf8_to_ieee(tok_addr(src)); }
API void CdIEEEtoMBF(double *src, intptr_t dst) { ieee_to_mbf8(*src, tok_addr(dst)); }

/* nowlns cached line records of 22 bytes (x1, y1, x2, y2 as Singles, then colour, width and
   style as Shorts; LinRec in cModSxd2) converted in place, the Singles from MBF to IEEE
   (CTransIEEE) or back (CTransMBF). */
static void trans(I2 *n, I4 *t, int tombf)
{
    U1 *p = tok_addr(*t);
    for (int r = 0; r < *n; r++, p += 22)
        for (int i = 0; i < 16; i += 4) {
            float f;
            if (tombf) { memcpy(&f, p + i, 4); ieee_to_mbf4(f, p + i); }
            else { f = mbf4_to_ieee(p + i); memcpy(p + i, &f, 4); }
        }
}
API void CTransIEEE(I2 *n, I4 *t) { trans(n, t, 0); }
API void CTransMBF(I2 *n, I4 *t) { trans(n, t, 1); }

/* Strings arrive as BSTRs (UTF-16, their byte length in the 4 bytes before them); one the
   routine changes comes ByRef, as the BSTR's address, and goes back into the caller's variable.
   A character stands for a byte as the engine's StrConv makes it, code page 1252. */
static const uint16_t cp1252[32] = {
    0x20AC,0x81,0x201A,0x192,0x201E,0x2026,0x2020,0x2021,0x2C6,0x2030,0x160,0x2039,0x152,0x8D,0x17D,0x8F,
    0x90,0x2018,0x2019,0x201C,0x201D,0x2022,0x2013,0x2014,0x2DC,0x2122,0x161,0x203A,0x153,0x9D,0x17E,0x178};
static uint16_t byte_ch(U1 b) { return b >= 0x80 && b < 0xA0 ? cp1252[b - 0x80] : b; }
static int ch_byte(uint16_t c)
{
    for (int i = 0; c > 0xFF && i < 32; i++) if (cp1252[i] == c) return 0x80 + i;
    return c > 0xFF ? -1 : c;
}
static int wlen(const uint16_t *s) { I4 n = 0; if (s) memcpy(&n, (const U1 *)s - 4, 4); return n / 2; }
API void getSngBytesC(float *a, uint16_t **s) { for (int i = 0; i < 4 && i < wlen(*s); i++) (*s)[i] = byte_ch(((U1 *)a)[i]); }
API void setSngBytesC(const uint16_t *s, float *a)
{
    for (int i = 0, c; i < 4; i++) ((U1 *)a)[i] = i < wlen(s) && (c = ch_byte(s[i])) >= 0 ? (U1)c : '?';
}

/* Greek: DOS code page 737 letters (a DOS string holds each byte as its code page 1252
   character) <-> Windows Greek (Unicode). */
static const uint16_t dos737[] = { /* 0x80..0xAF, 0xE0..0xF5 */
    913,914,915,916,917,918,919,920,921,922,923,924,925,926,927,928,929,931,932,933,934,935,
    936,937,945,946,947,948,949,950,951,952,953,954,955,956,957,958,959,960,961,963,962,964,
    965,966,967,968, 969,940,941,942,970,943,972,973,971,974,902,904,905,906,908,910,911,177,
    8805,8804,938,939};
static int dos_index(int b) { return b >= 0x80 && b <= 0xAF ? b - 0x80 : b >= 0xE0 && b <= 0xF5 ? b - 0xE0 + 48 : -1; }
static void greek(uint16_t *h, int todos)
{
    for (int k = 0, n = wlen(h), i; k < n; k++)
        if (!todos) { if ((i = dos_index(ch_byte(h[k]))) >= 0) h[k] = dos737[i]; }
        else for (i = 0; h[k] >= 0x80 && i < 70; i++)
            if (dos737[i] == h[k]) { h[k] = byte_ch(i < 48 ? 0x80 + i : 0xE0 + i - 48); break; }
}
API void CWinGreek(uint16_t **h) { greek(*h, 0); }
API void CDosGreek(uint16_t **h) { greek(*h, 1); }

/* Each character of h found in apoSet becomes the one at the same place in seSet. */
API void allagichaplus(uint16_t **h, const uint16_t *apo, const uint16_t *se)
{
    for (int k = 0, n = wlen(*h), na = wlen(apo), ns = wlen(se); k < n; k++)
        for (int i = 0; i < na && i < ns; i++)
            if (apo[i] == (*h)[k]) { (*h)[k] = se[i]; break; }
}

API void WordGetMidArrC(I4 *t, I4 *pos, I2 *w) { memcpy(w, B(*t, *pos), 2); }
API void WordPutMidArrC(I4 *t, I4 *pos, I2 *w) { memcpy(B(*t, *pos), w, 2); }
API void ByteGetMidArrC(I4 *t, I4 *pos, I2 *b) { *b = *B(*t, *pos); }
API void BytePutMidArrC(I4 *t, I4 *pos, I2 *b) { *B(*t, *pos) = (U1)*b; }

/* iBytes bytes from byte offset iStart (0-based, callers pass apo - 1) set to iChar. */
API void FilCharC(I2 *n, I2 *start, I4 *t, I2 *ch)
{
    if (*n > 0) memset((U1 *)tok_addr(*t) + (uint16_t)*start, (U1)*ch, (uint16_t)*n);
}

/* Finds string 1 (i1 bytes) in string 2 (i2 bytes) from position iStart of string 2, as its
   caller (LibFileIO, myS in the Temp buffer) passes them; iStart returns the 1-based place
   found, or 0. */
API void InstrC(I2 *start, I4 *t1, I2 *i1, I4 *t2, I2 *i2)
{
    U1 *a = tok_addr(*t1), *b = tok_addr(*t2);
    int s = *start < 1 ? 1 : (uint16_t)*start, n1 = (uint16_t)*i1, n2 = (uint16_t)*i2;
    for (int i = s - 1; n1 > 0 && i + n1 <= n2; i++)
        if (!memcmp(b + i, a, n1)) { *start = (I2)(i + 1); return; }
    *start = 0;
}

/* Scans bytes from Pos (iBytes of them) from the end backwards for one unlike iVal: Pos
   returns its position and iVal -1 (the buffer "has a value"); otherwise both stay. */
API void HasValueC(I2 *pos, I2 *n, I4 *t, I2 *val)
{
    int p = (uint16_t)*pos, k = (uint16_t)*n;
    for (int i = p + k - 1; i >= p; i--)
        if (*B(*t, i) != (U1)*val) { *pos = (I2)i; *val = -1; return; }
}

/* In every record, the header byte Pos places after the "[" mark set to iByte. */
API void ResetDrawPosC(I4 *t, I4 *pos, I2 *val)
{
    for (int p = 1, len; (len = word_at(*t, p)) > 0; p += len) *B(*t, p + 2 + *pos) = (U1)*val;
}

/* Record layout (offsets from the record start, see ResetSxdData and AddInObjColorAndLayer):
   0 length word, 2 "[" mark, 3 enable, 4 zoom, 5 select, 6 flag, 7 kind, 8 layer, 9 colour,
   10 width, 11 style, 12 and 16 elevations, 20 plane, 21-23 handle (high byte first, as
   cHandle.sHandle), 24 data. cn is the "[" position (record + 2). */
API void AsmSxdVal(I2 *cn, I2 *enbl, I2 *z, I2 *selc, I2 *kind, I2 *lay, I2 *clr, I2 *pax, I2 *sty)
{
    int c = *cn;
    *enbl = c + 1; *z = c + 2; *selc = c + 3; *kind = c + 5; *lay = c + 6; *clr = c + 7; *pax = c + 8; *sty = c + 9;
}

API void AscGetDrawValsC(I2 *bak, I4 *t, I2 *kindpos, I2 *kind, I2 *lay, I2 *clr, I2 *pax, I2 *sty, I4 *hnd)
{
    U1 *p = B(*t, *kindpos);
    (void)bak;
    *kind = p[0]; *lay = p[1]; *clr = p[2]; *pax = p[3]; *sty = p[4];
    *hnd = p[14] << 16 | p[15] << 8 | p[16];
}

/* First and last record marked (header byte zompos equal to one): ap1 gets the address of the
   first, ap1end that of the end of the last (token values); both 0 when none is marked. */
API void FindStartEndContC(I4 *t, I2 *zompos, I2 *one, I4 *ap1, I4 *ap1end)
{
    *ap1 = *ap1end = 0;
    for (int p = 1, len; (len = word_at(*t, p)) > 0; p += len)
        if (*B(*t, p + 2 + *zompos) == (U1)*one) {
            if (!*ap1) *ap1 = *t + p;
            *ap1end = *t + p + len;
        }
}

/* As DrawFastInstrVB: from position apo, the first record whose bytes after the length word
   match find (lefnd bytes, ignch matching any byte); each visited record's last byte is set
   to "]". vCount returns the record position, drawle1 its length; 0 when none. */
API void DrawFastInstrC(I2 *ignch, I2 *apo, I4 *tarr, I2 *vcount, I4 *tfind, I2 *lefnd, I2 *drawle1)
{
    U1 *arr = tok_addr(*tarr), *f = tok_addr(*tfind);
    int pos = *apo - 1, len = 0, j;
    for (;;) {
        I2 w;
        memcpy(&w, arr + pos, 2);
        len = w;
        if (len <= 0) { pos = 0; break; }
        arr[pos + len - 1] = ']';
        for (j = 0; j < *lefnd; j++)
            if (!(arr[pos + 2 + j] == f[j] || f[j] == (U1)*ignch)) break;
        if (j >= *lefnd) { pos++; break; }
        pos += len;
    }
    *vcount = (I2)pos;
    *drawle1 = (I2)len;
}

/* As FindStrRecordVB: entries of 3 bytes, Chr(nowi) and Mki(vCount); okap = 1-based match. */
API void FindStrRecordC(I4 *t, I2 *maxre, I2 *nowi, I2 *vcount, I2 *okap)
{
    U1 *s = tok_addr(*t);
    for (int ap = 1; ap <= *maxre; ap++, s += 3)
        if (s[0] == (U1)*nowi && (I2)(s[1] | s[2] << 8) == *vcount) { *okap = (I2)ap; return; }
}

/* As FindStartEndContSelectVB: lowest and highest position of entries of nowi; with ap1 = -1
   each found record is also marked "[" two bytes after its position. */
API void FindStartEndContSelectC(I2 *nowi, I2 *ap1, I2 *ap1end, I4 *t, I2 *maxre, I4 *tstr)
{
    U1 *s = *maxre ? tok_addr(*tstr) : 0;
    int lo = 65535, hi = 0, all = *ap1 == -1;
    for (int ap = 0; ap < *maxre; ap++, s += 3)
        if (s[0] == (U1)*nowi) {
            int p = s[1] | s[2] << 8;
            if (p > hi) hi = p;
            if (p < lo) lo = p;
            if (all) *B(*t, p + 2) = '[';
        }
    *ap1 = (I2)lo;
    *ap1end = (I2)hi;
}

API void IncInteger(I2 *a, I2 *b) { *a = (I2)(*a + *b); }
API void AddInteger(I2 *a, I2 *b, I2 *c) { *a = (I2)(*b + *c); }
API void AddLong(I4 *a, I4 *b, I4 *c) { *a = (I4)((uint32_t)*b + (uint32_t)*c); }

/* Writes the string at vStrPtr (UTF-16, its length in the 4 bytes before it) into the one at
   vStrPtrRes after what earlier calls wrote there; a destination still all blanks (Space(n),
   as FnMks2..6 start it) is written from its start. */
API void AppendStrC(intptr_t src, intptr_t dst)
{
    static intptr_t last;
    static int off;
    uint16_t *s = tok_addr(src), *d = tok_addr(dst);
    I4 n, dn, i;
    if (!s || !d) return;
    memcpy(&n, (U1 *)s - 4, 4);
    memcpy(&dn, (U1 *)d - 4, 4);
    for (i = 0; i < dn && d[i] == ' '; i++) ;
    if (dst != last || i == dn) { last = dst; off = 0; }
    if (off + n > dn) n = dn - off;
    if (n > 0) memcpy(d + off, s, (size_t)n * 2), off += n;
}

/* Block insert parameters at vptr1: fbts bytes of block name, then iBLKlen bytes of transform
   (dimension byte, transform flag, matrix ...), as SetBlockTrans stores them. */
API void GetBlocksParamC(I4 *t, I2 *fbts, I4 *tname, I2 *blklen, I4 *ttrans, I2 *dim3, I2 *trans)
{
    U1 *p = tok_addr(*t), *tr = tok_addr(*ttrans);
    memcpy(tok_addr(*tname), p, (uint16_t)*fbts);
    memcpy(tr, p + (uint16_t)*fbts, (uint16_t)*blklen);
    *dim3 = tr[0];
    *trans = tr[1];
}

/* Records caught by the select window (header byte clippos set) go into the selection
   (seladd = 1: entries Chr(nowi) & Mki(position) written to vptr2, selpos byte set) or out of
   it (their entries moved to the end of the select string, selpos byte cleared). bncnrt
   returns the bytes added or moved, which the caller appends or cuts off. */
API void MakeSelectStrC(I2 *selecton, I2 *clippos, I2 *selpos, I2 *nowi, I4 *t, I4 *tsel, I2 *maxre,
                        I4 *tout, I2 *seladd, I2 *bncnrt)
{
    U1 *sel = *maxre ? tok_addr(*tsel) : 0, *out = tok_addr(*tout);
    int n = 0, m = *maxre;
    (void)selecton;
    for (int p = 1, len; (len = word_at(*t, p)) > 0; p += len) {
        int icm = p + 2, k;
        if (!*B(*t, icm + *clippos)) continue;
        for (k = 0; k < m; k++)
            if (sel[3 * k] == (U1)*nowi && (sel[3 * k + 1] | sel[3 * k + 2] << 8) == p) break;
        if (*seladd == 1) {
            if (k < m) continue;
            out[n] = (U1)*nowi; out[n + 1] = p & 0xFF; out[n + 2] = (p >> 8) & 0xFF;
            n += 3;
            *B(*t, icm + *selpos) = 1;
        } else if (k < m) {
            U1 e[3];
            memcpy(e, sel + 3 * k, 3);
            memmove(sel + 3 * k, sel + 3 * k + 3, 3 * (m - k - 1));
            memcpy(sel + 3 * (m - 1), e, 3);
            m--;
            n += 3;
            *B(*t, icm + *selpos) = 0;
        }
    }
    *bncnrt = (I2)n;
}

/* RefreshZoom for MBF drawings (RefreshZoomVB does IEEE ones): every live record (byte epos
   set) whose first segment meets the window (Minx, Maxx, Miny, Maxy, MBF, at vptrStr; wholly
   inside when iw = 1) is marked (zompos byte, and clip0 byte when refr = 3) and counted in
   cnt; ap1 / apend get the first marked record and the end of the last. */
static int outcode(float x, float y, const float *w)
{
    return (x < w[0] ? 1 : x > w[1] ? 4 : 0) | (y < w[2] ? 2 : y > w[3] ? 8 : 0);
}
API void RefreshZoomC(I2 *cnt, I2 *iw, I2 *refr, I2 *clip0, I2 *epos, I2 *ap1, I2 *apend, I4 *t,
                      I2 *clpzm, I2 *start, I2 *endh1, I4 *tstr)
{
    U1 *win = tok_addr(*tstr);
    float w[4], c[6], s;
    (void)endh1;
    for (int i = 0; i < 4; i++) w[i] = mbf4_to_ieee(win + 4 * i);
    if (w[0] > w[1]) { s = w[0]; w[0] = w[1]; w[1] = s; }
    if (w[2] > w[3]) { s = w[2]; w[2] = w[3]; w[3] = s; }
    *cnt = 0;
    *apend = 0;
    for (int p = 1, len; (len = word_at(*t, p)) > 0; p += len) {
        int icm = p + 2, c1, c2, hit;
        if (!*B(*t, icm + *epos)) continue;
        for (int i = 0; i < 6; i++) c[i] = mbf4_to_ieee(B(*t, p + *start + 2 + 4 * i));
        c1 = outcode(c[0], c[1], w); c2 = outcode(c[3], c[4], w);
        hit = *iw == 1 ? !(c1 | c2) : !(c1 & c2) || c[0] == 10000000.0f || c[0] == -10000000.0f;
        if (!hit) continue;
        if (*refr == 3) *B(*t, icm + *clip0) = 1;
        *B(*t, icm + *clpzm) = 1;
        if (++*cnt == 1) *ap1 = (I2)p;
        *apend = (I2)(p + len);
    }
}
