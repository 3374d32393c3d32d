/* Stands in for the engine library RSKLIB8_x64.DLL: its process start and end, and the correlation of two arrays (the
   engine itself cannot be had). */
#include <math.h>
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

/* Pearson correlation of x and y (n values each); 0 when either does not vary. */
static double Pearson(int32_t n, const double *x, const double *y)
{
    double mx = 0, my = 0, sxy = 0, sxx = 0, syy = 0;
    int32_t i;

    for (i = 0; i < n; i++) {
        mx += x[i];
        my += y[i];
    }
    mx /= n;
    my /= n;
    for (i = 0; i < n; i++) {
        sxy += (x[i] - mx) * (y[i] - my);
        sxx += (x[i] - mx) * (x[i] - mx);
        syy += (y[i] - my) * (y[i] - my);
    }
    return sxx > 0 && syy > 0 ? sxy / sqrt(sxx * syy) : 0;
}

/* The 1-based ranks of v (n values) in r, tied values sharing their average rank. */
static void Ranks(int32_t n, const double *v, double *r)
{
    int32_t i, j;

    for (i = 0; i < n; i++) {
        int32_t below = 0, equal = 0;
        for (j = 0; j < n; j++) {
            if (v[j] < v[i])
                below++;
            else if (v[j] == v[i])
                equal++;
        }
        r[i] = below + (equal + 1) / 2.0;
    }
}

/* The correlation of the two rows of data (n values each, the second row after the first): Pearson's for
   pearsonOrRank 0, the rank-order (Spearman) correlation otherwise. */
double RSK5_CalcArrayCorrelationCoeffsNet(int32_t n, const double *data, int32_t pearsonOrRank)
{
    double *ranks, result;

    if (pearsonOrRank == 0)
        return Pearson(n, data, data + n);
    ranks = (double *)malloc(2 * (size_t)n * sizeof(double));
    if (!ranks)
        return 0;
    Ranks(n, data, ranks);
    Ranks(n, data + n, ranks + n);
    result = Pearson(n, ranks, ranks + n);
    free(ranks);
    return result;
}
