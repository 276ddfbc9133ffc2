/* Native stand-in for the one Kernel32 function the configuration library calls at load time
 * (GetVersionEx with an OSVERSIONINFOEX), for Mono on Unix, where Kernel32.dll does not exist.
 * Mono maps "Kernel32.dll" to this library through the dllmap in ZalleRen.dll.config.
 *
 * The structure is filled from uname(): major, minor and build number from the kernel release,
 * platform id VER_PLATFORM_WIN32_NT, an empty service-pack text and product type
 * VER_NT_WORKSTATION. The fields after szCSDVersion are found from dwOSVersionInfoSize, so the
 * function works whether the marshaller used 1-byte (128 bytes) or 2-byte (256 bytes) characters. */
#include <stdint.h>
#include <string.h>
#include <stdlib.h>
#include <sys/utsname.h>

#define HEAD_SIZE 20          /* five 32-bit fields before szCSDVersion */
#define TAIL_SIZE 8           /* wServicePackMajor, wServicePackMinor, wSuiteMask, wProductType, wReserved */
#define VER_PLATFORM_WIN32_NT 2
#define VER_NT_WORKSTATION 1

static void put32(unsigned char *p, uint32_t v) { memcpy(p, &v, 4); }
static void put16(unsigned char *p, uint16_t v) { memcpy(p, &v, 2); }

int GetVersionEx(void *info)
{
    unsigned char *p = (unsigned char *)info;
    uint32_t size;
    struct utsname u;
    unsigned long major = 0, minor = 0, build = 0;
    char *end;

    if (p == NULL) return 0;
    memcpy(&size, p, 4);
    if (size < HEAD_SIZE + TAIL_SIZE) return 0;

    if (uname(&u) == 0) {
        major = strtoul(u.release, &end, 10);
        if (*end == '.') minor = strtoul(end + 1, &end, 10);
        if (*end == '.') build = strtoul(end + 1, &end, 10);
    }

    put32(p + 4, (uint32_t)major);
    put32(p + 8, (uint32_t)minor);
    put32(p + 12, (uint32_t)build);
    put32(p + 16, VER_PLATFORM_WIN32_NT);
    memset(p + HEAD_SIZE, 0, size - HEAD_SIZE - TAIL_SIZE);   /* empty szCSDVersion */
    put16(p + size - 8, 0);                                   /* wServicePackMajor */
    put16(p + size - 6, 0);                                   /* wServicePackMinor */
    put16(p + size - 4, 0);                                   /* wSuiteMask */
    p[size - 2] = VER_NT_WORKSTATION;                         /* wProductType */
    p[size - 1] = 0;                                          /* wReserved */
    return 1;
}

/* The same function under the names a marshaller may look up for CharSet.Ansi/Unicode. */
int GetVersionExA(void *info) { return GetVersionEx(info); }
int GetVersionExW(void *info) { return GetVersionEx(info); }
