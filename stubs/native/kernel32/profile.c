/* Stands in for kernel32 GetPrivateProfileStringA / WritePrivateProfileStringA: reads and writes [section] key=value INI text files. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

/* Reads the whole file (backslashes in the path become slashes); NULL when it cannot be read. */
static char *ReadIni(const char *fileName, char *path, size_t pathSize)
{
    FILE *f;
    long n;
    char *text, *p;

    if (fileName == NULL || strlen(fileName) >= pathSize)
        return NULL;
    strcpy(path, fileName);
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    if ((f = fopen(path, "rb")) == NULL)
        return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    text = malloc(n + 1);
    if (text != NULL)
        text[fread(text, 1, n, f)] = '\0';
    fclose(f);
    return text;
}

/* Trims [*s, *e) of blanks. */
static void Trim(const char **s, const char **e)
{
    while (*s < *e && isspace((unsigned char)**s))
        (*s)++;
    while (*e > *s && isspace((unsigned char)(*e)[-1]))
        (*e)--;
}

static int SameName(const char *s, const char *e, const char *name)
{
    return (size_t)(e - s) == strlen(name) && strncasecmp(s, name, e - s) == 0;
}

/* Finds the section and key. Sets the section's line range [*secStart, *secEnd) (the header line
   included) and the key's line [*keyStart, *keyEnd) and value [*valStart, *valEnd); NULL means not found. */
static void Find(const char *text, const char *section, const char *key, const char **secStart, const char **secEnd,
                 const char **keyStart, const char **keyEnd, const char **valStart, const char **valEnd)
{
    const char *line = text, *next, *s, *e, *eq;
    int inSection = 0;

    *secStart = *secEnd = *keyStart = *keyEnd = *valStart = *valEnd = NULL;
    for (; *line; line = next) {
        next = strchr(line, '\n');
        next = next ? next + 1 : line + strlen(line);
        s = line;
        e = next;
        Trim(&s, &e);
        if (s < e && *s == '[') {
            if (inSection)
                break;
            eq = memchr(s, ']', e - s);
            if (eq != NULL) {
                s++;
                Trim(&s, &eq);
                if (SameName(s, eq, section)) {
                    inSection = 1;
                    *secStart = line;
                }
            }
        } else if (inSection && key != NULL && *keyStart == NULL && (eq = memchr(s, '=', e - s)) != NULL) {
            const char *ks = s, *ke = eq;
            Trim(&ks, &ke);
            if (SameName(ks, ke, key)) {
                *keyStart = line;
                *keyEnd = next;
                *valStart = eq + 1;
                *valEnd = e;
                Trim(valStart, valEnd);
            }
        }
        if (inSection)
            *secEnd = next;
    }
}

unsigned int GetPrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpDefault,
                                      char *lpReturnedString, unsigned int nSize, const char *lpFileName)
{
    char path[4096], *text;
    const char *secStart, *secEnd, *keyStart, *keyEnd, *s = NULL, *e = NULL;
    size_t n;

    if (lpReturnedString == NULL || nSize == 0)
        return 0;
    text = (lpAppName != NULL && lpKeyName != NULL) ? ReadIni(lpFileName, path, sizeof(path)) : NULL;
    if (text != NULL)
        Find(text, lpAppName, lpKeyName, &secStart, &secEnd, &keyStart, &keyEnd, &s, &e);
    if (s == NULL) {
        /* Missing file, section or key: the default, without trailing blanks. */
        s = lpDefault ? lpDefault : "";
        e = s + strlen(s);
        while (e > s && isspace((unsigned char)e[-1]))
            e--;
    } else if (e - s >= 2 && (*s == '"' || *s == '\'') && e[-1] == *s) {
        s++;
        e--;
    }
    n = (size_t)(e - s) < nSize - 1 ? (size_t)(e - s) : nSize - 1;
    memcpy(lpReturnedString, s, n);
    lpReturnedString[n] = '\0';
    free(text);
    return (unsigned int)n;
}

/* A NULL lpString deletes the key; a NULL lpKeyName deletes the whole section. Returns 0 on failure. */
int WritePrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpString, const char *lpFileName)
{
    char path[4096], *text;
    const char *secStart, *secEnd, *keyStart, *keyEnd, *valStart, *valEnd, *cut, *resume;
    FILE *f;
    int ok;

    if (lpAppName == NULL)
        return 0;
    text = ReadIni(lpFileName, path, sizeof(path));
    if (text == NULL) {
        if (lpFileName == NULL || strlen(lpFileName) >= sizeof(path) || access(path, F_OK) == 0)
            return 0; /* no name, or a file that exists but cannot be read */
        text = calloc(1, 1);
        if (text == NULL)
            return 0;
    }
    Find(text, lpAppName, lpKeyName, &secStart, &secEnd, &keyStart, &keyEnd, &valStart, &valEnd);
    if ((f = fopen(path, "wb")) == NULL) {
        free(text);
        return 0;
    }
    if (lpKeyName == NULL) {
        cut = secStart;
        resume = secEnd;
    } else if (keyStart != NULL) {
        cut = keyStart;
        resume = keyEnd;
    } else if (secStart != NULL) {
        cut = resume = secEnd;
        /* A new key goes after the section's last non-blank line. */
        while (cut > secStart && isspace((unsigned char)cut[-1]))
            cut--;
        if (*cut == '\r')
            cut++;
        if (*cut == '\n')
            cut++;
        resume = cut;
    } else {
        cut = resume = text + strlen(text);
    }
    if (cut == NULL) {
        fputs(text, f);
    } else {
        fwrite(text, 1, cut - text, f);
        if (lpKeyName != NULL && lpString != NULL) {
            if (cut > text && cut[-1] != '\n')
                fputs("\r\n", f);
            if (secStart == NULL)
                fprintf(f, "[%s]\r\n", lpAppName);
            fprintf(f, "%s=%s\r\n", lpKeyName, lpString);
        }
        fputs(resume, f);
    }
    ok = fclose(f) == 0;
    free(text);
    return ok;
}
