/*
 * Stand-in for Windows's kernel32 INI-file calls (GetPrivateProfileStringA and
 * WritePrivateProfileStringA), which modGL.vb declares and modDB.vb calls at every database
 * open. Mono has no kernel32; ValvoRio.dll.config maps "kernel32" to this library.
 * The INI file is really read and written; backslashes in its name become slashes.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <ctype.h>

#define MAXLINES 4096
#define LINELEN 1024

static void unix_path(const char *in, char *out, size_t n)
{
    size_t i;
    for (i = 0; in[i] && i + 1 < n; i++)
        out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the file into lines; returns their count. */
static int read_lines(const char *file, char lines[][LINELEN])
{
    char path[LINELEN];
    FILE *f;
    int n = 0;
    unix_path(file, path, sizeof path);
    f = fopen(path, "r");
    if (!f) return 0;
    while (n < MAXLINES && fgets(lines[n], LINELEN, f)) {
        lines[n][strcspn(lines[n], "\r\n")] = 0;
        n++;
    }
    fclose(f);
    return n;
}

/* Section header test: "[name]" compared without case. */
static int is_section(const char *line, const char *name)
{
    char buf[LINELEN], *t;
    strncpy(buf, line, LINELEN - 1);
    buf[LINELEN - 1] = 0;
    t = trim(buf);
    if (t[0] != '[') return 0;
    if (!name) return 1;
    t[strcspn(t, "]")] = 0;
    return strcasecmp(t + 1, name) == 0;
}

/* Key test: "key=value"; returns the value or NULL. */
static char *key_value(char *line, const char *key)
{
    char buf[LINELEN];
    char *eq = strchr(line, '=');
    if (!eq) return NULL;
    memcpy(buf, line, eq - line);
    buf[eq - line] = 0;
    return strcasecmp(trim(buf), key) == 0 ? eq + 1 : NULL;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *ret, int size, const char *file)
{
    static char lines[MAXLINES][LINELEN];
    int n = read_lines(file, lines), i, in = 0;
    const char *val = def ? def : "";
    char *v;
    for (i = 0; i < n; i++) {
        if (is_section(lines[i], NULL)) { in = is_section(lines[i], section); continue; }
        if (in && key && (v = key_value(lines[i], key))) { val = trim(v); break; }
    }
    if (size <= 0) return 0;
    strncpy(ret, val, size - 1);
    ret[size - 1] = 0;
    return (int)strlen(ret);
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    static char lines[MAXLINES][LINELEN];
    char path[LINELEN];
    int n = read_lines(file, lines), i, in = 0, found = 0, end = -1, start = -1;
    FILE *f;
    if (!section) return 0;
    for (i = 0; i < n; i++) {
        if (is_section(lines[i], NULL)) {
            if (in) end = i;
            in = is_section(lines[i], section);
            if (in) { start = i; end = n; }
            continue;
        }
        if (in && key && key_value(lines[i], key)) { found = i; break; }
    }
    unix_path(file, path, sizeof path);
    f = fopen(path, "w");
    if (!f) return 0;
    for (i = 0; i < n; i++) {
        if (!key && start >= 0 && i >= start && i < end) continue;   /* delete the section */
        if (found && i == found) {
            if (value) fprintf(f, "%s=%s\n", key, value);          /* NULL value: delete */
            continue;
        }
        fprintf(f, "%s\n", lines[i]);
        if (!found && key && value && start >= 0 && i == (end > start ? end : n) - 1)
            fprintf(f, "%s=%s\n", key, value);
    }
    if (start < 0 && key && value)
        fprintf(f, "[%s]\n%s=%s\n", section, key, value);
    fclose(f);
    return 1;
}
