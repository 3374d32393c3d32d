/* Stands in for shell32.dll FindExecutableA: the program this machine associates with a file's type, found as a
   freedesktop system finds it (the extension's MIME type in mime.types, the type's default application in the
   mimeapps.list/defaults.list files or the MimeType= lines of the .desktop files, its Exec= program on the PATH). */
#include <ctype.h>
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define MAX_PATH 260
#define SE_ERR_FNF 2
#define SE_ERR_NOASSOC 31
#define FOUND 42 /* any value above 32 reports success */

/* The folders holding .desktop files and association lists, most local first. */
static int app_dirs(char dirs[][512], int max)
{
    const char *home = getenv("HOME"), *config = getenv("XDG_CONFIG_HOME"), *data = getenv("XDG_DATA_HOME");
    const char *sys = getenv("XDG_DATA_DIRS");
    char list[1024], *save;
    int n = 0;

    if (config && *config) snprintf(dirs[n++], 512, "%s", config);
    else if (home) snprintf(dirs[n++], 512, "%s/.config", home);
    if (data && *data) snprintf(dirs[n++], 512, "%s/applications", data);
    else if (home) snprintf(dirs[n++], 512, "%s/.local/share/applications", home);
    snprintf(list, sizeof list, "%s", sys && *sys ? sys : "/usr/local/share:/usr/share");
    for (char *d = strtok_r(list, ":", &save); d && n < max; d = strtok_r(NULL, ":", &save))
        snprintf(dirs[n++], 512, "%s/applications", d);
    return n;
}

/* The MIME type /etc/mime.types gives the extension (without its dot). */
static int mime_type(const char *ext, char *type, size_t size)
{
    FILE *f = fopen("/etc/mime.types", "r");
    char line[1024];
    int found = 0;

    if (!f) return 0;
    while (!found && fgets(line, sizeof line, f)) {
        char *save, *t = strtok_r(line, " \t\r\n", &save);
        if (!t || *t == '#') continue;
        for (char *e = strtok_r(NULL, " \t\r\n", &save); e; e = strtok_r(NULL, " \t\r\n", &save))
            if (strcasecmp(e, ext) == 0) { snprintf(type, size, "%s", t); found = 1; break; }
    }
    fclose(f);
    return found;
}

/* The first desktop file named for the type in a list's [Default Applications] (or [Added Associations]) group. */
static int listed_default(const char *path, const char *type, char *desktop, size_t size)
{
    FILE *f = fopen(path, "r");
    char line[2048];
    int in_group = 0, found = 0;
    size_t tl = strlen(type);

    if (!f) return 0;
    while (!found && fgets(line, sizeof line, f)) {
        if (line[0] == '[') {
            in_group = strncmp(line, "[Default Applications]", 22) == 0 || strncmp(line, "[Added Associations]", 20) == 0;
            continue;
        }
        if (in_group && strncmp(line, type, tl) == 0 && line[tl] == '=') {
            char *save, *id = strtok_r(line + tl + 1, ";\r\n", &save);
            if (id && *id) { snprintf(desktop, size, "%s", id); found = 1; }
        }
    }
    fclose(f);
    return found;
}

/* Whether a .desktop file lists the type on its MimeType= line; its Exec= program goes to exec. */
static int desktop_exec(const char *path, const char *type, int need_type, char *exec, size_t size)
{
    FILE *f = fopen(path, "r");
    char line[4096];
    int has_type = !need_type, in_entry = 0;

    exec[0] = 0;
    if (!f) return 0;
    while (fgets(line, sizeof line, f)) {
        if (line[0] == '[') { in_entry = strncmp(line, "[Desktop Entry]", 15) == 0; continue; }
        if (!in_entry) continue;
        if (strncmp(line, "MimeType=", 9) == 0) {
            char *save;
            for (char *t = strtok_r(line + 9, ";\r\n", &save); t; t = strtok_r(NULL, ";\r\n", &save))
                if (strcmp(t, type) == 0) has_type = 1;
        }
        if (strncmp(line, "Exec=", 5) == 0 && !exec[0]) {
            char *p = line + 5;
            size_t n = 0;
            while (*p == ' ') p++;
            while (p[n] && !isspace((unsigned char)p[n])) n++;
            if (n >= size) n = size - 1;
            memcpy(exec, p, n);
            exec[n] = 0;
        }
    }
    fclose(f);
    return has_type && exec[0];
}

