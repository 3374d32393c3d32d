/* Stands in for the distribution library FitLib8_x64.dll: argument names, IDs by name, domains, sample inputs and
   distribution fitting (Normal, Uniform, Triang and Expon to continuous samples, Binomial to discrete ones) with
   goodness-of-fit values. */
#include <math.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include "fitlib.h"

#define NO_VALUE 1.01e300
#define INF_VALUE 1.0e300
enum { ERR_NONE = 0, ERR_BAD_INPUT = 4, ERR_NOT_FITTABLE = 5, ERR_BAD_STAT = 6 };
enum { ST_CHISQ, ST_KS, ST_AD, ST_RMSERR, ST_AIC, ST_BIC, ST_AVLOGL, ST_COUNT };

double DistXToY(const Dist *d, double x);
double DistXToP(const Dist *d, double x);
double DistPToX(const Dist *d, double p);
short DistCheckArgsDirect(const Dist *d);

typedef struct { int n; int discrete; double *x; } Input;                  /* samples, sorted ascending */
typedef struct { Dist d; int valid; int nparams; double test[ST_COUNT]; } Result;  /* a Result is also a Dist */

/* Per distribution: whether discrete, argument names, symbols and date usage (0 date, 1 duration, 3 number). */
typedef struct { int id; int discrete; int count; const char *names[3]; const char *symbols[3]; short usage[3]; } Info;
static const Info s_Info[] = {
    { 25, 0, 2, { "Mean", "Std. Dev." }, { "\\m", "\\s" }, { 0, 1 } },
    { 36, 0, 2, { "Minimum", "Maximum" }, { "min", "max" }, { 0, 0 } },
    { 34, 0, 3, { "Minimum", "Most Likely", "Maximum" }, { "min", "m. likely", "max" }, { 0, 0, 0 } },
    { 33, 0, 1, { "Deg. Freedom" }, { "\\n" }, { 3 } },
    { 11, 0, 1, { "Beta" }, { "\\b" }, { 1 } },
    { 4, 1, 2, { "n", "p" }, { "n", "p" }, { 3, 3 } },
};
/* The other discrete distributions of the engine's numbering. */
static const int s_OtherDiscrete[] = { 7, 8, 15, 17, 18, 24, 31, 47 };

static const Info *info(int id)
{
    size_t i;
    for (i = 0; i < sizeof(s_Info) / sizeof(s_Info[0]); i++) if (s_Info[i].id == id) return &s_Info[i];
    return NULL;
}

short PDFDistIsDiscrete(short id)
{
    size_t i; const Info *f = info(id);
    if (f) return f->discrete ? -1 : 0;
    for (i = 0; i < sizeof(s_OtherDiscrete) / sizeof(s_OtherDiscrete[0]); i++) if (s_OtherDiscrete[i] == id) return -1;
    return 0;
}

short PDFGetArgCount(short id) { const Info *f = info(id); return f ? (short)f->count : 0; }

short PDFGetArgDateUsage(short id, short index)
{
    const Info *f = info(id);
    return f && index >= 0 && index < f->count ? f->usage[index] : 3;
}

/* A BSTR as Mono's marshaller reads and frees it: a byte length before UTF-16 text. */
static void set_bstr(uint16_t **target, const char *text)
{
    size_t n = strlen(text), i;
    uint32_t *block = malloc(4 + n * 2 + 2);
    if (*target != NULL) free((char *)*target - 4);
    *target = NULL;
    if (block == NULL) return;
    block[0] = (uint32_t)(n * 2);
    *target = (uint16_t *)(block + 1);
    for (i = 0; i <= n; i++) (*target)[i] = (unsigned char)text[i];
}

short PDFGetArgNameLocalW(short id, short index, short symbol, int language, uint16_t **text)
{
    const Info *f = info(id);
    (void)language;
    if (!f || index < 0 || index >= f->count) return ERR_BAD_INPUT;
    set_bstr(text, symbol ? f->symbols[index] : f->names[index]);
    return ERR_NONE;
}

