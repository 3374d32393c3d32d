/* Stands in for EvLib8_x64.dll (the Evolver's native genetic engine): library start/stop, the temp-data slots the add-in
   and its progress process share, and the populations the run server searches with (see below). */
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/mman.h>
#include <unistd.h>
#include <time.h>
#include <math.h>
#include <strings.h>

#define NUM_SLOTS 1024
#define SLOT_BYTES 8

static unsigned char *slots;

/* Every process maps one shared file, so a value written in one process is read in the other. */
static unsigned char *temp_data(void)
{
    char path[4096];
    const char *dir = getenv("EVLIB_TEMPDATA_DIR");
    int fd;

    if (slots)
        return slots;
    snprintf(path, sizeof path, "%s/EvLib8_TempData", dir && *dir ? dir : "/dev/shm");
    fd = open(path, O_RDWR | O_CREAT, 0600);
    if (fd < 0)
        return NULL;
    if (ftruncate(fd, NUM_SLOTS * SLOT_BYTES) == 0)
        slots = mmap(NULL, NUM_SLOTS * SLOT_BYTES, PROT_READ | PROT_WRITE, MAP_SHARED, fd, 0);
    close(fd);
    if (slots == MAP_FAILED)
        slots = NULL;
    return slots;
}

short EvInitVB(short baseIndex, short debugFlags, int product, int edition, int language)
{
    return temp_data() ? 0 : 1;
}

short EvFree(void)
{
    if (slots)
        munmap(slots, NUM_SLOTS * SLOT_BYTES);
    slots = NULL;
    return 0;
}

/* Returns 0 on success; a slot out of range or a size above a slot is refused. */
short EvReadTempData(short cnum, void *data, short numBytes)
{
    unsigned char *t = temp_data();
    if (!t || cnum < 0 || cnum >= NUM_SLOTS || numBytes < 0 || numBytes > SLOT_BYTES)
        return 1;
    memcpy(data, t + cnum * SLOT_BYTES, numBytes);
    return 0;
}

short EvWriteTempData(short cnum, const void *data, short numBytes)
{
    unsigned char *t = temp_data();
    if (!t || cnum < 0 || cnum >= NUM_SLOTS || numBytes < 0 || numBytes > SLOT_BYTES)
        return 1;
    memset(t + cnum * SLOT_BYTES, 0, SLOT_BYTES);
    memcpy(t + cnum * SLOT_BYTES, data, numBytes);
    return 0;
}

/* Populations: the run server creates one per optimization; the watcher and the run loop share its run status.
   The genetic engine itself cannot be had: each population here runs a plain search over the genes its caller defines
   (one chromosome per adjustable cell group). The first organism is the cells' original values; after it each organism
   is, by turns, a fresh random one within the genes' ranges or a change of the best organism so far, as the group's
   solving method allows:
     Recipe (and a group of any other method the search does not know): each gene within its range, whole numbers where
       asked; a change moves one or more genes by a step that narrows as the run goes on.
     Budget: as Recipe, but a change moves an amount from one gene to another, so the genes keep their original total.
     Order, Project: the original values in another order; a change swaps two genes.
     Grouping: each gene takes one of the group ids of the table the caller gives (or the original values);
     Schedule: each gene a time block 1..number of blocks.
   The run returns each organism's goal value and (outside the constraint solver) the constraint list: a hard
   constraint's value is nonzero when met, a soft one's is the penalty of the organism. An organism that breaks a hard
   constraint is not valid; the best valid one is kept (the highest, the lowest, or the closest to the target value by
   the goal; the constraint solver's value is taken as the higher the better).
   EvPopReturnResult's penalty list is declared as a SafeArray of doubles passed by value: Mono passes a plain pointer
   to the doubles there (no SAFEARRAY), or NULL for Nothing, and this library reads it so, as many doubles as
   constraints were added. */
#define MAX_POPS 64
#define MAX_GROUPS 64
#define MAX_CONSTRAINTS 4096
enum { M_RECIPE, M_BUDGET, M_ORDER, M_GROUPING, M_SCHEDULE };

typedef struct {
    int defined, method, numGenes, first;
    double *orig, *min, *max;
    short *isInt;
    double *table;
    int tableSize, blocks;
    double crossover, mutationRate;
    short mutationMode;
    int numOpers;
} Group;

