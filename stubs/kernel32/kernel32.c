/* Stand-in for kernel32's GetDiskFreeSpaceExA, which Dialog5 declares (Dialog5.vb) to show the
 * free space of the backup folder; Mono has no kernel32. Built by mono-env as libkernel32.so,
 * where Mono finds Lib "kernel32" (LD_LIBRARY_PATH). The directory comes as the program passes it,
 * Windows-style, ending in \ (MONO_IOMAP doesn't map P/Invoke arguments): each \ is read as /.
 * The three sizes come from statvfs, in bytes; the answer is 0 when the folder can't be read. */
#include <stdlib.h>
#include <string.h>
#include <sys/statvfs.h>

long long GetDiskFreeSpaceExA(const char *dir, long long *caller, long long *total, long long *totalfree)
{
    struct statvfs s;
    char *p = strdup(dir ? dir : "."), *c;
    int r;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    r = statvfs(p, &s);
    free(p);
    if (r != 0) return 0;
    if (caller) *caller = (long long)s.f_bavail * s.f_frsize;
    if (total) *total = (long long)s.f_blocks * s.f_frsize;
    if (totalfree) *totalfree = (long long)s.f_bfree * s.f_frsize;
    return 1;
}
