/* Stands in for DTOOLS8_x64.XLL's ExcelInternalDataStorageNet: a file's bytes kept inside a workbook under a data name. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

/* One stored item: the workbook (its interface pointer) and the data name it is kept under. */
typedef struct Item { void *wb; char *name; unsigned char *data; long size; struct Item *next; } Item;
static Item *s_Items;

/* LPWStr strings come as UTF-16; paths and names are used as UTF-8. */
static char *Utf8(const uint16_t *w)
{
    size_t n = 0, i = 0;
    while (w[n]) n++;
    char *s = malloc(n * 3 + 1), *p = s;
    for (; i < n; i++) {
        uint32_t c = w[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < n) c = 0x10000 + ((c - 0xD800) << 10) + (w[++i] - 0xDC00);
        if (c < 0x80) *p++ = c;
        else if (c < 0x800) { *p++ = 0xC0 | c >> 6; *p++ = 0x80 | (c & 63); }
        else if (c < 0x10000) { *p++ = 0xE0 | c >> 12; *p++ = 0x80 | (c >> 6 & 63); *p++ = 0x80 | (c & 63); }
        else { *p++ = 0xF0 | c >> 18; *p++ = 0x80 | (c >> 12 & 63); *p++ = 0x80 | (c >> 6 & 63); *p++ = 0x80 | (c & 63); }
    }
    *p = 0;
    return s;
}

static Item **Find(void *wb, const char *name)
{
    Item **p = &s_Items;
    while (*p && ((*p)->wb != wb || strcmp((*p)->name, name))) p = &(*p)->next;
    return p;
}

/* func: 0 copies the file into the workbook, 1 writes the stored bytes back to the file, 2 removes them.
   Gives an HRESULT: 0, or E_FAIL (0x80004005) when the file or the stored item is missing. */
int32_t ExcelInternalDataStorageNet(void *workbook, const uint16_t *fqFileName, const uint16_t *dataName, int16_t func)
{
    int32_t hr = (int32_t)0x80004005;
    if (!dataName) return hr;
    char *name = Utf8(dataName), *file = fqFileName ? Utf8(fqFileName) : NULL;
    Item **slot = Find(workbook, name), *it = *slot;
    FILE *f;
    if (func == 0 && file && (f = fopen(file, "rb"))) {
        if (!it) { it = calloc(1, sizeof(Item)); it->wb = workbook; it->name = strdup(name); *slot = it; }
        fseek(f, 0, SEEK_END); it->size = ftell(f); fseek(f, 0, SEEK_SET);
        free(it->data); it->data = malloc(it->size ? it->size : 1);
        hr = fread(it->data, 1, it->size, f) == (size_t)it->size ? 0 : hr;
        fclose(f);
    } else if (func == 1 && it && file && (f = fopen(file, "wb"))) {
        hr = fwrite(it->data, 1, it->size, f) == (size_t)it->size ? 0 : hr;
        fclose(f);
    } else if (func == 2 && it) {
        *slot = it->next; free(it->name); free(it->data); free(it); hr = 0;
    }
    free(name); free(file);
    return hr;
}
