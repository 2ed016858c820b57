/* Stand-in for Windows CE's mmtimer.dll: the multimedia timer functions the program calls.
   Built as libmmtimer.so next to the program, where Mono finds it for "mmtimer.dll". */
#include <stdint.h>
#include <time.h>

typedef struct { uint32_t wPeriodMin; uint32_t wPeriodMax; } TIMECAPS;

uint32_t timeGetDevCaps(TIMECAPS *caps, uint32_t size)
{
    if (caps == 0 || size < sizeof(TIMECAPS)) return 97; /* TIMERR_NOCANDO */
    caps->wPeriodMin = 1;
    caps->wPeriodMax = 1000000;
    return 0;
}

uint32_t timeBeginPeriod(uint32_t period) { return period == 0 ? 97 : 0; }
uint32_t timeEndPeriod(uint32_t period) { return period == 0 ? 97 : 0; }

/* Milliseconds since an arbitrary start, wrapping at 2^32 as on the device. */
uint32_t timeGetTime(void)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (uint32_t)((uint64_t)now.tv_sec * 1000u + (uint64_t)now.tv_nsec / 1000000u);
}
