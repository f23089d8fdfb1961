/* Stand-in for the Windows user32.dll calls the suite reaches that Mono does not serve. Built as
 * Bin/libuser32.so, the name Mono probes for "user32" and "user32.dll". RegisterWindowMessage
 * gives every process the same id for the same name (ignoring case, from 0xC000 on), kept in
 * <temp>/user32-window-messages.txt. Windows of other processes are not reachable here: look-ups
 * find none, messages to them are not posted, and no key reads as pressed. */
#include <fcntl.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/file.h>
#include <unistd.h>

unsigned int RegisterWindowMessageA(const char *name) {
    char path[512], line[1024];
    const char *t = getenv("TMPDIR");
    unsigned int id = 0xC000;
    FILE *f;
    if (!name || !*name) return 0;
    snprintf(path, sizeof path, "%s/user32-window-messages.txt", (t && *t) ? t : "/tmp");
    f = fopen(path, "a+");
    if (!f) return 0;
    flock(fileno(f), LOCK_EX);
    rewind(f);
    while (fgets(line, sizeof line, f)) {
        line[strcspn(line, "\n")] = 0;
        if (strcasecmp(line, name) == 0) break;
        id++;
    }
    if (feof(f)) { fprintf(f, "%s\n", name); fflush(f); }
    flock(fileno(f), LOCK_UN);
    fclose(f);
    return id <= 0xFFFF ? id : 0;
}

unsigned int RegisterWindowMessage(const char *name) { return RegisterWindowMessageA(name); }

void *FindWindowA(const char *className, const char *windowName) { (void)className; (void)windowName; return NULL; }
int IsWindow(void *hWnd) { (void)hWnd; return 0; }
void *PostMessageA(void *hWnd, int msg, int wParam, int lParam) { (void)hWnd; (void)msg; (void)wParam; (void)lParam; return NULL; }
short GetKeyState(int virtKey) { (void)virtKey; return 0; }
short GetAsyncKeyState(int vKey) { (void)vKey; return 0; }
int GetForegroundWindow(void) { return 0; }
/* Placing a window (the input box keeps itself topmost): the windows of this process belong to
 * Mono's own window system, so nothing is moved; the call reports success. */
int SetWindowPos(void *hWnd, void *after, int x, int y, int cx, int cy, unsigned int flags) {
    (void)hWnd; (void)after; (void)x; (void)y; (void)cx; (void)cy; (void)flags; return 1;
}
