/* Stands in for kernel32 LoadLibraryA: loads the stand-in lib<Name>.so (next to this library) for an existing <Name>.dll. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

intptr_t LoadLibraryA(const char *lpLibFileName)
{
    char path[4096], dir[4096], lib[4096], *p;
    Dl_info info;

    if (lpLibFileName == NULL || strlen(lpLibFileName) >= sizeof(path))
        return 0;
    strcpy(path, lpLibFileName);
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    /* Like Windows, a path naming no file loads nothing. */
    if (access(path, F_OK) != 0)
        return 0;

    /* <dir>/<Name>.dll -> <this library's dir>/lib<Name>.so */
    p = strrchr(path, '/');
    p = p ? p + 1 : path;
    if (strrchr(p, '.'))
        *strrchr(p, '.') = '\0';
    if (!dladdr((void *)LoadLibraryA, &info) || info.dli_fname == NULL || strlen(info.dli_fname) >= sizeof(dir))
        return 0;
    strcpy(dir, info.dli_fname);
    *(strrchr(dir, '/') ? strrchr(dir, '/') : dir) = '\0';
    if (snprintf(lib, sizeof(lib), "%s/lib%s.so", dir[0] ? dir : ".", p) >= (int)sizeof(lib))
        return 0;
    return (intptr_t)dlopen(lib, RTLD_NOW);
}
