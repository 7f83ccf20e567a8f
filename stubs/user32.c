/*
 * Stand-in for Windows' user32.dll on an X display (Xvfb with a window
 * manager such as openbox), used only on Linux under Mono: the VB
 * `Declare ... Lib "user32"` functions resolve to this libuser32.so when it
 * is on LD_LIBRARY_PATH. On Windows the real DLL is used and nothing here is
 * built or loaded.
 *
 * HWND is an X Window id carried as a pointer-sized integer. Top-level
 * windows are the root's _NET_CLIENT_LIST; a window's title is its
 * _NET_WM_NAME (UTF-8), else WM_NAME. Strings from .NET are UTF-16.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <pthread.h>
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/extensions/XTest.h>

typedef int (*EnumProc)(void *hwnd, void *lparam);

typedef struct {
    uint32_t type;
    struct {
        int32_t dx, dy;
        uint32_t mouseData, dwFlags, time;
        uintptr_t dwExtraInfo;
    } mi;
} INPUT;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Display *dpy;
static int (*old_handler)(Display *, XErrorEvent *);

/* Errors on our connection (e.g. a window that went away) are ignored;
 * errors on other connections (Mono's own) go to the previous handler. */
static int on_error(Display *d, XErrorEvent *e)
{
    if (d != dpy && old_handler)
        return old_handler(d, e);
    return 0;
}

/* Takes the lock and returns the display, or unlocks and returns NULL. */
static Display *begin(void)
{
    pthread_mutex_lock(&lock);
    if (!dpy) {
        XInitThreads();
        dpy = XOpenDisplay(NULL);
        if (dpy)
            old_handler = XSetErrorHandler(on_error);
    }
    if (!dpy)
        pthread_mutex_unlock(&lock);
    return dpy;
}

static void end(void)
{
    pthread_mutex_unlock(&lock);
}

/* UTF-8 to NUL-terminated UTF-16 (malloc'd). Bytes that are not valid
 * UTF-8 are taken as Latin-1, which also covers a STRING-typed WM_NAME. */
static uint16_t *utf8_to_utf16(const unsigned char *s, size_t len)
{
    static const unsigned long min[] = { 0, 0x80, 0x800, 0x10000 };
    uint16_t *out = malloc((len + 1) * sizeof *out), *o = out;
    size_t i = 0;

    if (!out)
        return NULL;
    while (i < len) {
        unsigned long c = s[i];
        int n = c < 0x80 ? 0 : c < 0xC2 ? -1 : c < 0xE0 ? 1 : c < 0xF0 ? 2 : c < 0xF5 ? 3 : -1;
        int k;

        if (n > 0 && i + n < len) {
            unsigned long cp = c & (0x3F >> n);
            for (k = 1; k <= n && (s[i + k] & 0xC0) == 0x80; k++)
                cp = (cp << 6) | (s[i + k] & 0x3F);
            if (k > n && cp >= min[n] && cp <= 0x10FFFF && (cp < 0xD800 || cp > 0xDFFF))
                c = cp;
            else
                n = 0;
        } else {
            n = 0;
        }
        if (c >= 0x10000) {
            c -= 0x10000;
            *o++ = 0xD800 | (c >> 10);
            *o++ = 0xDC00 | (c & 0x3FF);
        } else {
            *o++ = c;
        }
        i += n + 1;
    }
    *o = 0;
    return out;
}

/* Reads a non-empty property; returns the data (XFree it) and its item count. */
static unsigned char *get_prop(Window w, Atom prop, Atom type, unsigned long *count)
{
    Atom real_type;
    int format;
    unsigned long after;
    unsigned char *data = NULL;

    *count = 0;
    if (XGetWindowProperty(dpy, w, prop, 0, 1 << 20, False, type, &real_type,
                           &format, count, &after, &data) == Success && data && *count)
        return data;
    if (data)
        XFree(data);
    *count = 0;
    return NULL;
}

static Window get_window_prop(Window w, const char *name)
{
    unsigned long n;
    unsigned char *data = get_prop(w, XInternAtom(dpy, name, False), XA_WINDOW, &n);
    Window result = n ? (Window)((unsigned long *)data)[0] : 0;

    if (data)
        XFree(data);
    return result;
}

