/*
 * Stands in for the Windows kernel32 named file-mapping calls (CreateFileMapping, MapViewOfFile,
 * UnmapViewOfFile, CloseHandle), which Mono on Linux does not have. Built as libkernel32.so beside
 * the program, where Mono finds DllImport("kernel32"). A mapping backed by the paging file
 * (hFile = INVALID_HANDLE_VALUE) becomes a POSIX shared memory object of the same name, so another
 * process mapping the same name sees the same bytes. As on Windows, the object lives while any
 * handle to it is open: each handle holds a shared flock; the creator that finds no other holder
 * starts it zeroed, and the last CloseHandle removes the name.
 */
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/file.h>
#include <sys/mman.h>
#include <sys/stat.h>
#include <unistd.h>

#define ERROR_INVALID_PARAMETER 87
#define ERROR_INVALID_HANDLE 6

typedef struct mapping {
    int fd;
    char name[256];
} mapping;

typedef struct view {
    void *addr;
    size_t size;
    struct view *next;
} view;

static view *views;

/* Mono reads the error for SetLastError=True from errno on Linux. */
static void *fail(int code)
{
    errno = code;
    return NULL;
}

/* Name "X" becomes "/X"; '/' is not allowed inside a POSIX name, so it becomes '_'. Windows keeps
   names per logon session; KERNEL32_SESSION, when set, stands for that session and prefixes them. */
static void shm_name(const char *name, char *out, size_t len)
{
    size_t i, j = 1;
    const char *session = getenv("KERNEL32_SESSION");
    out[0] = '/';
    for (i = 0; session && session[i] && j + 2 < len; i++)
        out[j++] = session[i] == '/' ? '_' : session[i];
    if (session && *session && j + 2 < len)
        out[j++] = '_';
    for (i = 0; name[i] && j + 1 < len; i++)
        out[j++] = name[i] == '/' ? '_' : name[i];
    out[j] = 0;
}

/* flock cannot turn a shared lock into an exclusive one, or back, without a moment of no lock, in
   which another process's "no other holder" test would wrongly pass. Every such test and change runs
   under this one guard lock. */
static int guard(void)
{
    int g = shm_open("/kernel32_guard", O_RDWR | O_CREAT, 0600);
    if (g >= 0)
        flock(g, LOCK_EX);
    return g;
}

static void unguard(int g)
{
    if (g >= 0)
        close(g);
}

/* Mono looks up CreateFileMapping, then CreateFileMappingA for CharSet.Auto/Ansi on Linux, and
   passes the name as a UTF-8 char*. */
void *CreateFileMappingA(intptr_t hFile, void *lpAttributes, uint32_t flProtect,
                         uint32_t dwMaximumSizeHigh, uint32_t dwMaximumSizeLow, const char *lpName)
{
    mapping *m;
    struct stat st;
    int g;
    off_t size = ((off_t)dwMaximumSizeHigh << 32) | dwMaximumSizeLow;

    (void)lpAttributes;
    (void)flProtect;
    if (hFile != -1 || lpName == NULL || size == 0)
        return fail(ERROR_INVALID_PARAMETER);
    m = calloc(1, sizeof(mapping));
    if (m == NULL)
        return fail(ENOMEM);
    shm_name(lpName, m->name, sizeof(m->name));
    g = guard();
    m->fd = shm_open(m->name, O_RDWR | O_CREAT, 0600);
    if (m->fd < 0) {
        int e = errno;
        unguard(g);
        free(m);
        return fail(e);
    }
    /* No other holder: the object is new or left over from a process that died, so it starts zeroed. */
    if (flock(m->fd, LOCK_EX | LOCK_NB) == 0)
        ftruncate(m->fd, 0);
    flock(m->fd, LOCK_SH);
    if (fstat(m->fd, &st) == 0 && st.st_size < size)
        ftruncate(m->fd, size);
    unguard(g);
    return m;
}

void *CreateFileMappingW(intptr_t hFile, void *lpAttributes, uint32_t flProtect,
                         uint32_t dwMaximumSizeHigh, uint32_t dwMaximumSizeLow, const uint16_t *lpName)
{
    char name[256];
    size_t i;

    if (lpName == NULL)
        return fail(ERROR_INVALID_PARAMETER);
    for (i = 0; lpName[i] && i + 1 < sizeof(name); i++)
        name[i] = lpName[i] < 128 ? (char)lpName[i] : '_';
    name[i] = 0;
    return CreateFileMappingA(hFile, lpAttributes, flProtect, dwMaximumSizeHigh, dwMaximumSizeLow, name);
}

/* A byte count of 0 maps from the offset to the end of the mapping. */
void *MapViewOfFile(mapping *hFileMappingObject, uint32_t dwDesiredAccess, uint32_t dwFileOffsetHigh,
                    uint32_t dwFileOffsetLow, size_t dwNumberOfBytesToMap)
{
    struct stat st;
    off_t offset = ((off_t)dwFileOffsetHigh << 32) | dwFileOffsetLow;
    view *v;
    void *addr;

    (void)dwDesiredAccess;
    if (hFileMappingObject == NULL || (intptr_t)hFileMappingObject == -1)
        return fail(ERROR_INVALID_HANDLE);
    if (fstat(hFileMappingObject->fd, &st) != 0 || offset >= st.st_size)
        return fail(ERROR_INVALID_PARAMETER);
    if (dwNumberOfBytesToMap == 0)
        dwNumberOfBytesToMap = (size_t)(st.st_size - offset);
    addr = mmap(NULL, dwNumberOfBytesToMap, PROT_READ | PROT_WRITE, MAP_SHARED, hFileMappingObject->fd, offset);
    if (addr == MAP_FAILED)
        return NULL;
    v = malloc(sizeof(view));
    if (v != NULL) {
        v->addr = addr;
        v->size = dwNumberOfBytesToMap;
        v->next = views;
        views = v;
    }
    return addr;
}

int UnmapViewOfFile(void *lpBaseAddress)
{
    view **p;

    for (p = &views; *p; p = &(*p)->next) {
        if ((*p)->addr == lpBaseAddress) {
            view *v = *p;
            *p = v->next;
            munmap(v->addr, v->size);
            free(v);
            return 1;
        }
    }
    errno = ERROR_INVALID_PARAMETER;
    return 0;
}

/* Only mapping handles come here. The last holder removes the name, as Windows drops the object. */
int CloseHandle(mapping *hObject)
{
    int g;

    if (hObject == NULL || (intptr_t)hObject == -1) {
        errno = ERROR_INVALID_HANDLE;
        return 0;
    }
    g = guard();
    if (flock(hObject->fd, LOCK_EX | LOCK_NB) == 0)
        shm_unlink(hObject->name);
    close(hObject->fd);
    unguard(g);
    free(hObject);
    return 1;
}
