/*
 * Stand-in for advapi32.dll's registry listing, for ValraBex's Reg.GetAllSubKeys and
 * Reg.GetAllValueNames on Mono/Linux. It reads Mono's own registry files: a folder per key, named
 * in lower case, with the key's values in values.xml. HKEY_CURRENT_USER lies under
 * ~/.mono/registry/CurrentUser, the other hives under /etc/mono/registry. Mono writes a key's
 * values.xml up to three seconds after a change, so a value shows here once it is on disk.
 * Handles and pointers are Integer on the VB side, so they are int here.
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define ERROR_NO_MORE_ITEMS 259
#define MAX_KEYS 256
#define FIRST_HANDLE 0x1000

static char *opened[MAX_KEYS];

/* The folder of a predefined hive or of a key opened here, or NULL. */
static const char *key_folder(unsigned int hkey, char *buf, size_t size)
{
    static const char *hives[] = { "ClassesRoot", "CurrentUser", "LocalMachine", "Users", NULL, "CurrentConfig", "DynData" };
    if (hkey >= 0x80000000u && hkey <= 0x80000006u && hives[hkey - 0x80000000u]) {
        if (hkey == 0x80000001u)
            snprintf(buf, size, "%s/.mono/registry/CurrentUser", getenv("HOME"));
        else
            snprintf(buf, size, "/etc/mono/registry/%s", hives[hkey - 0x80000000u]);
        return buf;
    }
    if (hkey >= FIRST_HANDLE && hkey < FIRST_HANDLE + MAX_KEYS)
        return opened[hkey - FIRST_HANDLE];
    return NULL;
}

int RegOpenKeyExA(unsigned int hkey, const char *subkey, int options, int access, unsigned int *result)
{
    char buf[4096], *path;
    const char *folder = key_folder(hkey, buf, sizeof buf);
    struct stat st;
    if (!folder)
        return ERROR_INVALID_HANDLE;
    asprintf(&path, "%s/%s", folder, subkey ? subkey : "");
    for (char *c = path + strlen(folder); *c; c++)
        *c = *c == '\\' ? '/' : tolower((unsigned char)*c);
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode)) {
        free(path);
        return ERROR_FILE_NOT_FOUND;
    }
    for (int i = 0; i < MAX_KEYS; i++)
        if (!opened[i]) {
            opened[i] = path;
            *result = FIRST_HANDLE + i;
            return ERROR_SUCCESS;
        }
    free(path);
    return ERROR_FILE_NOT_FOUND;
}

int RegCloseKey(unsigned int hkey)
{
    if (hkey >= FIRST_HANDLE && hkey < FIRST_HANDLE + MAX_KEYS && opened[hkey - FIRST_HANDLE]) {
        free(opened[hkey - FIRST_HANDLE]);
        opened[hkey - FIRST_HANDLE] = NULL;
    }
    return ERROR_SUCCESS;
}

static int by_name(const void *a, const void *b)
{
    return strcmp(*(char *const *)a, *(char *const *)b);
}

/* The key's subkey names, sorted, or its value names in file order; returns how many. */
static int list_names(const char *folder, int values, char ***names)
{
    int n = 0;
    *names = NULL;
    if (!values) {
        DIR *d = opendir(folder);
        struct dirent *e;
        char *path;
        struct stat st;
        while (d && (e = readdir(d))) {
            asprintf(&path, "%s/%s", folder, e->d_name);
            if (e->d_name[0] != '.' && stat(path, &st) == 0 && S_ISDIR(st.st_mode)) {
                *names = realloc(*names, (n + 1) * sizeof(char *));
                (*names)[n++] = strdup(e->d_name);
            }
            free(path);
        }
        if (d)
            closedir(d);
        qsort(*names, n, sizeof(char *), by_name);
    } else {
        char *path, *xml = NULL, *p;
        size_t size = 0;
        FILE *f;
        asprintf(&path, "%s/values.xml", folder);
        f = fopen(path, "rb");
        free(path);
        if (!f)
            return 0;
        getdelim(&xml, &size, 0, f);
        fclose(f);
        for (p = xml; p && (p = strstr(p, "<value name=\"")); ) {
            char *end = strchr(p += 13, '"'), *name = strndup(p, end ? end - p : 0), *out = name;
            static const char *entities[][2] = { { "&amp;", "&" }, { "&lt;", "<" }, { "&gt;", ">" }, { "&quot;", "\"" }, { "&apos;", "'" } };
            for (char *in = name; *in; ) {
                int k = 0;
                while (k < 5 && strncmp(in, entities[k][0], strlen(entities[k][0])) != 0)
                    k++;
                *out++ = k < 5 ? *entities[k][1] : *in;
                in += k < 5 ? strlen(entities[k][0]) : 1;
            }
            *out = 0;
            *names = realloc(*names, (n + 1) * sizeof(char *));
            (*names)[n++] = name;
        }
        free(xml);
    }
    return n;
}

