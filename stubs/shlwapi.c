/* Stands in for StrCmpLogicalW of the Windows shell library (shlwapi.dll), which the add-in calls to
   sort IDs and names the way people read them: runs of digits compare by their value ("R2" before
   "R10"), other characters without regard to case. Mono finds it as libshlwapi.so beside the add-in;
   stubs/Stubs.vbproj builds it. Strings come as UTF-16, as the add-in's declarations ask. */
#include <stdint.h>

static int lower(uint16_t c) { return c >= 'A' && c <= 'Z' ? c + 32 : c; }
static int digit(uint16_t c) { return c >= '0' && c <= '9'; }

int StrCmpLogicalW(const uint16_t *a, const uint16_t *b)
{
    while (*a && *b) {
        if (digit(*a) && digit(*b)) {
            const uint16_t *endA, *endB;
            while (*a == '0' && digit(a[1])) a++;
            while (*b == '0' && digit(b[1])) b++;
            for (endA = a; digit(*endA); endA++) ;
            for (endB = b; digit(*endB); endB++) ;
            if (endA - a != endB - b) return endA - a < endB - b ? -1 : 1;
            for (; a < endA; a++, b++)
                if (*a != *b) return *a < *b ? -1 : 1;
            continue;
        }
        if (lower(*a) != lower(*b)) return lower(*a) < lower(*b) ? -1 : 1;
        a++;
        b++;
    }
    return *a ? 1 : *b ? -1 : 0;
}
