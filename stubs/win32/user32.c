/* Stands in for user32.dll (Windows API): the functions that 014 ManualToolTip, 029 WindowPlacement
 * and 033 Win32.vb declare. Built as libuser32.so, which Mono loads for DllImport("user32.dll").
 * A WinForms handle under Mono names an X11 window, so placement, client size and screen points
 * are read from the X server. The tooltip window calls are a plain stand-in: no tip is drawn. */
#include <stdint.h>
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

/* Tooltip window calls: each created window gets a handle of its own; messages are accepted. */
static HWND next_window = 0x10000;

HWND CreateWindowExA(unsigned int dwExStyle, const char *lpClassName, const char *lpWindowName,
                     unsigned int dwStyle, int X, int Y, int nWidth, int nHeight, HWND hWndParent,
                     void *hMenu, void *hInstance, void *lpParam)
{
    return __atomic_add_fetch(&next_window, 1, __ATOMIC_RELAXED);
}

intptr_t SendMessageA(HWND hWnd, unsigned int Msg, uintptr_t wParam, intptr_t lParam) { return 0; }
BOOL DestroyWindow(HWND hWnd) { return 1; }
BOOL SetWindowPos(HWND hWnd, HWND hWndInsertAfter, int X, int Y, int cx, int cy, unsigned int uFlags) { return 1; }

/* Device notifications: registration is accepted and gives a handle of its own; no device
 * events are sent here. */
void *RegisterDeviceNotification(void *hRecipient, void *NotificationFilter, unsigned int Flags)
{
    return (void *)__atomic_add_fetch(&next_window, 1, __ATOMIC_RELAXED);
}

BOOL UnregisterDeviceNotification(void *Handle) { return 1; }
