/* Stands in for RskLib7_x64.dll (the v7 engine library): only its Excel formula parser, which ParsedExcelFormula calls. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <ctype.h>

#define MAX_ITEMS 255
/* Token types, as ParsedExcelFormula.TokenMask numbers them. */
#define TM_NONRISK 0x100
#define TM_DIST 0x200
#define TM_OUTPUT 0x400
#define TM_PROPERTY 0x800
#define TM_STATS 0x1000
#define TM_OTHER 0x2000
#define TM_THEO 0x8000

typedef struct { int32_t start, end, type, func; } Span;
typedef struct { int32_t nfunc, narg; Span func[MAX_ITEMS], arg[MAX_ITEMS]; } Parsed;

static const char *s_Property[] = { "COPULA", "CORRMAT", "NAME", "TRUNCATE", "TRUNCATEP", "SHIFT", "LOCK", "STATIC", "SEED",
    "CATEGORY", "UNITS", "COLLECT", "ISDATE", "ISDISCRETE", "CONVERGENCE", "SENSIV", 0 };
static const char *s_Stats[] = { "MEAN", "STDDEV", "MIN", "MAX", "MODE", "VARIANCE", "SKEWNESS", "KURTOSIS", "PERCENTILE",
    "PTOX", "XTOP", "RANGE", "TARGET", "CORRELATION", 0 };
static const char *s_Other[] = { "CURRENTITER", "CURRENTSIM", "SIMULATIONINFO", "STOPRUN", 0 };

static int InList(const char *name, const char **list)
{
    for (; *list; list++) if (strcmp(name, *list) == 0) return 1;
    return 0;
}

/* Classifies a function by its upper-case name: non-Risk functions, Risk outputs, property, statistics (theoretical
   ones start THEO), other functions; any other Risk function is a distribution. */
static int32_t Classify(const uint16_t *s, int32_t len)
{
    char name[64];
    int32_t i;
    if (len >= (int32_t)sizeof name) len = sizeof name - 1;
    for (i = 0; i < len; i++) name[i] = (char)toupper(s[i] < 128 ? s[i] : '?');
    name[len] = 0;
    if (strncmp(name, "RISK", 4) != 0 || len == 4) return TM_NONRISK;
    if (strcmp(name + 4, "OUTPUT") == 0) return TM_OUTPUT;
    if (InList(name + 4, s_Property)) return TM_PROPERTY;
    if (strncmp(name + 4, "THEO", 4) == 0) return TM_THEO;
    if (InList(name + 4, s_Stats)) return TM_STATS;
    if (InList(name + 4, s_Other)) return TM_OTHER;
    return TM_DIST;
}

static int IsNameChar(uint16_t c) { return c < 128 && (isalnum(c) || c == '_' || c == '.'); }

/* Records one argument of a function: the trimmed span, typed as the function that fills it exactly (0 otherwise). */
static void AddArg(Parsed *p, const uint16_t *s, int32_t func, int32_t a, int32_t b)
{
    int32_t k;
    while (a < b && s[a] == ' ') a++;
    while (b > a && s[b - 1] == ' ') b--;
    if (p->narg >= MAX_ITEMS) return;
    p->arg[p->narg] = (Span){ a, b, 0, func };
    for (k = 0; k < p->nfunc; k++)
        if (p->func[k].start == a && p->func[k].end == b) p->arg[p->narg].type = p->func[k].type;
    p->narg++;
}

/* Mono hands the VB Declare string (ByVal As String, marshalled as VBByRefStr) over as UTF-8 text, not UTF-16: it is
   decoded here to UTF-16 code units, so that positions count as .NET string indexes do. */
static uint16_t *Utf8ToUnits(const unsigned char *s)
{
    size_t n = strlen((const char *)s), k = 0;
    uint16_t *u = malloc((n + 1) * sizeof *u);
    while (*s) {
        uint32_t c = *s++;
        int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        if (more) c &= 0x3F >> more;
        for (; more && (*s & 0xC0) == 0x80; more--) c = (c << 6) | (*s++ & 0x3F);
        if (c >= 0x10000) { c -= 0x10000; u[k++] = (uint16_t)(0xD800 + (c >> 10)); c = 0xDC00 + (c & 0x3FF); }
        u[k++] = (uint16_t)c;
    }
    u[k] = 0;
    return u;
}

static int16_t Parse(int16_t isLocal, const uint16_t *formula, Parsed **handle);

