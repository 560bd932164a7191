/*
 * Stand-in for the INI functions of kernel32.dll (Windows; not available on Mono/Linux):
 * GetPrivateProfileStringA and WritePrivateProfileStringA with the Windows semantics.
 * Mono maps kernel32.dll to its own runtime, so the program reaches this libkernel32ini.so
 * through a dllmap in its App.config.
 *
 * Paths may use '\' as separator; a path component whose exact name does not exist is looked up
 * case-insensitively (as MONO_IOMAP=all does). Files are plain bytes; lines ending in CRLF or LF
 * are read, lines are written with CRLF. Section and key names are compared case-insensitively.
 *
 * Build: gcc -shared -fPIC -O2 -o libkernel32ini.so kernel32ini.c
 */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

typedef struct { const char *text; size_t len; } Line;
typedef struct { char *data; Line *lines; int count; } Ini;

/* '\' becomes '/', and each component that does not exist is matched case-insensitively. */
static char *resolve_path(const char *file)
{
    size_t n = strlen(file);
    char *in = strdup(file), *out = malloc(n + 3), *comp, *next;

    if (!in || !out) {
        free(in);
        free(out);
        return NULL;
    }
    for (comp = in; *comp; comp++)
        if (*comp == '\\')
            *comp = '/';
    strcpy(out, in[0] == '/' ? "/" : "");
    for (comp = in; comp; comp = next) {
        size_t base = strlen(out);
        next = strchr(comp, '/');
        if (next)
            *next++ = '\0';
        if (!*comp)
            continue;
        if (base && out[base - 1] != '/')
            out[base++] = '/';
        strcpy(out + base, comp);
        if (access(out, F_OK) != 0) {
            DIR *dir;
            struct dirent *e;
            out[base] = '\0';
            dir = opendir(base ? out : ".");
            while (dir && (e = readdir(dir)))
                if (strcasecmp(e->d_name, comp) == 0) {
                    comp = e->d_name;
                    break;
                }
            strcpy(out + base, comp);
            if (dir)
                closedir(dir);
        }
    }
    free(in);
    return out;
}

static void ini_load(const char *path, Ini *ini)
{
    FILE *f = fopen(path, "rb");
    size_t size = 0, i, start = 0;
    long end;

    ini->data = NULL;
    ini->lines = NULL;
    ini->count = 0;
    if (!f)
        return;
    if (fseek(f, 0, SEEK_END) == 0 && (end = ftell(f)) > 0 && fseek(f, 0, SEEK_SET) == 0) {
        ini->data = malloc((size_t)end);
        if (ini->data)
            size = fread(ini->data, 1, (size_t)end, f);
    }
    fclose(f);
    ini->lines = malloc((size + 1) * sizeof(Line));
    if (!ini->lines)
        return;
    for (i = 0; i <= size; i++) {
        if (i < size && ini->data[i] != '\n')
            continue;
        if (i == size && start == size)
            break;
        ini->lines[ini->count].text = ini->data + start;
        ini->lines[ini->count].len = i - start;
        if (i > start && ini->data[i - 1] == '\r')
            ini->lines[ini->count].len--;
        ini->count++;
        start = i + 1;
    }
}

static void ini_free(Ini *ini)
{
    free(ini->data);
    free(ini->lines);
}

static int is_blank(char c)
{
    return c == ' ' || c == '\t' || c == '\r';
}

static void trim(const char **s, size_t *len)
{
    while (*len && is_blank(**s)) {
        (*s)++;
        (*len)--;
    }
    while (*len && is_blank((*s)[*len - 1]))
        (*len)--;
}

/* Name of a "[section]" line, or 0. */
static int section_of(const Line *line, const char **name, size_t *len)
{
    const char *s = line->text, *close;
    size_t n = line->len;

    trim(&s, &n);
    if (!n || s[0] != '[')
        return 0;
    close = memchr(s, ']', n);
    *name = s + 1;
    *len = close ? (size_t)(close - s - 1) : n - 1;
    trim(name, len);
    return 1;
}

/* Key and value of a "key=value" line, or 0 (comment, section, blank or no '='). */
static int key_of(const Line *line, const char **key, size_t *klen, const char **value, size_t *vlen)
{
    const char *s = line->text, *eq;
    size_t n = line->len;

    trim(&s, &n);
    if (!n || s[0] == ';' || s[0] == '[' || !(eq = memchr(s, '=', n)))
        return 0;
    *key = s;
    *klen = (size_t)(eq - s);
    trim(key, klen);
    *value = eq + 1;
    *vlen = n - (size_t)(eq - s) - 1;
    trim(value, vlen);
    return 1;
}

static int same_name(const char *a, size_t alen, const char *b)
{
    return strlen(b) == alen && strncasecmp(a, b, alen) == 0;
}

/* Index of the section's header line, or -1; *end gets the index after its last line. */
static int find_section(const Ini *ini, const char *section, int *end)
{
    const char *name;
    size_t len;
    int i, found = -1;

    for (i = 0; i < ini->count; i++) {
        if (!section_of(&ini->lines[i], &name, &len))
            continue;
        if (found >= 0)
            break;
        if (same_name(name, len, section))
            found = i;
    }
    *end = i;
    return found;
}

