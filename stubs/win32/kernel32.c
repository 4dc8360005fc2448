/* Stands in for kernel32.dll (Windows API): the functions that 009 CWKeyboardDLL and 033 Win32.vb
 * declare. Built as libkernel32.so, which Mono loads for DllImport("kernel32.dll"). The
 * performance counter is the monotonic clock in nanoseconds. */
#include <errno.h>
#include <stdint.h>
#include <time.h>

typedef int BOOL;

BOOL QueryPerformanceCounter(int64_t *lpPerformanceCount)
{
    struct timespec ts;
    if (clock_gettime(CLOCK_MONOTONIC, &ts))
        return 0;
    *lpPerformanceCount = (int64_t)ts.tv_sec * 1000000000 + ts.tv_nsec;
    return 1;
}

BOOL QueryPerformanceFrequency(int64_t *lpFrequency)
{
    *lpFrequency = 1000000000;
    return 1;
}

/* The calling thread's last error code. */
unsigned int GetLastError(void) { return (unsigned int)errno; }
