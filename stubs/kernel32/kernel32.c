/*
 * A replacement, for Mono off Windows, of the four INI functions of the Windows kernel32 that GetS
 * declares: GetPrivateProfileStringA and W, WritePrivateProfileStringA and W. Built to
 * libkernel32.so beside LanriZoBrivoRa.dll, where Mono finds it.
 *
 * Mono passes every ByVal String of a Declare as UTF-8, for the A and the W functions alike, and
 * copies each back after the call by reading as many bytes as the string had characters. So both
 * entries take UTF-8, and once read, the inputs' bytes at or above 0x80 are overwritten with '?' so
 * that the copy-back can't cut a character.
 *
 * A file that starts with the UTF-16 little-endian byte-order mark is read and written in UTF-16LE,
 * any other file in UTF-8. A backslash in a file name stands for "/".
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct {
    char *data; /* UTF-8 */
    size_t len;
    int wide;   /* the file is UTF-16LE with its byte-order mark */
} Text;

static void put(Text *t, const char *s, size_t n)
{
    t->data = realloc(t->data, t->len + n + 1);
    memcpy(t->data + t->len, s, n);
    t->len += n;
    t->data[t->len] = 0;
}

static FILE *open_file(const char *name, const char *mode)
{
    char *path = strdup(name), *c;
    FILE *f;
    for (c = path; *c; c++)
        if (*c == '\\') *c = '/';
    f = fopen(path, mode);
    free(path);
    return f;
}

/* Reads the file into t as UTF-8; a missing file gives an empty text. */
static void load(const char *name, Text *t)
{
    FILE *f = open_file(name, "rb");
    unsigned char *raw = NULL;
    size_t n = 0, i;
    t->data = NULL;
    t->len = 0;
    t->wide = 0;
    put(t, "", 0);
    if (!f) return;
    for (;;) {
        raw = realloc(raw, n + 4096);
        size_t got = fread(raw + n, 1, 4096, f);
        n += got;
        if (got == 0) break;
    }
    fclose(f);
    if (n >= 2 && raw[0] == 0xFF && raw[1] == 0xFE) {
        t->wide = 1;
        for (i = 2; i + 1 < n; i += 2) {
            unsigned long cp = raw[i] | raw[i + 1] << 8;
            char u[4];
            if (cp >= 0xD800 && cp < 0xDC00 && i + 3 < n) {
                unsigned long lo = raw[i + 2] | raw[i + 3] << 8;
                if (lo >= 0xDC00 && lo < 0xE000) {
                    cp = 0x10000 + ((cp - 0xD800) << 10) + (lo - 0xDC00);
                    i += 2;
                }
            }
            if (cp < 0x80) {
                u[0] = (char)cp;
                put(t, u, 1);
            } else if (cp < 0x800) {
                u[0] = (char)(0xC0 | cp >> 6);
                u[1] = (char)(0x80 | (cp & 0x3F));
                put(t, u, 2);
            } else if (cp < 0x10000) {
                u[0] = (char)(0xE0 | cp >> 12);
                u[1] = (char)(0x80 | (cp >> 6 & 0x3F));
                u[2] = (char)(0x80 | (cp & 0x3F));
                put(t, u, 3);
            } else {
                u[0] = (char)(0xF0 | cp >> 18);
                u[1] = (char)(0x80 | (cp >> 12 & 0x3F));
                u[2] = (char)(0x80 | (cp >> 6 & 0x3F));
                u[3] = (char)(0x80 | (cp & 0x3F));
                put(t, u, 4);
            }
        }
    } else {
        put(t, (char *)raw, n);
    }
    free(raw);
}

static void put_unit(FILE *f, unsigned long u)
{
    fputc((int)(u & 0xFF), f);
    fputc((int)(u >> 8), f);
}

static int save(const char *name, const Text *t)
{
    FILE *f = open_file(name, "wb");
    const unsigned char *s = (const unsigned char *)t->data;
    size_t i = 0;
    if (!f) return 0;
    if (!t->wide) {
        fwrite(t->data, 1, t->len, f);
        return fclose(f) == 0;
    }
    put_unit(f, 0xFEFF);
    while (i < t->len) {
        unsigned long cp;
        int more;
        if (s[i] < 0x80) { cp = s[i]; more = 0; }
        else if (s[i] < 0xE0) { cp = s[i] & 0x1F; more = 1; }
        else if (s[i] < 0xF0) { cp = s[i] & 0x0F; more = 2; }
        else { cp = s[i] & 0x07; more = 3; }
        for (i++; more > 0 && i < t->len; more--, i++)
            cp = cp << 6 | (s[i] & 0x3F);
        if (cp >= 0x10000) {
            put_unit(f, 0xD800 + ((cp - 0x10000) >> 10));
            put_unit(f, 0xDC00 + ((cp - 0x10000) & 0x3FF));
        } else {
            put_unit(f, cp);
        }
    }
    return fclose(f) == 0;
}

static void trim(const char *d, size_t *b, size_t *e)
{
    while (*b < *e && (d[*b] == ' ' || d[*b] == '\t')) (*b)++;
    while (*e > *b && (d[*e - 1] == ' ' || d[*e - 1] == '\t' || d[*e - 1] == '\r')) (*e)--;
}

