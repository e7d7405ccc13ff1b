/* Stand-in for Windows' user32.dll, which can't be had off Windows: only the window calls that 015's
   CustomVisioAssetConverter makes to hide Visio's export window. There are no windows here: no window is
   ever found, and focus and capture are never held. */
#include <stddef.h>
void *FindWindow(const void *className, const void *windowName) { return NULL; }
int SetWindowPos(void *hWnd, void *after, int x, int y, int cx, int cy, unsigned flags) { return 0; }
void *GetFocus(void) { return NULL; }
void *GetCapture(void) { return NULL; }
void *SetFocus(void *hWnd) { return NULL; }
void *SetCapture(void *hWnd) { return NULL; }
