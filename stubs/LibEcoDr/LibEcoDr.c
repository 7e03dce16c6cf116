/*
 * Stand-in for the native LibEcoDr library, which reads the ECO client's data archives.
 * This one reads plain files from numbered folders of the ECO folder instead: archive index N,
 * file F is <ECO folder>/N/F (e.g. 1/Item.csv). Only the entry points the program calls.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <sys/stat.h>

#define ARCHIVE_MONSTER_ANIM 27

static char g_folder[4096];
static unsigned char *g_buffer;
static int g_size;

/* UTF-16 (as marshalled by CharSet.Unicode) to UTF-8 */
static void to_utf8(const uint16_t *s, char *out, size_t n)
{
    size_t o = 0;
    for (; s && *s && o + 4 < n; s++) {
        uint32_t c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000) {
            c = 0x10000 + ((c - 0xD800) << 10) + (s[1] - 0xDC00);
            s++;
        }
        if (c < 0x80) out[o++] = (char)c;
        else if (c < 0x800) { out[o++] = 0xC0 | (c >> 6); out[o++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[o++] = 0xE0 | (c >> 12); out[o++] = 0x80 | ((c >> 6) & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
        else { out[o++] = 0xF0 | (c >> 18); out[o++] = 0x80 | ((c >> 12) & 0x3F); out[o++] = 0x80 | ((c >> 6) & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
    }
    out[o] = 0;
}

/* reads <folder>/<index>/<name> into the buffer; returns 0 when absent */
static int read_file(int index, const char *name)
{
    char path[8192];
    FILE *f;
    long n;
    snprintf(path, sizeof path, "%s/%d/%s", g_folder, index, name);
    f = fopen(path, "rb");
    if (!f) return 0;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    free(g_buffer);
    g_buffer = malloc(n > 0 ? n : 1);
    g_size = (int)fread(g_buffer, 1, n, f);
    fclose(f);
    return 1;
}

int GetVersionNumber(void)
{
    return 0xFBEE;
}

int InitializeW(const uint16_t *path)
{
    struct stat st;
    to_utf8(path, g_folder, sizeof g_folder);
    return stat(g_folder, &st) == 0 && S_ISDIR(st.st_mode);
}

int TestNamedDatFileW(int index, const uint16_t *name, int *size)
{
    char n[1024];
    to_utf8(name, n, sizeof n);
    if (!read_file(index, n)) return 0;
    *size = g_size;
    return 1;
}

void GetReadBuffer(unsigned char *buffer, int size)
{
    memcpy(buffer, g_buffer, size < g_size ? size : g_size);
}

/* the animation list of a monster attribute: <attr>.txt, comma-separated motion ids, given back
   as UTF-16; returns its size in bytes */
int SearchAnimW(const uint16_t *attr)
{
    char n[1024];
    unsigned char *wide;
    int i;
    to_utf8(attr, n, sizeof n - 8);
    strcat(n, ".txt");
    if (!read_file(ARCHIVE_MONSTER_ANIM, n)) return 0;
    wide = malloc(g_size * 2 + 1);
    for (i = 0; i < g_size; i++) {
        wide[i * 2] = g_buffer[i];
        wide[i * 2 + 1] = 0;
    }
    free(g_buffer);
    g_buffer = wide;
    g_size *= 2;
    return g_size;
}
