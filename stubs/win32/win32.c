/* Stand-in for the user32/kernel32/ole32 calls the program declares. */
#include <limits.h>
#include <sys/random.h>
#include <sys/statvfs.h>

/* Free space of "/", whatever drive root is asked for. */
int GetDiskFreeSpaceA(const char *root, int *sectorsPerCluster, int *bytesPerSector, int *freeClusters, int *totalClusters)
{
    struct statvfs s;
    unsigned long long total, spc = 8;
    if (statvfs("/", &s) != 0) return 0;
    total = (unsigned long long)s.f_blocks * s.f_frsize;
    while (total / (512 * spc) > INT_MAX) spc *= 2;
    *sectorsPerCluster = (int)spc;
    *bytesPerSector = 512;
    *freeClusters = (int)((unsigned long long)s.f_bavail * s.f_frsize / (512 * spc));
    *totalClusters = (int)(total / (512 * spc));
    return 1;
}

/* 16 random bytes, version 4, in Windows GUID memory order. */
int CoCreateGuid(unsigned char *g)
{
    getrandom(g, 16, 0);
    g[7] = (g[7] & 0x0F) | 0x40;
    g[8] = (g[8] & 0x3F) | 0x80;
    return 0;
}

/* The window manager calls change nothing. */
int GetWindowPlacement(void *hwnd, void *placement) { return 0; }
int SetWindowPlacement(void *hwnd, void *placement) { return 0; }
int SetWindowLongA(int hwnd, int index, int value) { return 0; }
int GetSystemMenu(int hwnd, int revert) { return 0; }
int EnableMenuItem(int menu, int item, int enable) { return 0; }
