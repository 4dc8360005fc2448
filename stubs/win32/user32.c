/* Stands in for user32.dll (Windows API): the functions that 014 ManualToolTip, 029 WindowPlacement
 * and 033 Win32.vb declare. Built as libuser32.so, which Mono loads for DllImport("user32.dll").
 * A WinForms handle under Mono names an X11 window, so placement, client size and screen points
 * are read from the X server. A tooltip window (tooltips_class32) is an X11 window of its own that
 * shows its title and text, one line each, at the tracked screen point. */
#include <stdint.h>
#include <string.h>
#include <pthread.h>
#include <X11/Xlib.h>

typedef int BOOL;
typedef uintptr_t HWND;
typedef struct { int x, y; } POINT;
typedef struct { int left, top, right, bottom; } RECT;
typedef struct {
    unsigned int length, flags, showCmd;
    POINT ptMinPosition, ptMaxPosition;
    RECT rcNormalPosition;
} WINDOWPLACEMENT;

static Display *dpy;
static pthread_mutex_t dpy_lock = PTHREAD_MUTEX_INITIALIZER;
static int x_failed;

static int on_x_error(Display *d, XErrorEvent *e) { (void)d; (void)e; x_failed = 1; return 0; }

/* Handles may arrive as 32-bit integers (VB Integer), so only the low 32 bits name the window. */
static Window xwin(HWND h) { return (Window)(h & 0xffffffffu); }

/* Runs one query against the X server with errors caught rather than fatal. */
typedef int (*xquery)(Window w, void *out);
static BOOL with_x(HWND h, xquery q, void *out)
{
    /* One caller at a time: the connection and the error flag are shared. */
    pthread_mutex_lock(&dpy_lock);
    int ok = 0;
    if (dpy || (dpy = XOpenDisplay(NULL))) {
        XErrorHandler old = XSetErrorHandler(on_x_error);
        x_failed = 0;
        ok = q(xwin(h), out);
        XSync(dpy, False);
        XSetErrorHandler(old);
        ok = ok && !x_failed;
    }
    pthread_mutex_unlock(&dpy_lock);
    return ok;
}

/* The client area is the part of the named window that its ancestors leave visible (Mono sizes a
 * form's client window to the form's full size inside a smaller top-level window). */
static int q_client_rect(Window w, void *out)
{
    Window root, parent, *children;
    unsigned int n;
    XWindowAttributes a, pa;
    RECT *r = out;
    if (!XGetWindowAttributes(dpy, w, &a))
        return 0;
    int left = 0, top = 0, right = a.width, bottom = a.height;
    /* Walk up to the top-level window, clipping the rectangle (kept in the current window's
     * coordinates) to each parent's area. */
    for (;;) {
        if (!XQueryTree(dpy, w, &root, &parent, &children, &n))
            return 0;
        if (children)
            XFree(children);
        if (parent == root || !XGetWindowAttributes(dpy, parent, &pa))
            break;
        int dx = a.x + a.border_width, dy = a.y + a.border_width;
        left = left + dx < 0 ? 0 : left + dx;
        top = top + dy < 0 ? 0 : top + dy;
        right = right + dx > pa.width ? pa.width : right + dx;
        bottom = bottom + dy > pa.height ? pa.height : bottom + dy;
        w = parent;
        a = pa;
    }
    r->left = r->top = 0;
    r->right = right > left ? right - left : 0;
    r->bottom = bottom > top ? bottom - top : 0;
    return 1;
}

