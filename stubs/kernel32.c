/* Stand-in for Windows' kernel32.dll: only the two calls that ModADS.Unlock4File makes,
   done on the POSIX file system. Built with gcc into libkernel32.so beside VersionMgt.exe. */
#include <sys/stat.h>
#include <unistd.h>

/* FILE_ATTRIBUTE_DIRECTORY or FILE_ATTRIBUTE_NORMAL; -1 (INVALID_FILE_ATTRIBUTES) for a missing path */
int GetFileAttributes(const char *fileName)
{
    struct stat st;
    if (stat(fileName, &st) != 0) return -1;
    return S_ISDIR(st.st_mode) ? 0x10 : 0x80;
}

/* non-zero on success */
int DeleteFile(const char *fileName)
{
    return unlink(fileName) == 0;
}
