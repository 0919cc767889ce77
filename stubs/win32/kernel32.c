/*
 * Stand-in for kernel32.dll's profile (INI file) API, for ValraBex on Mono/Linux.
 * Only the entries that Ini.vb and SoftInterface.GetCaption call, over real INI text files:
 * sections and keys match without regard to case, values come back trimmed, a write creates the
 * file and the section, and a backslash in a path is a folder separator.
 * The INI files are UTF-8. Mono hands a VB Declare's strings over as UTF-8, so those entries count
 * characters; the section entries are Unicode DllImports, bound as ...W, in UTF-16 units.
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef unsigned short WCHAR;

typedef struct {
    char **line;
    int n;
} Lines;

static char *unix_path(const char *path)
{
    char *p = strdup(path);
    for (char *c = p; *c; c++)
        if (*c == '\\')
            *c = '/';
    return p;
}

static void add_line(Lines *l, int at, const char *text)
{
    l->line = realloc(l->line, (l->n + 1) * sizeof(char *));
    memmove(l->line + at + 1, l->line + at, (l->n - at) * sizeof(char *));
    l->line[at] = strdup(text);
    l->n++;
}

static void remove_line(Lines *l, int at)
{
    free(l->line[at]);
    memmove(l->line + at, l->line + at + 1, (l->n - at - 1) * sizeof(char *));
    l->n--;
}

static void load(const char *file, Lines *l)
{
    char *path = unix_path(file), *s = NULL;
    size_t cap = 0;
    ssize_t len;
    FILE *f = fopen(path, "rb");
    l->line = NULL;
    l->n = 0;
    free(path);
    if (!f)
        return;
    while ((len = getline(&s, &cap, f)) >= 0) {
        while (len > 0 && (s[len - 1] == '\n' || s[len - 1] == '\r'))
            s[--len] = 0;
        add_line(l, l->n, l->n == 0 && strncmp(s, "\xEF\xBB\xBF", 3) == 0 ? s + 3 : s);
    }
    free(s);
    fclose(f);
}

static int save(const char *file, Lines *l)
{
    char *path = unix_path(file);
    FILE *f = fopen(path, "wb");
    free(path);
    if (!f)
        return 0;
    for (int i = 0; i < l->n; i++)
        fprintf(f, "%s\r\n", l->line[i]);
    return fclose(f) == 0;
}

static void release(Lines *l)
{
    while (l->n > 0)
        remove_line(l, l->n - 1);
    free(l->line);
}

/* A new UTF-8 copy of the UTF-16 text s, or NULL for NULL. */
static char *to_utf8(const WCHAR *s)
{
    size_t n = 0;
    char *out, *o;
    if (!s)
        return NULL;
    while (s[n])
        n++;
    o = out = malloc(3 * n + 1);
    for (; *s; s++) {
        unsigned c = *s;
        int more;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c < 0x80) {
            *o++ = c;
            continue;
        }
        more = c < 0x800 ? 1 : c < 0x10000 ? 2 : 3;
        *o++ = (char)(0xFF << (7 - more) | c >> 6 * more);
        while (more--)
            *o++ = 0x80 | (c >> 6 * more & 0x3F);
    }
    *o = 0;
    return out;
}

/* The UTF-16 length of the UTF-8 text; with out, the text is also written there, unterminated. */
static size_t to_utf16(const char *text, WCHAR *out)
{
    const unsigned char *s = (const unsigned char *)text;
    size_t n = 0;
    while (*s) {
        unsigned c = *s++;
        int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        if (more)
            c &= 0x3F >> more;
        while (more-- && (*s & 0xC0) == 0x80)
            c = c << 6 | (*s++ & 0x3F);
        if (c >= 0x10000) {
            if (out) {
                out[n] = 0xD800 + ((c - 0x10000) >> 10);
                out[n + 1] = 0xDC00 + ((c - 0x10000) & 0x3FF);
            }
            n += 2;
        } else {
            if (out)
                out[n] = c;
            n++;
        }
    }
    return n;
}

/* Trims s to [*start, *start + return value). */
static size_t trimmed(const char *s, size_t len, const char **start)
{
    while (len > 0 && isspace((unsigned char)*s))
        s++, len--;
    while (len > 0 && isspace((unsigned char)s[len - 1]))
        len--;
    *start = s;
    return len;
}

static int same_name(const char *s, size_t len, const char *name)
{
    const char *t;
    size_t n = trimmed(name, strlen(name), &t);
    len = trimmed(s, len, &s);
    return len == n && strncasecmp(s, t, n) == 0;
}

static int is_header(const char *line)
{
    const char *s;
    return trimmed(line, strlen(line), &s) > 0 && *s == '[';
}

/* Index of the line that opens [section], or -1. */
static int find_section(Lines *l, const char *section)
{
    for (int i = 0; i < l->n; i++) {
        char *open = strchr(l->line[i], '['), *close;
        if (is_header(l->line[i]) && (close = strchr(open, ']')) && same_name(open + 1, close - open - 1, section))
            return i;
    }
    return -1;
}

/* Index of the line that opens [section], added at the end when it is missing. */
static int open_section(Lines *l, const char *section)
{
    int s = find_section(l, section);
    if (s < 0) {
        char *header;
        asprintf(&header, "[%s]", section);
        add_line(l, s = l->n, header);
        free(header);
    }
    return s;
}

