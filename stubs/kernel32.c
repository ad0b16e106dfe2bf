/* Stand-in for the two kernel32 calls that ModRegistry.FileExists makes, which Linux does not have.
 * Built by each Visual Basic program's build into libkernel32.so beside its .exe, where Mono finds
 * it. FindFirstFileA says whether the path exists and whether it is a folder (attribute 0x10);
 * FindClose has no handle to free. */
#include <sys/stat.h>

int FindFirstFileA(const char *path, int *find_data)
{
    struct stat st;
    if (path == 0 || stat(path, &st) != 0)
        return -1; /* INVALID_HANDLE_VALUE */
    find_data[0] = S_ISDIR(st.st_mode) ? 0x10 : 0x80; /* dwFileAttributes */
    return 1;
}

int FindClose(int handle)
{
    return 1;
}