static struct {
    int used; short runStatus; int seed; short timerOn;
    int numOrganisms, numGroups; short goal; double target;
    unsigned long long rng;
    Group groups[MAX_GROUPS];
    int numGenes;
    double *current, *best;
    int hasBest, hasLast, lastValid, bestIsValid;
    double bestWith, bestWithout, lastWith, lastWithout;
    double trials, recalcs;
    int numConstraints;
    short hardOrSoft[MAX_CONSTRAINTS];
    double metCount[MAX_CONSTRAINTS];
} pops[MAX_POPS];

static int valid_pop(int h) { return h > 0 && h < MAX_POPS && pops[h].used; }

static double uniform(int h)
{
    pops[h].rng = pops[h].rng * 6364136223846793005ULL + 1442695040888963407ULL;
    return (double)(pops[h].rng >> 11) / 9007199254740992.0;
}

static void free_pop(int h)
{
    int g;
    for (g = 0; g < MAX_GROUPS; g++) {
        Group *gr = &pops[h].groups[g];
        free(gr->orig); free(gr->min); free(gr->max); free(gr->isInt); free(gr->table);
    }
    free(pops[h].current); free(pops[h].best);
    memset(&pops[h], 0, sizeof pops[h]);
}

short EvPopCreate(int numOrganisms, int numAdjustableGroups, short minMaxClosest, double targetVal, int seed, int *thePopHandle)
{
    int i;
    if (numAdjustableGroups < 0 || numAdjustableGroups > MAX_GROUPS || minMaxClosest < 0 || minMaxClosest > 3)
        return 1;
    for (i = 1; i < MAX_POPS; i++)
        if (!pops[i].used) {
            memset(&pops[i], 0, sizeof pops[i]);
            pops[i].used = 1;
            pops[i].numOrganisms = numOrganisms;
            pops[i].numGroups = numAdjustableGroups;
            pops[i].goal = minMaxClosest;
            pops[i].target = targetVal;
            /* A seed of 0 asks the library to choose one; the run reads back the seed it used. */
            pops[i].seed = seed != 0 ? seed : (int)(time(NULL) % 2147483 + 1) * (i + 1) % 2147483647;
            pops[i].rng = (unsigned long long)(unsigned)pops[i].seed * 2654435761ULL + 1;
            *thePopHandle = i;
            return 0;
        }
    return 1;
}

short EvPopDestroy(int popHandle)
{
    if (!valid_pop(popHandle))
        return 1;
    free_pop(popHandle);
    return 0;
}

short EvPopIsValid(int popHandle)
{
    return valid_pop(popHandle) ? 1 : 0;
}

static Group *group(int h, int g)
{
    return valid_pop(h) && g >= 0 && g < pops[h].numGroups ? &pops[h].groups[g] : NULL;
}

/* The solving method comes by its English name ("Recipe", "Budget", "Order", "Grouping", "Project", "Schedule"). */
short EvPopDefineChromosome(int thePopHandle, int adjustableGroupNum, const char *solvingMethod, int numGenes, const double *theOriginalValues)
{
    Group *g = group(thePopHandle, adjustableGroupNum);
    int i;
    if (!g || g->defined || numGenes <= 0 || !solvingMethod)
        return 1;
    g->method = !strcasecmp(solvingMethod, "Budget") ? M_BUDGET
              : !strcasecmp(solvingMethod, "Order") || !strcasecmp(solvingMethod, "Project") ? M_ORDER
              : !strcasecmp(solvingMethod, "Grouping") ? M_GROUPING
              : !strcasecmp(solvingMethod, "Schedule") ? M_SCHEDULE : M_RECIPE;
    g->numGenes = numGenes;
    g->orig = calloc(numGenes, sizeof(double));
    g->min = calloc(numGenes, sizeof(double));
    g->max = calloc(numGenes, sizeof(double));
    g->isInt = calloc(numGenes, sizeof(short));
    for (i = 0; i < numGenes; i++)
        g->orig[i] = g->min[i] = g->max[i] = theOriginalValues[i];
    g->first = pops[thePopHandle].numGenes;
    g->defined = 1;
    pops[thePopHandle].numGenes += numGenes;
    pops[thePopHandle].current = realloc(pops[thePopHandle].current, pops[thePopHandle].numGenes * sizeof(double));
    pops[thePopHandle].best = realloc(pops[thePopHandle].best, pops[thePopHandle].numGenes * sizeof(double));
    return 0;
}

