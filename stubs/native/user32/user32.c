/* Stands in for user32.dll: the window calls the parts make on handles, answered from the X server (Mono's window handles are X windows). */
#define _GNU_SOURCE
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/Xatom.h>
#include <X11/Xlibint.h>
#include <X11/extensions/XResproto.h>
#include <dlfcn.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

typedef uint32_t HWND; /* X window ids fit in 32 bits; IntPtr and Integer callers both pass them */
typedef struct { int left, top, right, bottom; } RECT;

/* Xlib is loaded on first use so the library itself needs no link flags. */
static struct {
    void *lib; Display *d; int err;
    Display *(*OpenDisplay)(const char *);
    void *(*SetErrorHandler)(int (*)(Display *, XErrorEvent *));
    Status (*QueryTree)(Display *, Window, Window *, Window *, Window **, unsigned int *);
    Status (*GetWindowAttributes)(Display *, Window, XWindowAttributes *);
    int (*GetWindowProperty)(Display *, Window, Atom, long, long, Bool, Atom, Atom *, int *, unsigned long *, unsigned long *, unsigned char **);
    Atom (*InternAtom)(Display *, const char *, Bool);
    int (*Free)(void *);
    Status (*FetchName)(Display *, Window, char **);
    Status (*GetClassHint)(Display *, Window, XClassHint *);
    int (*MapRaised)(Display *, Window);
    int (*UnmapWindow)(Display *, Window);
    int (*RaiseWindow)(Display *, Window);
    int (*SetInputFocus)(Display *, Window, int, Time);
    int (*GetInputFocus)(Display *, Window *, int *);
    Bool (*TranslateCoordinates)(Display *, Window, Window, int, int, int *, int *, Window *);
    int (*SetTransientForHint)(Display *, Window, Window);
    Status (*IconifyWindow)(Display *, Window, int);
    int (*Sync)(Display *, Bool);
    Window (*CreateSimpleWindow)(Display *, Window, int, int, unsigned, unsigned, unsigned, unsigned long, unsigned long);
    int (*StoreName)(Display *, Window, const char *);
    int (*SelectInput)(Display *, Window, long);
    int (*MapWindow)(Display *, Window);
    int (*NextEvent)(Display *, XEvent *);
    int (*DrawString)(Display *, Drawable, GC, int, int, const char *, int);
    int (*DrawRectangle)(Display *, Drawable, GC, int, int, unsigned, unsigned);
    int (*DestroyWindow)(Display *, Window);
    Bool (*QueryExtension)(Display *, const char *, int *, int *, int *);
    void *(*getRequest)(Display *, CARD8, size_t);
    int (*data32)(Display *, const long *, unsigned);
    Status (*reply)(Display *, xReply *, int, Bool);
    int (*read)(Display *, char *, long);
} X;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static HWND disabled[64];
static Window topmost[64]; /* top-level windows in the topmost band, kept above the others */
static int (*prev_handler)(Display *, XErrorEvent *);

static int on_error(Display *d, XErrorEvent *e) { (void)d; (void)e; X.err = 1; return 0; }

#define SYM(n) if (!(*(void **)&X.n = dlsym(X.lib, "X" #n))) return NULL
static Display *xopen(void)
{
    if (X.d) return X.d;
    if (!X.lib && !(X.lib = dlopen("libX11.so.6", RTLD_NOW | RTLD_GLOBAL))) return NULL;
    SYM(OpenDisplay); SYM(SetErrorHandler); SYM(QueryTree); SYM(GetWindowAttributes); SYM(GetWindowProperty);
    SYM(InternAtom); SYM(Free); SYM(FetchName); SYM(GetClassHint); SYM(MapRaised); SYM(UnmapWindow); SYM(RaiseWindow);
    SYM(SetInputFocus); SYM(GetInputFocus); SYM(TranslateCoordinates); SYM(SetTransientForHint); SYM(IconifyWindow);
    SYM(Sync); SYM(CreateSimpleWindow); SYM(StoreName); SYM(SelectInput); SYM(MapWindow); SYM(NextEvent);
    SYM(DrawString); SYM(DrawRectangle); SYM(DestroyWindow); SYM(QueryExtension);
    if (!(*(void **)&X.getRequest = dlsym(X.lib, "_XGetRequest")) || !(*(void **)&X.data32 = dlsym(X.lib, "_XData32"))
        || !(*(void **)&X.reply = dlsym(X.lib, "_XReply")) || !(*(void **)&X.read = dlsym(X.lib, "_XRead"))) return NULL;
    return X.d = X.OpenDisplay(NULL);
}

