/* Stands in for the distribution library FitLib8_x64.dll: distribution objects made from RiskNormal, RiskUniform,
   RiskTriang, RiskStudent, RiskExpon and RiskBinomial functions, with density, cumulative probability, percentiles and
   summary statistics; sample inputs and fits of those distributions to them (fitlib_fit.c). */
#include <math.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <stdio.h>

#define NO_VALUE 1.01e300
#define INF_VALUE 1.0e300
/* Distribution IDs as the managed DistributionType enum numbers them. */
enum { ID_NORMAL = 25, ID_STUDENT = 33, ID_TRIANG = 34, ID_UNIFORM = 36, ID_BINOMIAL = 4, ID_EXPON = 11 };
enum { ERR_NONE = 0, ERR_BAD_FUNCTION = 1, ERR_BAD_ARGS = 2, ERR_NO_DIST = 3 };

#include "fitlib.h"

#pragma pack(push, 4)
typedef struct { double value; short flags; } Statistic;
#pragma pack(pop)

static int s_initialized;

int FitLibInitializeLibrary(void) { s_initialized = 1; return 0; }
int FitLibFreeLibrary(void) { s_initialized = 0; return 0; }

short DistNew(Dist **out)
{
    if (!out) return ERR_NO_DIST;
    *out = calloc(1, sizeof(Dist));
    return *out ? ERR_NONE : ERR_NO_DIST;
}

short DistFree(Dist *d) { if (d) { free(d->table[0]); free(d->table[1]); } free(d); return ERR_NONE; }

static int args_valid(const Dist *d)
{
    switch (d->id) {
    case ID_NORMAL: return d->b > 0;
    case ID_UNIFORM: return d->a < d->b;
    case ID_TRIANG: return d->a <= d->b && d->b <= d->c && d->a < d->c;
    case ID_STUDENT: return d->a >= 1;
    case ID_EXPON: return d->a > 0;
    case ID_BINOMIAL: return d->a >= 0 && d->a == floor(d->a) && d->b >= 0 && d->b <= 1;
    default: return 0;
    }
}

/* Reads "RiskName(arg1,arg2,...)" (case-insensitive, "Risk" optional). */
short DistSetRiskFunctionEx(Dist *d, const char *text, short allowXValues)
{
    char name[32]; double v[3]; int n = 0; const char *p; char *end;
    (void)allowXValues;
    if (!d || !text) return ERR_NO_DIST;
    while (*text == ' ' || *text == '=') text++;
    if (strncasecmp(text, "Risk", 4) == 0) text += 4;
    p = strchr(text, '(');
    if (!p || p - text >= (long)sizeof(name)) return ERR_BAD_FUNCTION;
    memcpy(name, text, p - text); name[p - text] = '\0';
    for (p++; n < 3; n++) {
        v[n] = strtod(p, &end);
        if (end == p) break;
        while (*end == ' ') end++;
        p = end;
        if (*p == ',') { p++; continue; }
        n++; break;
    }
    if (*p != ')') return ERR_BAD_FUNCTION;
    if (strcasecmp(name, "Normal") == 0 && n == 2) { d->id = ID_NORMAL; d->a = v[0]; d->b = v[1]; }
    else if (strcasecmp(name, "Uniform") == 0 && n == 2) { d->id = ID_UNIFORM; d->a = v[0]; d->b = v[1]; }
    else if (strcasecmp(name, "Triang") == 0 && n == 3) { d->id = ID_TRIANG; d->a = v[0]; d->b = v[1]; d->c = v[2]; }
    else if (strcasecmp(name, "Student") == 0 && n == 1) { d->id = ID_STUDENT; d->a = v[0]; }
    else if (strcasecmp(name, "Expon") == 0 && n == 1) { d->id = ID_EXPON; d->a = v[0]; }
    else if (strcasecmp(name, "Binomial") == 0 && n == 2) { d->id = ID_BINOMIAL; d->a = v[0]; d->b = v[1]; }
    else return ERR_BAD_FUNCTION;
    return args_valid(d) ? ERR_NONE : ERR_BAD_ARGS;
}

