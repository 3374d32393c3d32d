/* Stands in for EvLib8_x64.dll: library start/stop and the temp-data slots the add-in and its progress process share. */
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/mman.h>
#include <unistd.h>
#include <time.h>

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

/* Populations: the run server creates one per optimization; the watcher and the run loop share its run status. */
#define MAX_POPS 64
static struct { int used; short runStatus; int seed; short timerOn; } pops[MAX_POPS];

short EvPopCreate(int numOrganisms, int numAdjustableGroups, short minMaxClosest, double targetVal, int seed, int *thePopHandle)
{
    int i;
    for (i = 1; i < MAX_POPS; i++)
        if (!pops[i].used) {
            pops[i].used = 1;
            pops[i].runStatus = 0;
            pops[i].timerOn = 0;
            /* A seed of 0 asks the library to choose one; the run reads back the seed it used. */
            pops[i].seed = seed != 0 ? seed : (int)(time(NULL) % 2147483 + 1) * (i + 1) % 2147483647;
            *thePopHandle = i;
            return 0;
        }
    return 1;
}

static int valid_pop(int h) { return h > 0 && h < MAX_POPS && pops[h].used; }

short EvPopDestroy(int popHandle)
{
    if (!valid_pop(popHandle))
        return 1;
    pops[popHandle].used = 0;
    return 0;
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
#include <time.h>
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

/* Trial logs. A run writes its log with EvLogCreateWVB/EvLogWriteRecordWVB, whose descriptions and records come as
   SafeArrays, which Mono does not marshal; no log is written here. Asking a log's counts therefore finds no log this
   library wrote: a missing file gives error 1, any other file error 2, and nothing is counted. */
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
