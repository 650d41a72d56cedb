/* Stand-in for Windows' kernel32 INI functions GetPrivateProfileStringA and
   WritePrivateProfileStringA, which Mono does not have. The build compiles it as libkernel32.so
   beside ElneVan.exe, where Mono finds it for `Lib "kernel32"`. Sections and keys match without
   regard to case; "\" in a file name is taken as "/". */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *unix_path(const char *name)
{
    char *path = strdup(name), *p;
    for (p = path; *p; p++)
        if (*p == '\\') *p = '/';
    return path;
}

/* The file's lines, without their line ends; NULL lines mark the end. */
static char **read_lines(const char *name, int *count)
{
    char *path = unix_path(name), line[4096];
    FILE *f = fopen(path, "r");
    char **lines = malloc(sizeof(char *));
    *count = 0;
    free(path);
    while (f && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        lines = realloc(lines, sizeof(char *) * (*count + 2));
        lines[(*count)++] = strdup(line);
    }
    if (f) fclose(f);
    lines[*count] = NULL;
    return lines;
}

static void free_lines(char **lines)
{
    char **l;
    for (l = lines; *l; l++) free(*l);
    free(lines);
}

/* Start and length of s without the blanks at its ends. */
static const char *trimmed(const char *s, size_t len, size_t *out)
{
    while (len && isspace((unsigned char)*s)) s++, len--;
    while (len && isspace((unsigned char)s[len - 1])) len--;
    *out = len;
    return s;
}

static int same(const char *a, size_t alen, const char *b)
{
    return alen == strlen(b) && strncasecmp(a, b, alen) == 0;
}

/* 1 when line is the header of section, 0 when it is another header, -1 when no header. */
static int is_section(const char *line, const char *section)
{
    size_t len;
    const char *s = trimmed(line, strlen(line), &len), *close;
    if (len == 0 || *s != '[' || !(close = memchr(s, ']', len))) return -1;
    s = trimmed(s + 1, close - s - 1, &len);
    return same(s, len, section);
}

/* The value of key when line is "key=value", else NULL. */
static const char *key_value(const char *line, const char *key, size_t *vlen)
{
    const char *eq = strchr(line, '=');
    size_t len;
    const char *k;
    if (!eq) return NULL;
    k = trimmed(line, eq - line, &len);
    if (!same(k, len, key)) return NULL;
    return trimmed(eq + 1, strlen(eq + 1), vlen);
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    int count, inside = 0;
    char **lines = read_lines(file, &count), **l;
    const char *value = def ? def : "", *v;
    size_t vlen = strlen(value), n;
    for (l = lines; *l; l++) {
        int header = is_section(*l, section);
        if (header >= 0) inside = header;
        else if (inside && (v = key_value(*l, key, &n))) {
            value = v, vlen = n;
            break;
        }
    }
    if (size <= 0) {
        free_lines(lines);
        return 0;
    }
    if (vlen > (size_t)size - 1) vlen = size - 1;
    memcpy(buffer, value, vlen);
    buffer[vlen] = 0;
    free_lines(lines);
    return (int)vlen;
}

/* Replaces the key in its section, or adds it at the section's end, or adds the section; a
   NULL value removes the key. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    int count, inside = 0, found = 0, end = -1, i;
    char **lines = read_lines(file, &count), *path = unix_path(file);
    size_t n;
    FILE *f;
    for (i = 0; i < count; i++) {
        int header = is_section(lines[i], section);
        if (header >= 0) inside = header;
        if (header == 1) end = i;
        if (inside && header < 0 && lines[i][0]) end = i;
        if (inside && header < 0 && key_value(lines[i], key, &n)) {
            found = 1;
            end = i;
            break;
        }
    }
    f = fopen(path, "w");
    free(path);
    if (!f) {
        free_lines(lines);
        return 0;
    }
    for (i = 0; i < count; i++) {
        if (!(found && i == end)) fprintf(f, "%s\n", lines[i]);
        if (i == end && value) fprintf(f, "%s=%s\n", key, value);
    }
    if (end < 0 && value) fprintf(f, "[%s]\n%s=%s\n", section, key, value);
    fclose(f);
    free_lines(lines);
    return 1;
}
