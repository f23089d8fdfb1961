/* Stand-in for the Windows shell32.dll call the main menu makes (ShellExecuteA, to open its
 * version-history page). Built as Bin/libshell32.so, the name Mono probes for "shell32.dll".
 * "open" hands the file to the desktop's opener (xdg-open) in the background. Results as on
 * Windows: above 32 done, 2 file not found, 31 no program to open it with. */
#include <spawn.h>
#include <sys/stat.h>
#include <sys/wait.h>
#include <unistd.h>
#include "unixpath.h"

extern char **environ;

int ShellExecuteA(int hWnd, const char *operation, const char *file, const char *parameters, const char *directory, int showCmd) {
    char p[4096];
    struct stat st;
    pid_t pid;
    char *argv[3];
    (void)hWnd; (void)operation; (void)parameters; (void)directory; (void)showCmd;
    file = unix_path(file, p, sizeof p);
    if (!file || stat(file, &st) != 0) return 2;
    argv[0] = "xdg-open";
    argv[1] = (char *)file;
    argv[2] = NULL;
    return posix_spawnp(&pid, "xdg-open", NULL, NULL, argv, environ) == 0 ? 33 : 31;
}
