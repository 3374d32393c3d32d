/* Stands in for the engine library RSKLIB8_x64.DLL: its correlation of two data series (RSK5_CalcArrayCorrelationCoeffsNet),
   which the scatter graphs and the time-series batch fit call. */
#define _GNU_SOURCE
#include <math.h>
#include <stdint.h>
#include <stdlib.h>

static int by_value(const void *a, const void *b, void *values)
{
    const double *v = (const double *)values;
    double x = v[*(const int32_t *)a], y = v[*(const int32_t *)b];

    return x < y ? -1 : x > y ? 1 : 0;
}

/* Ranks (1-based, ties share their mean rank) of v[0..n-1], written to r. */
static void rank(const double *v, int32_t n, double *r)
{
    int32_t *order = (int32_t *)malloc(sizeof(int32_t) * (size_t)n);
    int32_t i, j, k;

    for (i = 0; i < n; i++)
        order[i] = i;
    qsort_r(order, (size_t)n, sizeof(int32_t), by_value, (void *)v);
    for (i = 0; i < n; i = j) {
        for (j = i + 1; j < n && v[order[j]] == v[order[i]]; j++)
            ;
        for (k = i; k < j; k++)
            r[order[k]] = (i + 1 + j) / 2.0;
    }
    free(order);
}

static double pearson(const double *x, const double *y, int32_t n)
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
    if (sxx <= 0 || syy <= 0)
        return NAN;
    return sxy / sqrt(sxx * syy);
}

/* data holds the callers' array (2, n) row by row: the n x values, then the n y values. pearsonOrRank 0 gives Pearson's
   coefficient, 1 Spearman's rank coefficient. A point with NaN in either value is left out; fewer than two points or a
   series without spread give NaN. */
double RSK5_CalcArrayCorrelationCoeffsNet(int32_t n, const double *data, int32_t pearsonOrRank)
{
    double *x, *y, *rx, *ry, result;
    int32_t i, m = 0;

    if (n < 2 || data == NULL)
        return NAN;
    x = (double *)malloc(sizeof(double) * 4 * (size_t)n);
    y = x + n;
    rx = y + n;
    ry = rx + n;
    for (i = 0; i < n; i++) {
        if (isnan(data[i]) || isnan(data[n + i]))
            continue;
        x[m] = data[i];
        y[m] = data[n + i];
        m++;
    }
    if (m < 2) {
        result = NAN;
    } else if (pearsonOrRank == 0) {
        result = pearson(x, y, m);
    } else {
        rank(x, m, rx);
        rank(y, m, ry);
        result = pearson(rx, ry, m);
    }
    free(x);
    return result;
}