/* A caller's name with the blanks around it trimmed; the result is to be freed. */
static char *name_of(const char *s)
{
    size_t b = 0, e = strlen(s);
    char *r;
    trim(s, &b, &e);
    r = malloc(e - b + 1);
    memcpy(r, s + b, e - b);
    r[e - b] = 0;
    return r;
}

static int same(const char *name, const char *d, size_t b, size_t e)
{
    return strlen(name) == e - b && strncasecmp(name, d + b, e - b) == 0;
}

/*
 * Looks for key in [section]. Found: returns 1, with [*at, *end) the key's line and its newline
 * and [*vb, *ve) its trimmed value. Not found: returns 0, with *at where a new key line goes
 * (after the section's last non-blank line), or -1 when the section is missing.
 */
static int find(const Text *t, const char *section, const char *key,
                long *at, size_t *end, size_t *vb, size_t *ve)
{
    const char *d = t->data;
    size_t pos = 0;
    int in = 0;
    *at = -1;
    while (pos < t->len) {
        size_t b = pos, e = pos, next;
        const char *mark;
        while (e < t->len && d[e] != '\n') e++;
        next = e < t->len ? e + 1 : e;
        trim(d, &b, &e);
        if (b < e && d[b] == '[') {
            if (in) break;
            mark = memchr(d + b, ']', e - b);
            if (mark) {
                size_t nb = b + 1, ne = (size_t)(mark - d);
                trim(d, &nb, &ne);
                in = same(section, d, nb, ne);
                if (in) *at = (long)next;
            }
        } else if (in && b < e) {
            *at = (long)next;
            mark = memchr(d + b, '=', e - b);
            if (mark) {
                size_t kb = b, ke = (size_t)(mark - d);
                trim(d, &kb, &ke);
                if (same(key, d, kb, ke)) {
                    *at = (long)pos;
                    *end = next;
                    *vb = (size_t)(mark - d) + 1;
                    *ve = e;
                    trim(d, vb, ve);
                    return 1;
                }
            }
        }
        pos = next;
    }
    return 0;
}

static void scrub(char *s)
{
    for (; s && *s; s++)
        if ((unsigned char)*s >= 0x80) *s = '?';
}

int GetPrivateProfileStringA(char *section, char *key, char *def, char *buffer, int size, char *file)
{
    Text t;
    const char *src = def ? def : "";
    size_t n, vb = 0, ve = 0, end;
    long at;
    char *sec = name_of(section ? section : ""), *k = name_of(key ? key : "");
    load(file, &t);
    if (find(&t, sec, k, &at, &end, &vb, &ve)) src = t.data + vb;
    else ve = strlen(src);
    n = ve - vb;
    if (size <= 0) {
        n = 0;
    } else {
        if (n > (size_t)size - 1) {
            n = (size_t)size - 1;
            while (n > 0 && ((unsigned char)src[n] & 0xC0) == 0x80) n--;
        }
        memcpy(buffer, src, n);
        buffer[n] = 0;
    }
    free(t.data);
    free(sec);
    free(k);
    scrub(section);
    scrub(key);
    scrub(def);
    scrub(file);
    return (int)n;
}

int WritePrivateProfileStringA(char *section, char *key, char *value, char *file)
{
    Text t, out = {NULL, 0, 0};
    size_t vb, ve, end = 0;
    long at;
    int ok;
    char *sec = name_of(section ? section : ""), *k = name_of(key ? key : "");
    char *v = value ? name_of(value) : NULL;
    load(file, &t);
    out.wide = t.wide;
    put(&out, "", 0);
    if (find(&t, sec, k, &at, &end, &vb, &ve)) {
        put(&out, t.data, (size_t)at);
    } else if (at >= 0) {
        end = (size_t)at;
        put(&out, t.data, end);
        if (v && end > 0 && t.data[end - 1] != '\n') put(&out, "\r\n", 2);
    } else {
        end = t.len;
        put(&out, t.data, end);
        if (v) {
            if (end > 0 && t.data[end - 1] != '\n') put(&out, "\r\n", 2);
            put(&out, "[", 1);
            put(&out, sec, strlen(sec));
            put(&out, "]\r\n", 3);
        }
    }
    if (v) {
        put(&out, k, strlen(k));
        put(&out, "=", 1);
        put(&out, v, strlen(v));
        put(&out, "\r\n", 2);
    }
    put(&out, t.data + end, t.len - end);
    ok = save(file, &out);
    free(t.data);
    free(out.data);
    free(sec);
    free(k);
    free(v);
    scrub(section);
    scrub(key);
    scrub(value);
    scrub(file);
    return ok;
}

int GetPrivateProfileStringW(char *section, char *key, char *def, char *buffer, int size, char *file)
{
    return GetPrivateProfileStringA(section, key, def, buffer, size, file);
}

int WritePrivateProfileStringW(char *section, char *key, char *value, char *file)
{
    return WritePrivateProfileStringA(section, key, value, file);
}
