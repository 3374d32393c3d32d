/* Stands in for the distribution library pdflib8_x64.dll: only pdfGetDistributionArgDescription, the English
   description of a Risk function's argument (counted from 0), for the time-series models 004 fits (their parameters
   in the order of each model's AtRiskParametersInfo) and the distributions the FitLib stand-in knows (their arguments
   as it names them). Any other function or argument (RiskFunctions' -1, the function itself, included) fails. */
#include <string.h>
#include <strings.h>

enum { PDF_OK = 0, PDF_UNKNOWN_FUNCTION = 1, PDF_UNKNOWN_ARGUMENT = 2 };

#define MAX_ARGS 8
/* A function's name and its arguments' descriptions. */
typedef struct { const char *name; const char *args[MAX_ARGS]; } Entry;

static const Entry s_Functions[] = {
    /* Time series (004): the argument index counts from 0, as TSDefinition passes each parameter's position. */
    { "AR1", { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Autoregressive coefficient of the previous value (a1)", "Value of the series before the first period (Y0)" } },
    { "AR2", { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Autoregressive coefficient of the previous value (a1)",
        "Autoregressive coefficient of the value two periods back (a2)",
        "Value of the series before the first period (Y0)", "Value of the series two periods before the first (Y-1)" } },
    { "MA1", { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Moving-average coefficient of the previous noise term (b1)", "Noise term before the first period (e0)" } },
    { "MA2", { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Moving-average coefficient of the previous noise term (b1)",
        "Moving-average coefficient of the noise term two periods back (b2)",
        "Noise term before the first period (e0)", "Noise term two periods before the first (e-1)" } },
    { "ARMA11", { "Mean of the series (mu)", "Standard deviation of the noise (sigma)",
        "Autoregressive coefficient of the previous value (a1)",
        "Moving-average coefficient of the previous noise term (b1)",
        "Value of the series before the first period (Y0)", "Noise term before the first period (e0)" } },
    { "GBM", { "Drift: mean of the change per period (mu)", "Volatility: standard deviation of the change per period (sigma)" } },
    { "GBMJD", { "Drift: mean of the change per period (mu)", "Volatility: standard deviation of the change per period (sigma)",
        "Jump rate: expected number of jumps per period (lambda)", "Mean size of a jump (mu Jump)",
        "Standard deviation of the size of a jump (sigma Jump)" } },
    { "BMMR", { "Long-run mean the series reverts to (mu)", "Volatility: standard deviation of the change per period (sigma)",
        "Speed of reversion to the mean (alpha)", "Value of the series before the first period (Y0)" } },
    { "BMMRJD", { "Long-run mean the series reverts to (mu)", "Volatility: standard deviation of the change per period (sigma)",
        "Speed of reversion to the mean (alpha)", "Jump rate: expected number of jumps per period (lambda)",
        "Mean size of a jump (mu Jump)", "Standard deviation of the size of a jump (sigma Jump)",
        "Value of the series before the first period (Y0)" } },
    { "ARCH1", { "Mean of the series (mu)", "Constant term of the variance (omega)",
        "Coefficient of the previous squared deviation in the variance (a1)",
        "Value of the series before the first period (Y0)" } },
    { "GARCH11", { "Mean of the series (mu)", "Constant term of the variance (omega)",
        "Coefficient of the previous squared deviation in the variance (a1)",
        "Coefficient of the previous variance (b1)", "Value of the series before the first period (Y0)",
        "Standard deviation before the first period (sigma0)" } },
    { "EGARCH11", { "Mean of the series (mu)", "Constant term of the log variance (omega)",
        "Coefficient of the previous standardized deviation in the log variance (theta)",
        "Coefficient of the previous absolute standardized deviation in the log variance (gamma)",
        "Coefficient of the previous deviation (a1)", "Coefficient of the previous log variance (b1)",
        "Value of the series before the first period (Y0)", "Standard deviation before the first period (sigma0)" } },
    { "APARCH11", { "Mean of the series (mu)", "Constant term of the volatility (omega)",
        "Power of the volatility (delta)", "Asymmetry of the response to positive and negative deviations (gamma)",
        "Coefficient of the previous deviation (a1)", "Coefficient of the previous volatility (b1)",
        "Value of the series before the first period (Y0)", "Standard deviation before the first period (sigma0)" } },
    /* Distributions: the arguments in the order the FitLib stand-in names them, counted from 0. */
    { "Normal", { "Mean of the distribution", "Standard deviation of the distribution (Std. Dev.)" } },
    { "Uniform", { "Minimum value of the distribution", "Maximum value of the distribution" } },
    { "Triang", { "Minimum value of the distribution", "Most likely value of the distribution (its mode)",
        "Maximum value of the distribution" } },
    { "Student", { "Degrees of freedom of the distribution (a whole number)" } },
    { "Expon", { "Beta: mean of the distribution (the reciprocal of its rate)" } },
    { "Binomial", { "n: number of trials", "p: probability of success in each trial" } },
};

/* The Risk function's name ("Risk" optional, any case); the language is answered in English, as every language falls
   back to it. The description goes into desc, cut to maxLen bytes with its terminator, and 0 is returned; an unknown
   function or argument returns non-zero with desc empty (024's PdfLib reads only the buffer: an empty description). */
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
        if (argNum >= 0 && argNum < MAX_ARGS) text = s_Functions[i].args[argNum];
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
