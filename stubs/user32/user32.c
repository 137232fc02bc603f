/* Stands in for Windows user32's SetProp, GetProp, RemoveProp and EnumWindows (IxriLia's Win32 class) under Mono,
   where a window handle is an X11 window id: a property lives on the X window, so it dies with it. */
#include <stdint.h>
#include <X11/Xlib.h>
#include <X11/Xatom.h>

static Display *dpy;
static int quiet(Display *d, XErrorEvent *e) { return 0; }
#define BEGIN XErrorHandler old; if (!dpy && !(dpy = XOpenDisplay(NULL))) return 0; old = XSetErrorHandler(quiet)
#define END XSync(dpy, False); XSetErrorHandler(old)

int SetProp(Window w, const char *tag, int value)
{
    long v = value;
    BEGIN;
    XChangeProperty(dpy, w, XInternAtom(dpy, tag, False), XA_INTEGER, 32, PropModeReplace, (unsigned char *)&v, 1);
    END;
    return 1;
}

intptr_t GetProp(Window w, const char *tag)
{
    Atom type; int format; unsigned long n, after; unsigned char *data = NULL; intptr_t v = 0;
    BEGIN;
    if (XGetWindowProperty(dpy, w, XInternAtom(dpy, tag, False), 0, 1, False, XA_INTEGER, &type, &format, &n, &after, &data) == Success && n == 1)
        v = *(long *)data;
    if (data) XFree(data);
    END;
    return v;
}

static int walk(Window w, int (*cb)(intptr_t, int), int l)
{
    Window r, p, *kids = NULL; unsigned int n, i; int go = 1;
    if (XQueryTree(dpy, w, &r, &p, &kids, &n))
        for (i = 0; go && i < n; i++) go = cb(kids[i], l) && walk(kids[i], cb, l);
    if (kids) XFree(kids);
    return go;
}

int EnumWindows(int (*cb)(intptr_t, int), int l)
{
    int go;
    BEGIN;
    go = walk(DefaultRootWindow(dpy), cb, l);
    END;
    return go;
}

intptr_t RemoveProp(Window w, const char *tag)
{
    intptr_t v = GetProp(w, tag);
    BEGIN;
    XDeleteProperty(dpy, w, XInternAtom(dpy, tag, False));
    END;
    return v;
}
