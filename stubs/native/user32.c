/* Stands in for user32.dll (windows, titles, hotkeys). A plain stand-in for a host this machine
   lacks: there are no windows here, so no window is ever found and every title is empty. */
int FindWindowEx(int parent, int after, const char *cls, const char *title) { return 0; }
int GetForegroundWindow(void) { return 0; }
int GetWindowTextLength(int hwnd) { return 0; }
int GetWindowRect(int hwnd, void *rect) { return 0; }
int RegisterHotKey(void *hwnd, int id, int mods, int vk) { return 1; }
int UnregisterHotKey(void *hwnd, int id) { return 1; }

int GetWindowText(void *hwnd, char *buf, int cch)
{
    if (buf && cch > 0) buf[0] = 0;
    return 0;
}