/* Every call holds the lock and swaps in a quiet error handler, so a stale handle only gives a failed answer. */
static Display *enter(void)
{
    pthread_mutex_lock(&lock);
    Display *d = xopen();
    if (!d) { pthread_mutex_unlock(&lock); return NULL; }
    X.err = 0;
    prev_handler = (int (*)(Display *, XErrorEvent *))X.SetErrorHandler(on_error);
    return d;
}
static void leave(Display *d) { X.Sync(d, False); X.SetErrorHandler(prev_handler); pthread_mutex_unlock(&lock); }

static int valid(Display *d, HWND w) { XWindowAttributes a; return w && X.GetWindowAttributes(d, w, &a) && !X.err; }

static Window parent_of(Display *d, Window w, Window *root)
{
    Window r = 0, p = 0, *kids = NULL; unsigned n = 0;
    if (!X.QueryTree(d, w, &r, &p, &kids, &n) || X.err) return 0;
    if (kids) X.Free(kids);
    if (root) *root = r;
    return p;
}

/* The top-level window holding w: the ancestor just below the root. */
static Window toplevel(Display *d, Window w)
{
    Window root = 0, p;
    while (w && (p = parent_of(d, w, &root)) && p != root) w = p;
    return w;
}

static long card_prop(Display *d, Window w, const char *name, long dflt)
{
    Atom type; int fmt; unsigned long n = 0, after; unsigned char *data = NULL; long v = dflt;
    if (X.GetWindowProperty(d, w, X.InternAtom(d, name, False), 0, 1, False, AnyPropertyType, &type, &fmt, &n, &after, &data) == Success
        && !X.err && data && n > 0 && fmt == 32) v = *(long *)data;
    if (data) X.Free(data);
    return v;
}

static void to_utf16(const char *s, uint16_t *buf, int max)
{
    int i = 0;
    if (max <= 0) return;
    for (; s && *s && i < max - 1; s++) buf[i++] = (unsigned char)*s;
    buf[i] = 0;
}
static void from_utf16(const uint16_t *s, char *buf, int max)
{
    int i = 0;
    for (; s && *s && i < max - 1; s++) buf[i++] = *s < 128 ? (char)*s : '?';
    buf[i] = 0;
}

static int class_is(Display *d, Window w, const char *cls)
{
    XClassHint h = { 0, 0 }; int r = 0;
    if (X.GetClassHint(d, w, &h) && !X.err) r = (h.res_class && !strcmp(h.res_class, cls)) || (h.res_name && !strcmp(h.res_name, cls));
    X.err = 0;
    if (h.res_name) X.Free(h.res_name);
    if (h.res_class) X.Free(h.res_class);
    return r;
}
static int name_is(Display *d, Window w, const char *name)
{
    char *t = NULL; int r = 0;
    if (X.FetchName(d, w, &t) && !X.err && t) r = !strcmp(t, name);
    X.err = 0;
    if (t) X.Free(t);
    return r;
}

/* Children of w from the top of the z-order down (X lists them bottom first); the caller frees them. */
static Window *children(Display *d, Window w, unsigned *n)
{
    Window r, p, *kids = NULL;
    *n = 0;
    if (!X.QueryTree(d, w, &r, &p, &kids, n) || X.err) return NULL;
    for (unsigned i = 0; i < *n / 2; i++) { Window t = kids[i]; kids[i] = kids[*n - 1 - i]; kids[*n - 1 - i] = t; }
    return kids;
}

