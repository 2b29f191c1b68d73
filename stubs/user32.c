/* Stand-in for user32.dll's GetSystemMenu and RemoveMenu, as Form1 declares them (VB Long is 64-bit).
   X11 has no window system menu to change, so the window handle serves as the menu handle and
   RemoveMenu has nothing to remove. Built as libuser32.so beside SynchroClient.exe, where Mono
   finds it for "user32.dll". */
#include <stdint.h>

intptr_t GetSystemMenu(intptr_t hwnd, int64_t bRevert) { return bRevert ? 0 : hwnd; }

int64_t RemoveMenu(intptr_t hMenu, int64_t nPosition, int64_t wFlags) { return hMenu != 0; }