static int q_placement(Window w, void *out)
{
    WINDOWPLACEMENT *p = out;
    Window root, parent, *children, child;
    unsigned int n;
    XWindowAttributes a;
    int x, y;
    /* The placement is that of the top-level window holding this one (a child of the root). */
    for (;;) {
        if (!XQueryTree(dpy, w, &root, &parent, &children, &n))
            return 0;
        if (children)
            XFree(children);
        if (parent == root)
            break;
        w = parent;
    }
    if (!XGetWindowAttributes(dpy, w, &a) || !XTranslateCoordinates(dpy, w, root, 0, 0, &x, &y, &child))
        return 0;
    p->length = sizeof *p;
    p->flags = 0;
    p->showCmd = a.map_state == IsViewable ? 1 /* SW_SHOWNORMAL */ : 0 /* SW_HIDE */;
    p->ptMinPosition.x = p->ptMinPosition.y = p->ptMaxPosition.x = p->ptMaxPosition.y = -1;
    p->rcNormalPosition.left = x - a.border_width;
    p->rcNormalPosition.top = y - a.border_width;
    p->rcNormalPosition.right = x + a.width + a.border_width;
    p->rcNormalPosition.bottom = y + a.height + a.border_width;
    return 1;
}

static int q_to_screen(Window w, void *out)
{
    POINT *pt = out;
    Window child;
    int x, y;
    if (!XTranslateCoordinates(dpy, w, DefaultRootWindow(dpy), pt->x, pt->y, &x, &y, &child))
        return 0;
    pt->x = x;
    pt->y = y;
    return 1;
}

BOOL GetClientRect(HWND hWnd, RECT *lpRect) { return with_x(hWnd, q_client_rect, lpRect); }
BOOL GetWindowPlacement(HWND hWnd, WINDOWPLACEMENT *lpwndpl) { return with_x(hWnd, q_placement, lpwndpl); }
BOOL ClientToScreen(HWND hWnd, POINT *lpPoint) { return with_x(hWnd, q_to_screen, lpPoint); }

/* Tooltip windows: the handle is the id of an override-redirect X11 window; each has a slot here
 * with what the messages gave it. Only text, title, colours, position and showing are served. */
#define WM_USER 0x400
enum { TTM_ACTIVATE = WM_USER + 1, TTM_ADDTOOLA = WM_USER + 4, TTM_UPDATETIPTEXTA = WM_USER + 12,
       TTM_TRACKACTIVATE = WM_USER + 17, TTM_TRACKPOSITION = WM_USER + 18,
       TTM_SETTIPBKCOLOR = WM_USER + 19, TTM_SETTIPTEXTCOLOR = WM_USER + 20, TTM_SETTITLEA = WM_USER + 32 };

/* TOOLINFO as 014 declares it: 32-bit handles, the text an ANSI string. */
typedef struct {
    unsigned int cbSize, uFlags, hwnd, uId;
    RECT rect;
    unsigned int hinst;
    const char *lpszText;
    int lParam;
} TOOLINFO;

static struct tip {
    Window w;
    int x, y, shown;
    unsigned int bk, text_color; /* COLORREF 0x00BBGGRR */
    char title[128], text[512];
} tips[256];
static XFontStruct *font;

/* The slot of window w, or a free one for w = 0. */
static struct tip *tip_of(Window w)
{
    for (int i = 0; i < (int)(sizeof tips / sizeof *tips); i++)
        if (tips[i].w == w)
            return &tips[i];
    return 0;
}

static void copy(char *to, size_t size, const char *s)
{
    strncpy(to, s ? s : "", size - 1);
    to[size - 1] = 0;
}

static unsigned long pixel(unsigned int colorref)
{
    XColor c = { .red = (colorref & 0xff) * 257, .green = (colorref >> 8 & 0xff) * 257,
                 .blue = (colorref >> 16 & 0xff) * 257 };
    XAllocColor(dpy, DefaultColormap(dpy, DefaultScreen(dpy)), &c);
    return c.pixel;
}

