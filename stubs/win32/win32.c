/* Stand-in for the Windows DLL entry points RaoVB calls in user32.dll and gdi32.dll, for Mono on
 * Linux (RaoVB's App.config maps both DLLs to this library). The windows are those of the X display
 * the program runs on (under ./start's Xvfb: the program's own); a window handle is its X window id,
 * as Mono's WinForms uses, and the desktop is the display's root window. Without a display there is
 * no window. The clipboard is the display's CLIPBOARD selection, the one Mono's WinForms reads and
 * writes: emptying it leaves it without an owner, so a later read finds nothing. Showing, raising,
 * reparenting a window and sending it a message are the window manager's and the other program's
 * business: they report success and change nothing, as does StretchBlt (drawing is Mono's).
 * libX11 is opened at run time, as Mono's WinForms does, so that the library links with no flag. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <xcb/xcb.h>
#include <xcb/xcbext.h>
#include <dlfcn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

static struct {
    Display *(*OpenDisplay)(const char *);
    Status (*QueryTree)(Display *, Window, Window *, Window *, Window **, unsigned int *);
    int (*Free)(void *);
    Atom (*InternAtom)(Display *, const char *, Bool);
    int (*GetWindowProperty)(Display *, Window, Atom, long, long, Bool, Atom, Atom *, int *, unsigned long *, unsigned long *, unsigned char **);
    Status (*FetchName)(Display *, Window, char **);
    Status (*GetClassHint)(Display *, Window, XClassHint *);
    int (*GetInputFocus)(Display *, Window *, int *);
    int (*SetSelectionOwner)(Display *, Atom, Window, Time);
    int (*Flush)(Display *);
} x;
static Display *dpy;
static int clipboardOpen;

/* Our own connection to the display, or NULL when there is none. */
static Display *display(void)
{
    static int tried;
    if (tried++) return dpy;
    void *lib = dlopen("libX11.so.6", RTLD_LAZY);
    if (!lib) return NULL;
#define SYM(name) if (!(*(void **)&x.name = dlsym(lib, "X" #name))) return NULL
    SYM(OpenDisplay); SYM(QueryTree); SYM(Free); SYM(InternAtom); SYM(GetWindowProperty); SYM(FetchName);
    SYM(GetClassHint); SYM(GetInputFocus); SYM(SetSelectionOwner); SYM(Flush);
    return dpy = x.OpenDisplay(NULL);
}

/* Whether w is a top-level window of the display (only those are asked about, as asking about a
 * window that is gone would end the program). */
static int topLevel(Window w)
{
    Window root, parent, *children;
    unsigned int n, found = 0;
    if (!display() || !x.QueryTree(dpy, DefaultRootWindow(dpy), &root, &parent, &children, &n)) return 0;
    for (unsigned int i = 0; i < n; i++) found |= children[i] == w;
    if (children) x.Free(children);
    return found;
}

/* Copies s into out (nMax bytes with the terminating null) and gives the length copied. */
static int copy(const char *s, char *out, int nMax)
{
    if (!out || nMax <= 0) return 0;
    int n = s ? (int)strlen(s) : 0;
    if (n > nMax - 1) n = nMax - 1;
    memcpy(out, s ? s : "", n);
    out[n] = 0;
    return n;
}

/* EnumWindows: calls back once for each top-level window until the callback answers 0. */
int EnumWindows(int (*callback)(intptr_t hwnd, int lParam), int lParam)
{
    Window root, parent, *children;
    unsigned int n;
    if (!display() || !x.QueryTree(dpy, DefaultRootWindow(dpy), &root, &parent, &children, &n)) return 1;
    for (unsigned int i = 0; i < n && callback((intptr_t)children[i], lParam); i++) {}
    if (children) x.Free(children);
    return 1;
}

/* GetWindowText: the window's title (UTF-8, as Mono passes strings), "" for no window. */
int GetWindowText(intptr_t hwnd, char *text, int nMaxCount)
{
    if (!topLevel((Window)hwnd)) return copy("", text, nMaxCount);
    Atom type;
    int format, n;
    unsigned long count, after;
    unsigned char *utf8 = NULL;
    char *name = NULL;
    if (x.GetWindowProperty(dpy, (Window)hwnd, x.InternAtom(dpy, "_NET_WM_NAME", False), 0, 1024, False,
                            x.InternAtom(dpy, "UTF8_STRING", False), &type, &format, &count, &after, &utf8) == Success && utf8 && count) {
        n = copy((char *)utf8, text, nMaxCount);
    } else {
        x.FetchName(dpy, (Window)hwnd, &name);
        n = copy(name, text, nMaxCount);
    }
    if (utf8) x.Free(utf8);
    if (name) x.Free(name);
    return n;
}