int EvChrGetGeneCount(int thePopHandle, int chromosomeNum)
{
    Group *g = group(thePopHandle, chromosomeNum);
    return g ? g->numGenes : 0;
}

short EvGeneSetRange(int thePopHandle, int adjustableGroupNum, int geneNum, double minValue, double maxValue, short mustBeInteger)
{
    Group *g = group(thePopHandle, adjustableGroupNum);
    if (!g || geneNum < 0 || geneNum >= g->numGenes || minValue > maxValue)
        return 1;
    g->min[geneNum] = minValue;
    g->max[geneNum] = maxValue;
    g->isInt[geneNum] = mustBeInteger != 0;
    return 0;
}

short EvGeneGetRange(int thePopHandle, int adjustableGroupNum, int geneNum, double *minValue, double *maxValue, short *mustBeInteger)
{
    Group *g = group(thePopHandle, adjustableGroupNum);
    if (!g || geneNum < 0 || geneNum >= g->numGenes)
        return 1;
    *minValue = g->min[geneNum];
    *maxValue = g->max[geneNum];
    *mustBeInteger = g->isInt[geneNum];
    return 0;
}

/* Grouping: Val1 group ids in the table; Project: a Val1 x Val2 precedence table; Schedule: Val2 time blocks. */
typedef struct { int32_t val1, val2; } SharedConstraints;
short EvChrSetConstraints(int thePopHandle, int chromosomeNum, const SharedConstraints *p, const double *theTable)
{
    Group *g = group(thePopHandle, chromosomeNum);
    if (!g || !p)
        return 1;
    if (g->method == M_GROUPING && theTable && p->val1 > 0) {
        g->tableSize = p->val1;
        g->table = realloc(g->table, p->val1 * sizeof(double));
        memcpy(g->table, theTable, p->val1 * sizeof(double));
    } else if (g->method == M_SCHEDULE)
        g->blocks = p->val2;
    return 0;
}

short EvChrSetCrossoverRate(int thePopHandle, int adjustableGroupNum, double theRate)
{
    Group *g = group(thePopHandle, adjustableGroupNum);
    if (!g || theRate < 0 || theRate > 1)
        return 1;
    g->crossover = theRate;
    return 0;
}

double EvChrGetCrossoverRate(int thePopHandle, int adjustableGroupNum)
{
    Group *g = group(thePopHandle, adjustableGroupNum);
    return g ? g->crossover : 0;
}

/* Mode 1 is the automatic mutation rate; mode 0 takes the rate given. */
short EvChrSetMutationMode(int thePopHandle, int adjustableGroupNum, short theMode, double theRate)
{
    Group *g = group(thePopHandle, adjustableGroupNum);
    if (!g || theMode < 0 || theMode > 1 || theRate < 0)
        return 1;
    g->mutationMode = theMode;
    g->mutationRate = theRate;
    return 0;
}

short EvChrGetMutationMode(int thePopHandle, int adjustableGroupNum, short *theMode, double *theRate)
{
    Group *g = group(thePopHandle, adjustableGroupNum);
    if (!g)
        return 1;
    *theMode = g->mutationMode;
    *theRate = g->mutationRate;
    return 0;
}

double EvChrGetCurrentMutationRate(int thePopHandle, int adjustableGroupNum)
{
    Group *g = group(thePopHandle, adjustableGroupNum);
    return !g ? 0 : g->mutationMode == 1 ? 1.0 / (g->numGenes + 1) : g->mutationRate;
}

/* The operators the library knows, by the English names the callers use; an unknown name gives -1. */
static const char *s_Operators[] = { "Default parent selection", "Default mutation", "Default crossover", "Default backtrack",
    "Arithmetic crossover", "Heuristic crossover", "Cauchy mutation", "Boundary mutation", "Non-uniform mutation",
    "Linear", "Local search" };
#define NUM_OPERATORS (int)(sizeof s_Operators / sizeof *s_Operators)

short EvOperGetIndexFromName(const char *operName)
{
    int i;
    for (i = 0; operName && i < NUM_OPERATORS; i++)
        if (!strcasecmp(operName, s_Operators[i]))
            return (short)i;
    return -1;
}

