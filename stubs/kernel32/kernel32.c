/* Stand-in for the few kernel32 entry points the program declares (Windows only), built as
 * libkernel32.so and mapped to "kernel32" by a dllmap in iSafeView.exe.config under Mono:
 * GetTickCount, and CreateFileA/DeviceIoControl/CloseHandle as Eject uses them, for a card
 * that ejects and says so on standard error. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define IOCTL_STORAGE_EJECT_MEDIA 0x2D4808

/* Milliseconds from a monotonic clock, wrapping at 2^32 like Windows'. */
uint32_t GetTickCount(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (uint32_t)((uint64_t)ts.tv_sec * 1000u + (uint64_t)ts.tv_nsec / 1000000u);
}

/* The handle is the opened device name. */
void *CreateFileA(const char *name, uint32_t access, uint32_t share, void *security,
                  uint32_t disposition, uint32_t flags, void *templ)
{
    return strdup(name ? name : "");
}

int32_t DeviceIoControl(void *device, uint32_t code, void *in, uint32_t in_size, void *out,
                        uint32_t out_size, uint32_t *returned, void *overlapped)
{
    if (returned)
        *returned = 0;
    if (code == IOCTL_STORAGE_EJECT_MEDIA)
        fprintf(stderr, "kernel32 stand-in: ejected %s\n", (const char *)device);
    return 1;
}

int32_t CloseHandle(void *handle)
{
    free(handle);
    return 1;
}
