/*
 * Stand-in for kernel32's GetPrivateProfileStringA and WritePrivateProfileStringA, which the
 * parts call through VB Declare (002 mdlGlobalDeclarations, 006 TimeLockRegLic, 003 GlobalProc,
 * 001 mdlGlobalDeclarations) to read and write Setting/AO2015Setting.ini. Built as
 * libkernel32.so so that Mono resolves Lib "kernel32" to it.
 *
 * Win32 behaviour kept: section and key names match case-insensitively; blanks around names and
 * values are dropped and one pair of matching quotes around a value is removed; a missing file,
 * section or key gives the default (trailing blanks dropped); at most nSize-1 characters plus a
 * NUL are copied and the count copied is returned; a NULL section lists the section names and a
 * NULL key lists the key names of a section (each NUL-terminated, a second NUL at the end,
 * nSize-2 returned when cut short). WritePrivateProfileStringA creates the file, section and key,
 * replaces a value, deletes the key when the value is NULL and the whole section when the key is
 * NULL; it returns non-zero on success and 0 on failure.
 * Windows paths: backslashes become slashes and a leading drive letter ("C:") is dropped.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef struct {
    char **lines;
    int count;
} ini_file;

static char *map_path(const char *file)
{
    const char *src = file;
    char *path, *p;
    if (isalpha((unsigned char)src[0]) && src[1] == ':')
        src += 2;
    path = strdup(src);
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    return path;
}

static void ini_add(ini_file *ini, int at, const char *text)
{
    ini->lines = realloc(ini->lines, sizeof(char *) * (ini->count + 1));
    memmove(ini->lines + at + 1, ini->lines + at, sizeof(char *) * (ini->count - at));
    ini->lines[at] = strdup(text);
    ini->count++;
}

static void ini_remove(ini_file *ini, int at, int n)
{
    int i;
    for (i = at; i < at + n; i++)
        free(ini->lines[i]);
    memmove(ini->lines + at, ini->lines + at + n, sizeof(char *) * (ini->count - at - n));
    ini->count -= n;
}

static void ini_load(ini_file *ini, const char *path)
{
    FILE *f = fopen(path, "rb");
    char *line = NULL;
    size_t cap = 0;
    ssize_t len;
    ini->lines = NULL;
    ini->count = 0;
    if (!f)
        return;
    while ((len = getline(&line, &cap, f)) >= 0) {
        while (len > 0 && (line[len - 1] == '\n' || line[len - 1] == '\r'))
            line[--len] = '\0';
        ini_add(ini, ini->count, line);
    }
    free(line);
    fclose(f);
}

static void ini_free(ini_file *ini)
{
    ini_remove(ini, 0, ini->count);
    free(ini->lines);
}

static int ini_save(ini_file *ini, const char *path)
{
    FILE *f = fopen(path, "wb");
    int i;
    if (!f)
        return 0;
    for (i = 0; i < ini->count; i++)
        fprintf(f, "%s\r\n", ini->lines[i]);
    return fclose(f) == 0;
}

/* Copies text[0..len) trimmed of blanks into a new string. */
static char *trimmed(const char *text, size_t len)
{
    char *out;
    while (len > 0 && isspace((unsigned char)*text)) {
        text++;
        len--;
    }
    while (len > 0 && isspace((unsigned char)text[len - 1]))
        len--;
    out = malloc(len + 1);
    memcpy(out, text, len);
    out[len] = '\0';
    return out;
}

/* The section name of a "[name]" line, or NULL. */
static char *section_of(const char *line)
{
    const char *end;
    while (isspace((unsigned char)*line))
        line++;
    if (*line != '[')
        return NULL;
    end = strchr(line, ']');
    if (!end)
        end = line + strlen(line);
    return trimmed(line + 1, (size_t)(end - line - 1));
}

/* The key name of a "key=value" line (a section line has none); *value points after '='. */
static char *key_of(const char *line, const char **value)
{
    const char *eq;
    const char *p = line;
    while (isspace((unsigned char)*p))
        p++;
    if (*p == '[' || *p == ';' || *p == '\0')
        return NULL;
    eq = strchr(line, '=');
    if (!eq) {
        *value = line + strlen(line);
        return trimmed(line, strlen(line));
    }
    *value = eq + 1;
    return trimmed(line, (size_t)(eq - line));
}

/* Finds the section: its header line index in *start and the index after its last line in *end. */
static int find_section(ini_file *ini, const char *app, int *start, int *end)
{
    int i;
    for (i = 0; i < ini->count; i++) {
        char *name = section_of(ini->lines[i]);
        int match = name && strcasecmp(name, app) == 0;
        free(name);
        if (match) {
            *start = i;
            for (i = i + 1; i < ini->count; i++) {
                name = section_of(ini->lines[i]);
                free(name);
                if (name)
                    break;
            }
            *end = i;
            return 1;
        }
    }
    return 0;
}

