/* Stand-in for winmm.dll's timeGetTime on Linux: Mono loads it from beside the exe as libwinmm.so.
   Milliseconds from a monotonic clock, counted from when the library was loaded (64-bit, as CommonModule declares it As Long). */
#include <stdint.h>
#include <time.h>

static struct timespec g_Start;

__attribute__((constructor)) static void StartClock(void)
{
    clock_gettime(CLOCK_MONOTONIC, &g_Start);
}

int64_t timeGetTime(void)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (int64_t)(now.tv_sec - g_Start.tv_sec) * 1000 + (now.tv_nsec - g_Start.tv_nsec) / 1000000;
}
