/*
 * Stand-in for coredll.dll and aygshell.dll, the Windows CE device's system libraries, which
 * are not to be had here. src/App.config maps both names onto this library under Mono.
 * It exports each function that a Declare in src/ names, with the call's signature. There is no
 * CE window system behind it: no window receives subclassed messages, no window is enumerated,
 * and the display calls answer for a plain 96 DPI screen. Memory figures and allocations are
 * the machine's own.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/sysinfo.h>
#include <unistd.h>

typedef int32_t (*WNDPROC)(void *hwnd, uint32_t msg, uint32_t wparam, uint32_t lparam);

int32_t GetDC(int32_t hwnd) { return 1; }
void ReleaseDC(int32_t hwnd, int32_t hdc) { }

/* LOGPIXELSX and LOGPIXELSY answer 96; other indexes are not asked for. */
int32_t GetDeviceCaps(int32_t hdc, int32_t index) { return (index == 88 || index == 90) ? 96 : 0; }

int32_t SetForegroundWindow(int32_t hwnd) { return 1; }

/* SM_CXVSCROLL (2) and SM_CYHSCROLL (3): the width of a scroll bar. */
int32_t GetSystemMetrics(int32_t index) { return (index == 2 || index == 3) ? 16 : 0; }

/* No key is held down outside the window system's own events. */
int16_t GetAsyncKeyState(int32_t vkey) { return 0; }

static uint32_t clamp32(unsigned long long v) { return v > 0x7FFFFFFFULL ? 0x7FFFFFFFU : (uint32_t)v; }

int32_t GetSystemMemoryDivision(uint32_t *storePages, uint32_t *ramPages, uint32_t *pageSize)
{
    struct sysinfo si;
    long page = sysconf(_SC_PAGESIZE);
    if (sysinfo(&si) != 0) return 0;
    *pageSize = (uint32_t)page;
    *ramPages = clamp32((unsigned long long)si.totalram * si.mem_unit / page);
    *storePages = 0;
    return 1;
}

typedef struct {
    uint32_t dwLength, dwMemoryLoad, dwTotalPhys, dwAvailPhys, dwTotalPageFile, dwAvailPageFile,
        dwTotalVirtual, dwAvailVirtual;
} MEMORYSTATUS;

/* Figures above 2 GiB are capped, as the 32-bit structure can hold no more. */
void GlobalMemoryStatus(MEMORYSTATUS *ms)
{
    struct sysinfo si;
    unsigned long long total, avail;
    if (sysinfo(&si) != 0) return;
    total = (unsigned long long)si.totalram * si.mem_unit;
    avail = (unsigned long long)(si.freeram + si.bufferram) * si.mem_unit;
    ms->dwLength = sizeof(MEMORYSTATUS);
    ms->dwMemoryLoad = total ? (uint32_t)(100 - avail * 100 / total) : 0;
    ms->dwTotalPhys = clamp32(total);
    ms->dwAvailPhys = clamp32(avail);
    ms->dwTotalPageFile = clamp32((unsigned long long)si.totalswap * si.mem_unit);
    ms->dwAvailPageFile = clamp32((unsigned long long)si.freeswap * si.mem_unit);
    ms->dwTotalVirtual = 0x7FFFFFFFU;
    ms->dwAvailVirtual = 0x7FFFFFFFU;
}

/* No window procedure is replaced: there was none before, so 0 is returned. */
void *SetWindowLong(void *hwnd, int32_t index, void *newLong) { return 0; }

int32_t CallWindowProc(void *prev, void *hwnd, uint32_t msg, uint32_t wparam, uint32_t lparam)
{
    return prev ? ((WNDPROC)prev)(hwnd, msg, wparam, lparam) : 0;
}

/* There are no top-level CE windows to enumerate. */
int32_t EnumWindows(void *callback, void *lparam) { return 1; }

/* LMEM_ZEROINIT (64) asks for zeroed memory. */
void *LocalAlloc(uint32_t flags, uint32_t bytes) { return (flags & 64) ? calloc(1, bytes) : malloc(bytes); }
void *LocalFree(void *mem) { free(mem); return 0; }

int32_t GetClassName(void *hwnd, void *buffer, int32_t maxCount) { return 0; }
int32_t GetWindow(void *hwnd, int32_t cmd) { return 0; }
int32_t SetWindowPos(void *hwnd, int32_t after, int32_t x, int32_t y, int32_t cx, int32_t cy, uint32_t flags) { return 1; }

/* No device context: the metrics stay zero and the call reports failure. */
int32_t GetTextMetrics(void *hdc, void *tm) { return 0; }

int32_t SHFullScreen(void *hwnd, int32_t state) { return 1; }
