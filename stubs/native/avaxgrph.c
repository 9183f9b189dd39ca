/* Stand-in for the maker's avaxgrph.dll: avVarPtr/avCopyMemory* (with the 32-bit address
   tokens every other routine here understands) and grCreateTextVectorsWX/grGetVectors (text as
   line segments: a box per character, as no outline font engine is at hand). */
#include "native.h"
#include <stdlib.h>
#include <string.h>
#include <stdio.h>

/* Token space 0x10000000..0x70000000 in 96 slots of 16 MiB; a slot maps to a real base.
   Addresses that fall into a slot already in use share it, so tokens of one array, one
   stack or one heap chunk agree and token arithmetic (base + offset) holds. A new address
   takes the least recently used slot. */
#define TBASE 0x10000000u
#define SBITS 24
#define NSLOT 96
#define MARGIN 0x10000u
#define REUSE (8u << 20)            /* reuse leaves >= 8 MiB above an address for offsets */
static uintptr_t sbase[NSLOT];
static size_t sown[NSLOT];          /* >0: slot owns an allocation of that size */
static unsigned long sused[NSLOT], stamp;   /* last use, the least recent slot is reused */

static int free_slot(void)
{
    int i, s = -1;
    for (i = 0; i < NSLOT; i++)
        if (!sown[i] && (s < 0 || sused[i] < sused[s])) s = i;
    return s;
}

I4 tok_of(void *p)
{
    uintptr_t a = (uintptr_t)p;
    int i, s;
    if (!p) return 0;
    for (i = 0; i < NSLOT; i++)
        if (sbase[i] && a >= sbase[i] && a - sbase[i] < REUSE) {
            sused[i] = ++stamp;
            return (I4)(TBASE + ((uint32_t)i << SBITS) + (uint32_t)(a - sbase[i]));
        }
    if ((s = free_slot()) < 0) return 0;
    sbase[s] = a - MARGIN;
    sused[s] = ++stamp;
    return (I4)(TBASE + ((uint32_t)s << SBITS) + MARGIN);
}

void *tok_addr(intptr_t v)
{
    uint32_t u = (uint32_t)v;
    if ((v >> 32) == 0 || (v >> 32) == -1) {
        if (u >= TBASE && u < TBASE + ((uint32_t)NSLOT << SBITS)) {
            int s = (u - TBASE) >> SBITS;
            if (sbase[s]) { sused[s] = ++stamp; return (void *)(sbase[s] + ((u - TBASE) & ((1u << SBITS) - 1))); }
        }
    }
    return (void *)v;
}

I4 tok_alloc(size_t n)
{
    void *p;
    int s = free_slot();
    if (n >= (1u << SBITS) - MARGIN || s < 0 || !(p = calloc(1, n ? n : 1))) return 0;
    sbase[s] = (uintptr_t)p - MARGIN;
    sown[s] = n ? n : 1;
    sused[s] = ++stamp;
    return (I4)(TBASE + ((uint32_t)s << SBITS) + MARGIN);
}

static int tok_slot(I4 t)
{
    uint32_t u = (uint32_t)t;
    if (u < TBASE || u >= TBASE + ((uint32_t)NSLOT << SBITS)) return -1;
    return (u - TBASE) >> SBITS;
}

void tok_free(I4 t)
{
    int s = tok_slot(t);
    if (s < 0 || !sown[s]) return;
    free(tok_addr(t));
    sown[s] = 0; sbase[s] = 0;
}

API I4 avVarPtr(void *p) { return tok_of(p); }

API void avCopyMemory(intptr_t dst, intptr_t src, I4 *n)
{
    if (n && *n > 0 && dst && src) memmove(tok_addr(dst), tok_addr(src), (size_t)*n);
}
API void avCopyMemory2(intptr_t dst, intptr_t src, I4 *n) { avCopyMemory(dst, src, n); }
API void avCopyMemory4(intptr_t dst, intptr_t src, I4 *n) { avCopyMemory(dst, src, n); }

/* Text vectors: segments x1,y1,x2,y2 (Integers) kept until grGetVectors copies them out.
   Each character but a blank is a box 0.5 h wide, h high; sp is the spacing factor. */
static I4 *vec;
static int nvec;

API I4 grCreateTextVectorsWX(I4 x, I4 y, I4 addr, I4 len, const char *font, I4 h, float sp,
                             I4 weight, I4 italic, I4 underline, I4 strike, I4 quality)
{
    const uint16_t *s = tok_addr(addr);
    double w = 0.5 * h, adv = 0.6 * h * (sp > 0 ? sp : 1), cx = x;
    int i, k = 0;
    (void)font; (void)weight; (void)italic; (void)strike; (void)quality;
    free(vec);
    vec = 0;
    if (!addr || len <= 0 || !(vec = calloc((size_t)len * 16 + 4, sizeof(I4)))) return nvec = 0;
    for (i = 0; i < len; i++, cx += adv) {
        I4 x1 = (I4)cx, x2 = (I4)(cx + w), y2 = y + h;
        I4 b[16] = {x1, y, x2, y, x2, y, x2, y2, x2, y2, x1, y2, x1, y2, x1, y};
        if (s[i] == ' ' || !s[i]) continue;
        memcpy(vec + k * 4, b, sizeof b);
        k += 4;
    }
    if (underline) { I4 b[4] = {x, y, (I4)cx, y}; memcpy(vec + k * 4, b, sizeof b); k++; }
    return nvec = k;
}

API void grGetVectors(intptr_t dst)
{
    if (dst && vec && nvec) memcpy(tok_addr(dst), vec, (size_t)nvec * 4 * sizeof(I4));
}
