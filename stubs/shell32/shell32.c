/* Stand-in for the Windows DLL shell32.dll: ShellExecuteA, built into libshell32.so, which Mono
 * loads for `Lib "shell32.dll"`. It hands the file (Windows backslashes turned into slashes) to
 * the desktop's opener, xdg-open, without waiting for it, says on standard error what it opened,
 * and returns 42, a value over 32 as ShellExecute does on success (0 when it cannot start). */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/wait.h>
#include <unistd.h>

intptr_t ShellExecuteA(void *hwnd, const char *operation, const char *file,
                       const char *parameters, const char *directory, int showCommand)
{
    char *path = strdup(file ? file : "");
    for (char *c = path; *c; c++)
        if (*c == '\\') *c = '/';
    fprintf(stderr, "shell32 stand-in: %s %s\n", operation ? operation : "open", path);
    pid_t child = fork();
    if (child == 0) {
        if (fork() == 0) {
            execlp("xdg-open", "xdg-open", path, (char *)NULL);
            _exit(127);
        }
        _exit(0);
    }
    free(path);
    if (child < 0) return 0;
    waitpid(child, NULL, 0);
    return 42;
}