/* The window's title as malloc'd UTF-16, or NULL when it has none. */
static uint16_t *get_title(Window w)
{
    unsigned long n;
    unsigned char *data = get_prop(w, XInternAtom(dpy, "_NET_WM_NAME", False),
                                   XInternAtom(dpy, "UTF8_STRING", False), &n);
    uint16_t *title;

    if (!data)
        data = get_prop(w, XA_WM_NAME, AnyPropertyType, &n);
    if (!data)
        return NULL;
    title = utf8_to_utf16(data, n);
    XFree(data);
    return title;
}

/* The top-level windows: XFree the result unless it is NULL. */
static Window *client_list(unsigned long *count)
{
    return (Window *)get_prop(DefaultRootWindow(dpy),
        XInternAtom(dpy, "_NET_CLIENT_LIST", False), XA_WINDOW, count);
}

static int same16(const uint16_t *a, const uint16_t *b)
{
    while (*a && *a == *b)
        a++, b++;
    return *a == *b;
}

void *FindWindowW(const uint16_t *cls, const uint16_t *name)
{
    unsigned long n, i;
    Window *list, found = 0;

    (void)cls;
    if (!name || !begin())
        return 0;
    list = client_list(&n);
    for (i = 0; i < n && !found; i++) {
        uint16_t *title = get_title(list[i]);
        if (title && same16(title, name))
            found = list[i];
        free(title);
    }
    if (list)
        XFree(list);
    end();
    return (void *)found;
}

int SetForegroundWindow(void *hwnd)
{
    XEvent ev;
    Window root;
    int tries, ok = 0;

    if (!hwnd || !begin())
        return 0;
    root = DefaultRootWindow(dpy);
    if (get_window_prop(root, "_NET_ACTIVE_WINDOW") == (Window)hwnd) {
        /* Already active: Mono moves the keyboard focus back into a window only when the active
           window changes, and a control of another window may have taken it since. Clear the
           active window and set it again so that the window gets the focus, as on Windows. */
        Atom active = XInternAtom(dpy, "_NET_ACTIVE_WINDOW", False);
        Window none = None;
        XChangeProperty(dpy, root, active, XA_WINDOW, 32, PropModeReplace, (unsigned char *)&none, 1);
        XSync(dpy, False);
        usleep(100000);
        XChangeProperty(dpy, root, active, XA_WINDOW, 32, PropModeReplace, (unsigned char *)&hwnd, 1);
        XSync(dpy, False);
    }
    memset(&ev, 0, sizeof ev);
    ev.xclient.type = ClientMessage;
    ev.xclient.window = (Window)hwnd;
    ev.xclient.message_type = XInternAtom(dpy, "_NET_ACTIVE_WINDOW", False);
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = 2;   /* source indication: pager / tool */
    ev.xclient.data.l[1] = CurrentTime;
    XSendEvent(dpy, root, False, SubstructureRedirectMask | SubstructureNotifyMask, &ev);
    XFlush(dpy);
    for (tries = 0; tries < 200 && !ok; tries++) {
        ok = get_window_prop(root, "_NET_ACTIVE_WINDOW") == (Window)hwnd;
        if (!ok)
            usleep(10000);
    }
    end();
    if (ok)
        usleep(100000);   /* let the Mono UI thread handle the focus change */
    return ok;
}

void *GetForegroundWindow(void)
{
    Window w;

    if (!begin())
        return 0;
    w = get_window_prop(DefaultRootWindow(dpy), "_NET_ACTIVE_WINDOW");
    end();
    return (void *)w;
}

/* Callbacks run without the lock held: they call back into this library. */
static void call_each(Window *list, unsigned long n, EnumProc cb, void *lparam)
{
    unsigned long i;

    for (i = 0; i < n; i++)
        if (!cb((void *)list[i], lparam))
            break;
}

int EnumWindows(EnumProc cb, void *lparam)
{
    unsigned long n;
    Window *list;

    if (!begin())
        return 0;
    list = client_list(&n);
    end();
    call_each(list, n, cb, lparam);
    if (list)
        XFree(list);
    return 1;
}

