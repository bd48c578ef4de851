/* Stand-in for the Windows DLLs winmm.dll (timeGetTime) and Kernel32 (QueryPerformanceCounter,
   QueryPerformanceFrequency) that the generator links declare. Built as libwinmm.so and
   libKernel32.so, where Mono looks for them; the clock is the system's monotonic clock. */
#include <stdint.h>
#include <time.h>

static int64_t nanoseconds(void)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (int64_t)now.tv_sec * 1000000000 + now.tv_nsec;
}

/* Milliseconds since an arbitrary start, as a 32-bit DWORD that wraps. */
uint32_t timeGetTime(void)
{
    return (uint32_t)(nanoseconds() / 1000000);
}

/* The counter ticks in nanoseconds, so its frequency is 10^9 per second. */
short QueryPerformanceCounter(int64_t *count)
{
    *count = nanoseconds();
    return 1;
}

short QueryPerformanceFrequency(int64_t *frequency)
{
    *frequency = 1000000000;
    return 1;
}
