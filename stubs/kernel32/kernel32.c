/* Stands in for the Windows profile (INI) calls of kernel32, GetPrivateProfileStringA and
   WritePrivateProfileStringA, which the plug-in declares from "kernel32". Mono on Linux finds
   this library as libkernel32.so beside the plug-in. Sections and keys match case-insensitively. */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* The name of a "[section]" line (cut in place), or NULL for any other line. */
static char *section_of(char *line)
{
    char *e;
    line = trim(line);
    if (*line != '[' || !(e = strchr(line, ']'))) return NULL;
    *e = 0;
    return trim(line + 1);
}

/* The key of a "key=value" line (cut in place) with its value, or NULL for any other line. */
static char *key_of(char *line, char **value)
{
    char *eq = strchr(line, '=');
    if (!eq) return NULL;
    *eq = 0;
    *value = trim(eq + 1);
    return trim(line);
}

/* Copies the key's value, or the default when the file, section or key is missing, into buf:
   at most size-1 characters and a NUL. Returns the number of characters copied. */
int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buf, int size, const char *file)
{
    FILE *f = section && key && file ? fopen(file, "r") : NULL;
    char *line = NULL, *sec, *k, *v;
    const char *found = def ? def : "";
    size_t cap = 0;
    int in = 0, n = 0;
    while (f && getline(&line, &cap, f) > 0) {
        if ((sec = section_of(line))) in = !strcasecmp(sec, section);
        else if (in && (k = key_of(line, &v)) && !strcasecmp(k, key)) { found = v; break; }
    }
    if (size > 0) {
        n = strlen(found) < (size_t)size ? (int)strlen(found) : size - 1;
        memcpy(buf, found, n);
        buf[n] = 0;
    }
    free(line);
    if (f) fclose(f);
    return n;
}

/* Sets key=value in the section, creating the file, section or key as needed, or replacing the
   value; a NULL value deletes the key, a NULL key the whole section. Returns 1, or 0 on failure.
   The result is long because the plug-in declares it as a 64-bit Long. */
long WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                                const char *file)
{
    FILE *f, *m;
    char *line = NULL, *text = NULL, *c, *sec, *k, *v;
    size_t cap = 0, len = 0;
    int in = 0, done = !key || !value, skip;
    if (!section || !file) return 0;
    f = fopen(file, "r");
    m = open_memstream(&text, &len);
    while (f && getline(&line, &cap, f) > 0) {
        c = strdup(line);
        skip = 0;
        if ((sec = section_of(c))) {
            if (in && !done) { fprintf(m, "%s=%s\n", key, value); done = 1; }
            in = !strcasecmp(sec, section);
            skip = in && !key;
        } else if (in) {
            skip = !key || ((k = key_of(c, &v)) && !strcasecmp(k, key));
            if (skip && !done) { fprintf(m, "%s=%s\n", key, value); done = 1; }
        }
        free(c);
        if (!skip) { fputs(line, m); if (line[strlen(line) - 1] != '\n') fputc('\n', m); }
    }
    if (!done) {
        if (!in) fprintf(m, "[%s]\n", section);
        fprintf(m, "%s=%s\n", key, value);
    }
    fclose(m);
    free(line);
    if (f) fclose(f);
    f = fopen(file, "w");
    if (f) { fwrite(text, 1, len, f); fclose(f); }
    free(text);
    return f != NULL;
}
