/*
 * Stand-in for the two Windows kernel32 calls that basNetKyoutu7 declares:
 * GetPrivateProfileStringA and WritePrivateProfileStringA, which read and write
 * [Section] key=value .ini files. Built into libkernel32.so, Mono finds it under the
 * name kernel32 on LD_LIBRARY_PATH, so the Declare lines stay as they are.
 * Mono hands the strings over as UTF-8; the .ini path arrives with backslashes.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_LINES 4096

/* The path with its backslashes turned into slashes. */
static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

/* Cuts blanks (and a line's \r) from both ends, in place. */
static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = '\0';
    return s;
}

/* Reads the file into lines; returns their count (0 when it is missing). */
static int read_lines(const char *path, char **lines)
{
    char buf[4096];
    int n = 0;
    FILE *f = fopen(path, "r");
    if (!f) return 0;
    while (n < MAX_LINES && fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = '\0';
        lines[n++] = strdup(buf);
    }
    fclose(f);
    return n;
}

/* The section name when the line is a [Section] header, else NULL; the line is cut. */
static char *section_of(char *line)
{
    char *s = trim(line), *e;
    if (*s != '[' || !(e = strchr(s, ']'))) return NULL;
    *e = '\0';
    return trim(s + 1);
}

/* The value when the line is key=value for this key, else NULL; the line is cut. */
static char *value_of(char *line, const char *key)
{
    char *eq = strchr(line, '=');
    if (!eq) return NULL;
    *eq = '\0';
    return strcasecmp(trim(line), key) == 0 ? trim(eq + 1) : NULL;
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *buf, unsigned int size, const char *file)
{
    char *lines[MAX_LINES], *path = unix_path(file), *found = NULL, *val, *sec;
    char work[4096], defbuf[4096];
    int n = read_lines(path, lines), in = 0, i;
    size_t len;

    for (i = 0; i < n && !found; i++) {
        strcpy(work, lines[i]);
        if ((sec = section_of(work)) != NULL)
            in = strcasecmp(sec, app) == 0;
        else if (in)
            found = value_of(strcpy(work, lines[i]), key);
    }
    if (found) {
        len = strlen(found);
        if (len >= 2 && (found[0] == '"' || found[0] == '\'') && found[len - 1] == found[0]) {
            found[len - 1] = '\0';
            found++;
        }
        val = found;
    } else {
        snprintf(defbuf, sizeof defbuf, "%s", def ? def : "");
        val = trim(defbuf);
    }

    for (i = 0; i < n; i++) free(lines[i]);
    free(path);
    if (!buf || size == 0) return 0;
    len = strlen(val);
    if (len > size - 1) len = size - 1;
    memcpy(buf, val, len);
    buf[len] = '\0';
    return (unsigned int)len;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *str,
                               const char *file)
{
    char *lines[MAX_LINES], *path = unix_path(file), *sec;
    int n, in = 0, done = 0, i;
    FILE *f;

    if (!app) { free(path); return 0; }
    n = read_lines(path, lines);
    f = fopen(path, "w");
    free(path);
    if (!f) return 0;

    for (i = 0; i < n; i++) {
        char work[4096];
        strcpy(work, lines[i]);
        if ((sec = section_of(work)) != NULL) {
            /* Leaving the section without having met the key: it is added at its end. */
            if (in && !done && key && str) fprintf(f, "%s=%s\r\n", key, str);
            if (in) done = 1;
            in = strcasecmp(sec, app) == 0;
            if (in && !key) continue;           /* no key: the whole section goes */
        } else if (in && !key) {
            continue;
        } else if (in && !done && value_of(strcpy(work, lines[i]), key)) {
            done = 1;
            if (str) fprintf(f, "%s=%s\r\n", key, str);   /* no value: the key goes */
            continue;
        }
        fprintf(f, "%s\r\n", lines[i]);
    }
    if (!done && key && str) {
        if (!in) fprintf(f, "[%s]\r\n", app);
        fprintf(f, "%s=%s\r\n", key, str);
    }
    for (i = 0; i < n; i++) free(lines[i]);
    return fclose(f) == 0;
}