/* Index of the first line after the section that opens at start. */
static int section_end(Lines *l, int start)
{
    int i = start + 1;
    while (i < l->n && !is_header(l->line[i]))
        i++;
    return i;
}

static int find_key(Lines *l, int start, const char *key)
{
    for (int i = start + 1; i < section_end(l, start); i++) {
        char *eq = strchr(l->line[i], '=');
        if (eq && same_name(l->line[i], eq - l->line[i], key))
            return i;
    }
    return -1;
}

/* The trimmed value of key in section, copied into a new string, or NULL when it is missing. */
static char *lookup(const char *section, const char *key, const char *file)
{
    Lines l;
    char *value = NULL;
    int s, k;
    load(file, &l);
    if ((s = find_section(&l, section)) >= 0 && (k = find_key(&l, s, key)) >= 0) {
        const char *v, *eq = strchr(l.line[k], '=') + 1;
        value = strndup(v, trimmed(eq, strlen(eq), &v));
    }
    release(&l);
    return value;
}

/* Copies at most size - 1 bytes of text, whole characters only, and returns the characters copied. */
static int copy_out(char *out, int size, const char *text)
{
    int bytes = 0, chars = 0;
    if (size <= 0)
        return 0;
    while (text[bytes]) {
        int next = bytes + 1;
        while ((text[next] & 0xC0) == 0x80)
            next++;
        if (next > size - 1)
            break;
        bytes = next;
        chars++;
    }
    memcpy(out, text, bytes);
    out[bytes] = 0;
    return chars;
}

int GetPrivateProfileStringW(const char *app, const char *key, const char *def, char *out, int size, const char *file)
{
    char *value = lookup(app, key, file);
    size_t len = value ? strlen(value) : 0;
    int n;
    /* A value enclosed in single or double quotation marks comes back without them. */
    if (len >= 2 && (*value == '"' || *value == '\'') && value[len - 1] == *value) {
        value[len - 1] = 0;
        memmove(value, value + 1, len - 1);
    }
    n = copy_out(out, size, value ? value : def ? def : "");
    free(value);
    return n;
}

int GetPrivateProfileIntA(const char *app, const char *key, int def, const char *file)
{
    char *value = lookup(app, key, file);
    int n = value ? (int)strtol(value, NULL, 10) : def;
    free(value);
    return n;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *text, const char *file)
{
    Lines l;
    char *entry;
    int s, k, ok;
    if (!app || !key || !text)
        return 1; /* the flush call: every write goes to the file at once */
    load(file, &l);
    s = open_section(&l, app);
    asprintf(&entry, "%s=%s", key, text);
    if ((k = find_key(&l, s, key)) >= 0) {
        free(l.line[k]);
        l.line[k] = entry;
    } else {
        int at = section_end(&l, s);
        while (at > s + 1 && l.line[at - 1][0] == 0)
            at--;
        add_line(&l, at, entry);
        free(entry);
    }
    ok = save(file, &l);
    release(&l);
    return ok;
}

/* Copies the section's "key=value" entries, each ending in NUL, and one more NUL at the end. */
unsigned GetPrivateProfileSectionW(const WCHAR *wapp, WCHAR *out, unsigned size, const WCHAR *wfile)
{
    Lines l;
    unsigned used = 0;
    int s, truncated = 0;
    char *app, *file;
    if (size < 2)
        return 0;
    app = to_utf8(wapp);
    file = to_utf8(wfile);
    load(file, &l);
    if ((s = find_section(&l, app)) >= 0)
        for (int i = s + 1; i < section_end(&l, s) && !truncated; i++) {
            const char *t, *eq = strchr(l.line[i], '=');
            char *entry;
            size_t len = trimmed(l.line[i], strlen(l.line[i]), &t), n;
            if (len == 0 || *t == ';')
                continue;
            if (eq) {
                const char *v;
                size_t vlen = trimmed(eq + 1, strlen(eq + 1), &v);
                len = trimmed(t, eq - t, &t);
                asprintf(&entry, "%.*s=%.*s", (int)len, t, (int)vlen, v);
            } else
                entry = strndup(t, len);
            n = to_utf16(entry, NULL);
            if (!(truncated = used + n + 2 > size)) {
                to_utf16(entry, out + used);
                out[used + n] = 0;
                used += n + 1;
            }
            free(entry);
        }
    release(&l);
    free(app);
    free(file);
    out[used] = 0;
    if (truncated) {
        out[size - 2] = out[size - 1] = 0;
        return size - 2;
    }
    return used;
}

/* Replaces the section's entries with the given ones, separated by line breaks. */
unsigned WritePrivateProfileSectionW(const WCHAR *wapp, const WCHAR *wentries, const WCHAR *wfile)
{
    Lines l;
    char *app = to_utf8(wapp), *entries = to_utf8(wentries), *file = to_utf8(wfile);
    char *copy, *entry, *rest;
    int s, end, ok;
    load(file, &l);
    s = open_section(&l, app);
    for (end = section_end(&l, s); end > s + 1; end--)
        remove_line(&l, end - 1);
    rest = copy = strdup(entries ? entries : "");
    while ((entry = strsep(&rest, "\r\n")))
        if (*entry)
            add_line(&l, end++, entry);
    free(copy);
    ok = save(file, &l);
    release(&l);
    free(app);
    free(entries);
    free(file);
    return ok;
}
