/*
 * Stand-in for this machine: the two kernel32 calls the programs declare
 * (GetPrivateProfileStringA, WritePrivateProfileStringA), kernel32 being a Windows
 * library. Reads and writes a real INI file ([section] / key=value lines); section and
 * key names match without regard to case, and '\' in the file path is taken as '/'.
 * Mono loads it as libkernel32.so (see build.sh).
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *unix_path(const char *p)
{
    char *s = strdup(p ? p : ""), *c;
    for (c = s; *c; c++)
        if (*c == '\\') *c = '/';
    return s;
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Whether a trimmed line opens the named section. */
static int is_section(char *line, const char *app)
{
    size_t n = strlen(line);
    if (n < 2 || line[0] != '[' || line[n - 1] != ']') return 0;
    line[n - 1] = 0;
    n = strcasecmp(trim(line + 1), app) == 0;
    return (int)n;
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *ret, unsigned int size, const char *file)
{
    char line[4096], *path = unix_path(file), *eq;
    const char *found = def ? def : "";
    char value[4096];
    int in = 0;
    FILE *f = fopen(path, "r");
    free(path);
    if (f && app && key) {
        while (fgets(line, sizeof line, f)) {
            char *t = trim(line);
            if (*t == '[') { in = is_section(t, app); continue; }
            if (!in || !(eq = strchr(t, '='))) continue;
            *eq = 0;
            if (strcasecmp(trim(t), key) == 0) {
                snprintf(value, sizeof value, "%s", trim(eq + 1));
                found = value;
                break;
            }
        }
    }
    if (f) fclose(f);
    if (!ret || size == 0) return 0;
    strncpy(ret, found, size - 1);
    ret[size - 1] = 0;
    return (unsigned int)strlen(ret);
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *val, const char *file)
{
    char *path = unix_path(file), *out = NULL, line[4096], copy[4096];
    size_t len = 0;
    int in = 0, done = 0;
    FILE *f = fopen(path, "r"), *o = open_memstream(&out, &len);
    if (!app || !key || !o) { free(path); if (f) fclose(f); return 0; }
    if (f) {
        while (fgets(line, sizeof line, f)) {
            char *t, *eq;
            snprintf(copy, sizeof copy, "%s", line);
            t = trim(copy);
            if (*t == '[') {
                if (in && !done) { if (val) fprintf(o, "%s=%s\n", key, val); done = 1; }
                in = is_section(t, app);
            } else if (in && !done && (eq = strchr(t, '='))) {
                *eq = 0;
                if (strcasecmp(trim(t), key) == 0) {
                    if (val) fprintf(o, "%s=%s\n", key, val);
                    done = 1;
                    continue;
                }
            }
            fputs(line, o);
            if (line[strlen(line) - 1] != '\n') fputc('\n', o);
        }
        fclose(f);
    }
    if (!done && val) {
        if (!in) fprintf(o, "[%s]\n", app);
        fprintf(o, "%s=%s\n", key, val);
    }
    fclose(o);
    f = fopen(path, "w");
    free(path);
    if (!f) { free(out); return 0; }
    fwrite(out, 1, len, f);
    fclose(f);
    free(out);
    return 1;
}