/* Windows matching class/name below 'parent' (the whole tree, two levels deep, when searching from the root). */
static Window find(Display *d, Window parent, Window after, const char *cls, const char *name, int depth, int *passed)
{
    unsigned n; Window *kids = children(d, parent, &n), found = 0;
    for (unsigned i = 0; kids && i < n && !found; i++) {
        if ((!cls || class_is(d, kids[i], cls)) && (!name || name_is(d, kids[i], name))) {
            if (*passed) found = kids[i];
            else if (kids[i] == after) *passed = 1;
        }
        if (!found && depth > 0) found = find(d, kids[i], after, cls, name, depth - 1, passed);
    }
    if (kids) X.Free(kids);
    return found;
}

static intptr_t find_ex(HWND parent, HWND after, const uint16_t *cls16, const uint16_t *name16)
{
    char cls[256], name[1024]; Display *d = enter(); Window r = 0; int passed = after == 0;
    if (!d) return 0;
    from_utf16(cls16, cls, sizeof cls); from_utf16(name16, name, sizeof name);
    Window root = DefaultRootWindow(d);
    r = find(d, parent ? parent : root, after, cls16 ? cls : NULL, name16 ? name : NULL, parent ? 0 : 2, &passed);
    leave(d);
    return r;
}

/* Raising a window never puts it above the topmost band: those are raised again after it. */
static void raise_window(Display *d, Window t, int map)
{
    if (map) X.MapRaised(d, t); else X.RaiseWindow(d, t);
    for (int i = 0; i < 64; i++) if (topmost[i] && topmost[i] != t) { if (valid(d, topmost[i])) X.RaiseWindow(d, topmost[i]); else topmost[i] = 0; }
    X.err = 0;
}
static void set_topmost(Window t, int on)
{
    int free_slot = -1;
    for (int i = 0; i < 64; i++) { if (topmost[i] == t) { if (!on) topmost[i] = 0; return; } if (!topmost[i] && free_slot < 0) free_slot = i; }
    if (on && free_slot >= 0) topmost[free_slot] = t;
}

intptr_t FindWindowW(const uint16_t *cls, const uint16_t *name) { return find_ex(0, 0, cls, name); }
intptr_t FindWindowExW(HWND parent, HWND after, const uint16_t *cls, const uint16_t *name) { return find_ex(parent, after, cls, name); }

int SetProcessDPIAware(void) { return 1; }
/* X lets any client raise any window, so the permission is always granted. */
int AllowSetForegroundWindow(int pid) { (void)pid; return 1; }

/* The process of the client that created window w, asked of the server's X-Resource extension. */
static long client_pid(Display *d, Window w)
{
    int major, ev, er; long spec[2] = { (long)w, 2 /* XRES_CLIENT_ID_PID_MASK */ }, pid = 0;
    xXResQueryClientIdsReply rep; xXResQueryClientIdsReq *req;
    if (!X.QueryExtension(d, XRES_NAME, &major, &ev, &er)) return 0;
    LockDisplay(d);
    req = X.getRequest(d, X_XResQueryClientIds, sz_xXResQueryClientIdsReq);
    req->reqType = major; req->XResReqType = X_XResQueryClientIds; req->numSpecs = 1; req->length += 2;
    X.data32(d, spec, 8);
    if (!X.reply(d, (xReply *)&rep, 0, False) || X.err) { UnlockDisplay(d); return 0; }
    if (rep.length > 0 && rep.length < 1024) {
        CARD32 *buf = malloc(rep.length * 4);
        X.read(d, (char *)buf, rep.length * 4);
        for (unsigned i = 0, k = 0; i < rep.numIds && k + 3 <= rep.length; i++) {
            if ((buf[k + 1] & 2) && buf[k + 2] == 4 && k + 4 <= rep.length) pid = buf[k + 3];
            k += 3 + buf[k + 2] / 4;
        }
        free(buf);
    }
    UnlockDisplay(d);
    return pid;
}

int GetWindowThreadProcessId(HWND w, int *pid)
{
    Display *d = enter(); long p = 0;
    if (!d) { if (pid) *pid = 0; return 0; }
    for (Window x = w, root = 0; x && valid(d, x) && !p; x = parent_of(d, x, &root)) {
        p = card_prop(d, x, "_NET_WM_PID", 0);
        if (x == root) break;
    }
    if (!p && valid(d, w)) p = client_pid(d, w);
    leave(d);
    if (pid) *pid = (int)p;
    return (int)p;
}

