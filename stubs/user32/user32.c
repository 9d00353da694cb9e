/*
 * Stand-in for the Windows user32.dll, which this machine does not have. Mono maps "user32.dll"
 * to this library through the dllmap in SytaVan.exe.config. It answers as a desktop without a
 * tablet keyboard would: no system metrics, no window found by name, every message accepted;
 * WindowFromPoint answers the X window under the point (Mono's control handles are X windows).
 * Only the functions the program declares are here; the A/W names cover the ANSI and Auto
 * declarations.
 */
#include <stdint.h>
#include <X11/Xlib.h>

typedef struct { int32_t x; int32_t y; } POINT;

int32_t GetSystemMetrics(int32_t nIndex) { (void)nIndex; return 0; }
int32_t GetSystemMetricsA(int32_t nIndex) { return GetSystemMetrics(nIndex); }
int32_t GetSystemMetricsW(int32_t nIndex) { return GetSystemMetrics(nIndex); }

/* The system menu is the window manager's here: a non-zero handle with no items. */
intptr_t GetSystemMenu(intptr_t hWnd, int32_t bRevert) { return bRevert ? 0 : hWnd; }
int32_t GetMenuItemCount(intptr_t hMenu) { (void)hMenu; return 0; }
int32_t InsertMenu(intptr_t hMenu, int32_t pos, int32_t flags, int32_t id, const char *text)
{ (void)hMenu; (void)pos; (void)flags; (void)id; (void)text; return 1; }
int32_t InsertMenuA(intptr_t hMenu, int32_t pos, int32_t flags, int32_t id, const char *text)
{ return InsertMenu(hMenu, pos, flags, id, text); }
int32_t InsertMenuW(intptr_t hMenu, int32_t pos, int32_t flags, int32_t id, const char *text)
{ return InsertMenu(hMenu, pos, flags, id, text); }
int32_t RemoveMenu(intptr_t hMenu, int32_t pos, int32_t flags) { (void)hMenu; (void)pos; (void)flags; return 1; }

int32_t MoveWindow(intptr_t hWnd, int32_t x, int32_t y, int32_t w, int32_t h, int32_t repaint)
{ (void)hWnd; (void)x; (void)y; (void)w; (void)h; (void)repaint; return 1; }

/* Messages (WM_SETREDRAW, WM_SYSCOMMAND to a keyboard window) are accepted and do nothing. */
intptr_t SendMessage(intptr_t hWnd, uint32_t msg, intptr_t wParam, intptr_t lParam)
{ (void)hWnd; (void)msg; (void)wParam; (void)lParam; return 0; }
intptr_t SendMessageA(intptr_t hWnd, uint32_t msg, intptr_t wParam, intptr_t lParam)
{ return SendMessage(hWnd, msg, wParam, lParam); }
intptr_t SendMessageW(intptr_t hWnd, uint32_t msg, intptr_t wParam, intptr_t lParam)
{ return SendMessage(hWnd, msg, wParam, lParam); }

/* The deepest X window holding the screen point, found by going down from the root; 0 for the
 * root itself or without a display. */
intptr_t WindowFromPoint(POINT p)
{
    static Display *d;
    if (!d && !(d = XOpenDisplay(NULL))) return 0;
    Window root = DefaultRootWindow(d), w = root, child;
    int x, y;
    while (XTranslateCoordinates(d, root, w, p.x, p.y, &x, &y, &child) && child != None) w = child;
    return w == root ? 0 : (intptr_t)w;
}

/* No window is found by name. */
intptr_t FindWindow(const char *cls, const char *name) { (void)cls; (void)name; return 0; }
intptr_t FindWindowA(const char *cls, const char *name) { return FindWindow(cls, name); }
intptr_t FindWindowW(const char *cls, const char *name) { return FindWindow(cls, name); }
