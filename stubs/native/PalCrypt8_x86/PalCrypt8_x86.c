/* Stands in for the Cryptlex licence library PalCrypt8_x86.dll: it always refuses, so no licence is ever activated. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

#define PCT_NO_LICENCE_SYSTEM 1

static const struct { int id; const char *name, *method, *message; } s_Exceptions[] = {
    { PCT_NO_LICENCE_SYSTEM, "LicenseSystemUnavailable", "PCT5_InitLibraryVB",
      "The licensing system is not available on this machine, so no licence can be checked or activated." },
};

/* A BSTR as Mono's marshaller reads and frees it: a byte length before UTF-16 text. */
static uint16_t *NewBstr(const char *text)
{
    size_t n = strlen(text), i;
    uint32_t *block = malloc(4 + n * 2 + 2);
    uint16_t *s;
    if (block == NULL)
        return NULL;
    block[0] = (uint32_t)(n * 2);
    s = (uint16_t *)(block + 1);
    for (i = 0; i <= n; i++)
        s[i] = (unsigned char)text[i];
    return s;
}

static void SetBstr(uint16_t **target, const char *text)
{
    if (*target != NULL)
        free((char *)*target - 4);
    *target = NewBstr(text);
}

/* Returns an exception id instead of 0: the library never starts. */
int PCT5_InitLibraryVB(void)
{
    return PCT_NO_LICENCE_SYSTEM;
}

/* Fills in the texts of a known exception id and returns non-zero; an unknown id returns 0. */
int PCT7_GetExceptionInfoVB(int exceptionId, int languageId, uint16_t **exceptionName, uint16_t **methodName, uint16_t **message)
{
    size_t i;
    (void)languageId;
    for (i = 0; i < sizeof(s_Exceptions) / sizeof(s_Exceptions[0]); i++)
        if (s_Exceptions[i].id == exceptionId) {
            SetBstr(exceptionName, s_Exceptions[i].name);
            SetBstr(methodName, s_Exceptions[i].method);
            SetBstr(message, s_Exceptions[i].message);
            return 1;
        }
    return 0;
}
