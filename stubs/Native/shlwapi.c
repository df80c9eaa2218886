/* Stand-in for the Windows shell path library (shlwapi.dll): PathCompactPathEx, for real. A path longer than
 * cchMax - 1 characters keeps its start and its last part (the file name with the separator before it), with
 * "..." in between; if the last part alone does not fit, it is cut and ends in "...". A path that fits is
 * copied unchanged. Exported as PathCompactPathEx and PathCompactPathExA (8-bit UTF-8 strings, as Mono
 * marshals CharSet.Auto on Linux; lengths count bytes, and a cut never splits a character) and
 * PathCompactPathExW (UTF-16; a cut never splits a surrogate pair). */
#include <stddef.h>
#include <stdint.h>

/* The largest n' <= n such that cutting s at n' does not split a character. */
static size_t fit8(const char *s, size_t n)
{
    while (n > 0 && (s[n] & 0xC0) == 0x80) n--;
    return n;
}

static size_t fit16(const uint16_t *s, size_t n)
{
    return (n > 0 && s[n] >= 0xDC00 && s[n] <= 0xDFFF) ? n - 1 : n;
}

#define COMPACT(NAME, CHAR, FIT)                                                             \
    int NAME(CHAR *pszOut, const CHAR *pszSrc, unsigned int cchMax, unsigned int dwFlags)    \
    {                                                                                        \
        size_t len = 0, last = 0, max, i, o = 0, head, tail, start;                          \
        int has_sep = 0;                                                                     \
        (void)dwFlags;                                                                       \
        if (pszOut == NULL || pszSrc == NULL || cchMax == 0) return 0;                       \
        max = cchMax - 1;                                                                    \
        while (pszSrc[len]) {                                                                \
            if (pszSrc[len] == '\\' || pszSrc[len] == '/') { last = len; has_sep = 1; }      \
            len++;                                                                           \
        }                                                                                    \
        if (len <= max) {                                                                    \
            for (i = 0; i <= len; i++) pszOut[i] = pszSrc[i];                                \
            return 1;                                                                        \
        }                                                                                    \
        tail = has_sep ? len - last : len;                                                   \
        if (max < 3) {                                                                       \
            for (i = 0; i < max; i++) pszOut[o++] = '.';                                     \
        } else if (has_sep && tail + 3 <= max) {                                             \
            head = FIT(pszSrc, max - 3 - tail);                                              \
            for (i = 0; i < head; i++) pszOut[o++] = pszSrc[i];                              \
            for (i = 0; i < 3; i++) pszOut[o++] = '.';                                       \
            for (i = last; i < len; i++) pszOut[o++] = pszSrc[i];                            \
        } else {                                                                             \
            start = has_sep ? last + 1 : 0;                                                  \
            head = FIT(pszSrc + start, max - 3);                                             \
            for (i = 0; i < head; i++) pszOut[o++] = pszSrc[start + i];                      \
            for (i = 0; i < 3; i++) pszOut[o++] = '.';                                       \
        }                                                                                    \
        pszOut[o] = 0;                                                                       \
        return 1;                                                                            \
    }

COMPACT(PathCompactPathEx, char, fit8)
COMPACT(PathCompactPathExA, char, fit8)
COMPACT(PathCompactPathExW, uint16_t, fit16)
