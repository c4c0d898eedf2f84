/* Stand-in for the Win32 DLL shell32 under Mono, built as libshell32.so beside NorveRa.exe; the
 * declarations that name it "Shell32" are mapped to it by stubs/App.config.
 * There is no Windows shell: the folder browser is cancelled at once, so a path is typed
 * instead, and the "properties" and "explore" verbs fail. */
#include <stdint.h>

#define SE_ERR_NOASSOC 31

/* No item list: the user cancelled. */
void *SHBrowseForFolder(void *browse_info) { return 0; }

int SHGetPathFromIDList(void *id_list, char *path)
{
	path[0] = 0;
	return 0;
}

intptr_t ShellExecuteExW(void *execute_info) { return 0; }

int ShellExecuteW(int hwnd, const char *operation, const char *file, const char *parameters, const char *directory, int show) { return SE_ERR_NOASSOC; }