static int find_key(ini_file *ini, int start, int end, const char *key, const char **value)
{
    int i;
    for (i = start + 1; i < end; i++) {
        const char *v;
        char *name = key_of(ini->lines[i], &v);
        int match = name && strcasecmp(name, key) == 0;
        free(name);
        if (match) {
            if (value)
                *value = v;
            return i;
        }
    }
    return -1;
}

static unsigned copy_value(const char *value, char *buf, unsigned size)
{
    size_t len = strlen(value);
    if (len > size - 1)
        len = size - 1;
    memcpy(buf, value, len);
    buf[len] = '\0';
    return (unsigned)len;
}

/* Appends one name to a double-NUL list; returns 0 once the buffer is full. */
static int list_add(const char *name, char *buf, unsigned size, unsigned *pos)
{
    size_t len = strlen(name);
    if (*pos + len + 1 > size - 1) {
        size_t room = size >= 2 + *pos ? size - 2 - *pos : 0;
        memcpy(buf + *pos, name, room);
        buf[size - 2] = '\0';
        buf[size - 1] = '\0';
        *pos = size - 2;
        return 0;
    }
    memcpy(buf + *pos, name, len + 1);
    *pos += (unsigned)len + 1;
    return 1;
}

unsigned GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf,
                                  unsigned size, const char *file)
{
    ini_file ini;
    char *path;
    unsigned result = 0;
    int start, end, i;

    if (!buf || size == 0)
        return 0;
    if (!file)
        file = "win.ini";
    path = map_path(file);
    ini_load(&ini, path);
    free(path);

    if (!app || !key) {
        unsigned pos = 0;
        int full = 0;
        if (!app) {
            for (i = 0; i < ini.count && !full; i++) {
                char *name = section_of(ini.lines[i]);
                if (name)
                    full = !list_add(name, buf, size, &pos);
                free(name);
            }
        } else if (find_section(&ini, app, &start, &end)) {
            for (i = start + 1; i < end && !full; i++) {
                const char *v;
                char *name = key_of(ini.lines[i], &v);
                if (name)
                    full = !list_add(name, buf, size, &pos);
                free(name);
            }
        }
        if (!full) {
            buf[pos] = '\0';
            if (pos == 0 && size > 1)
                buf[1] = '\0';
        }
        result = pos;
    } else {
        const char *raw;
        if (find_section(&ini, app, &start, &end) && find_key(&ini, start, end, key, &raw) >= 0) {
            char *value = trimmed(raw, strlen(raw));
            size_t len = strlen(value);
            if (len >= 2 && (value[0] == '"' || value[0] == '\'') && value[len - 1] == value[0]) {
                value[len - 1] = '\0';
                result = copy_value(value + 1, buf, size);
            } else {
                result = copy_value(value, buf, size);
            }
            free(value);
        } else {
            const char *d = def ? def : "";
            size_t len = strlen(d);
            char *value;
            while (len > 0 && d[len - 1] == ' ')
                len--;
            value = malloc(len + 1);
            memcpy(value, d, len);
            value[len] = '\0';
            result = copy_value(value, buf, size);
            free(value);
        }
    }
    ini_free(&ini);
    return result;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    ini_file ini;
    char *path;
    int start, end, found, ok;

    if (!app || !file)
        return 0;
    path = map_path(file);
    ini_load(&ini, path);
    found = find_section(&ini, app, &start, &end);

    if (!key) {
        if (found)
            ini_remove(&ini, start, end - start);
    } else if (!value) {
        int at = found ? find_key(&ini, start, end, key, NULL) : -1;
        if (at >= 0)
            ini_remove(&ini, at, 1);
    } else {
        char *line = malloc(strlen(key) + strlen(value) + 2);
        sprintf(line, "%s=%s", key, value);
        if (!found) {
            char *header = malloc(strlen(app) + 3);
            sprintf(header, "[%s]", app);
            ini_add(&ini, ini.count, header);
            ini_add(&ini, ini.count, line);
            free(header);
        } else {
            int at = find_key(&ini, start, end, key, NULL);
            if (at >= 0) {
                free(ini.lines[at]);
                ini.lines[at] = strdup(line);
            } else {
                /* After the section's last non-blank line. */
                int last = end;
                while (last > start + 1 && ini.lines[last - 1][strspn(ini.lines[last - 1], " \t")] == '\0')
                    last--;
                ini_add(&ini, last, line);
            }
        }
        free(line);
    }
    ok = ini_save(&ini, path);
    ini_free(&ini);
    free(path);
    return ok;
}