/* Appends all descendants of w, depth first, to *list. */
static void add_descendants(Window w, Window **list, unsigned long *n, unsigned long *cap)
{
    Window root, parent, *kids;
    unsigned int nkids, i;

    if (!XQueryTree(dpy, w, &root, &parent, &kids, &nkids))
        return;
    for (i = 0; i < nkids; i++) {
        if (*n == *cap) {
            Window *grown = realloc(*list, (*cap = *cap * 2 + 16) * sizeof **list);
            if (!grown)
                break;
            *list = grown;
        }
        (*list)[(*n)++] = kids[i];
        add_descendants(kids[i], list, n, cap);
    }
    if (kids)
        XFree(kids);
}

int EnumChildWindows(void *parent, EnumProc cb, void *lparam)
{
    unsigned long n = 0, cap = 0;
    Window *list = NULL;

    if (!parent || !begin())
        return 0;
    add_descendants((Window)parent, &list, &n, &cap);
    end();
    call_each(list, n, cb, lparam);
    free(list);
    return 1;
}

int GetWindowTextW(void *hwnd, uint16_t *buf, int max)
{
    uint16_t *title;
    int len = 0;

    if (!buf || max <= 0)
        return 0;
    buf[0] = 0;
    if (!begin())
        return 0;
    title = get_title((Window)hwnd);
    end();
    if (title) {
        while (len < max - 1 && title[len]) {
            buf[len] = title[len];
            len++;
        }
        buf[len] = 0;
        free(title);
    }
    return len;
}

int IsWindowVisible(void *hwnd)
{
    XWindowAttributes a;
    int visible;

    if (!begin())
        return 0;
    visible = XGetWindowAttributes(dpy, (Window)hwnd, &a) && a.map_state == IsViewable;
    end();
    return visible;
}

unsigned int SendInput(unsigned int n, INPUT *inputs, int cbSize)
{
    static const struct { uint32_t flag; unsigned int button; Bool down; } buttons[] = {
        { 0x0002, 1, True }, { 0x0004, 1, False },   /* left */
        { 0x0008, 3, True }, { 0x0010, 3, False },   /* right */
        { 0x0020, 2, True }, { 0x0040, 2, False },   /* middle */
    };
    unsigned int i, b;

    if (!inputs || cbSize < (int)sizeof(INPUT))
        return 0;
    for (i = 0; i < n; i++) {
        const INPUT *in = (const INPUT *)((const char *)inputs + (size_t)i * cbSize);
        uint32_t flags = in->mi.dwFlags;

        if (in->type != 0)
            continue;
        if (!begin())
            return 0;
        if (flags & 0x0001) {
            if (flags & 0x8000) {
                int scr = DefaultScreen(dpy);
                long x = ((long)in->mi.dx * DisplayWidth(dpy, scr) + 32767) / 65535;
                long y = ((long)in->mi.dy * DisplayHeight(dpy, scr) + 32767) / 65535;
                XTestFakeMotionEvent(dpy, -1, x, y, CurrentTime);
            } else {
                XTestFakeRelativeMotionEvent(dpy, in->mi.dx, in->mi.dy, CurrentTime);
            }
        }
        for (b = 0; b < sizeof buttons / sizeof buttons[0]; b++)
            if (flags & buttons[b].flag)
                XTestFakeButtonEvent(dpy, buttons[b].button, buttons[b].down, CurrentTime);
        XSync(dpy, False);
        end();
        /* The window manager holds pointer events back briefly on a click; without a pause
           a following move can overtake the release and the click misses its target. The lock
           is not held here, so GetKeyState sees the button down meanwhile. */
        usleep(50 * 1000);
    }
    return n;
}

short GetKeyState(int vKey)
{
    Window root, child;
    int rx, ry, wx, wy;
    unsigned int mask = 0, want;

    want = vKey == 1 ? Button1Mask : vKey == 2 ? Button3Mask : vKey == 4 ? Button2Mask : 0;
    if (!want || !begin())
        return 0;
    XQueryPointer(dpy, DefaultRootWindow(dpy), &root, &child, &rx, &ry, &wx, &wy, &mask);
    end();
    return (mask & want) ? (short)0x8000 : 0;
}

int GetCapture(void)
{
    return 0;
}
