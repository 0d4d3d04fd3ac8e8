/* Stand-in for Windows' user32.dll: only the four calls GHB makes, for a desktop that holds no
   other program's windows, so no window has a class, a client area or a picture. */
#include <stdint.h>

int32_t GetClassName(intptr_t hwnd, uint16_t *name, int32_t max)
{
    if (name && max > 0)
        name[0] = 0;
    return 0;
}

int32_t GetClientRect(intptr_t hwnd, void *rect) { return 0; }

int32_t PrintWindow(intptr_t hwnd, intptr_t hdc, uint32_t flags) { return 0; }

int32_t DestroyIcon(intptr_t icon) { return 1; }