short DistGetID(const Dist *d) { return d ? (short)d->id : 0; }
short DistCheckArgsDirect(const Dist *d) { return d && args_valid(d) ? ERR_NONE : ERR_BAD_ARGS; }
short DistCheckArgs(const Dist *d, double checkValue) { (void)checkValue; return DistCheckArgsDirect(d); }
short DistIsDiscrete(const Dist *d) { return d && d->id == ID_BINOMIAL; }
short DistIsMixedDiscreteContinuous(const Dist *d) { (void)d; return 0; }
double DistGetSplicePoint(const Dist *d) { (void)d; return NO_VALUE; }
double DistGetShiftFactor(const Dist *d) { (void)d; return 0.0; }

static double binomial_pmf(int k, int n, double p)
{
    if (p == 0 || p == 1) return k == (p == 0 ? 0 : n);
    return exp(lgamma(n + 1.0) - lgamma(k + 1.0) - lgamma(n - k + 1.0) + k * log(p) + (n - k) * log1p(-p));
}

static double student_pdf(double x, double nu)
{
    return exp(lgamma((nu + 1) / 2) - lgamma(nu / 2)) / sqrt(nu * M_PI) * pow(1 + x * x / nu, -(nu + 1) / 2);
}

/* Student CDF by Simpson integration from 0 (symmetric about 0). With x = sqrt(nu) tan(t) the density becomes
   c cos(t)^(nu - 1) on 0 <= t < pi/2, so the integral stays accurate however far out x lies. */
static double student_cdf(double x, double nu)
{
    int i, n = 2000; double h = atan(fabs(x) / sqrt(nu)) / n, s = 0;
    if (x == 0) return 0.5;
    for (i = 0; i <= n; i++) s += (i == 0 || i == n ? 1 : (i % 2 ? 4 : 2)) * pow(cos(i * h), nu - 1);
    s *= h / 3 * exp(lgamma((nu + 1) / 2) - lgamma(nu / 2)) / sqrt(M_PI);
    return x > 0 ? 0.5 + s : 0.5 - s;
}

double DistXToY(const Dist *d, double x)
{
    if (!d) return NO_VALUE;
    switch (d->id) {
    case ID_NORMAL: return exp(-0.5 * pow((x - d->a) / d->b, 2)) / (d->b * sqrt(2 * M_PI));
    case ID_UNIFORM: return x < d->a || x > d->b ? 0 : 1 / (d->b - d->a);
    case ID_TRIANG:
        if (x < d->a || x > d->c) return 0;
        return x <= d->b ? 2 * (x - d->a) / ((d->c - d->a) * (d->b - d->a) + 1e-300)
                         : 2 * (d->c - x) / ((d->c - d->a) * (d->c - d->b) + 1e-300);
    case ID_STUDENT: return student_pdf(x, d->a);
    case ID_EXPON: return x < 0 ? 0 : exp(-x / d->a) / d->a;
    case ID_BINOMIAL: return x != floor(x) || x < 0 || x > d->a ? 0 : binomial_pmf((int)x, (int)d->a, d->b);
    }
    return NO_VALUE;
}

double DistXToP(const Dist *d, double x)
{
    if (!d) return NO_VALUE;
    if (x >= INF_VALUE) return 1;
    if (x <= -INF_VALUE) return 0;
    switch (d->id) {
    case ID_NORMAL: return 0.5 * erfc(-(x - d->a) / (d->b * sqrt(2)));
    case ID_UNIFORM: return x <= d->a ? 0 : x >= d->b ? 1 : (x - d->a) / (d->b - d->a);
    case ID_TRIANG:
        if (x <= d->a) return 0;
        if (x >= d->c) return 1;
        return x <= d->b ? pow(x - d->a, 2) / ((d->c - d->a) * (d->b - d->a))
                         : 1 - pow(d->c - x, 2) / ((d->c - d->a) * (d->c - d->b));
    case ID_STUDENT: return student_cdf(x, d->a);
    case ID_EXPON: return x <= 0 ? 0 : 1 - exp(-x / d->a);
    case ID_BINOMIAL: { int k, top = x >= d->a ? (int)d->a : (int)floor(x); double s = 0;
        if (x < 0) return 0;
        for (k = 0; k <= top; k++) s += binomial_pmf(k, (int)d->a, d->b);
        return s > 1 ? 1 : s; }
    }
    return NO_VALUE;
}

