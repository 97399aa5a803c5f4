/* Stand-in for the Windows DLLs kernel32 and setupapi, which do not exist here: only the members
   that 002_part's Subm declares. Built as libkernel32.so, with libsetupapi.so a link to the same
   file, so that GetLastError reports what the setupapi calls set.
   kernel32: GetPrivateProfileStringA and WritePrivateProfileStringA work on real INI files, and
   read "\" as a path separator.
   setupapi: a plain stand-in for the cameras. The present image-class devices are the lines of
   the file that $SETUPAPI_DEVICES names, one hardware ID a line (an empty line is a device
   without an ID); without that file there is no device list. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

enum { ERROR_FILE_NOT_FOUND = 2, ERROR_INVALID_HANDLE = 6, ERROR_INVALID_DATA = 13,
       ERROR_INSUFFICIENT_BUFFER = 122, ERROR_NO_MORE_ITEMS = 259, ERROR_INVALID_USER_BUFFER = 1784 };

static __thread int last_error;

int GetLastError(void) { return last_error; }

static char *read_all(const char *path)
{
    FILE *f = fopen(path, "rb");
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    long n = ftell(f);
    rewind(f);
    char *s = malloc(n + 1);
    s[fread(s, 1, n, f)] = 0;
    fclose(f);
    return s;
}

static char *unix_path(const char *windows_path)
{
    char *p = strdup(windows_path), *c;
    for (c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s)
{
    char *e = s + strlen(s);
    while (isspace((unsigned char)*s)) s++;
    while (e > s && isspace((unsigned char)e[-1])) e--;
    *e = 0;
    return s;
}

/* Reads the line at *line into buf and moves *line past it: 1 for a [section] header, 2 for
   key=value, 0 else. */
static int next_line(char **line, char *buf, char **name, char **value)
{
    char *end = strchr(*line, '\n'), *s, *c;
    size_t len = end ? (size_t)(end - *line) + 1 : strlen(*line);
    memcpy(buf, *line, len);
    buf[len] = 0;
    *line += len;
    s = trim(buf);
    if (*s == '[' && (c = strchr(s, ']'))) { *c = 0; *name = trim(s + 1); return 1; }
    if (*s == ';' || !(c = strchr(s, '='))) return 0;
    *c = 0;
    *name = trim(s);
    *value = trim(c + 1);
    return 2;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *out, int size, const char *file)
{
    char *path = unix_path(file), *text = read_all(path), *line = text, *name, *value;
    char *buf = malloc(text ? strlen(text) + 1 : 1);
    const char *found = def ? def : "";
    int in_section = 0, n = 0;
    while (line && *line) {
        int kind = next_line(&line, buf, &name, &value);
        if (kind == 1) in_section = !strcasecmp(name, section);
        else if (kind == 2 && in_section && !strcasecmp(name, key)) { found = value; break; }
    }
    if (size > 0) {
        n = strlen(found) < (size_t)size ? (int)strlen(found) : size - 1;
        memcpy(out, found, n);
        out[n] = 0;
    }
    free(buf);
    free(text);
    free(path);
    return n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
    char *path = unix_path(file), *text = read_all(path), *line = text, *start, *name, *v;
    FILE *f = fopen(path, "w");
    free(path);
    if (!f) { free(text); last_error = ERROR_FILE_NOT_FOUND; return 0; }
    char *buf = malloc(text ? strlen(text) + 1 : 1);
    int in_section = 0, seen = 0, done = 0;
    while (line && *line) {
        start = line;
        int kind = next_line(&line, buf, &name, &v);
        if (kind == 1) {
            if (in_section && !done) { fprintf(f, "%s=%s\n", key, value); done = 1; }
            in_section = !strcasecmp(name, section);
            seen |= in_section;
        } else if (kind == 2 && in_section && !done && !strcasecmp(name, key)) {
            fprintf(f, "%s=%s\n", key, value);
            done = 1;
            continue;
        }
        fwrite(start, 1, line - start, f);
        if (line[-1] != '\n') fputc('\n', f);
    }
    if (!seen) fprintf(f, "[%s]\n", section);
    if (!done) fprintf(f, "%s=%s\n", key, value);
    fclose(f);
    free(buf);
    free(text);
    return 1;
}

typedef struct { unsigned char bytes[16]; } GUID;
typedef struct { int cbSize; GUID ClassGuid; int DevInst; int Reserved; } SP_DEVINFO_DATA;
static const GUID image_class = {{ 0xc6, 0x1f, 0xdd, 0x6b, 0x0f, 0x81, 0xd0, 0x11,
                                   0xbe, 0xc7, 0x08, 0x00, 0x2b, 0xe2, 0x09, 0x2f }};

/* A device list's handle is its slot here plus one; ids holds the file's text, one ID a line. */
static struct { char *text; char *ids[64]; int count; } lists[16];

int SetupDiGetClassDevsA(const GUID *class_guid, int enumerator, int parent, int flags)
{
    const char *file = getenv("SETUPAPI_DEVICES");
    char *text = file ? read_all(file) : NULL, *line, *end;
    int h;
    for (h = 0; h < 16 && lists[h].text; h++);
    if (!text || h == 16) { free(text); last_error = ERROR_FILE_NOT_FOUND; return -1; }
    lists[h].text = text;
    lists[h].count = 0;
    if (memcmp(class_guid, &image_class, sizeof(GUID))) *text = 0;
    for (line = text; *line && lists[h].count < 64; line = end + 1) {
        if (!(end = strchr(line, '\n'))) end = line + strlen(line) - 1;
        lists[h].ids[lists[h].count++] = line;
        line[strcspn(line, "\r\n")] = 0;
    }
    return h + 1;
}

static int bad_handle(int h)
{
    if (h >= 1 && h <= 16 && lists[h - 1].text) return 0;
    last_error = ERROR_INVALID_HANDLE;
    return 1;
}

int SetupDiEnumDeviceInfo(int h, int index, SP_DEVINFO_DATA *data)
{
    if (bad_handle(h)) return 0;
    if (data->cbSize != sizeof(SP_DEVINFO_DATA)) { last_error = ERROR_INVALID_USER_BUFFER; return 0; }
    if (index < 0 || index >= lists[h - 1].count) { last_error = ERROR_NO_MORE_ITEMS; return 0; }
    data->ClassGuid = image_class;
    data->DevInst = index;
    return 1;
}

/* Only property 1, the hardware ID, given as REG_MULTI_SZ (type 7): the ID and two zero bytes. */
int SetupDiGetDeviceRegistryPropertyA(int h, SP_DEVINFO_DATA *data, int property, int *type,
                                      unsigned char *buffer, int size, int *required)
{
    if (bad_handle(h)) return 0;
    const char *id = lists[h - 1].ids[data->DevInst];
    int need = strlen(id) + 2;
    if (property != 1 || !*id) { last_error = ERROR_INVALID_DATA; return 0; }
    if (type) *type = 7;
    if (required) *required = need;
    if (size < need) { last_error = ERROR_INSUFFICIENT_BUFFER; return 0; }
    memcpy(buffer, id, need - 1);
    buffer[need - 1] = 0;
    return 1;
}

int SetupDiDestroyDeviceInfoList(int h)
{
    if (bad_handle(h)) return 0;
    free(lists[h - 1].text);
    lists[h - 1].text = NULL;
    return 1;
}