int16_t RSK4_ParseExcelFormulaW(int32_t hvars, int16_t isLocal, const unsigned char *text, Parsed **handle)
{
    uint16_t *formula;
    int16_t rc;
    (void)hvars;
    *handle = NULL;
    if (text == NULL) return 1;
    formula = Utf8ToUnits(text);
    rc = Parse(isLocal, formula, handle);
    free(formula);
    return rc;
}

static int16_t Parse(int16_t isLocal, const uint16_t *formula, Parsed **handle)
{
    /* One frame per open bracket: the function it belongs to (-1 plain brackets, -2 array braces) and where its
       current argument began. */
    int32_t frameFunc[MAX_ITEMS], frameArg[MAX_ITEMS], depth = 0, i = 0, n;
    Parsed *p;
    for (n = 0; formula[n]; n++) {}
    p = calloc(1, sizeof *p);
    while (i < n) {
        uint16_t c = formula[i];
        if (c == '"' || c == '\'') {                    /* text and quoted sheet names: skip ("" or '' repeat) */
            for (i++; i < n; i++)
                if (formula[i] == c) { if (i + 1 < n && formula[i + 1] == c) i++; else break; }
            if (i >= n) { free(p); return 2; }
            i++;
        } else if (c < 128 && (isalpha(c) || c == '_')) {
            int32_t st = i, j;
            while (i < n && IsNameChar(formula[i])) i++;
            for (j = i; j < n && formula[j] == ' '; j++) {}
            if (j < n && formula[j] == '(' && depth < MAX_ITEMS && p->nfunc < MAX_ITEMS) {
                p->func[p->nfunc] = (Span){ st, -1, Classify(formula + st, i - st), -1 };
                frameFunc[depth] = p->nfunc++;
                frameArg[depth++] = j + 1;
                i = j + 1;
            }
        } else if (c == '(' || c == '{') {
            if (depth >= MAX_ITEMS) { free(p); return 3; }
            frameFunc[depth] = (c == '(') ? -1 : -2;
            frameArg[depth++] = i + 1;
            i++;
        } else if ((c == ',' || (isLocal && c == ';')) && depth > 0 && frameFunc[depth - 1] >= 0) {
            AddArg(p, formula, frameFunc[depth - 1], frameArg[depth - 1], i);
            frameArg[depth - 1] = ++i;
        } else if (c == ')' || c == '}') {
            int32_t f;
            if (depth == 0 || (c == ')') != (frameFunc[depth - 1] != -2)) { free(p); return 4; }
            f = frameFunc[--depth];
            if (f >= 0) {
                int32_t a = frameArg[depth], k = a;
                while (k < i && formula[k] == ' ') k++;
                /* An empty last argument counts only after a separator: "F()" has none, "F(1,)" has two. */
                if (k < i || formula[a - 1] != '(') AddArg(p, formula, f, a, i);
                p->func[f].end = i + 1;
            }
            i++;
        } else {
            i++;
        }
    }
    if (depth != 0) { free(p); return 5; }
    *handle = p;
    return 0;
}

void RSK4_FreeParsedExcelFormulaW(Parsed *p) { free(p); }

static int Matches(int32_t type, int32_t mask) { return mask == -1 || (type & mask) != 0; }

/* Writes (start, end, type) triples of the functions that fit the mask; returns how many. */
int32_t RSK4_GetParsedExcelFormulaTokenPositionsW(Parsed *p, int32_t mask, int32_t *info)
{
    int32_t k, c = 0;
    if (p == NULL) return 0;
    for (k = 0; k < p->nfunc; k++)
        if (Matches(p->func[k].type, mask)) {
            info[3 * c] = p->func[k].start; info[3 * c + 1] = p->func[k].end; info[3 * c + 2] = p->func[k].type; c++;
        }
    return c;
}

/* Same for the arguments of the function whose name starts at funcStart. */
int32_t RSK4_GetParsedExcelFormulaFunctionArgumentPositionsW(Parsed *p, int32_t funcStart, int32_t mask, int32_t *info)
{
    int32_t k, c = 0;
    if (p == NULL) return 0;
    for (k = 0; k < p->narg; k++)
        if (p->func[p->arg[k].func].start == funcStart && Matches(p->arg[k].type, mask)) {
            info[3 * c] = p->arg[k].start; info[3 * c + 1] = p->arg[k].end; info[3 * c + 2] = p->arg[k].type; c++;
        }
    return c;
}
