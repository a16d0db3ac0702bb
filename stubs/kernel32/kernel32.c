/* Stand-in for the two kernel32 timer calls CAN3 Simulator declares (Kvaser_Functions.vb):
   a monotonic counter in 100 ns ticks and its frequency, both returning true as on Windows.
   The program's App.config maps kernel32 to this library with a dllmap. */
#include <time.h>

int QueryPerformanceCounter(long long *count)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    *count = (long long)now.tv_sec * 10000000LL + now.tv_nsec / 100;
    return 1;
}

int QueryPerformanceFrequency(long long *frequency)
{
    *frequency = 10000000LL;
    return 1;
}
