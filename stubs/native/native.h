/* Shared header of the native stand-in library (libwinstub.so) for the maker's DLLs
   (avaxgrph, avlib32, gvlib32) and the Windows DLLs; see Makefile. */
#ifndef NATIVE_H
#define NATIVE_H
#include <stdint.h>
#include <stddef.h>
#define API __attribute__((visibility("default")))
typedef int32_t I4;
typedef int16_t I2;
typedef uint8_t U1;

/* 32-bit address tokens: the engine keeps addresses in 32-bit Integers while this process
   is 64-bit. tok_of registers a real address and gives a token; tok_addr maps a token
   (plus any offset the caller added) back; a value that is no token passes through. */
I4 tok_of(void *p);
void *tok_addr(intptr_t v);
I4 tok_alloc(size_t n);          /* zeroed block owned by a token (GlobalAlloc, DIB bits) */
void tok_free(I4 t);

/* Windows paths: "\" to "/", a leading drive letter dropped; into a static buffer. */
const char *unix_path(const char *p);
void put_str(char *dst, int size, const char *src);   /* copy with NUL, truncating */
/* GDI objects (gdi32.c): handles that later calls accept, with what the calls ask back. */
enum { OBJ_PEN = 1, OBJ_BRUSH, OBJ_DC, OBJ_METADC, OBJ_PAL, OBJ_FONT, OBJ_BITMAP, OBJ_REGION, OBJ_META };
I4 gdi_new(int type);
I4 screen_size(int height);        /* from the X display, 1024x768 without one */
I4 text_width(I4 hdc, int nchars, I4 *height);
/* Printers (winspool.c): a CUPS queue's device caps for a DEVMODE (LOGPIXELSX/Y, PHYSICALWIDTH/
   HEIGHT, PHYSICALOFFSETX/Y, HORZRES/VERTRES); 0 when there is no such queue. */
int prn_caps(const char *name, intptr_t devmode, I4 caps[8]);
#endif
