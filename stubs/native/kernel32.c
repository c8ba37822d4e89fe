/* Stand-in for the kernel32 functions that 014_IISConfig P/Invokes (GetProductInfo, GetVersionEx).
   Mapped from "Kernel32.dll"/"kernel32" by the <dllmap> lines of IISTool.exe.config. */
#include <string.h>
#include <stdlib.h>
#include <sys/utsname.h>

#define PRODUCT_ULTIMATE 0x00000001
#define VER_PLATFORM_WIN32_NT 2
#define VER_NT_WORKSTATION 1

/* OSVERSIONINFOEX as OSVersionAdapter.cs marshals it (ANSI szCSDVersion). */
typedef struct {
    int dwOSVersionInfoSize, dwMajorVersion, dwMinorVersion, dwBuildNumber, dwPlatformId;
    char szCSDVersion[128];
    short wServicePackMajor, wServicePackMinor, wSuiteMask;
    unsigned char wProductType, wReserved;
} OSVERSIONINFOEX;

/* This machine is a workstation with every edition feature: the full workstation edition. */
int GetProductInfo(int osMajor, int osMinor, int spMajor, int spMinor, unsigned int *edition)
{
    *edition = PRODUCT_ULTIMATE;
    return 1;
}

/* The running kernel's version, as Environment.OSVersion reports it, on a workstation. */
int GetVersionEx(OSVERSIONINFOEX *info)
{
    struct utsname u;
    char *rest;
    if (info->dwOSVersionInfoSize < (int)sizeof(OSVERSIONINFOEX) || uname(&u) != 0)
        return 0;
    info->dwMajorVersion = (int)strtol(u.release, &rest, 10);
    info->dwMinorVersion = *rest == '.' ? (int)strtol(rest + 1, &rest, 10) : 0;
    info->dwBuildNumber = *rest == '.' ? (int)strtol(rest + 1, NULL, 10) : 0;
    info->dwPlatformId = VER_PLATFORM_WIN32_NT;
    memset(info->szCSDVersion, 0, sizeof(info->szCSDVersion));
    info->wServicePackMajor = info->wServicePackMinor = info->wSuiteMask = 0;
    info->wProductType = VER_NT_WORKSTATION;
    info->wReserved = 0;
    return 1;
}
