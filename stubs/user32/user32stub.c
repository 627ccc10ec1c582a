/* Stands for GetAsyncKeyState from the Windows user32 library: a small working replacement
   written from the program's callers (Form1.3.vb, ajusteGrafica.2.vb, ajusteGrafica.5.vb,
   gestionDatos.vb). It answers from the X display's real state: keys with XQueryKeymap, mouse
   buttons with XQueryPointer. Bit 0x8000 means down now; bit 1 means it went down since the
   previous query of that key. Keys it does not know, or no display, answer 0. */
#include <X11/Xlib.h>
#include <X11/keysym.h>

static Display *display;

static KeySym keysym_of(int vkey)
{
    if (vkey >= 'A' && vkey <= 'Z') return XK_a + (vkey - 'A');
    if (vkey >= 0x70 && vkey <= 0x7B) return XK_F1 + (vkey - 0x70);
    switch (vkey) {
    case 0x11: return XK_Control_L;
    case 0x25: return XK_Left;
    case 0x26: return XK_Up;
    case 0x27: return XK_Right;
    case 0x28: return XK_Down;
    }
    return NoSymbol;
}

static int key_down(char keys[32], KeySym sym)
{
    KeyCode code = sym == NoSymbol ? 0 : XKeysymToKeycode(display, sym);
    return code && (keys[code / 8] & (1 << (code % 8)));
}

short GetAsyncKeyState(int vkey)
{
    static unsigned char was_down[256];
    int down = 0;

    if (!display && !(display = XOpenDisplay(NULL))) return 0;
    if (vkey == 1 || vkey == 2) {
        Window root, child;
        int rx, ry, wx, wy;
        unsigned int mask;
        XQueryPointer(display, DefaultRootWindow(display), &root, &child, &rx, &ry, &wx, &wy, &mask);
        down = (mask & (vkey == 1 ? Button1Mask : Button3Mask)) != 0;
    } else if (vkey > 0 && vkey < 256) {
        char keys[32];
        XQueryKeymap(display, keys);
        KeySym sym = keysym_of(vkey);
        /* Windows' Ctrl code means either Ctrl key. */
        down = key_down(keys, sym) || (vkey == 0x11 && key_down(keys, XK_Control_R));
    } else {
        return 0;
    }
    short state = down ? (short)(0x8000 | !was_down[vkey]) : 0;
    was_down[vkey] = down;
    return state;
}
