/* Stand-in for the mvDisplay library (a renderer): only the four functions that MainForm calls.
   mvDispUpdate puts the 8-bit image, as grey from each pixel's first byte, into the window given
   to mvDispInit, at its top-left, with Xlib. One display at a time. */
#include <stdint.h>
#include <stdlib.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>

static struct {
    Display *x;
    Window win;
    const unsigned char *data;
    int width, height, bpp, pitch;
} disp;

int mvDispInit(int hwnd)
{
    if (!disp.x)
        disp.x = XOpenDisplay(NULL);
    disp.win = (Window)(unsigned int)hwnd;
    disp.data = NULL;
    return disp.x ? 1 : 0;
}

void mvDispSetImage(int pDisp, int pData, int width, int height, int bpp, int pitch)
{
    disp.data = (const unsigned char *)(uintptr_t)(unsigned int)pData;
    disp.width = width;
    disp.height = height;
    disp.bpp = bpp;
    disp.pitch = pitch;
}

void mvDispUpdate(int pDisp)
{
    XWindowAttributes wa;
    if (pDisp != 1 || !disp.data || !XGetWindowAttributes(disp.x, disp.win, &wa))
        return;
    XImage *img = XCreateImage(disp.x, wa.visual, wa.depth, ZPixmap, 0,
                               malloc((size_t)disp.width * disp.height * 4), disp.width, disp.height, 32, 0);
    for (int y = 0; y < disp.height; y++)
        for (int x = 0; x < disp.width; x++) {
            unsigned long v = disp.data[(size_t)y * disp.pitch + (size_t)x * (disp.bpp / 8)];
            XPutPixel(img, x, y, v << 16 | v << 8 | v);
        }
    GC gc = XCreateGC(disp.x, disp.win, 0, NULL);
    XPutImage(disp.x, disp.win, gc, img, 0, 0, 0, 0, disp.width, disp.height);
    XFreeGC(disp.x, gc);
    XDestroyImage(img);
    XSync(disp.x, False);
}

void mvDispDeinit(int *pDisp)
{
    disp.data = NULL;
    disp.win = 0;
    *pDisp = 0;
}
