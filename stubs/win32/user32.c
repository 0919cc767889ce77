/*
 * Stand-in for user32.dll's SetWindowPos, for ValraBex's SoftInterface on Mono/Linux under X11.
 * A form's Handle is its X11 client window; the window that is moved, sized, raised and shown is
 * its top-level window (the ancestor whose parent is the root), over a display connection of its
 * own. Mono's Windows Forms picks the change up from the X server.
 */
#include <X11/Xlib.h>

#define HWND_TOP 0
#define HWND_TOPMOST (-1)
#define SWP_NOSIZE 0x1
#define SWP_NOMOVE 0x2
#define SWP_SHOWWINDOW 0x40

/* A window that is gone is an X error; Xlib's default handler would end the process. */
static int ignore_error(Display *display, XErrorEvent *error)
{
    return 0;
}

int SetWindowPos(int hwnd, int insert_after, int x, int y, int cx, int cy, int flags)
{
    Display *display = XOpenDisplay(NULL);
    Window window = (Window)(unsigned int)hwnd, root, parent, *children;
    unsigned int count;
    XErrorHandler previous;
    if (!display)
        return 0;
    previous = XSetErrorHandler(ignore_error);
    while (XQueryTree(display, window, &root, &parent, &children, &count)) {
        if (children)
            XFree(children);
        if (parent == root)
            break;
        window = parent;
    }
    if (!(flags & SWP_NOMOVE))
        XMoveWindow(display, window, x, y);
    if (!(flags & SWP_NOSIZE) && cx > 0 && cy > 0)
        XResizeWindow(display, window, cx, cy);
    if (flags & SWP_SHOWWINDOW)
        XMapWindow(display, window);
    if (insert_after == HWND_TOP || insert_after == HWND_TOPMOST)
        XRaiseWindow(display, window);
    XSync(display, False);
    XSetErrorHandler(previous);
    XCloseDisplay(display);
    return 1;
}