/* Percentile by bisection on the cumulative probability. */
double DistPToX(const Dist *d, double p)
{
    double lo, hi, mid; int i;
    if (!d || !args_valid(d) || p < 0 || p > 1) return NO_VALUE;
    switch (d->id) {
    case ID_UNIFORM: return d->a + p * (d->b - d->a);
    case ID_EXPON: if (p == 1) return INF_VALUE; return -d->a * log1p(-p);
    case ID_BINOMIAL: { int k; for (k = 0; k < (int)d->a && DistXToP(d, k) < p - 1e-12; k++); return k; }
    case ID_TRIANG: lo = d->a; hi = d->c; break;
    case ID_NORMAL: if (p == 0) return -INF_VALUE; if (p == 1) return INF_VALUE; lo = d->a - 40 * d->b; hi = d->a + 40 * d->b; break;
    default: if (p == 0) return -INF_VALUE; if (p == 1) return INF_VALUE; lo = -1e6; hi = 1e6; break;
    }
    for (i = 0; i < 200; i++) {
        mid = 0.5 * (lo + hi);
        if (DistXToP(d, mid) < p) lo = mid; else hi = mid;
    }
    return 0.5 * (lo + hi);
}

static void stat(Statistic *s, double v) { if (s) { s->value = v; s->flags = 0; } }

short DistGetSummaryStatsEx(const Dist *d, Statistic *mean, Statistic *variance, Statistic *skewness,
                            Statistic *kurtosis, Statistic *mode, Statistic *minimum, Statistic *maximum)
{
    double a, b, c, m, v;
    if (!d || !args_valid(d)) return ERR_BAD_ARGS;
    a = d->a; b = d->b; c = d->c;
    switch (d->id) {
    case ID_NORMAL:
        stat(mean, a); stat(variance, b * b); stat(skewness, 0); stat(kurtosis, 3); stat(mode, a);
        stat(minimum, -INF_VALUE); stat(maximum, INF_VALUE); break;
    case ID_UNIFORM:
        stat(mean, (a + b) / 2); stat(variance, (b - a) * (b - a) / 12); stat(skewness, 0); stat(kurtosis, 1.8);
        stat(mode, NO_VALUE); if (mode) mode->flags = 4; stat(minimum, a); stat(maximum, b); break;
    case ID_TRIANG:
        m = (a + b + c) / 3; v = (a * a + b * b + c * c - a * b - a * c - b * c) / 18;
        stat(mean, m); stat(variance, v);
        stat(skewness, sqrt(2) * (a + c - 2 * b) * (2 * a - b - c) * (a - 2 * c + b) / (5 * pow(a * a + b * b + c * c - a * b - a * c - b * c, 1.5)));
        stat(kurtosis, 2.4); stat(mode, b); stat(minimum, a); stat(maximum, c); break;
    case ID_STUDENT:
        stat(mean, a > 1 ? 0 : NO_VALUE); stat(variance, a > 2 ? a / (a - 2) : NO_VALUE); stat(skewness, a > 3 ? 0 : NO_VALUE);
        stat(kurtosis, a > 4 ? 3 + 6 / (a - 4) : NO_VALUE); stat(mode, 0); stat(minimum, -INF_VALUE); stat(maximum, INF_VALUE);
        if (mean && a <= 1) mean->flags = 2;
        if (variance && a <= 2) variance->flags = 2;
        if (skewness && a <= 3) skewness->flags = 2;
        if (kurtosis && a <= 4) kurtosis->flags = 2;
        break;
    case ID_EXPON:
        stat(mean, a); stat(variance, a * a); stat(skewness, 2); stat(kurtosis, 9); stat(mode, 0);
        stat(minimum, 0); stat(maximum, INF_VALUE); break;
    case ID_BINOMIAL:
        v = a * b * (1 - b);
        stat(mean, a * b); stat(variance, v); stat(skewness, v > 0 ? (1 - 2 * b) / sqrt(v) : NO_VALUE);
        stat(kurtosis, v > 0 ? 3 + (1 - 6 * b * (1 - b)) / v : NO_VALUE); stat(mode, floor((a + 1) * b) > a ? a : floor((a + 1) * b));
        stat(minimum, 0); stat(maximum, a); break;
    }
    return ERR_NONE;
}