short PDFGetArgIndex(short id, const char *name, short *index)
{
    const Info *f = info(id); int i;
    if (!f || !name) return ERR_BAD_INPUT;
    for (i = 0; i < f->count; i++)
        if (strcasecmp(name, f->names[i]) == 0 || strcasecmp(name, f->symbols[i]) == 0) { *index = (short)i; return ERR_NONE; }
    return ERR_BAD_INPUT;
}

double DistGetArg(const Dist *d, short index)
{
    if (!d || index < 0 || index >= PDFGetArgCount((short)d->id)) return NO_VALUE;
    return index == 0 ? d->a : index == 1 ? d->b : d->c;
}

static int cmp(const void *a, const void *b) { double x = *(const double *)a, y = *(const double *)b; return x < y ? -1 : x > y; }

/* Only point samples (type 0) are taken; at least 5 values. */
short InputDefine(short type, short discrete, short normalize, int n, const double *data, Input **out)
{
    Input *in;
    (void)normalize;
    if (!out || type != 0 || n < 5 || !data) return ERR_BAD_INPUT;
    in = calloc(1, sizeof(Input));
    in->x = malloc(n * sizeof(double));
    memcpy(in->x, data, n * sizeof(double));
    qsort(in->x, n, sizeof(double), cmp);
    in->n = n; in->discrete = discrete != 0;
    *out = in;
    return ERR_NONE;
}

short InputFree(Input *in) { if (in) { free(in->x); free(in); } return ERR_NONE; }
short InputIsDiscrete(const Input *in) { return in && in->discrete ? -1 : 0; }
short InputGetDataType(const Input *in) { (void)in; return 0; }
int InputGetNumDataPoints(const Input *in, short unfiltered) { (void)unfiltered; return in ? in->n : 0; }
int InputProbabilityPlotMaximumDataArraySize(const Input *in) { return in ? in->n : 0; }

short InputGetSummaryStats(const Input *in, double *mean, double *variance, double *skewness, double *kurtosis,
                           double *mode, double *minimum, double *maximum)
{
    int i; double m = 0, m2 = 0, m3 = 0, m4 = 0, e;
    if (!in) return ERR_BAD_INPUT;
    for (i = 0; i < in->n; i++) m += in->x[i];
    m /= in->n;
    for (i = 0; i < in->n; i++) { e = in->x[i] - m; m2 += e * e; m3 += e * e * e; m4 += e * e * e * e; }
    m2 /= in->n; m3 /= in->n; m4 /= in->n;
    *mean = m; *variance = m2 * in->n / (in->n - 1);
    *skewness = m2 > 0 ? m3 / pow(m2, 1.5) : NO_VALUE; *kurtosis = m2 > 0 ? m4 / (m2 * m2) : NO_VALUE;
    *mode = in->x[in->n / 2]; *minimum = in->x[0]; *maximum = in->x[in->n - 1];
    if (in->discrete) {   /* the most frequent value */
        int best = 0, run = 1;
        for (i = 1; i <= in->n; i++) {
            if (i < in->n && in->x[i] == in->x[i - 1]) { run++; continue; }
            if (run > best) { best = run; *mode = in->x[i - 1]; }
            run = 1;
        }
    }
    return ERR_NONE;
}

/* Empirical cumulative probability: the share of samples at or below x. */
double InputXtoP(const Input *in, double x, short interpolate)
{
    int k = 0;
    (void)interpolate;
    if (!in) return NO_VALUE;
    while (k < in->n && in->x[k] <= x) k++;
    return (double)k / in->n;
}

double InputPtoX(const Input *in, double p)
{
    int k;
    if (!in || p < 0 || p > 1) return NO_VALUE;
    k = (int)ceil(p * in->n) - 1;
    return in->x[k < 0 ? 0 : k >= in->n ? in->n - 1 : k];
}

/* Density: the share of samples within a bin (width range / sqrt(n)) around x, over the width; for discrete data
   the share of samples equal to x. */
