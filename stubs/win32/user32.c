/* Stand-in for the Win32 DLL user32 under Mono, built as libuser32.so beside NorveRa.exe.
 * It exports the user32 functions that src/WindowApi.vb and src/WindowApiLib_WindowInfo.vb
 * declare and the program calls, under the names Mono looks up for those Declare statements.
 * GetKeyState reads Shift, Ctrl and Alt from the keyboard of the X display the program is on
 * (libX11 loaded at run time, so the build needs no X package); with no display no key is held.
 * It is a desktop on which no other window is listed, so every window handle the program asks
 * about is one of its own; messages to windows are not delivered and answer 0, and moving or
 * raising a window does nothing but succeeds.
 * Handles are Integer in the declarations, so they are int here. */
#include <dlfcn.h>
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

/* The three Xlib calls GetKeyState makes; a Display is only passed along, so it is void here. */
typedef void *(*XOpenDisplayFn)(const char *name);
typedef int (*XQueryKeymapFn)(void *display, char keys[32]);
typedef unsigned char (*XKeysymToKeycodeFn)(void *display, unsigned long keysym);

static void *display;
static XQueryKeymapFn query_keymap;
static XKeysymToKeycodeFn keysym_to_keycode;

/* Opens the display DISPLAY names on the first call and keeps it; NULL if there is none. */
static void *open_display(void)
{
	static int tried;
	void *x11;
	XOpenDisplayFn x_open;

	if (tried)
		return display;
	tried = 1;
	x11 = dlopen("libX11.so.6", RTLD_LAZY);
	if (!x11)
		return NULL;
	x_open = (XOpenDisplayFn)dlsym(x11, "XOpenDisplay");
	query_keymap = (XQueryKeymapFn)dlsym(x11, "XQueryKeymap");
	keysym_to_keycode = (XKeysymToKeycodeFn)dlsym(x11, "XKeysymToKeycode");
	if (x_open && query_keymap && keysym_to_keycode)
		display = x_open(NULL);
	return display;
}

/* VK_SHIFT, VK_CONTROL and VK_MENU are down while the left or the right one of their keys is
 * down (keysyms Shift_L 0xffe1, Control_L 0xffe3, Alt_L 0xffe9, each _R the next one): 0x8000,
 * the high bit of the SHORT Windows answers. Other keys, and every key with no display, are up: 0. */
int GetKeyState(int virtual_key)
{
	unsigned long left;
	char keys[32];
	int i;

	if (virtual_key == 0x10)
		left = 0xffe1;
	else if (virtual_key == 0x11)
		left = 0xffe3;
	else if (virtual_key == 0x12)
		left = 0xffe9;
	else
		return 0;
	if (!open_display())
		return 0;
	query_keymap(display, keys);
	for (i = 0; i < 2; i++) {
		unsigned char code = keysym_to_keycode(display, left + i);
		if (code && (keys[code / 8] & (1 << (code % 8))))
			return 0x8000;
	}
	return 0;
}

int GetWindowInfo(int hwnd, WindowInfo *info)
{
	info->style = OWN_STYLE;
	return 1;
}