short EvChrOperAdd(int popHandle, int chromosomeNum, short operIndex)
{
    Group *g = group(popHandle, chromosomeNum);
    if (!g || operIndex < 0 || operIndex >= NUM_OPERATORS)
        return 1;
    g->numOpers++;
    return 0;
}

/* hardOrSoft: 0 hard, 1 soft. Gives the constraint's index, or -1 when it cannot be added. */
int EvConstraintAddWVB(int popHandle, uint16_t **constraintName, short hardOrSoft)
{
    if (!valid_pop(popHandle) || pops[popHandle].numConstraints >= MAX_CONSTRAINTS)
        return -1;
    pops[popHandle].hardOrSoft[pops[popHandle].numConstraints] = hardOrSoft;
    return pops[popHandle].numConstraints++;
}

/* How many evaluated organisms met the constraint. */
double EvConstraintGetRecalcsMetCount(int popHandle, int constraintNum)
{
    if (!valid_pop(popHandle) || constraintNum < 0 || constraintNum >= pops[popHandle].numConstraints)
        return 0;
    return pops[popHandle].metCount[constraintNum];
}

static double clamp_gene(Group *g, int i, double v)
{
    if (g->isInt[i])
        v = floor(v + 0.5);
    if (v < g->min[i])
        v = g->isInt[i] ? ceil(g->min[i]) : g->min[i];
    if (v > g->max[i])
        v = g->isInt[i] ? floor(g->max[i]) : g->max[i];
    return v;
}

static double random_gene(int h, Group *g, int i)
{
    return clamp_gene(g, i, g->min[i] + uniform(h) * (g->max[i] - g->min[i] + (g->isInt[i] ? 1 : 0)) - (g->isInt[i] ? 0.5 : 0));
}

/* Fills genes (the group's part) with a fresh organism (fresh != 0) or a change of the best one. */
static void make_genes(int h, Group *g, double *genes, int fresh, double step)
{
    int i, j, n = g->numGenes;
    double t, amount;
    switch (g->method) {
    case M_ORDER:
        if (fresh)
            for (i = n - 1; i > 0; i--) { j = (int)(uniform(h) * (i + 1)); t = genes[i]; genes[i] = genes[j]; genes[j] = t; }
        else if (n > 1) {
            i = (int)(uniform(h) * n); j = (int)(uniform(h) * n);
            t = genes[i]; genes[i] = genes[j]; genes[j] = t;
        }
        break;
    case M_GROUPING:
        for (i = 0; i < n; i++)
            if (fresh || uniform(h) < 1.0 / n)
                genes[i] = g->tableSize ? g->table[(int)(uniform(h) * g->tableSize)] : g->orig[(int)(uniform(h) * n)];
        break;
    case M_SCHEDULE:
        for (i = 0; i < n; i++)
            if (g->blocks > 0 && (fresh || uniform(h) < 1.0 / n))
                genes[i] = 1 + (int)(uniform(h) * g->blocks);
        break;
    case M_BUDGET:
        if (n < 2)
            break;
        i = (int)(uniform(h) * n); j = (int)(uniform(h) * n);
        if (i == j)
            break;
        amount = (fresh ? uniform(h) : step * (uniform(h) - 0.5) * 2) * (g->max[i] - g->min[i]);
        if (g->isInt[i] || g->isInt[j])
            amount = floor(amount + 0.5);
        if (genes[i] + amount > g->max[i]) amount = g->max[i] - genes[i];
        if (genes[i] + amount < g->min[i]) amount = g->min[i] - genes[i];
        if (genes[j] - amount > g->max[j]) amount = genes[j] - g->max[j];
        if (genes[j] - amount < g->min[j]) amount = genes[j] - g->min[j];
        genes[i] += amount;
        genes[j] -= amount;
        break;
    default:
        for (i = 0; i < n; i++)
            if (fresh)
                genes[i] = random_gene(h, g, i);
            else if (uniform(h) < 2.0 / n)
                genes[i] = clamp_gene(g, i, genes[i] + step * (uniform(h) - 0.5) * 2 * (g->max[i] - g->min[i] + (g->isInt[i] ? 1 : 0)));
        break;
    }
}