/* A message cannot be delivered to another process's X window; WM_NULL (the liveness ping) succeeds while the window exists. */
intptr_t SendMessageTimeoutA(HWND w, int msg, int wp, int lp, int flags, int timeout, int result)
{
    (void)wp; (void)lp; (void)flags; (void)timeout; (void)result;
    Display *d = enter(); int ok;
    if (!d) return 0;
    ok = msg == 0 && valid(d, w);
    leave(d);
    return ok;
}

int IsWindowVisible(HWND w)
{
    Display *d = enter(); XWindowAttributes a; int r = 0;
    if (!d) return 0;
    if (w && X.GetWindowAttributes(d, w, &a) && !X.err) r = a.map_state == IsViewable;
    leave(d);
    return r;
}

/* Iconic when the window manager marks the top-level window so (WM_STATE 3). */
int IsIconic(HWND w)
{
    Display *d = enter(); int r = 0;
    if (!d) return 0;
    if (valid(d, w)) {
        Window t = toplevel(d, w);
        r = card_prop(d, w, "WM_STATE", 0) == IconicState || card_prop(d, t, "WM_STATE", 0) == IconicState;
    }
    leave(d);
    return r;
}

int SetForegroundWindow(HWND w)
{
    Display *d = enter(); XWindowAttributes a; int r = 0;
    if (!d) return 0;
    if (valid(d, w)) {
        raise_window(d, toplevel(d, w), 0);
        if (X.GetWindowAttributes(d, w, &a) && a.map_state == IsViewable) X.SetInputFocus(d, w, RevertToParent, CurrentTime);
        r = !X.err;
    }
    leave(d);
    return r;
}

intptr_t GetForegroundWindow(void)
{
    Display *d = enter(); Window f = 0; int rev;
    if (!d) return 0;
    X.GetInputFocus(d, &f, &rev);
    leave(d);
    return f > 1 ? (intptr_t)f : 0;
}

#define HWND_TOPMOST (-1)
#define HWND_NOTOPMOST (-2)
#define SWP_SHOWWINDOW 0x40
#define SWP_HIDEWINDOW 0x80
/* Only z-order and visibility are applied: a topmost window joins the topmost band and is raised. */
int SetWindowPos(HWND w, intptr_t after, int x, int y, int cx, int cy, int flags)
{
    (void)x; (void)y; (void)cx; (void)cy;
    Display *d = enter(); int r = 0;
    if (!d) return 0;
    if (valid(d, w)) {
        Window t = toplevel(d, w);
        if ((int)after == HWND_TOPMOST || (int)after == HWND_NOTOPMOST) set_topmost(t, (int)after == HWND_TOPMOST);
        if (flags & SWP_HIDEWINDOW) X.UnmapWindow(d, t);
        else if (flags & SWP_SHOWWINDOW) raise_window(d, t, 1);
        else if ((int)after == HWND_TOPMOST) raise_window(d, t, 0);
        r = !X.err;
    }
    leave(d);
    return r;
}

#define AW_HIDE 0x10000
/* The slide is not drawn: the window is shown (raised) or hidden at once. */
int AnimateWindow(HWND w, int time, int flags)
{
    (void)time;
    Display *d = enter(); int r = 0;
    if (!d) return 0;
    if (valid(d, w)) {
        Window t = toplevel(d, w);
        if (flags & AW_HIDE) X.UnmapWindow(d, t); else raise_window(d, t, 1);
        r = !X.err;
    }
    leave(d);
    return r;
}

int ShowWindow(HWND w, int cmd)
{
    Display *d = enter(); XWindowAttributes a; int was = 0;
    if (!d) return 0;
    if (w && X.GetWindowAttributes(d, w, &a) && !X.err) {
        Window t = toplevel(d, w);
        was = a.map_state == IsViewable;
        if (cmd == 0) X.UnmapWindow(d, t);
        else if (cmd == 2 || cmd == 6 || cmd == 7) X.IconifyWindow(d, t, DefaultScreen(d));
        else raise_window(d, t, 1);
    }
    leave(d);
    return was;
}