double InputXtoY(const Input *in, double x)
{
    int i, c = 0; double w;
    if (!in) return NO_VALUE;
    if (in->discrete) { for (i = 0; i < in->n; i++) c += in->x[i] == x; return (double)c / in->n; }
    w = (in->x[in->n - 1] - in->x[0]) / sqrt((double)in->n);
    if (w <= 0) return 0;
    for (i = 0; i < in->n; i++) c += fabs(in->x[i] - x) <= w / 2;
    return c / (in->n * w);
}

/* P-P pairs (empirical p, fitted p) and Q-Q pairs (sample value, fitted percentile) at p = (i + 0.5) / n. */
int InputGetPPData(const Input *in, const Dist *d, double *out)
{
    int i;
    if (!in || !d) return -ERR_BAD_INPUT;
    for (i = 0; i < in->n; i++) { out[2 * i] = (i + 0.5) / in->n; out[2 * i + 1] = DistXToP(d, in->x[i]); }
    return in->n;
}

int InputGetQQData(const Input *in, const Dist *d, double *out)
{
    int i;
    if (!in || !d) return -ERR_BAD_INPUT;
    for (i = 0; i < in->n; i++) { out[2 * i] = in->x[i]; out[2 * i + 1] = DistPToX(d, (i + 0.5) / in->n); }
    return in->n;
}

static int fittable(int id, int discrete, double minimum)
{
    switch (id) {
    case 25: case 36: case 34: return !discrete;
    case 11: return !discrete && minimum >= 0;
    case 4: return discrete && minimum >= 0;
    }
    return 0;
}

/* 0 when the distribution can be fitted to data of this kind (bounds and date use do not restrict it here). */
short FitDistAllowed2(short id, short discrete, short lowerBoundType, short upperBoundType, short usesDates)
{
    (void)lowerBoundType; (void)upperBoundType; (void)usesDates;
    return fittable(id, discrete != 0, 0) ? ERR_NONE : ERR_NOT_FITTABLE;
}

/* Estimates: Normal and Expon by maximum likelihood; Uniform and Triang from the sample range widened by one
   spacing each side (mode from the mean); Binomial by moments with n at least the sample maximum. */
static int estimate(const Input *in, int id, Dist *d)
{
    int i, n = in->n; double m = 0, v = 0, lo = in->x[0], hi = in->x[n - 1], gap = (hi - lo) / (n - 1);
    for (i = 0; i < n; i++) m += in->x[i];
    m /= n;
    for (i = 0; i < n; i++) v += (in->x[i] - m) * (in->x[i] - m);
    d->id = id;
    switch (id) {
    case 25: d->a = m; d->b = sqrt(v / n); return 2;
    case 11: d->a = m; return 1;
    case 36: d->a = lo - gap; d->b = hi + gap; return 2;
    case 34: d->a = lo - gap; d->c = hi + gap; d->b = fmin(fmax(3 * m - d->a - d->c, d->a), d->c); return 3;
    case 4:
        v /= n - 1;
        d->a = fmax(hi, m > v ? floor(m * m / (m - v) + 0.5) : hi);
        d->b = d->a > 0 ? m / d->a : 0; return 2;
    }
    return 0;
}