/* The next organism to evaluate, written to theGenes (all groups' genes, group after group). */
short EvPopConstructEvalOrg(int popHandle, double *theGenes)
{
    int h = popHandle, gi, fresh;
    double step;
    if (!valid_pop(h) || pops[h].numGenes == 0)
        return 1;
    for (gi = 0; gi < pops[h].numGroups; gi++)
        if (!pops[h].groups[gi].defined)
            return 1;
    if (pops[h].recalcs == 0 || !pops[h].hasBest) {
        /* The original solution first; while none is valid yet, fresh organisms. */
        for (gi = 0; gi < pops[h].numGroups; gi++) {
            Group *g = &pops[h].groups[gi];
            memcpy(pops[h].current + g->first, g->orig, g->numGenes * sizeof(double));
            if (pops[h].recalcs > 0)
                make_genes(h, g, pops[h].current + g->first, 1, 1);
        }
    } else {
        memcpy(pops[h].current, pops[h].best, pops[h].numGenes * sizeof(double));
        fresh = uniform(h) < 0.2;
        /* The step of a change narrows from the whole range to a hundredth of it over the first thousand organisms. */
        step = 0.01 + 0.99 / (1 + pops[h].recalcs / 50.0);
        for (gi = 0; gi < pops[h].numGroups; gi++) {
            Group *g = &pops[h].groups[gi];
            make_genes(h, g, pops[h].current + g->first, fresh, step);
        }
    }
    memcpy(theGenes, pops[h].current, pops[h].numGenes * sizeof(double));
    return 0;
}

static int better(int h, double a, double b)
{
    switch (pops[h].goal) {
    case 0: return a < b;
    case 2: return fabs(a - pops[h].target) < fabs(b - pops[h].target);
    default: return a > b;
    }
}

/* Stores the result of the organism last constructed. returnedFlags bit 1: a new best. */
typedef struct { int32_t iters; double mean, stdev, min, max; int32_t validTrialCount; double efConstrainedValue;
    int32_t efMet; double efTrialCount; int32_t efOptimizationNumber; } ExtraLogData;
short EvPopReturnResult(int popHandle, double objectiveFunctionResult, const double *penaltyList, ExtraLogData *extraData, int *returnedFlags)
{
    int h = popHandle, i, valid = 1;
    double penalty = 0, withPenalties;
    if (!valid_pop(h) || !pops[h].current)
        return 1;
    for (i = 0; penaltyList && i < pops[h].numConstraints; i++)
        if (pops[h].hardOrSoft[i] == 0) {
            if (penaltyList[i] == 0 || isnan(penaltyList[i]))
                valid = 0;
            else
                pops[h].metCount[i]++;
        } else if (!isnan(penaltyList[i])) {
            penalty += fabs(penaltyList[i]);
            if (penaltyList[i] == 0)
                pops[h].metCount[i]++;
        }
    if (isnan(objectiveFunctionResult) || objectiveFunctionResult <= -1e300)
        valid = 0;
    withPenalties = pops[h].goal == 0 ? objectiveFunctionResult + penalty : objectiveFunctionResult - penalty;
    pops[h].recalcs++;
    pops[h].hasLast = 1;
    pops[h].lastValid = valid;
    pops[h].lastWith = withPenalties;
    pops[h].lastWithout = objectiveFunctionResult;
    *returnedFlags = 0;
    if (valid) {
        pops[h].trials++;
        if (!pops[h].hasBest || better(h, withPenalties, pops[h].bestWith)) {
            pops[h].hasBest = 1;
            pops[h].bestWith = withPenalties;
            pops[h].bestWithout = objectiveFunctionResult;
            memcpy(pops[h].best, pops[h].current, pops[h].numGenes * sizeof(double));
            *returnedFlags = 1;
        }
    }
    if (extraData)
        extraData->iters = (int32_t)pops[h].recalcs;
    return 0;
}

/* Organism -5 is the last one evaluated, -1 (or 0) the best. theFlag bit 2: no such solution (empty). */
short EvOrgGetResult2(int thePopHandle, int orgNum, double *withPenalties, double *withoutPenalties, short *theFlag)
{
    int h = thePopHandle;
    if (!valid_pop(h))
        return 1;
    if (orgNum == -5) {
        *theFlag = pops[h].hasLast && pops[h].lastValid ? 0 : 2;
        *withPenalties = pops[h].lastWith;
        *withoutPenalties = pops[h].lastWithout;
    } else {
        *theFlag = pops[h].hasBest ? 0 : 2;
        *withPenalties = pops[h].bestWith;
        *withoutPenalties = pops[h].bestWithout;
    }
    return 0;
}

