/* Stands in for user32.dll's message-queue and cursor calls: Mono keeps its window messages in its own
   managed queue, so the native queue is always empty. */
#include <stdint.h>

/* No native message is ever queued here: the loop that drains mouse messages ends at once. */
int PeekMessage(void *msg, intptr_t hwnd, int filter_min, int filter_max, int remove)
{
    (void)msg; (void)hwnd; (void)filter_min; (void)filter_max; (void)remove;
    return 0;
}

/* There are no native cursors: the load fails, as it does for a file the system cannot read. */
intptr_t LoadCursorFromFile(const char *file) { (void)file; return 0; }
