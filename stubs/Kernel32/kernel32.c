/* Stand-in for kernel32.dll's GetNativeSystemInfo (Windows only), which WeldaRio's frmCopy calls to tell a
 * 64-bit from a 32-bit Windows. Built as libkernel32.so and mapped by the <dllmap> in WeldaRio.exe.config.
 * It fills SYSTEM_INFO from this machine: the processor architecture that uname reports, the page size
 * and the number of processors; the other fields stay 0. */
#include <stdint.h>
#include <string.h>
#include <sys/utsname.h>
#include <unistd.h>

typedef struct {
    uint16_t wProcessorArchitecture;
    uint16_t wReserved;
    uint32_t dwPageSize;
    void *lpMinimumApplicationAddress;
    void *lpMaximumApplicationAddress;
    uintptr_t dwActiveProcessorMask;
    uint32_t dwNumberOfProcessors;
    uint32_t dwProcessorType;
    uint32_t dwAllocationGranularity;
    uint16_t wProcessorLevel;
    uint16_t wProcessorRevision;
} SYSTEM_INFO;

#define PROCESSOR_ARCHITECTURE_INTEL 0
#define PROCESSOR_ARCHITECTURE_ARM 5
#define PROCESSOR_ARCHITECTURE_IA64 6
#define PROCESSOR_ARCHITECTURE_AMD64 9
#define PROCESSOR_ARCHITECTURE_ARM64 12
#define PROCESSOR_ARCHITECTURE_UNKNOWN 0xFFFF

void GetNativeSystemInfo(SYSTEM_INFO *info)
{
    struct utsname name;
    memset(info, 0, sizeof *info);
    info->wProcessorArchitecture = PROCESSOR_ARCHITECTURE_UNKNOWN;
    if (uname(&name) == 0) {
        if (strcmp(name.machine, "x86_64") == 0)
            info->wProcessorArchitecture = PROCESSOR_ARCHITECTURE_AMD64;
        else if (strcmp(name.machine, "aarch64") == 0)
            info->wProcessorArchitecture = PROCESSOR_ARCHITECTURE_ARM64;
        else if (strcmp(name.machine, "ia64") == 0)
            info->wProcessorArchitecture = PROCESSOR_ARCHITECTURE_IA64;
        else if (strncmp(name.machine, "arm", 3) == 0)
            info->wProcessorArchitecture = PROCESSOR_ARCHITECTURE_ARM;
        else if (name.machine[0] == 'i' && strcmp(name.machine + 2, "86") == 0)
            info->wProcessorArchitecture = PROCESSOR_ARCHITECTURE_INTEL;
    }
    info->dwPageSize = (uint32_t)sysconf(_SC_PAGESIZE);
    info->dwNumberOfProcessors = (uint32_t)sysconf(_SC_NPROCESSORS_ONLN);
}
