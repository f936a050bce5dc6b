/* Stand-in for MoveWindow from the Windows user32.dll, which Mono does not have.
   Mono's Windows Forms draw on X11: a form's handle is its client window, whose parent is the
   top-level window that the form's bounds describe. That window is moved through Xlib, loaded when
   first needed, and Mono learns the new position from the X server as for any other move. Mono sizes
   that window to the client area and adds the frame itself, so the size is left as the form has it:
   the callers here size the form to the same bounds before they call. */
#include <dlfcn.h>

typedef void *Display;
typedef unsigned long Window;

static void *x11;
static Display *(*pXOpenDisplay)(const char *);
static int (*pXCloseDisplay)(Display *);
static int (*pXQueryTree)(Display *, Window, Window *, Window *, Window **, unsigned int *);
static int (*pXMoveWindow)(Display *, Window, int, int);
static int (*pXSync)(Display *, int);
static int (*pXFree)(void *);
static void *(*pXSetErrorHandler)(int (*)(Display *, void *));

static int ignore_error(Display *d, void *e) { return 0; }

static int load(void)
{
    if (x11) return 1;
    x11 = dlopen("libX11.so.6", RTLD_NOW);
    if (!x11) return 0;
    pXOpenDisplay = dlsym(x11, "XOpenDisplay");
    pXCloseDisplay = dlsym(x11, "XCloseDisplay");
    pXQueryTree = dlsym(x11, "XQueryTree");
    pXMoveWindow = dlsym(x11, "XMoveWindow");
    pXSync = dlsym(x11, "XSync");
    pXFree = dlsym(x11, "XFree");
    pXSetErrorHandler = dlsym(x11, "XSetErrorHandler");
    return 1;
}

int MoveWindow(void *hWnd, int x, int y, int nWidth, int nHeight, int bRepaint)
{
    Window root, parent, *children = 0, target = (Window)hWnd;
    unsigned int n;
    Display *d;
    int ok;
    if (!hWnd || !load() || !(d = pXOpenDisplay(0))) return 0;
    pXSetErrorHandler(ignore_error);
    ok = pXQueryTree(d, target, &root, &parent, &children, &n);
    if (children) pXFree(children);
    if (ok && parent != root) target = parent;
    if (ok) pXMoveWindow(d, target, x, y);
    pXSync(d, 0);
    pXCloseDisplay(d);
    return ok != 0;
}
