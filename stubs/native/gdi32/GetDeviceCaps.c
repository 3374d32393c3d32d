/* Stands in for gdi32.dll GetDeviceCaps: the logical pixels per inch of the X display (DISPLAY). */
#include <dlfcn.h>
#include <stddef.h>

#define HORZSIZE 4
#define VERTSIZE 6
#define HORZRES 8
#define VERTRES 10
#define BITSPIXEL 12
#define LOGPIXELSX 88
#define LOGPIXELSY 90

typedef void *(*open_fn)(const char *);
typedef int (*screen_fn)(void *, int);
typedef int (*default_fn)(void *);

/* hdc is not used: every device context here is on the one X screen. */
int GetDeviceCaps(void *hdc, int index)
{
    static void *x11;
    static void *display;
    if (!x11) x11 = dlopen("libX11.so.6", RTLD_LAZY);
    if (!x11) return 0;
    if (!display) display = ((open_fn)dlsym(x11, "XOpenDisplay"))(NULL);
    if (!display) return 0;
    int screen = ((default_fn)dlsym(x11, "XDefaultScreen"))(display);
    int px_w = ((screen_fn)dlsym(x11, "XDisplayWidth"))(display, screen);
    int px_h = ((screen_fn)dlsym(x11, "XDisplayHeight"))(display, screen);
    int mm_w = ((screen_fn)dlsym(x11, "XDisplayWidthMM"))(display, screen);
    int mm_h = ((screen_fn)dlsym(x11, "XDisplayHeightMM"))(display, screen);
    switch (index) {
    case HORZSIZE: return mm_w;
    case VERTSIZE: return mm_h;
    case HORZRES: return px_w;
    case VERTRES: return px_h;
    case BITSPIXEL: return ((screen_fn)dlsym(x11, "XDefaultDepth"))(display, screen);
    case LOGPIXELSX: return mm_w > 0 ? (int)(px_w * 25.4 / mm_w + 0.5) : 0;
    case LOGPIXELSY: return mm_h > 0 ? (int)(px_h * 25.4 / mm_h + 0.5) : 0;
    default: return 0;
    }
}