/* X has no disabled windows; the state is kept here for IsWindowEnabled. Returns whether it was disabled. */
int EnableWindow(HWND w, int enable)
{
    int i, was = 0, free_slot = -1;
    pthread_mutex_lock(&lock);
    for (i = 0; i < 64; i++) { if (disabled[i] == w && w) { was = 1; if (enable) disabled[i] = 0; } if (!disabled[i] && free_slot < 0) free_slot = i; }
    if (!enable && !was && free_slot >= 0) disabled[free_slot] = w;
    pthread_mutex_unlock(&lock);
    return was;
}
int IsWindowEnabled(HWND w) { int was = EnableWindow(w, 1); if (was) EnableWindow(w, 0); return !was; }

int GetWindowRect(HWND w, RECT *r)
{
    Display *d = enter(); XWindowAttributes a; Window c; int x = 0, y = 0, ok = 0;
    if (!d) return 0;
    if (w && X.GetWindowAttributes(d, w, &a) && !X.err && X.TranslateCoordinates(d, w, a.root, 0, 0, &x, &y, &c)) {
        r->left = x; r->top = y; r->right = x + a.width; r->bottom = y + a.height; ok = 1;
    }
    leave(d);
    return ok;
}

int GetWindowTextLengthW(HWND w)
{
    Display *d = enter(); char *t = NULL; int n = 0;
    if (!d) return 0;
    if (w && ((X.FetchName(d, w, &t) && !X.err && t) || (valid(d, w) && X.FetchName(d, toplevel(d, w), &t) && t))) n = (int)strlen(t);
    if (t) X.Free(t);
    leave(d);
    return n;
}
int GetWindowTextW(HWND w, uint16_t *buf, int max)
{
    Display *d = enter(); char *t = NULL;
    if (!d) return 0;
    if (!(w && X.FetchName(d, w, &t) && !X.err && t)) { X.err = 0; t = NULL; if (valid(d, w) && !X.FetchName(d, toplevel(d, w), &t)) t = NULL; }
    to_utf16(t ? t : "", buf, max);
    if (t) X.Free(t);
    leave(d);
    for (max = 0; buf[max]; max++) ;
    return max;
}
int GetClassNameW(HWND w, uint16_t *buf, int max)
{
    Display *d = enter(); XClassHint h = { 0, 0 };
    if (!d) return 0;
    if (w && (!X.GetClassHint(d, w, &h) || X.err) && valid(d, w)) X.GetClassHint(d, toplevel(d, w), &h);
    to_utf16(!X.err && h.res_class ? h.res_class : "", buf, max);
    if (h.res_name) X.Free(h.res_name);
    if (h.res_class) X.Free(h.res_class);
    leave(d);
    for (max = 0; buf[max]; max++) ;
    return max;
}

#define GW_HWNDNEXT 2
#define GW_OWNER 4
#define GW_CHILD 5
intptr_t GetWindow(HWND w, int cmd)
{
    Display *d = enter(); Window r = 0, root; unsigned n, i;
    if (!d) return 0;
    if (valid(d, w)) {
        if (cmd == GW_CHILD) { Window *k = children(d, w, &n); if (k && n) r = k[0]; if (k) X.Free(k); }
        else if (cmd == GW_HWNDNEXT) {
            Window p = parent_of(d, w, &root), *k = p ? children(d, p, &n) : NULL;
            for (i = 0; k && i + 1 < n; i++) if (k[i] == w) { r = k[i + 1]; break; }
            if (k) X.Free(k);
        }
        else if (cmd == GW_OWNER) r = (Window)card_prop(d, toplevel(d, w), "WM_TRANSIENT_FOR", 0);
    }
    leave(d);
    return r;
}
intptr_t GetTopWindow(HWND w) { if (!w) { Display *d = enter(); if (!d) return 0; w = DefaultRootWindow(d); leave(d); } return GetWindow(w, GW_CHILD); }

