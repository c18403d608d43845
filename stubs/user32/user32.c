/* Stand-in for GetKeyState of user32.dll (a Windows DLL that Mono cannot load). It reports the
 * real state of a key under X through Xlib's XQueryKeymap: a key held down gives a negative
 * value (the high bit of the Windows SHORT, so "And &H80" sees it), a key up gives 0.
 * Mono finds it as libuser32.so beside the assembly that declares GetKeyState. */
#include <X11/Xlib.h>
#include <X11/keysym.h>

static Display *display;

static int down(char keys[32], KeySym sym)
{
    KeyCode code = XKeysymToKeycode(display, sym);
    return code != 0 && (keys[code / 8] & (1 << (code % 8))) != 0;
}

int GetKeyState(int virtualKey)
{
    char keys[32];
    int pressed = 0;
    if (display == NULL && (display = XOpenDisplay(NULL)) == NULL)
        return 0;
    XQueryKeymap(display, keys);
    switch (virtualKey) {
    case 0x10: pressed = down(keys, XK_Shift_L) || down(keys, XK_Shift_R); break;   /* VK_SHIFT */
    case 0xA3: pressed = down(keys, XK_Control_R); break;  /* VK_RCONTROL */
    }
    return pressed ? -128 : 0;
}
