/* Stand-in for user32.dll's mouse_event on Linux: Mono loads it from beside the exe as libuser32.so.
   It presses and releases the left mouse button at the pointer through XTest (switch access, Contacts.ClickOnPoint). */
#include <X11/Xlib.h>
#include <X11/extensions/XTest.h>

#define MOUSEEVENTF_LEFTDOWN 0x2
#define MOUSEEVENTF_LEFTUP 0x4

void mouse_event(int dwFlags, int dx, int dy, int cButtons, int dwExtraInfo)
{
    Display *display = XOpenDisplay(NULL);
    if (display == NULL) return;
    if (dwFlags & MOUSEEVENTF_LEFTDOWN) XTestFakeButtonEvent(display, 1, True, CurrentTime);
    if (dwFlags & MOUSEEVENTF_LEFTUP) XTestFakeButtonEvent(display, 1, False, CurrentTime);
    XCloseDisplay(display);
}
