/* STAND-IN for Windows' Gdi32.dll: CreateRoundRectRgn, whose region handle the client gives to
 * Control.Region (Mono's WinForms draws the window itself, so the handle is a token). */
#include <stdint.h>
static int next_region = 1;
intptr_t CreateRoundRectRgn(int left, int top, int right, int bottom, int w, int h) {
    if (right <= left || bottom <= top) return 0;
    return next_region++;
}
