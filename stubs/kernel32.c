/* Stand-in for Windows' kernel32.dll: only the INI calls that Wordfunc declares
   (GetPrivateProfileStringA, WritePrivateProfileStringA), on real INI files.
   Mono loads this as libkernel32.so from the program's folder. */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* The program builds the path as folder & "\" & file & ".ini", so '\' separates folders. */
static char *unix_path(const char *path)
{
    char *copy = strdup(path), *c;
    for (c = copy; *c; c++) if (*c == '\\') *c = '/';
    return copy;
}

static char *read_all(const char *path)
{
    FILE *file = fopen(path, "rb");
    char *text;
    long size;
    if (!file) return NULL;
    fseek(file, 0, SEEK_END);
    size = ftell(file);
    rewind(file);
    text = malloc(size + 1);
    text[fread(text, 1, size, file)] = 0;
    fclose(file);
    return text;
}

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s)) s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1])) *--end = 0;
    return s;
}

/* Reads one line: a section header gives 1 and its name in *name; a "key=value" line gives 2,
   the key in *name and the value in *value; anything else gives 0. */
static int parse(char *line, char **name, char **value)
{
    char *t = trim(line), *mark;
    if (*t == '[') {
        if ((mark = strchr(t, ']'))) *mark = 0;
        *name = trim(t + 1);
        return 1;
    }
    if (!(mark = strchr(t, '='))) return 0;
    *mark = 0;
    *name = trim(t);
    *value = trim(mark + 1);
    return 2;
}

/* Copies the key's value, or the default when it is missing, and returns the count copied. */
int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    char *path = unix_path(file), *text = read_all(path), *line, *rest, *name, *value;
    const char *found = NULL;
    int in = 0, kind, count;
    for (line = text ? strtok_r(text, "\r\n", &rest) : NULL; line && !found;
         line = strtok_r(NULL, "\r\n", &rest)) {
        kind = parse(line, &name, &value);
        if (kind == 1) in = !strcasecmp(name, section);
        else if (kind == 2 && in && !strcasecmp(name, key)) found = value;
    }
    if (!found) found = def ? def : "";
    count = size > 0 ? (int)strlen(found) : 0;
    if (count > size - 1) count = size - 1;
    if (size > 0) {
        memcpy(buffer, found, count);
        buffer[count] = 0;
    }
    free(text);
    free(path);
    return count;
}

/* Sets the key in the section, adding either where missing; a NULL key deletes the section. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *string, const char *file)
{
    char *path = unix_path(file), *text = read_all(path), *p, *line, *name, *value;
    FILE *out = section ? fopen(path, "wb") : NULL;
    int in = 0, done = !key || !string, kind;
    size_t length;
    for (p = text; out && p && *p; p += strspn(p, "\r\n")) {
        length = strcspn(p, "\r\n");
        line = strndup(p, length);
        kind = parse(line, &name, &value);
        if (kind == 1) {
            if (in && !done) done = fprintf(out, "%s=%s\r\n", key, string) > 0;
            in = !strcasecmp(name, section);
        }
        if (!(in && (!key || (kind == 2 && !strcasecmp(name, key))))) fprintf(out, "%.*s\r\n", (int)length, p);
        else if (kind == 2 && !done) done = fprintf(out, "%s=%s\r\n", key, string) > 0;
        free(line);
        p += length;
    }
    if (out && !done) {
        if (!in) fprintf(out, "[%s]\r\n", section);
        fprintf(out, "%s=%s\r\n", key, string);
    }
    free(text);
    free(path);
    return out && !fclose(out);
}
