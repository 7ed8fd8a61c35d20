/*
 * Stand-in for the two INI functions of the Windows DLL kernel32 that
 * BRAROZO.Common.IniFile imports: WritePrivateProfileString and
 * GetPrivateProfileString. Built with gcc into libkernel32.so beside the
 * assemblies, where Mono finds it for DllImport("kernel32").
 * Section and key names compare without regard to case, as on Windows.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

/* The line without its surrounding blanks and line end, in place. */
static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s)) s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1])) *--end = '\0';
    return s;
}

/* 1 when the line is "[section]" for this section. */
static int is_section(const char *line, const char *section, int *any_section)
{
    size_t n = strlen(line);
    *any_section = n >= 2 && line[0] == '[' && line[n - 1] == ']';
    return *any_section && n - 2 == strlen(section) && strncasecmp(line + 1, section, n - 2) == 0;
}

/* The value when the line is "key=value" for this key, else NULL. */
static char *key_value(char *line, const char *key)
{
    char *eq = strchr(line, '=');
    char saved;
    int same;
    if (!eq) return NULL;
    saved = *eq;
    *eq = '\0';
    same = strcasecmp(trim(line), key) == 0;
    *eq = saved;
    return same ? trim(eq + 1) : NULL;
}

static char *read_all(const char *path)
{
    FILE *f = fopen(path, "rb");
    long size;
    char *text;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = malloc(size + 1);
    size = (long)fread(text, 1, size, f);
    text[size] = '\0';
    fclose(f);
    return text;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *buffer, int size, const char *path)
{
    const char *found = def ? def : "";
    char *text = read_all(path), *line, *next, *value;
    int in_section = 0, any, n;

    for (line = text; line && *line; line = next) {
        next = strchr(line, '\n');
        if (next) *next++ = '\0'; else next = line + strlen(line);
        line = trim(line);
        if (is_section(line, section, &any)) in_section = 1;
        else if (any) in_section = 0;
        else if (in_section && (value = key_value(line, key)) != NULL) { found = value; break; }
    }
    if (size <= 0) { free(text); return 0; }
    n = (int)strlen(found);
    if (n > size - 1) n = size - 1;
    memcpy(buffer, found, n);
    buffer[n] = '\0';
    free(text);
    return n;
}

long WritePrivateProfileString(const char *section, const char *key, const char *value, const char *path)
{
    char *text = read_all(path), *line, *next, *copy;
    FILE *out;
    int in_section = 0, section_seen = 0, written = 0, any;

    out = fopen(path, "wb");
    if (!out) { free(text); return 0; }
    for (line = text; line && *line; line = next) {
        next = strchr(line, '\n');
        if (next) *next++ = '\0'; else next = line + strlen(line);
        copy = strdup(line);
        if (is_section(trim(copy), section, &any)) { in_section = section_seen = 1; }
        else if (any) {
            if (in_section && !written) { fprintf(out, "%s=%s\n", key, value); written = 1; }
            in_section = 0;
        }
        else if (in_section && !written && key_value(copy, key)) {
            fprintf(out, "%s=%s\n", key, value);
            written = 1;
            free(copy);
            continue;
        }
        free(copy);
        fprintf(out, "%s\n", line);
    }
    if (!written) {
        if (!section_seen) fprintf(out, "[%s]\n", section);
        fprintf(out, "%s=%s\n", key, value);
    }
    fclose(out);
    free(text);
    return 1;
}