static void free_names(char **names, int n)
{
    while (n > 0)
        free(names[--n]);
    free(names);
}

static int utf8_chars(const char *s)
{
    int n = 0;
    for (; *s; s++)
        n += (*s & 0xC0) != 0x80;
    return n;
}

/* Copies name number index into out (size bytes with the NUL); *copied gets its characters. */
static int enum_name(unsigned int hkey, int values, int index, char *out, int size, int *copied)
{
    char buf[4096], **names;
    const char *folder = key_folder(hkey, buf, sizeof buf);
    int n, rc = ERROR_SUCCESS;
    if (!folder)
        return ERROR_INVALID_HANDLE;
    n = list_names(folder, values, &names);
    if (index < 0 || index >= n)
        rc = ERROR_NO_MORE_ITEMS;
    else if ((int)strlen(names[index]) + 1 > size)
        rc = ERROR_MORE_DATA;
    else {
        strcpy(out, names[index]);
        if (copied)
            *copied = utf8_chars(names[index]);
    }
    free_names(names, n);
    return rc;
}

int RegEnumKeyA(unsigned int hkey, int index, char *name, int size)
{
    return enum_name(hkey, 0, index, name, size, NULL);
}

int RegEnumValueA(unsigned int hkey, int index, char *name, int *size, int reserved, int type, int data, int datasize)
{
    return enum_name(hkey, 1, index, name, *size, size);
}

static int longest(char **names, int n)
{
    int max = 0;
    for (int i = 0; i < n; i++)
        if ((int)strlen(names[i]) > max)
            max = strlen(names[i]);
    return max;
}

int RegQueryInfoKeyA(unsigned int hkey, char *cls, int *clslen, int reserved, int *subkeys, int *maxsubkeylen,
                     int *maxclasslen, int *values, int *maxvaluenamelen, int *maxvaluelen, int *securitylen,
                     long long *lastwrite)
{
    char buf[4096], **keys, **names;
    const char *folder = key_folder(hkey, buf, sizeof buf);
    struct stat st;
    int nkeys, nvalues;
    if (!folder)
        return ERROR_INVALID_HANDLE;
    nkeys = list_names(folder, 0, &keys);
    nvalues = list_names(folder, 1, &names);
    int *zeros[] = { clslen, maxclasslen, maxvaluelen, securitylen };
    for (int i = 0; i < 4; i++)
        if (zeros[i])
            *zeros[i] = 0;
    /* A FILETIME: 100-nanosecond steps since 1601, here the key folder's last change. */
    if (lastwrite)
        *lastwrite = stat(folder, &st) == 0 ? (st.st_mtime + 11644473600LL) * 10000000LL : 0;
    if (subkeys)
        *subkeys = nkeys;
    if (maxsubkeylen)
        *maxsubkeylen = longest(keys, nkeys);
    if (values)
        *values = nvalues;
    if (maxvaluenamelen)
        *maxvaluenamelen = longest(names, nvalues);
    free_names(keys, nkeys);
    free_names(names, nvalues);
    return ERROR_SUCCESS;
}
