/* Stand-in for Windows' user32 over X11 (Xlib): only the entry points that SystemHandler.vb calls,
   on the display that DISPLAY names. Window handles are X window ids as 32-bit ints. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <string.h>

static Display *display(void)
{
    static Display *dpy;
    if (!dpy)
        dpy = XOpenDisplay(NULL);
    return dpy;
}

int GetDesktopWindow(void)
{
    return (int)DefaultRootWindow(display());
}

#define GW_HWNDNEXT 2
#define GW_OWNER 4
#define GW_CHILD 5

int GetWindow(int hWnd, int wCmd)
{
    Window root, parent, *children = NULL, found = 0;
    unsigned int count, i;

    if (wCmd == GW_OWNER) {
        if (!XGetTransientForHint(display(), (Window)hWnd, &found))
            found = 0;
        return (int)found;
    }
    if (wCmd == GW_CHILD) {
        if (XQueryTree(display(), (Window)hWnd, &root, &parent, &children, &count) && count > 0)
            found = children[count - 1];
    } else if (wCmd == GW_HWNDNEXT) {
        /* The siblings come bottom to top: the one below hWnd stands just before it. */
        if (XQueryTree(display(), (Window)hWnd, &root, &parent, &children, &count)) {
            if (children)
                XFree(children);
            children = NULL;
            if (XQueryTree(display(), parent, &root, &parent, &children, &count))
                for (i = 1; i < count; i++)
                    if (children[i] == (Window)hWnd)
                        found = children[i - 1];
        }
    }
    if (children)
        XFree(children);
    return (int)found;
}

int IsWindowVisible(int hWnd)
{
    XWindowAttributes attributes;
    return XGetWindowAttributes(display(), (Window)hWnd, &attributes) && attributes.map_state == IsViewable;
}

int GetWindowTextA(int hWnd, char *lpString, int cch)
{
    char *name = NULL;
    int length = 0;

    if (XFetchName(display(), (Window)hWnd, &name) && name && cch > 0) {
        length = (int)strlen(name);
        if (length > cch - 1)
            length = cch - 1;
        memcpy(lpString, name, length);
        lpString[length] = '\0';
    }
    if (name)
        XFree(name);
    return length;
}

int GetWindowTextLengthA(int hWnd)
{
    char *name = NULL;
    int length = 0;

    if (XFetchName(display(), (Window)hWnd, &name) && name)
        length = (int)strlen(name);
    if (name)
        XFree(name);
    return length;
}