static int find_key(const Ini *ini, int first, int end, const char *key)
{
    const char *k, *v;
    size_t klen, vlen;
    int i;

    for (i = first + 1; i < end; i++)
        if (key_of(&ini->lines[i], &k, &klen, &v, &vlen) && same_name(k, klen, key))
            return i;
    return -1;
}

/* A list of names, each NUL-terminated, ended by a second NUL; cut to size - 2 chars. */
typedef struct { char *buf; int size, pos, full; } List;

static void list_add(List *l, const char *name, size_t len)
{
    if (l->full)
        return;
    if ((size_t)l->pos + len + 2 > (size_t)l->size) {
        int room = l->size - 2 - l->pos;
        if (room > 0)
            memcpy(l->buf + l->pos, name, (size_t)room);
        l->full = 1;
        return;
    }
    memcpy(l->buf + l->pos, name, len);
    l->pos += (int)len;
    l->buf[l->pos++] = '\0';
}

static int list_end(List *l)
{
    if (l->size < 2) {
        l->buf[0] = '\0';
        return 0;
    }
    if (l->full) {
        l->buf[l->size - 2] = '\0';
        l->buf[l->size - 1] = '\0';
        return l->size - 2;
    }
    l->buf[l->pos] = '\0';
    if (l->pos == 0)
        l->buf[1] = '\0';
    return l->pos;
}

static int copy_value(char *buf, int size, const char *value, size_t len)
{
    if (len > (size_t)size - 1)
        len = (size_t)size - 1;
    memcpy(buf, value, len);
    buf[len] = '\0';
    return (int)len;
}

static int copy_default(char *buf, int size, const char *def)
{
    size_t len = def ? strlen(def) : 0;

    while (len && (def[len - 1] == ' ' || def[len - 1] == '\t'))
        len--;
    return copy_value(buf, size, def ? def : "", len);
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buf, int size, const char *file)
{
    Ini ini;
    List list;
    char *path;
    const char *name, *value;
    size_t len, vlen;
    int first, end, i, ret;

    if (!buf || size <= 0)
        return 0;
    path = file ? resolve_path(file) : NULL;
    if (!path)
        return copy_default(buf, size, def);
    ini_load(path, &ini);
    free(path);
    list.buf = buf;
    list.size = size;
    list.pos = list.full = 0;
    if (!section) {
        for (i = 0; i < ini.count; i++)
            if (section_of(&ini.lines[i], &name, &len))
                list_add(&list, name, len);
        ret = list_end(&list);
    } else if (!key) {
        first = find_section(&ini, section, &end);
        for (i = first + 1; first >= 0 && i < end; i++)
            if (key_of(&ini.lines[i], &name, &len, &value, &vlen))
                list_add(&list, name, len);
        ret = list.pos || list.full ? list_end(&list) : copy_default(buf, size, def);
    } else {
        first = find_section(&ini, section, &end);
        i = first >= 0 ? find_key(&ini, first, end, key) : -1;
        if (i >= 0) {
            key_of(&ini.lines[i], &name, &len, &value, &vlen);
            if (vlen >= 2 && (value[0] == '"' || value[0] == '\'') && value[vlen - 1] == value[0]) {
                value++;
                vlen -= 2;
            }
            ret = copy_value(buf, size, value, vlen);
        } else {
            ret = copy_default(buf, size, def);
        }
    }
    ini_free(&ini);
    return ret;
}

static void put_line(FILE *f, const char *text, size_t len)
{
    fwrite(text, 1, len, f);
    fputs("\r\n", f);
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    Ini ini;
    FILE *f;
    char *path;
    const char *name, *old;
    size_t len, olen;
    int first, end, i, skip_from = -1, skip_to = -1, replace = -1, insert_after = -1, ok;

    if (!section)
        return !key && !value;  /* Windows: flushes the cache */
    if (!file || !(path = resolve_path(file)))
        return 0;
    ini_load(path, &ini);
    first = find_section(&ini, section, &end);
    if (!key) {
        skip_from = first;
        skip_to = end;
    } else if (first >= 0) {
        i = find_key(&ini, first, end, key);
        if (!value) {
            skip_from = i;
            skip_to = i + 1;
        } else if (i >= 0) {
            replace = i;
        } else {
            for (insert_after = end - 1; insert_after > first; insert_after--) {
                name = ini.lines[insert_after].text;
                len = ini.lines[insert_after].len;
                trim(&name, &len);
                if (len)
                    break;
            }
        }
    }
    if ((!key || !value) && skip_from < 0) {  /* nothing to delete */
        ini_free(&ini);
        free(path);
        return 1;
    }
    f = fopen(path, "wb");
    free(path);
    if (!f) {
        ini_free(&ini);
        return 0;
    }
    for (i = 0; i < ini.count; i++) {
        if (i >= skip_from && i < skip_to)
            continue;
        if (i == replace) {
            key_of(&ini.lines[i], &name, &len, &old, &olen);
            fwrite(name, 1, len, f);
            fprintf(f, "=%s\r\n", value);
        } else {
            put_line(f, ini.lines[i].text, ini.lines[i].len);
        }
        if (i == insert_after)
            fprintf(f, "%s=%s\r\n", key, value);
    }
    if (first < 0 && key && value)
        fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
    ok = fclose(f) == 0;
    ini_free(&ini);
    return ok;
}
