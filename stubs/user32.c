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

/* Mono wraps each handle's (client) window in a whole window, its parent, that holds the border:
   that one is moved and sized, and the client window keeps the border's width and height.
   hWndInsertAfter is not used: z-order is left as it is. X allows no window smaller than 1x1. */
int SetWindowPos(int hwnd, int insertAfter, int x, int y, int cx, int cy, int flags)
{
    Window root, whole, *children;
    unsigned int count;
    XWindowAttributes client, border;
    if (!hwnd || !display() || !XQueryTree(display(), hwnd, &root, &whole, &children, &count)) return 0;
    if (children) XFree(children);
    if (!XGetWindowAttributes(display(), hwnd, &client) || !XGetWindowAttributes(display(), whole, &border)) return 0;
    if (!(flags & SWP_NOMOVE)) XMoveWindow(display(), whole, x, y);
    if (!(flags & SWP_NOSIZE)) {
        cx = cx > border.width - client.width ? cx : border.width - client.width + 1;
        cy = cy > border.height - client.height ? cy : border.height - client.height + 1;
        XResizeWindow(display(), whole, cx, cy);
        XResizeWindow(display(), hwnd, cx - border.width + client.width, cy - border.height + client.height);
    }
    XSync(display(), False);
    return 1;
}