/* GetClassName: the window's class (its WM_CLASS), 0 for no window. */
int GetClassName(intptr_t hwnd, char *name, int nMaxCount)
{
    XClassHint hint = { NULL, NULL };
    if (!topLevel((Window)hwnd) || !x.GetClassHint(dpy, (Window)hwnd, &hint)) return copy("", name, nMaxCount);
    int n = copy(hint.res_class, name, nMaxCount);
    x.Free(hint.res_name);
    x.Free(hint.res_class);
    return n;
}

intptr_t GetDesktopWindow(void) { return display() ? (intptr_t)DefaultRootWindow(dpy) : 0; }

/* GetFocus: the window that has the keyboard focus, 0 for none. */
intptr_t GetFocus(void)
{
    Window w = None;
    int revert;
    if (display()) x.GetInputFocus(dpy, &w, &revert);
    return w == None || w == PointerRoot ? 0 : (intptr_t)w;
}

/* GetWindowThreadProcessId: the process that made the window, as the X server knows it (its
 * X-Resource extension, QueryClientIds with the PID mask, asked through libxcb); 0 for none. */
int GetWindowThreadProcessId(intptr_t hwnd, int *pid)
{
    static void *lib;
    if (!lib && !(lib = dlopen("libxcb.so.1", RTLD_LAZY))) return 0;
    xcb_connection_t *(*connect)(const char *, int *) = dlsym(lib, "xcb_connect");
    const xcb_query_extension_reply_t *(*extension)(xcb_connection_t *, xcb_extension_t *) = dlsym(lib, "xcb_get_extension_data");
    unsigned int (*send)(xcb_connection_t *, int, struct iovec *, const xcb_protocol_request_t *) = dlsym(lib, "xcb_send_request");
    void *(*wait)(xcb_connection_t *, unsigned int, xcb_generic_error_t **) = dlsym(lib, "xcb_wait_for_reply");
    void (*disconnect)(xcb_connection_t *) = dlsym(lib, "xcb_disconnect");
    static xcb_extension_t res = { "X-Resource", 0 };
    int found = 0;
    if (!topLevel((Window)hwnd) || !connect || !extension || !send || !wait || !disconnect) return 0;
    xcb_connection_t *c = connect(NULL, NULL);
    const xcb_query_extension_reply_t *ext = extension(c, &res);
    if (ext && ext->present) {
        /* Request 4, one spec: the client owning the window, its PID (mask 2). */
        struct { uint8_t major, minor; uint16_t length; uint32_t count; } head = { 0, 4, 0, 1 };
        uint32_t spec[2] = { (uint32_t)hwnd, 2 };
        struct iovec parts[4] = { { 0 }, { 0 }, { &head, sizeof head }, { spec, sizeof spec } };
        xcb_protocol_request_t req = { 2, &res, 4, 0 };
        xcb_generic_error_t *err = NULL;
        uint32_t *reply = wait(c, send(c, XCB_REQUEST_CHECKED, parts + 2, &req), &err);
        /* The reply: 32 bytes with the number of values at byte 8, then each value's client, mask,
         * length in bytes and data. */
        if (reply && reply[2] >= 1 && reply[9] == 2 && reply[10] == 4) found = *pid = (int)reply[11];
        free(reply);
        free(err);
    }
    disconnect(c);
    return found ? 1 : 0;
}

intptr_t SetForegroundWindow(intptr_t hwnd) { return 1; }
intptr_t BringWindowToTop(intptr_t hwnd) { return 1; }
intptr_t ShowWindow(intptr_t hwnd, int nCmdShow) { return 1; }
/* SetParent: the former parent of a top-level window, the desktop. */
intptr_t SetParent(intptr_t hWndChild, intptr_t hWndNewParent) { return GetDesktopWindow() ? GetDesktopWindow() : 1; }
intptr_t SendMessage(intptr_t hwnd, int msg, intptr_t wParam, intptr_t lParam) { return 0; }

/* The clipboard is opened by one caller at a time, and emptied only while open. */
intptr_t OpenClipboard(intptr_t hwnd)
{
    if (clipboardOpen) return 0;
    return clipboardOpen = 1;
}

intptr_t EmptyClipboard(void)
{
    if (!clipboardOpen) return 0;
    if (display()) {
        x.SetSelectionOwner(dpy, x.InternAtom(dpy, "CLIPBOARD", False), None, CurrentTime);
        x.Flush(dpy);
    }
    return 1;
}

intptr_t CloseClipboard(void)
{
    if (!clipboardOpen) return 0;
    clipboardOpen = 0;
    return 1;
}

int StretchBlt(intptr_t hdcDest, int xDest, int yDest, int wDest, int hDest, intptr_t hdcSrc, int xSrc, int ySrc, int wSrc, int hSrc, int rop)
{
    return 1;
}