short FitDistribution2(const Input *in, short id, const double *fixedParams, Result **out, short suppress)
{
    Result *r; int i, n, bins, *counts; double ll = 0, f, p, ks = 0, ad = 0, chi = 0, e;
    (void)fixedParams; (void)suppress;
    if (!in || !out) return ERR_BAD_INPUT;
    if (!fittable(id, in->discrete, in->x[0])) return ERR_NOT_FITTABLE;
    r = calloc(1, sizeof(Result));
    *out = r;
    r->nparams = estimate(in, id, &r->d);
    for (i = 0; i < ST_COUNT; i++) r->test[i] = NO_VALUE;
    if (DistCheckArgsDirect(&r->d) != 0) return ERR_NOT_FITTABLE;
    n = in->n;
    bins = (int)ceil(sqrt((double)n)); if (bins < 2) bins = 2;
    counts = calloc(bins, sizeof(int));
    for (i = 0; i < n; i++) {
        f = DistXToY(&r->d, in->x[i]);
        ll += f > 0 ? log(f) : -1e6;
        p = DistXToP(&r->d, in->x[i]);
        ks = fmax(ks, fmax((i + 1.0) / n - p, p - (double)i / n));
        p = fmin(fmax(p, 1e-12), 1 - 1e-12);
        e = fmin(fmax(DistXToP(&r->d, in->x[n - 1 - i]), 1e-12), 1 - 1e-12);
        ad += (2 * i + 1) * (log(p) + log(1 - e));
        counts[p * bins >= bins ? bins - 1 : (int)(p * bins)]++;
    }
    for (i = 0; i < bins; i++) { e = (double)n / bins; chi += (counts[i] - e) * (counts[i] - e) / e; }
    free(counts);
    r->test[ST_CHISQ] = chi;
    r->test[ST_KS] = ks;
    r->test[ST_AD] = -n - ad / n;
    r->test[ST_AIC] = 2 * r->nparams - 2 * ll;
    r->test[ST_BIC] = r->nparams * log((double)n) - 2 * ll;
    r->test[ST_AVLOGL] = ll / n;
    r->valid = isfinite(ll) && ll > -1e5 * n;
    return ERR_NONE;
}

short ResultIsValid(const Result *r) { return r && r->valid ? -1 : 0; }
short ResultFree(Result *r) { free(r); return ERR_NONE; }
int ResultGetNumEstimatedParameters(const Result *r) { return r ? r->nparams : -ERR_BAD_INPUT; }

short ResultGetTestValue(const Result *r, short statistic, double *value)
{
    if (!r || statistic < 0 || statistic >= ST_COUNT) return ERR_BAD_STAT;
    *value = r->test[statistic];
    return ERR_NONE;
}

/* Distribution IDs of the parametric kinds by function name ("Risk" optional); a name ending in Alt or AltD asks for
   percentile parameters. */

short PDFGetIDAndParameterization(const char *name, short *altMode)
{
    size_t i, n;
    if (!name) return 0;
    if (strncasecmp(name, "Risk", 4) == 0) name += 4;
    n = strlen(name);
    *altMode = 0;
    if (n > 4 && strcasecmp(name + n - 4, "AltD") == 0) { *altMode = 2; n -= 4; }
    else if (n > 3 && strcasecmp(name + n - 3, "Alt") == 0) { *altMode = 1; n -= 3; }
    for (i = TABLE_KINDS; i < ALL_KINDS; i++)
        if (strlen(FitLibKinds[i].name) == n && strncasecmp(name, FitLibKinds[i].name, n) == 0) return (short)FitLibKinds[i].id;
    return 0;
}

/* Percentile parameters describe continuous distributions only. */
short PDFAltParamsAllowed(short id) { const Info *f = info(id); return f && !f->discrete; }

/* A fit tries by default the distributions this library can fit. */
short PDFFitIsRecommended(short id) { return info(id) ? -1 : 0; }

/* A distribution's ID by its name ("Risk" optional), 0 for a name this library does not know. */
short PDFGetID(const char *name)
{
    short altMode;
    return PDFGetIDAndParameterization(name, &altMode);
}

/* Whether the distribution's values are bounded below and above: Uniform, Triang and Binomial on both sides, Expon
   below, Normal and Student on neither. An ID this library does not know fails. */
short PDFGetDomainBoundTypes(short id, short *minimumIsBounded, short *maximumIsBounded)
{
    *minimumIsBounded = (short)(id == 36 || id == 34 || id == 4 || id == 11);
    *maximumIsBounded = (short)(id == 36 || id == 34 || id == 4);
    return info(id) ? ERR_NONE : ERR_BAD_INPUT;
}
