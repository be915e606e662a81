/* Stand-in for Windows' kernel32.dll, which this machine lacks: the two INI calls that SubModule
   declares, GetPrivateProfileStringA and WritePrivateProfileStringA, reading and writing real INI
   files. Sections and keys match without regard to case; "\" in a file name is taken as "/". */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

static char *unix_path(const char *name)
{
    char *path = strdup(name), *c;
    for (c = path; *c; c++)
        if (*c == '\\') *c = '/';
    return path;
}

static char *trim(char *s)
{
    char *end = s + strlen(s);
    while (isspace((unsigned char)*s)) s++;
    while (end > s && isspace((unsigned char)end[-1])) *--end = 0;
    return s;
}

/* -1 when the line is no section header, else whether it names the section. */
static int section_match(const char *line, const char *section)
{
    char copy[1024], *s, *close;
    snprintf(copy, sizeof copy, "%s", line);
    s = trim(copy);
    if (*s != '[' || !(close = strchr(s, ']'))) return -1;
    *close = 0;
    return strcasecmp(trim(s + 1), section) == 0;
}

/* The value when the line is "key=value" for this key, else NULL; it points into the line. */
static char *key_value(char *line, const char *key)
{
    char *eq = strchr(line, '=');
    if (!eq) return NULL;
    *eq = 0;
    if (strcasecmp(trim(line), key) != 0) { *eq = '='; return NULL; }
    return trim(eq + 1);
}

long GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                              char *buffer, long size, const char *file_name)
{
    char *path = unix_path(file_name), line[1024], *value = NULL;
    const char *result = def ? def : "";
    FILE *f = fopen(path, "r");
    int in_section = 0, m;
    long n;
    free(path);
    while (f && fgets(line, sizeof line, f)) {
        if ((m = section_match(line, section)) >= 0) in_section = m;
        else if (in_section && (value = key_value(line, key))) { result = value; break; }
    }
    if (f) fclose(f);
    if (size <= 0) return 0;
    n = (long)strlen(result);
    if (n > size - 1) n = size - 1;
    memcpy(buffer, result, n);
    buffer[n] = 0;
    return n;
}

long WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                                const char *file_name)
{
    char *path = unix_path(file_name), line[1024], copy[1024];
    char *text = NULL;
    size_t length = 0;
    FILE *f = fopen(path, "r"), *mem = open_memstream(&text, &length);
    int in_section = 0, done = 0, m;
    while (f && fgets(line, sizeof line, f)) {
        snprintf(copy, sizeof copy, "%s", line);
        if ((m = section_match(line, section)) >= 0) {
            if (in_section && !done) { fprintf(mem, "%s=%s\n", key, value); done = 1; }
            in_section = m;
        } else if (in_section && !done && key_value(copy, key)) {
            fprintf(mem, "%s=%s\n", key, value);
            done = 1;
            continue;
        }
        fputs(line, mem);
    }
    if (f) fclose(f);
    if (!done) {
        if (!in_section) fprintf(mem, "[%s]\n", section);
        fprintf(mem, "%s=%s\n", key, value);
    }
    fclose(mem);
    f = fopen(path, "w");
    free(path);
    if (f) { fwrite(text, 1, length, f); fclose(f); }
    free(text);
    return f != NULL;
}
