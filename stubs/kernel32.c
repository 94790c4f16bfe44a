/*
 * Stand-in for the kernel32 function that the program calls: Sleep.
 * Built by src/TestComms.vbproj as libkernel32.so and mapped by src/App.config.
 */
#include <stdint.h>
#include <time.h>

void Sleep(uint32_t ms)
{
    struct timespec ts;
    ts.tv_sec = ms / 1000;
    ts.tv_nsec = (ms % 1000) * 1000000L;
    nanosleep(&ts, NULL);
}