/* The program's full path: as given when it names a path, else the first match on the PATH. */
static int program_path(const char *program, char *result)
{
    const char *env = getenv("PATH");
    char path[1024], candidate[1024], *save;

    if (strchr(program, '/')) {
        if (access(program, X_OK) != 0 || strlen(program) >= MAX_PATH) return 0;
        strcpy(result, program);
        return 1;
    }
    snprintf(path, sizeof path, "%s", env ? env : "/usr/bin:/bin");
    for (char *d = strtok_r(path, ":", &save); d; d = strtok_r(NULL, ":", &save)) {
        snprintf(candidate, sizeof candidate, "%s/%s", d, program);
        if (access(candidate, X_OK) == 0 && strlen(candidate) < MAX_PATH) { strcpy(result, candidate); return 1; }
    }
    return 0;
}

/* lpFile is found as Windows finds it: relative to lpDirectory unless it is a full path, with "\" as a separator.
   The program goes to lpResult (MAX_PATH characters). A file that does not exist gives SE_ERR_FNF, a file type with
   no program SE_ERR_NOASSOC and an empty lpResult. */
intptr_t FindExecutableA(const char *lpFile, const char *lpDirectory, char *lpResult)
{
    char file[1024], type[256], desktop[256], exec[1024], path[1024], dirs[16][512];
    const char *name, *dot;
    int ndirs;

    if (lpResult) lpResult[0] = 0;
    if (!lpFile || !lpResult) return SE_ERR_FNF;
    if (lpFile[0] == '/' || lpFile[0] == '\\' || !lpDirectory || !*lpDirectory)
        snprintf(file, sizeof file, "%s", lpFile);
    else
        snprintf(file, sizeof file, "%s/%s", lpDirectory, lpFile);
    for (char *c = file; *c; c++)
        if (*c == '\\') *c = '/';
    if (access(file, F_OK) != 0) return SE_ERR_FNF;

    name = strrchr(file, '/');
    name = name ? name + 1 : file;
    dot = strrchr(name, '.');
    if (!dot || !mime_type(dot + 1, type, sizeof type)) return SE_ERR_NOASSOC;

    ndirs = app_dirs(dirs, 16);
    /* The type's default application, from the first list that names one. */
    for (int i = 0; i < ndirs; i++) {
        static const char *lists[] = { "mimeapps.list", "defaults.list" };
        for (int l = 0; l < 2; l++) {
            snprintf(path, sizeof path, "%s/%s", dirs[i], lists[l]);
            if (!listed_default(path, type, desktop, sizeof desktop)) continue;
            for (int j = 0; j < ndirs; j++) {
                snprintf(path, sizeof path, "%s/%s", dirs[j], desktop);
                if (desktop_exec(path, type, 0, exec, sizeof exec) && program_path(exec, lpResult)) return FOUND;
            }
        }
    }
    /* Otherwise any installed application that declares the type. */
    for (int i = 0; i < ndirs; i++) {
        DIR *d = opendir(dirs[i]);
        struct dirent *e;
        if (!d) continue;
        while ((e = readdir(d)) != NULL) {
            size_t n = strlen(e->d_name);
            if (n < 8 || strcmp(e->d_name + n - 8, ".desktop") != 0) continue;
            snprintf(path, sizeof path, "%s/%s", dirs[i], e->d_name);
            if (desktop_exec(path, type, 1, exec, sizeof exec) && program_path(exec, lpResult)) { closedir(d); return FOUND; }
        }
        closedir(d);
    }
    return SE_ERR_NOASSOC;
}
