/* Stands in for the engine library RSKLIB8_x64.DLL: only its process start and end (the engine itself cannot be had). */
#include <stdint.h>
#include <stdlib.h>

/* The imports are PreserveSig=false (HRESULT f(int *result)), but Mono 6.8 calls such a P/Invoke as declared, int f(),
   with no trailing out pointer and no HRESULT check: so these take no pointer and return the HRESULT. */
#define S_OK 0
#define E_UNEXPECTED ((int32_t)0x8000FFFF)

/* How many starts of the library in this process have not yet been ended. */
static int32_t s_StartCount;

int32_t RsklibInitLibrary2Net(void)
{
    __sync_add_and_fetch(&s_StartCount, 1);
    return S_OK;
}

/* Ends one start; ending more than were started fails. */
int32_t RsklibFreeLibrary2Net(void)
{
    int32_t n;

    do {
        n = s_StartCount;
        if (n <= 0)
            return E_UNEXPECTED;
    } while (!__sync_bool_compare_and_swap(&s_StartCount, n, n - 1));
    return S_OK;
}

/* A context on the engine's variables: the caller's hVars handle, or a new one for -1. */
typedef struct { int32_t hVars; } Vars;
static int32_t s_NextHVars = 1;

void *InitVarsNetH(int32_t hVars)
{
    Vars *v = (Vars *)malloc(sizeof(Vars));
    if (v)
        v->hVars = hVars == -1 ? __sync_fetch_and_add(&s_NextHVars, 1) : hVars;
    return v;
}

void FreeVarsNetH(void *pVars)
{
    free(pVars);
}
