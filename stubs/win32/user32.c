/* STAND-IN for Windows' user32.dll: GetSystemMenu / RemoveMenu, called to hide a web window's
 * close button. The window manager here is the host's: there is no system menu to change, so the
 * calls answer as if they had (a menu handle, success). */
int GetSystemMenu(int hwnd, int revert) { return hwnd ? 1 : 0; }
int RemoveMenu(int menu, int position, int flags) { return menu ? 1 : 0; }
