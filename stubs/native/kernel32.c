/* Stand-in for the Windows DLL kernel32.dll: MoveFileExA and GetNativeSystemInfo, answered from
 * this machine. A move delayed until restart is only reported; no file is touched now. */
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

#define MOVEFILE_DELAY_UNTIL_REBOOT 0x4
#define PROCESSOR_ARCHITECTURE_INTEL 0
#define PROCESSOR_ARCHITECTURE_AMD64 9
#define PROCESSOR_ARCHITECTURE_ARM64 12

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

int MoveFileExA(const char *lpExistingFileName, const char *lpNewFileName, uint32_t dwFlags)
{
    if (!(dwFlags & MOVEFILE_DELAY_UNTIL_REBOOT) || !lpExistingFileName) return 0;
    if (lpNewFileName)
        fprintf(stderr, "MoveFileEx: %s is to be moved to %s at restart\n", lpExistingFileName, lpNewFileName);
    else
        fprintf(stderr, "MoveFileEx: %s is to be removed at restart\n", lpExistingFileName);
    return 1;
}

/* Only the architecture, page size and processor count are read off this machine; the other
 * fields are left zero. */
void GetNativeSystemInfo(SYSTEM_INFO *info)
{
    memset(info, 0, sizeof *info);
#if defined(__x86_64__)
    info->wProcessorArchitecture = PROCESSOR_ARCHITECTURE_AMD64;
#elif defined(__aarch64__)
    info->wProcessorArchitecture = PROCESSOR_ARCHITECTURE_ARM64;
#else
    info->wProcessorArchitecture = PROCESSOR_ARCHITECTURE_INTEL;
#endif
    info->dwPageSize = (uint32_t)sysconf(_SC_PAGESIZE);
    info->dwNumberOfProcessors = (uint32_t)sysconf(_SC_NPROCESSORS_ONLN);
}
