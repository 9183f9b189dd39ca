/* Stand-in for the maker's gvlib32.dll: CalcCRC32, the CRC-32 (IEEE 802.3 polynomial) of a
   file. As OCXCheckSum beside its Declare does, the 8 bytes at the file's "@@@@" mark (first
   5000 bytes; position 819 without it) stay out of the sum and SNoffset returns mark + 3.
   Returns 0, or 1 when the file can't be read. */
#include "native.h"
#include <stdio.h>
#include <string.h>

API I4 CalcCRC32(const char *file, I4 *crc, I4 *snoffset)
{
    static U1 buf[65536];
    FILE *f = fopen(unix_path(file), "rb");
    uint32_t c = 0xFFFFFFFFu;
    long pos = 0, mark = 819;
    size_t n, i;
    int k;
    if (!f) return 1;
    n = fread(buf, 1, 5000, f);
    for (i = 0; i + 4 <= n; i++) if (!memcmp(buf + i, "@@@@", 4)) { mark = (long)i + 1; break; }
    rewind(f);
    while ((n = fread(buf, 1, sizeof buf, f)) > 0)
        for (i = 0; i < n; i++, pos++) {
            if (pos + 1 >= mark && pos + 1 <= mark + 7) continue;
            c ^= buf[i];
            for (k = 0; k < 8; k++) c = (c >> 1) ^ (0xEDB88320u & -(c & 1));
        }
    fclose(f);
    *crc = (I4)~c;
    *snoffset = (I4)(mark + 3);
    return 0;
}
