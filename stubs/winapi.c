/*
 * STAND-IN for the Windows API calls that mFunctions declares and that Mono on Linux does not
 * have: shell32 ShellExecute and SHGetFileInfo, user32 GetDesktopWindow, kernel32
 * GetSystemDirectory. Built by src/FileBunker.vbproj into libwinapi.so beside FileBunker.exe,
 * and found by Mono through the dllmap entries of src/App.config.
 */
#include <stdint.h>
#include <string.h>
#include <unistd.h>
#include <sys/wait.h>

#define SE_ERR_NOASSOC 31
#define SE_OPENED 42

/* Hands the file or address to the desktop's opener, xdg-open. As on Windows the answer is above
 * 32 when the opener took it, and SE_ERR_NOASSOC when nothing is there to open it. An opener that
 * is still running after two seconds (a browser it waits for) has taken it. */
intptr_t ShellExecute(void *hwnd, const char *operation, const char *file, const char *parameters,
                      const char *directory, int show)
{
    int status, i;
    pid_t pid = fork();
    if (pid < 0)
        return SE_ERR_NOASSOC;
    if (pid == 0) {
        execlp("xdg-open", "xdg-open", file, (char *)NULL);
        _exit(127);
    }
    for (i = 0; i < 200; i++) {
        if (waitpid(pid, &status, WNOHANG) == pid)
            return WIFEXITED(status) && WEXITSTATUS(status) == 0 ? SE_OPENED : SE_ERR_NOASSOC;
        usleep(10000);
    }
    return SE_OPENED;
}

/* This desktop has no shell icon store: no icon is given. */
intptr_t SHGetFileInfo(const char *path, uint32_t attributes, void *info, uint32_t size, uint32_t flags)
{
    return 0;
}

/* There is no desktop window handle here. */
intptr_t GetDesktopWindow(void)
{
    return 0;
}

/* Writes this machine's folder of system programs into the buffer and returns its length. */
int GetSystemDirectory(char *buffer, int size)
{
    const char *dir = "/usr/bin";
    int len = (int)strlen(dir);
    if (buffer == NULL || size <= len)
        return len + 1;
    memcpy(buffer, dir, len + 1);
    return len;
}
