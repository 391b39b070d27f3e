/* Stand-in for the one advapi32.dll function the parts call: ConvertSidToStringSid.
   Built with gcc into libadvapi32.so, which Mono loads for "advapi32.dll". */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

int ConvertSidToStringSid(const unsigned char *sid, char **out)
{
    unsigned long long auth = 0;
    int i, n, len;
    char *s;
    if (sid == NULL || out == NULL) return 0;
    n = sid[1];
    for (i = 2; i < 8; i++) auth = (auth << 8) | sid[i];
    s = malloc(32 + 11 * n);
    if (s == NULL) return 0;
    len = sprintf(s, auth >> 32 ? "S-%u-0x%llX" : "S-%u-%llu", sid[0], auth);
    for (i = 0; i < n; i++) {
        const unsigned char *p = sid + 8 + 4 * i;
        len += sprintf(s + len, "-%u", p[0] | p[1] << 8 | p[2] << 16 | (unsigned)p[3] << 24);
    }
    *out = s;
    return 1;
}