short EvOrgGetGenes(int thePopHandle, int orgNum, double *theGenes)
{
    int h = thePopHandle;
    if (!valid_pop(h) || !pops[h].numGenes)
        return 1;
    memcpy(theGenes, orgNum == -5 || !pops[h].hasBest ? pops[h].current : pops[h].best, pops[h].numGenes * sizeof(double));
    return 0;
}

/* Valid organisms evaluated, and all evaluated. */
double EvPopGetTrialCount(int thePopHandle)
{
    return valid_pop(thePopHandle) ? pops[thePopHandle].trials : 0;
}

double EvPopGetRecalcCount(int thePopHandle)
{
    return valid_pop(thePopHandle) ? pops[thePopHandle].recalcs : 0;
}

short EvPopGetRunStatus(int popHandle)
{
    return valid_pop(popHandle) ? pops[popHandle].runStatus : 0;
}

short EvPopSetRunStatus(int popHandle, short runStatus)
{
    if (!valid_pop(popHandle))
        return 1;
    pops[popHandle].runStatus = runStatus;
    return 0;
}

/* The watcher locks a population while it reads it; a lock on a population that does not exist is refused. */
static int locks[MAX_POPS];

short EvPopLock(int popHandle)
{
    if (!valid_pop(popHandle))
        return 1;
    locks[popHandle]++;
    return 0;
}

short EvPopUnlock(int popHandle)
{
    if (!valid_pop(popHandle) || locks[popHandle] == 0)
        return 1;
    locks[popHandle]--;
    return 0;
}

/* Milliseconds since the process first asked for a population's timer (the run timer of the stand-in). */
int EvPopGetTimerValue(int popHandle)
{
    static struct timespec start;
    struct timespec now;
    if (!valid_pop(popHandle))
        return 0;
    clock_gettime(CLOCK_MONOTONIC, &now);
    if (start.tv_sec == 0 && start.tv_nsec == 0)
        start = now;
    return (int)((now.tv_sec - start.tv_sec) * 1000 + (now.tv_nsec - start.tv_nsec) / 1000000);
}

/* The seed the population's random numbers start from (chosen at creation when 0 was passed). */
int EvPopGetSeed(int popHandle)
{
    return valid_pop(popHandle) ? pops[popHandle].seed : 0;
}

/* The run timer is switched on when the engine starts and off while the run is paused. */
short EvPopSetTimerState(int popHandle, short timerOn)
{
    if (!valid_pop(popHandle))
        return 1;
    pops[popHandle].timerOn = timerOn;
    return 0;
}

/* Trial logs. A run creates its log with EvLogCreateWVB, whose chromosome list is a SafeArray of structures each
   holding a SafeArray: Mono aborts the process marshalling a filled one, before any call. This library therefore has
   no EvLogCreateWVB entry (a missing entry fails first, with EntryPointNotFoundException, which the run reports), and
   no log is written here. Asking a log's counts finds no log this library wrote: a missing file gives error 1, any
   other file error 2, and nothing is counted. */
static int log_state(uint16_t **logFileName)
{
    char path[4096];
    size_t n = 0;
    const uint16_t *s = logFileName ? *logFileName : NULL;
    while (s && s[n] && n < sizeof path - 1) {
        path[n] = s[n] == '\\' ? '/' : (char)s[n];
        n++;
    }
    path[n] = 0;
    return n > 0 && access(path, F_OK) == 0 ? 2 : 1;
}

int EvLogGetCountsWVB(uint16_t **logFileName, int *numChromosomes, int *numGenesPerOrganism, int *numConstraints, int *extraDataSize)
{
    *numChromosomes = *numGenesPerOrganism = *numConstraints = *extraDataSize = 0;
    return log_state(logFileName);
}

int EvLogGetRecordCountsWVB(uint16_t **logFileName, int *trialCount, int *progressStepCount)
{
    *trialCount = *progressStepCount = 0;
    return log_state(logFileName);
}