/* Shows the tip, sized to its lines, with its top-left corner at the tracked point, or hides it. */
static void draw(struct tip *t)
{
    if (!t->shown) {
        XUnmapWindow(dpy, t->w);
        return;
    }
    if (!font && !(font = XLoadQueryFont(dpy, "fixed")))
        return;
    int pad = 4, line = font->ascent + font->descent, y = pad + font->ascent;
    int wtitle = XTextWidth(font, t->title, strlen(t->title));
    int wtext = XTextWidth(font, t->text, strlen(t->text));
    XMoveResizeWindow(dpy, t->w, t->x, t->y, (wtitle > wtext ? wtitle : wtext) + 2 * pad,
                      (t->title[0] ? 2 : 1) * line + 2 * pad);
    XSetWindowBackground(dpy, t->w, pixel(t->bk));
    XMapRaised(dpy, t->w);
    XClearWindow(dpy, t->w);
    GC gc = XCreateGC(dpy, t->w, 0, 0);
    XSetFont(dpy, gc, font->fid);
    XSetForeground(dpy, gc, pixel(t->text_color));
    if (t->title[0]) {
        XDrawString(dpy, t->w, gc, pad, y, t->title, strlen(t->title));
        y += line;
    }
    XDrawString(dpy, t->w, gc, pad, y, t->text, strlen(t->text));
    XFreeGC(dpy, gc);
}

static int q_create(Window unused, void *out)
{
    struct tip *t = tip_of(0);
    XSetWindowAttributes a = { .override_redirect = True };
    if (!t)
        return 0;
    memset(t, 0, sizeof *t);
    t->bk = 0xe1ffff; /* the light yellow of Windows tips */
    t->w = XCreateWindow(dpy, DefaultRootWindow(dpy), 0, 0, 1, 1, 1, CopyFromParent, InputOutput,
                         CopyFromParent, CWOverrideRedirect, &a);
    *(Window *)out = t->w;
    return 1;
}

static int q_destroy(Window w, void *out)
{
    struct tip *t = w ? tip_of(w) : 0;
    if (!t)
        return 0;
    XDestroyWindow(dpy, w);
    t->w = 0;
    return 1;
}

struct message { unsigned int msg, wParam; intptr_t lParam; };

static int q_message(Window w, void *out)
{
    struct message *m = out;
    struct tip *t = w ? tip_of(w) : 0;
    if (!t)
        return 0;
    switch (m->msg) {
    case TTM_ADDTOOLA: case TTM_UPDATETIPTEXTA:
        copy(t->text, sizeof t->text, ((const TOOLINFO *)m->lParam)->lpszText);
        break;
    case TTM_SETTITLEA: copy(t->title, sizeof t->title, (const char *)m->lParam); break;
    case TTM_SETTIPBKCOLOR: t->bk = m->wParam; break;
    case TTM_SETTIPTEXTCOLOR: t->text_color = m->wParam; break;
    /* The point is packed as y in the high word and x in the low word. */
    case TTM_TRACKPOSITION:
        t->x = (short)(m->lParam & 0xffff);
        t->y = (short)(m->lParam >> 16 & 0xffff);
        break;
    case TTM_ACTIVATE: case TTM_TRACKACTIVATE: t->shown = m->wParam != 0; break;
    default: return 0;
    }
    draw(t);
    return 1;
}

HWND CreateWindowExA(unsigned int dwExStyle, const char *lpClassName, const char *lpWindowName,
                     unsigned int dwStyle, int X, int Y, int nWidth, int nHeight, HWND hWndParent,
                     void *hMenu, void *hInstance, void *lpParam)
{
    Window w = 0;
    return with_x(0, q_create, &w) ? w : 0;
}

/* Arguments that 014 declares as Integer carry only their low 32 bits. */
intptr_t SendMessageA(HWND hWnd, unsigned int Msg, uintptr_t wParam, intptr_t lParam)
{
    struct message m = { Msg, (unsigned int)wParam, lParam };
    return with_x(hWnd, q_message, &m);
}

BOOL DestroyWindow(HWND hWnd) { return with_x(hWnd, q_destroy, 0); }
BOOL SetWindowPos(HWND hWnd, HWND hWndInsertAfter, int X, int Y, int cx, int cy, unsigned int uFlags) { return 1; }

/* Device notifications: registration is accepted and gives a handle of its own; no device
 * events are sent here. */
static uintptr_t next_window = 0x10000;

void *RegisterDeviceNotification(void *hRecipient, void *NotificationFilter, unsigned int Flags)
{
    return (void *)__atomic_add_fetch(&next_window, 1, __ATOMIC_RELAXED);
}

BOOL UnregisterDeviceNotification(void *Handle) { return 1; }
