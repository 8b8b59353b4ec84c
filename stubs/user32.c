/* Stand-in for Windows' user32.dll: only the window calls that Wordfunc declares (GetClientRect,
   SetWindowPos). Mono's Control.Handle is the X11 window id, so Xlib acts on the real window.
   Mono loads this as libuser32.so from the program's folder. */
#include <X11/Xlib.h>

typedef struct { int x1, y1, x2, y2; } RECT;
#define SWP_NOSIZE 1
#define SWP_NOMOVE 2

static Display *display(void)
{
    static Display *opened;
    if (!opened) opened = XOpenDisplay(NULL);
    return opened;
}

int GetClientRect(int hwnd, RECT *rect)
{
    XWindowAttributes attributes;
    if (!hwnd || !display() || !XGetWindowAttributes(display(), hwnd, &attributes)) return 0;
    rect->x1 = rect->y1 = 0;
    rect->x2 = attributes.width;
    rect->y2 = attributes.height;
    return 1;
}

/* hWndInsertAfter is not used: z-order is left as it is. X allows no window smaller than 1x1. */
int SetWindowPos(int hwnd, int insertAfter, int x, int y, int cx, int cy, int flags)
{
    if (!hwnd || !display()) return 0;
    if (!(flags & SWP_NOMOVE)) XMoveWindow(display(), hwnd, x, y);
    if (!(flags & SWP_NOSIZE)) XResizeWindow(display(), hwnd, cx > 0 ? cx : 1, cy > 0 ? cy : 1);
    XSync(display(), False);
    return 1;
}
