/* Stand-in for the Win32 DLL user32 under Mono, built as libuser32.so beside NorveRa.exe.
 * It exports the user32 functions that src/WindowApi.vb and src/WindowApiLib_WindowInfo.vb
 * declare and the program calls, under the names Mono looks up for those Declare statements.
 * It is a desktop on which no key is held and no other window is listed, so every window
 * handle the program asks about is one of its own; messages to windows are not delivered and
 * answer 0, and moving or raising a window does nothing but succeeds.
 * Handles are Integer in the declarations, so they are int here. */
#include <stdint.h>
#include <unistd.h>

/* WS_VISIBLE | WS_CLIPSIBLINGS | WS_CLIPCHILDREN | WS_OVERLAPPEDWINDOW: a shown, enabled
 * top-level window, neither minimised nor maximised. */
#define OWN_STYLE 0x16CF0000
#define GWL_STYLE (-16)

/* WINDOWINFO, as WindowApi.WindowInfo lays it out. */
typedef struct {
	int size, window_rect[4], client_rect[4], style, ex_style, status, border_width, border_height, type, version;
} WindowInfo;

int SetForegroundWindow(int hwnd) { return 1; }

/* SendMessageX and SendMessageXX (WM_GETTEXT) use this entry point too, with other lParam types. */
int SendMessage(int hwnd, int msg, int wparam, intptr_t lparam) { return 0; }

int SendMessageA(intptr_t hwnd, int msg, int wparam, intptr_t lparam) { return 0; }

int EnumWindows(void *callback, int lparam) { return 1; }

int GetForegroundWindow(void) { return 0; }

int GetWindowTextW(int hwnd, uint16_t *text, int max_count)
{
	text[0] = 0;
	return 0;
}

int GetClassNameW(int hwnd, uint16_t *class_name, int max_count)
{
	class_name[0] = 0;
	return 0;
}

int MoveWindow(int hwnd, int x, int y, int width, int height, int repaint) { return 1; }

/* The program's windows are made by its main thread, whose id is the process id. */
int GetWindowThreadProcessId(int hwnd, int *process_id)
{
	*process_id = getpid();
	return getpid();
}

int GetWindow(int hwnd, int cmd) { return 0; }

int GetWindowLongA(int hwnd, int index) { return index == GWL_STYLE ? OWN_STYLE : 0; }

int IsIconic(int hwnd) { return 0; }

int GetKeyState(int virtual_key) { return 0; }

int GetWindowInfo(int hwnd, WindowInfo *info)
{
	info->style = OWN_STYLE;
	return 1;
}
