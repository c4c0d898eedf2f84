/* Stand-in for the Win32 DLL kernel32 under Mono, built as libkernel32.so beside NorveRa.exe,
 * to which stubs/App.config maps kernel32.dll.
 * It gives the named file mappings that NorveRa processes share memory through
 * (WindowApi.CollectSharedWindows, MainForm WndProc, WriteSharedMemory and ReadSharedPayload),
 * under the names the Declare statements in src/WindowApi.vb use.
 * A mapping is the POSIX shared memory object /win32map.<uid>.<name>, and its handle is the
 * descriptor plus 1. Each handle holds a shared flock on the object, so that, as on Windows,
 * the object lasts while some process has a handle to it: the last CloseHandle removes it,
 * and an object that no handle holds, left by a process that ended, counts as gone.
 * Views are mapped below 2 GB (MAP_32BIT), because the callers take addresses with
 * IntPtr.ToInt32. */
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/file.h>
#include <sys/mman.h>
#include <sys/stat.h>
#include <unistd.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_ALREADY_EXISTS 183
#define FILE_MAP_WRITE 2

static __thread int last_error;
/* The object name of each open mapping handle, by descriptor. */
static char *names[1024];
static struct { void *address; size_t length; } views[64];

/* The mapping name is UTF-16; characters other than ASCII, and '/', are written as %XXXX. */
static void object_name(char *out, const uint16_t *name)
{
	out += sprintf(out, "/win32map.%d.", (int)getuid());
	for (; *name; name++)
		out += *name < 128 && *name != '/' ? sprintf(out, "%c", *name) : sprintf(out, "%%%04X", *name);
}

/* Opens the named object and holds it, or returns -1 when there is none. */
static int open_held(const char *path)
{
	int fd = shm_open(path, O_RDWR, 0);
	if (fd < 0)
		return -1;
	if (flock(fd, LOCK_EX | LOCK_NB) == 0) {
		/* No handle holds it: it was left by a process that ended. */
		shm_unlink(path);
		close(fd);
		return -1;
	}
	flock(fd, LOCK_SH);
	return fd;
}

static int new_handle(int fd, const char *path)
{
	names[fd] = strdup(path);
	return fd + 1;
}

/* Only mappings backed by the paging file (file = -1) are made. */
int CreateFileMappingW(int file, int attributes, int protect, int size_high, int size_low, const uint16_t *name)
{
	char path[1600];
	int fd;
	object_name(path, name);
	fd = open_held(path);
	if (fd >= 0) {
		last_error = ERROR_ALREADY_EXISTS;
		return new_handle(fd, path);
	}
	fd = shm_open(path, O_RDWR | O_CREAT | O_EXCL, 0600);
	if (fd < 0)
		return 0;
	flock(fd, LOCK_SH);
	ftruncate(fd, (off_t)(uint32_t)size_high << 32 | (uint32_t)size_low);
	last_error = 0;
	return new_handle(fd, path);
}

int OpenFileMappingW(int access, int inherit, const uint16_t *name)
{
	char path[1600];
	int fd;
	object_name(path, name);
	fd = open_held(path);
	if (fd < 0) {
		last_error = ERROR_FILE_NOT_FOUND;
		return 0;
	}
	return new_handle(fd, path);
}

/* A length of 0 maps the rest of the object. */
void *MapViewOfFile(int mapping, int access, int offset_high, int offset_low, int length)
{
	struct stat st;
	off_t offset = (off_t)(uint32_t)offset_high << 32 | (uint32_t)offset_low;
	size_t size = (uint32_t)length;
	void *address;
	int i;
	if (size == 0) {
		fstat(mapping - 1, &st);
		size = st.st_size - offset;
	}
	address = mmap(NULL, size, access & FILE_MAP_WRITE ? PROT_READ | PROT_WRITE : PROT_READ,
		MAP_SHARED | MAP_32BIT, mapping - 1, offset);
	if (address == MAP_FAILED)
		return NULL;
	for (i = 0; views[i].address; i++)
		;
	views[i].address = address;
	views[i].length = size;
	return address;
}

int UnmapViewOfFile(void *address)
{
	int i;
	for (i = 0; i < 64; i++)
		if (views[i].address == address) {
			munmap(address, views[i].length);
			views[i].address = NULL;
			return 1;
		}
	return 0;
}

/* Only mapping handles are closed by the program. */
int CloseHandle(int handle)
{
	int fd = handle - 1;
	if (flock(fd, LOCK_EX | LOCK_NB) == 0)
		shm_unlink(names[fd]);
	free(names[fd]);
	names[fd] = NULL;
	return close(fd) == 0;
}

int GetLastError(void) { return last_error; }
