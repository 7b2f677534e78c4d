/* Stand-in for winmm.dll's timeGetTime on Linux: Mono loads it from beside the exe as libwinmm.so.
   Milliseconds from a monotonic clock, counted from when the library was loaded (a 32-bit DWORD, as on Windows: CommonModule declares it As Integer). */
#include <stdint.h>
#include <time.h>

static struct timespec g_Start;

__attribute__((constructor)) static void StartClock(void)
{
    clock_gettime(CLOCK_MONOTONIC, &g_Start);
}

uint32_t timeGetTime(void)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (uint32_t)((int64_t)(now.tv_sec - g_Start.tv_sec) * 1000 + (now.tv_nsec - g_Start.tv_nsec) / 1000000);
}
