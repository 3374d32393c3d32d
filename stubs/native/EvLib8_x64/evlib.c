/* Stands in for EvLib8_x64.dll: library start/stop and the temp-data slots the add-in and its progress process share. */
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/mman.h>
#include <unistd.h>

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
