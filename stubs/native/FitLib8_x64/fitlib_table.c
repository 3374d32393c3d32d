/* Stands in for the distribution library FitLib8_x64.dll: the table distributions General, Cumul, CumulD, Histogram
   and Discrete (made by DistDefault, their minimum and maximum set by DistSetArg, their X and probability tables by
   DistSetTable) and a distribution's Risk function text, its arguments then its tables in the functions' order. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "fitlib.h"

enum { ERR_NONE = 0, ERR_BAD_FUNCTION = 1, ERR_BAD_ARGS = 2, ERR_NO_DIST = 3 };

const Kind FitLibKinds[ALL_KINDS] = {
    { 14, "General", 2, 0, 1 }, { 6, "Cumul", 2, 0, 1 }, { 39, "CumulD", 2, 0, 1 }, { 16, "Histogrm", 2, 1, 1 },
    { 7, "Discrete", 0, 0, 1 }, { 25, "Normal", 2, 2, 1 }, { 36, "Uniform", 2, 2, 1 }, { 34, "Triang", 3, 2, 1 },
    { 33, "Student", 1, 2, 1 }, { 11, "Expon", 1, 2, 1 }, { 4, "Binomial", 2, 2, 1 },
};

static const Kind *kind(int id, size_t count)
{
    size_t i;
    for (i = 0; i < count; i++) if (FitLibKinds[i].id == id) return &FitLibKinds[i];
    return NULL;
}

/* Only the table distributions; their arguments and tables start empty. */
short DistDefault(Dist *d, int id)
{
    if (!d) return ERR_NO_DIST;
    if (!kind(id, TABLE_KINDS)) return ERR_BAD_FUNCTION;
    free(d->table[0]); free(d->table[1]);
    memset(d, 0, sizeof(Dist));
    d->id = id;
    return ERR_NONE;
}

short DistSetArg(Dist *d, short index, double value)
{
    const Kind *k = d ? kind(d->id, ALL_KINDS) : NULL;
    if (!k || index < 0 || index >= k->args) return ERR_BAD_ARGS;
    if (index == 0) d->a = value; else if (index == 1) d->b = value; else d->c = value;
    return ERR_NONE;
}

/* Table 0 holds the X values, table 1 the probabilities (a histogram's only table). */
short DistSetTable(Dist *d, short which, short size, const double *values)
{
    const Kind *k = d ? kind(d->id, TABLE_KINDS) : NULL;
    double *copy;
    if (!k || which < k->first || which > k->last || size < 1 || !values) return ERR_BAD_ARGS;
    copy = malloc(size * sizeof(double));
    if (!copy) return ERR_NO_DIST;
    memcpy(copy, values, size * sizeof(double));
    free(d->table[which]);
    d->table[which] = copy;
    d->n[which] = size;
    return ERR_NONE;
}

/* "Risk<name>(arg,...,{x,...},{p,...})" as an ANSI BSTR (a byte length before the text), for a VB ByRef String. */
short DistGetRiskFunctionVB(const Dist *d, char **text)
{
    const Kind *k = d ? kind(d->id, ALL_KINDS) : NULL;
    double args[3];
    size_t size, used;
    char *out;
    int i, t;
    if (!k || !text) return ERR_NO_DIST;
    for (t = k->first; t <= k->last; t++) if (!d->table[t]) return ERR_BAD_ARGS;
    size = 64 + 26 * (k->args + d->n[0] + d->n[1]);
    out = malloc(4 + size);
    if (!out) return ERR_NO_DIST;
    args[0] = d->a; args[1] = d->b; args[2] = d->c;
    used = snprintf(out + 4, size, "Risk%s(", k->name);
    for (i = 0; i < k->args; i++) used += snprintf(out + 4 + used, size - used, "%s%.15g", i ? "," : "", args[i]);
    for (t = k->first; t <= k->last; t++)
        for (i = 0; i < d->n[t]; i++)
            used += snprintf(out + 4 + used, size - used, "%s%.15g%s", i ? "," : (k->args || t > k->first ? ",{" : "{"),
                             d->table[t][i], i == d->n[t] - 1 ? "}" : "");
    used += snprintf(out + 4 + used, size - used, ")");
    *(uint32_t *)out = (uint32_t)used;
    if (*text) free(*text - 4);
    *text = out + 4;
    return ERR_NONE;
}