intptr_t GetParent(HWND w)
{
    Display *d = enter(); Window root = 0, p = 0;
    if (!d) return 0;
    if (valid(d, w)) { p = parent_of(d, w, &root); if (p == root) p = 0; }
    leave(d);
    return p;
}
intptr_t GetAncestor(HWND w, int flags)
{
    Display *d = enter(); Window root = 0, p = 0;
    if (!d) return 0;
    if (valid(d, w)) p = flags == 1 ? parent_of(d, w, &root) : toplevel(d, w);
    leave(d);
    return p;
}

#define GWL_HWNDPARENT (-8)
/* Only the owner (GWL_HWNDPARENT) is kept, as the X transient-for hint of the top-level window. */
intptr_t SetWindowLongPtrW(HWND w, int index, intptr_t value)
{
    Display *d = enter(); Window old = 0;
    if (!d) return 0;
    if (index == GWL_HWNDPARENT && valid(d, w)) {
        Window t = toplevel(d, w);
        old = (Window)card_prop(d, t, "WM_TRANSIENT_FOR", 0);
        X.SetTransientForHint(d, t, value ? toplevel(d, (Window)value) : None);
    }
    leave(d);
    return old;
}
intptr_t SetWindowLongPtr(HWND w, int index, intptr_t value) { return SetWindowLongPtrW(w, index, value); }
int SetWindowLong(HWND w, int index, int value) { return (int)SetWindowLongPtrW(w, index, (uint32_t)value); }
int GetWindowLong(HWND w, int index)
{
    Display *d = enter(); int r = 0;
    if (!d) return 0;
    if (index == GWL_HWNDPARENT && valid(d, w)) r = (int)card_prop(d, toplevel(d, w), "WM_TRANSIENT_FOR", 0);
    else if (index == -16 && valid(d, w)) { Window root = 0, p = parent_of(d, w, &root); r = p && p != root ? 0x40000000 : 0; } /* WS_CHILD */
    leave(d);
    return r;
}

/* A plain X window with the caption as title and the text; a key or click closes it (IDOK). */
int MessageBoxW(HWND owner, const uint16_t *text16, const uint16_t *caption16, int type)
{
    (void)type;
    char text[4096], caption[512]; XEvent e; int lines = 1, width = 40;
    from_utf16(text16, text, sizeof text); from_utf16(caption16, caption, sizeof caption);
    for (char *p = text, *s = text; ; p++) { if (*p == '\n' || !*p) { if (p - s > width) width = (int)(p - s); if (!*p) break; lines++; s = p + 1; } }
    Display *d = enter();
    if (!d) return 0;
    Window root = DefaultRootWindow(d);
    Window w = X.CreateSimpleWindow(d, root, 100, 100, 20 + width * 7, 60 + lines * 15, 1, BlackPixel(d, DefaultScreen(d)), WhitePixel(d, DefaultScreen(d)));
    X.StoreName(d, w, caption);
    if (owner) X.SetTransientForHint(d, w, owner);
    X.SelectInput(d, w, ExposureMask | KeyPressMask | ButtonPressMask);
    X.MapWindow(d, w);
    for (;;) {
        X.NextEvent(d, &e);
        if (e.type == Expose && e.xexpose.window == w) {
            GC gc = DefaultGC(d, DefaultScreen(d)); int y = 20;
            for (char *p = text, *s = text; ; p++) if (*p == '\n' || !*p) { X.DrawString(d, w, gc, 10, y, s, (int)(p - s) - (p > s && p[-1] == '\r')); y += 15; if (!*p) break; s = p + 1; }
            X.DrawRectangle(d, w, gc, 10, y, 40, 20); X.DrawString(d, w, gc, 22, y + 14, "OK", 2);
        }
        if ((e.type == KeyPress || e.type == ButtonPress) && e.xany.window == w) break;
    }
    X.DestroyWindow(d, w);
    leave(d);
    return 1; /* IDOK */
}

/* A device context is named by its drawable here: the window, or the root window for the screen (hwnd 0). */
intptr_t GetDC(HWND w)
{
    Display *d = enter(); Window r = 0;
    if (!d) return 0;
    r = w ? (valid(d, w) ? w : 0) : DefaultRootWindow(d);
    leave(d);
    return r;
}
int ReleaseDC(HWND w, intptr_t dc) { (void)w; return dc != 0; }
