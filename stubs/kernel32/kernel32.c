/* Stand-in for Windows' kernel32, built as libkernel32.so for Mono: only the three functions that
   KeyManager's Declares call. The volume serial is the file system id that statvfs gives for the root
   path (a drive root such as "c:\" stands for "/"); the Windows folder is the environment variable
   WINDIR, and the system folder is its SYSTEM32. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/statvfs.h>

int GetVolumeInformationA(const char *root, char *volumeName, int volumeNameSize, int *serial,
                          int *maxComponentLength, int *fileSystemFlags, char *fileSystemName,
                          int fileSystemNameSize)
{
    struct statvfs info;
    const char *path = (root && strlen(root) <= 3 && root[0] && root[1] == ':') ? "/" : root;
    if (!path || statvfs(path, &info) != 0)
        return 0;
    *serial = (int)info.f_fsid;
    *maxComponentLength = (int)info.f_namemax;
    *fileSystemFlags = 0;
    return 1;
}

static int windowsFolder(char *buffer, int size, const char *below)
{
    const char *windir = getenv("WINDIR");
    if (!windir)
        return 0;
    return snprintf(buffer, size, "%s%s", windir, below);
}

int GetWindowsDirectoryA(char *buffer, int size)
{
    return windowsFolder(buffer, size, "");
}

int GetSystemDirectoryA(char *buffer, int size)
{
    return windowsFolder(buffer, size, "\\SYSTEM32");
}
