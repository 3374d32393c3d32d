/* Stands in for the distribution library pdflib8_x64.dll: only pdfGetDistributionArgDescription, the English
   description of a Risk function's argument (counted from 0) or, for argument -1, of the function itself. It knows
   the time-series models 004 fits (their parameters in the order of each model's AtRiskParametersInfo) and the
   distributions the FitLib stand-in knows (their arguments as it names them). */
#include <string.h>
#include <strings.h>

enum { PDF_OK = 0, PDF_UNKNOWN_FUNCTION = 1, PDF_UNKNOWN_ARGUMENT = 2 };

#define MAX_ARGS 8
/* A function's name, its own description (asked for as argument -1) and its arguments' descriptions. */
typedef struct { const char *name; const char *function; const char *args[MAX_ARGS]; } Entry;

static const Entry s_Functions[] = {
    /* Time series (004): the argument index counts from 0, as TSDefinition passes each parameter's position. */
    { "AR1", "First-order autoregressive time series: each value depends on the previous one plus normal noise",
      { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Autoregressive coefficient of the previous value (a1)", "Value of the series before the first period (Y0)" } },
    { "AR2", "Second-order autoregressive time series: each value depends on the two previous ones plus normal noise",
      { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Autoregressive coefficient of the previous value (a1)",
        "Autoregressive coefficient of the value two periods back (a2)",
        "Value of the series before the first period (Y0)", "Value of the series two periods before the first (Y-1)" } },
    { "MA1", "First-order moving-average time series: each value depends on the current and previous noise terms",
      { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Moving-average coefficient of the previous noise term (b1)", "Noise term before the first period (e0)" } },
    { "MA2", "Second-order moving-average time series: each value depends on the current and two previous noise terms",
      { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Moving-average coefficient of the previous noise term (b1)",
        "Moving-average coefficient of the noise term two periods back (b2)",
        "Noise term before the first period (e0)", "Noise term two periods before the first (e-1)" } },
    { "ARMA11", "Autoregressive moving-average time series of order (1,1)",
      { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Autoregressive coefficient of the previous value (a1)",
        "Moving-average coefficient of the previous noise term (b1)",
        "Value of the series before the first period (Y0)", "Noise term before the first period (e0)" } },
    { "GBM", "Geometric Brownian motion: the log of the series changes by normal steps",
      { "Drift: mean of the change per period (mu)", "Volatility: standard deviation of the change per period (sigma)" } },
    { "GBMJD", "Geometric Brownian motion with jump diffusion: normal steps plus random jumps",
      { "Drift: mean of the change per period (mu)", "Volatility: standard deviation of the change per period (sigma)",
        "Jump rate: expected number of jumps per period (lambda)", "Mean size of a jump (mu Jump)",
        "Standard deviation of the size of a jump (sigma Jump)" } },
    { "BMMR", "Brownian motion with mean reversion: the series is drawn back to its long-run mean",
      { "Long-run mean the series reverts to (mu)", "Volatility: standard deviation of the change per period (sigma)",
        "Speed of reversion to the mean (alpha)", "Value of the series before the first period (Y0)" } },
    { "BMMRJD", "Brownian motion with mean reversion and jump diffusion",
      { "Long-run mean the series reverts to (mu)", "Volatility: standard deviation of the change per period (sigma)",
        "Speed of reversion to the mean (alpha)", "Jump rate: expected number of jumps per period (lambda)",
        "Mean size of a jump (mu Jump)", "Standard deviation of the size of a jump (sigma Jump)",
        "Value of the series before the first period (Y0)" } },
    { "ARCH1", "First-order autoregressive conditional heteroskedasticity: the variance depends on the previous deviation",
      { "Mean of the series (mu)", "Constant term of the variance (omega)",
        "Coefficient of the previous squared deviation in the variance (a1)",
        "Value of the series before the first period (Y0)" } },
    { "GARCH11", "Generalized autoregressive conditional heteroskedasticity of order (1,1)",
      { "Mean of the series (mu)", "Constant term of the variance (omega)",
        "Coefficient of the previous squared deviation in the variance (a1)",
        "Coefficient of the previous variance (b1)", "Value of the series before the first period (Y0)",
        "Standard deviation before the first period (sigma0)" } },
    { "EGARCH11", "Exponential GARCH of order (1,1): the log variance responds to the previous deviation",
      { "Mean of the series (mu)", "Constant term of the log variance (omega)",
        "Coefficient of the previous standardized deviation in the log variance (theta)",
        "Coefficient of the previous absolute standardized deviation in the log variance (gamma)",
        "Coefficient of the previous deviation (a1)", "Coefficient of the previous log variance (b1)",
        "Value of the series before the first period (Y0)", "Standard deviation before the first period (sigma0)" } },
    { "APARCH11", "Asymmetric power ARCH of order (1,1): the volatility responds unequally to rises and falls",
      { "Mean of the series (mu)", "Constant term of the volatility (omega)",
        "Power of the volatility (delta)", "Asymmetry of the response to positive and negative deviations (gamma)",
        "Coefficient of the previous deviation (a1)", "Coefficient of the previous volatility (b1)",
        "Value of the series before the first period (Y0)", "Standard deviation before the first period (sigma0)" } },
    /* Distributions: the arguments in the order the FitLib stand-in names them, counted from 0. */
    { "Normal", "Normal distribution with the given mean and standard deviation",
      { "Mean of the distribution", "Standard deviation of the distribution (Std. Dev.)" } },
    { "Uniform", "Uniform distribution between a minimum and a maximum",
      { "Minimum value of the distribution", "Maximum value of the distribution" } },
    { "Triang", "Triangular distribution with the given minimum, most likely and maximum values",
      { "Minimum value of the distribution", "Most likely value of the distribution (its mode)",
        "Maximum value of the distribution" } },
    { "Student", "Student's t distribution with the given degrees of freedom",
      { "Degrees of freedom of the distribution (a whole number)" } },
    { "Expon", "Exponential distribution with the given mean",
      { "Beta: mean of the distribution (the reciprocal of its rate)" } },
    { "Binomial", "Binomial distribution: the number of successes in n trials with probability p each",
      { "n: number of trials", "p: probability of success in each trial" } },
};

/* The Risk function's name ("Risk" optional, any case); the language is answered in English, as every language falls
   back to it. The description goes into desc, cut to maxLen bytes with its terminator; an unknown function or argument
   leaves desc empty and returns non-zero. */
int pdfGetDistributionArgDescription(const char *name, short argNum, int languageId, int maxLen, char *desc)
{
    size_t i, n;
    const char *text = NULL;
    int rc = PDF_UNKNOWN_FUNCTION;
    (void)languageId;
    if (desc && maxLen > 0) desc[0] = '\0';
    if (!name) return rc;
    if (strncasecmp(name, "Risk", 4) == 0) name += 4;
    for (i = 0; i < sizeof(s_Functions) / sizeof(s_Functions[0]); i++) {
        if (strcasecmp(name, s_Functions[i].name) != 0) continue;
        rc = PDF_UNKNOWN_ARGUMENT;
        if (argNum == -1) text = s_Functions[i].function;
        else if (argNum >= 0 && argNum < MAX_ARGS) text = s_Functions[i].args[argNum];
        break;
    }
    if (!text) return rc;
    if (!desc || maxLen <= 0) return PDF_OK;
    n = strlen(text);
    if (n > (size_t)maxLen - 1) n = (size_t)maxLen - 1;
    memcpy(desc, text, n);
    desc[n] = '\0';
    return PDF_OK;
}
