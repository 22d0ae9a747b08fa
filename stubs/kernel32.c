/* Stand-in for KERNEL32.DLL under Mono: the two profile-string calls that ini.vb declares
   (GetPrivateProfileStringA, WritePrivateProfileStringA), built as libKERNEL32.so. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

/* The program joins file names with "\" (strPath); they are mapped to "/" as MONO_IOMAP does. */
static void unix_path(const char *in, char *out, size_t n)
{
    size_t i;
    for (i = 0; in[i] && i + 1 < n; i++)
        out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

/* The whole file, or NULL when it cannot be read. */
static char *load(const char *path)
{
    FILE *f = fopen(path, "rb");
    char *s;
    long n;
    if (!f)
        return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    s = malloc(n + 1);
    n = (long)fread(s, 1, n, f);
    s[n] = 0;
    fclose(f);
    return s;
}

/* Cuts the spaces, tabs and CR around s in place. */
static char *trim(char *s)
{
    char *e;
    while (*s == ' ' || *s == '\t')
        s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1]))
        *--e = 0;
    return s;
}

/* Walks the lines of text. For each line it tells whether the line lies in section app and, when
   the line is key=value there, whether the key is key. Returns the start of the key's line and
   sets *value (trimmed copy into vbuf), *sect_end to the end of the section's last non-empty line. */
static char *find(char *text, const char *app, const char *key, char *vbuf, size_t vn, char **sect_end)
{
    char line[4096], *p = text, *hit = NULL;
    int in_app = 0;
    *sect_end = NULL;
    while (*p) {
        char *nl = strchr(p, '\n'), *t, *eq;
        size_t len = nl ? (size_t)(nl - p) : strlen(p);
        if (len >= sizeof line)
            len = sizeof line - 1;
        memcpy(line, p, len);
        line[len] = 0;
        t = trim(line);
        if (*t == '[') {
            char *close = strchr(t, ']');
            if (close)
                *close = 0;
            in_app = strcasecmp(trim(t + 1), app) == 0;
            if (in_app)
                *sect_end = nl ? nl + 1 : p + len;
        } else if (in_app && *t) {
            *sect_end = nl ? nl + 1 : p + len;
            eq = strchr(t, '=');
            if (eq && !hit) {
                *eq = 0;
                if (strcasecmp(trim(t), key) == 0) {
                    hit = p;
                    snprintf(vbuf, vn, "%s", trim(eq + 1));
                }
            }
        }
        p = nl ? nl + 1 : p + len;
    }
    return hit;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *ret, int size, const char *file)
{
    char path[4096], value[4096], *end, *text;
    size_t n;
    if (size <= 0)
        return 0;
    unix_path(file, path, sizeof path);
    snprintf(value, sizeof value, "%s", def ? def : "");
    text = load(path);
    if (text) {
        find(text, app, key, value, sizeof value, &end);
        free(text);
    }
    n = strlen(value);
    if (n > (size_t)size - 1)
        n = size - 1;
    memcpy(ret, value, n);
    ret[n] = 0;
    return (int)n;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    char path[4096], old[4096], *text, *end, *hit, *rest;
    FILE *f;
    unix_path(file, path, sizeof path);
    text = load(path);
    if (!text)
        text = calloc(1, 1);
    hit = find(text, app, key, old, sizeof old, &end);
    f = fopen(path, "wb");
    if (!f) {
        free(text);
        return 0;
    }
    if (hit) {
        /* The key's line is replaced, or dropped for a NULL value. */
        rest = strchr(hit, '\n');
        fwrite(text, 1, hit - text, f);
        if (value)
            fprintf(f, "%s=%s\n", key, value);
        if (rest)
            fputs(rest + 1, f);
    } else if (value && end) {
        /* A new key goes after the section's last line. */
        fwrite(text, 1, end - text, f);
        if (end > text && end[-1] != '\n')
            fputc('\n', f);
        fprintf(f, "%s=%s\n", key, value);
        fputs(end, f);
    } else {
        fputs(text, f);
        if (value) {
            if (*text && text[strlen(text) - 1] != '\n')
                fputc('\n', f);
            fprintf(f, "[%s]\n%s=%s\n", app, key, value);
        }
    }
    fclose(f);
    free(text);
    return 1;
}
