/* Stand-in for the Windows profile API of kernel32.dll, which can't be had off Windows:
   GetPrivateProfileStringA and WritePrivateProfileStringA on INI/INF files, built by the
   build as libkernel32.so beside the assemblies that declare them. Nothing else of kernel32.
   Like Windows' ANSI API, it keeps the files' text in Windows-1252. Mono passes and reads back
   the strings as UTF-8, so they are converted on the way in and out. */
#include <ctype.h>
#include <iconv.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Where a section and a key stand in a file; -1 where they don't. */
typedef struct {
    long section, section_end, append_at; /* header start, next header start, after last entry */
    long key, value, key_end, key_line_end; /* line start, after '=', end before CR/LF, end after LF */
} Place;

/* Converts len bytes at in from one code to another into out, whole characters only and at
   most size - 1 bytes, then a NUL; returns how many bytes of in it took. */
static long convert(const char *to, const char *from, const char *in, long len, char *out, long size)
{
    char *ip = (char *)in, *op = out;
    size_t il = len, ol = size - 1;
    iconv_t cd = iconv_open(to, from);
    iconv(cd, &ip, &il, &op, &ol);
    iconv_close(cd);
    *op = 0;
    return len - (long)il;
}

/* The string in Windows-1252 as a new copy; NULL stays NULL. */
static char *ansi(const char *s)
{
    if (!s) return NULL;
    long len = (long)strlen(s);
    char *out = malloc(2 * len + 1);
    convert("CP1252//TRANSLIT", "UTF-8", s, len, out, 2 * len + 1);
    return out;
}

static FILE *open_file(const char *name, const char *mode)
{
    char *path = strdup(name), *c;
    for (c = path; *c; c++)
        if (*c == '\\') *c = '/';
    FILE *f = fopen(path, mode);
    free(path);
    return f;
}

static char *load(const char *name, long *len)
{
    FILE *f = open_file(name, "rb");
    *len = 0;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    *len = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *buf = malloc(*len + 1);
    *len = (long)fread(buf, 1, *len, f);
    buf[*len] = 0;
    fclose(f);
    return buf;
}

static void trim(const char *buf, long *s, long *e)
{
    while (*s < *e && isspace((unsigned char)buf[*s])) (*s)++;
    while (*e > *s && isspace((unsigned char)buf[*e - 1])) (*e)--;
}

static int same(const char *buf, long s, long e, const char *name)
{
    long n = (long)strlen(name);
    return e - s == n && strncasecmp(buf + s, name, n) == 0;
}

/* Finds [section] and, when key is given, key= inside it, case-insensitively. */
static Place find(const char *buf, long len, const char *section, const char *key)
{
    Place p = {-1, -1, -1, -1, -1, -1, -1};
    long ls = 0;
    while (ls < len) {
        long le = ls;
        while (le < len && buf[le] != '\n') le++;
        long next = le < len ? le + 1 : le, s = ls, e = le;
        trim(buf, &s, &e);
        if (s < e && buf[s] == '[') {
            if (p.section >= 0) { p.section_end = ls; return p; }
            long ns = s + 1, ne = ns;
            while (ne < e && buf[ne] != ']') ne++;
            trim(buf, &ns, &ne);
            if (same(buf, ns, ne, section)) { p.section = ls; p.append_at = next; }
        } else if (p.section >= 0 && s < e && buf[s] != ';') {
            p.append_at = next;
            long ke = s;
            while (ke < e && buf[ke] != '=') ke++;
            long ks = s, kend = ke;
            trim(buf, &ks, &kend);
            if (key && p.key < 0 && ke < e && same(buf, ks, kend, key)) {
                p.key = ls;
                p.value = ke + 1;
                p.key_end = (le > ls && buf[le - 1] == '\r') ? le - 1 : le;
                p.key_line_end = next;
            }
        }
        ls = next;
    }
    if (p.section >= 0) p.section_end = len;
    return p;
}

int GetPrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpDefault,
                             char *lpReturnedString, int nSize, const char *lpFileName)
{
    long len, n;
    char *section = ansi(lpAppName), *key = ansi(lpKeyName), *def = ansi(lpDefault);
    const char *src = def ? def : "";
    char *buf = load(lpFileName, &len);
    n = (long)strlen(src);
    if (buf) {
        Place p = find(buf, len, section, key);
        if (p.key >= 0) {
            long s = p.value, e = p.key_end;
            trim(buf, &s, &e);
            if (e - s >= 2 && buf[s] == '"' && buf[e - 1] == '"') { s++; e--; }
            src = buf + s;
            n = e - s;
        }
    }
    /* Each Windows-1252 byte is one character: the count of bytes taken is the count returned. */
    n = nSize > 0 ? convert("UTF-8", "CP1252", src, n, lpReturnedString, nSize) : 0;
    free(buf);
    free(section);
    free(key);
    free(def);
    return (int)n;
}

static int write_profile(const char *lpAppName, const char *lpKeyName, const char *lpString,
                         const char *lpFileName)
{
    long len, from, to;
    char *buf = load(lpFileName, &len), *text;
    if (!buf) buf = calloc(1, 1);
    Place p = find(buf, len, lpAppName, lpKeyName);
    size_t size = strlen(lpAppName) + (lpKeyName ? strlen(lpKeyName) : 0) + (lpString ? strlen(lpString) : 0) + 16;
    text = calloc(1, size);
    if (!lpKeyName) {                 /* delete the section */
        if (p.section < 0) { free(buf); free(text); return 1; }
        from = p.section, to = p.section_end;
    } else if (!lpString) {           /* delete the key */
        if (p.key < 0) { free(buf); free(text); return 1; }
        from = p.key, to = p.key_line_end;
    } else if (p.key >= 0) {          /* replace the key where it stands */
        from = p.key, to = p.key_end;
        snprintf(text, size, "%s=%s", lpKeyName, lpString);
    } else {                          /* add the key to its section, or the section to the file */
        const char *lf = len > 0 && buf[len - 1] != '\n' ? "\r\n" : "";
        if (p.section >= 0) {
            from = to = p.append_at;
            snprintf(text, size, "%s%s=%s\r\n", p.append_at == len ? lf : "", lpKeyName, lpString);
        } else {
            from = to = len;
            snprintf(text, size, "%s[%s]\r\n%s=%s\r\n", lf, lpAppName, lpKeyName, lpString);
        }
    }
    FILE *f = open_file(lpFileName, "wb");
    int ok = f != NULL;
    if (f) {
        ok = fwrite(buf, 1, from, f) == (size_t)from
             && fwrite(text, 1, strlen(text), f) == strlen(text)
             && fwrite(buf + to, 1, len - to, f) == (size_t)(len - to);
        ok = fclose(f) == 0 && ok;
    }
    free(buf);
    free(text);
    return ok;
}

int WritePrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpString,
                               const char *lpFileName)
{
    char *section = ansi(lpAppName), *key = ansi(lpKeyName), *value = ansi(lpString);
    int ok = write_profile(section, key, value, lpFileName);
    free(section);
    free(key);
    free(value);
    return ok;
}
