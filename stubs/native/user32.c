/* Stand-in for the Windows user32.dll calls the suite reaches that Mono does not serve. Built as
 * Bin/libuser32.so, the name Mono probes for "user32" and "user32.dll". RegisterWindowMessage
 * gives every process the same id for the same name (ignoring case, from 0xC000 on), kept in
 * <temp>/user32-window-messages.txt.
 * Windows of other processes are reached through the X display in DISPLAY, where Mono's Windows
 * Forms keeps every window: FindWindowA finds a top-level window by its title (the class name is
 * ignored) and gives its Mono handle (the client window inside it); IsWindow and IsWindowVisible
 * ask the X server. PostMessageA and SendMessageA to a window of another process send the X
 * ClientMessage "_SWF_PostMessageAtom" that Mono's X11 driver turns into a posted message (window,
 * message, wParam, lParam; 32 bits each). SendMessageA returns 0 once the event is sent: it does
 * not wait for the answer. A WM_COPYDATA block is copied, before the send, into the file
 * <temp>/user32-copydata.bin, which every process that loads this library maps at the same
 * address, and lParam points at the copy there (a ring: a block stays readable until 4 MiB of
 * later blocks have passed). Messages to windows of the sending process itself are left to Mono,
 * as before: nothing is posted. Without a display every look-up finds nothing and nothing is
 * posted. No key reads as pressed, and no window is foreground. EnumWindows hands on every window
 * FindWindowA could give, GetWindowTextA its title. */
#include <X11/Xlib.h>
#include <X11/extensions/XRes.h>
#include <fcntl.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/file.h>
#include <sys/mman.h>
#include <sys/stat.h>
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

#define WM_COPYDATA 0x4A
#define COPYDATA_AT ((char *)0x30000000)  /* below 2 GiB: the address travels in 32 bits */
#define COPYDATA_SIZE (4 << 20)

typedef struct { void *dwData; int cbData; void *lpData; } COPYDATASTRUCT;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Display *dpy;
static int triedDisplay, xError, copyFd = -1;
static XErrorHandler otherHandler;

/* Errors of this library's own connection (a window that is gone) are noted; those of Mono's
 * connection go on to the handler that was there before. */
static int onXError(Display *d, XErrorEvent *e) {
    if (d == dpy) { xError = 1; return 0; }
    return otherHandler ? otherHandler(d, e) : 0;
}

static Display *display(void) {
    if (!triedDisplay) {
        triedDisplay = 1;
        dpy = XOpenDisplay(NULL);
        if (dpy) otherHandler = XSetErrorHandler(onXError);
    }
    return dpy;
}

/* The shared WM_COPYDATA area, mapped at the same address in every process that loads this. */
__attribute__((constructor)) static void mapCopyData(void) {
    char path[512];
    const char *t = getenv("TMPDIR");
    snprintf(path, sizeof path, "%s/user32-copydata.bin", (t && *t) ? t : "/tmp");
    copyFd = open(path, O_RDWR | O_CREAT, 0666);
    if (copyFd < 0) return;
    fchmod(copyFd, 0666);
    if (ftruncate(copyFd, COPYDATA_SIZE) != 0
        || mmap(COPYDATA_AT, COPYDATA_SIZE, PROT_READ | PROT_WRITE, MAP_SHARED | MAP_FIXED_NOREPLACE, copyFd, 0) != COPYDATA_AT) {
        close(copyFd);
        copyFd = -1;
    }
}

/* Copies the block after the ring's next-offset word; returns its address there, or NULL. */
static void *copyDataBlock(const COPYDATASTRUCT *cds) {
    unsigned int *next = (unsigned int *)COPYDATA_AT;
    size_t need = (sizeof *cds + (size_t)(cds->cbData > 0 ? cds->cbData : 0) + 7) & ~(size_t)7;
    COPYDATASTRUCT *to;
    if (copyFd < 0 || need > COPYDATA_SIZE - 8) return NULL;
    flock(copyFd, LOCK_EX);
    if (*next < 8 || *next + need > COPYDATA_SIZE) *next = 8;
    to = (COPYDATASTRUCT *)(COPYDATA_AT + *next);
    *next += need;
    flock(copyFd, LOCK_UN);
    to->dwData = cds->dwData;
    to->cbData = cds->cbData;
    to->lpData = (char *)(to + 1);
    if (cds->cbData > 0 && cds->lpData) memcpy(to->lpData, cds->lpData, cds->cbData);
    return to;
}

static Window titled(Display *d, Window parent, const char *title, int depth) {
    Window root, up, *kids = NULL, found = 0;
    unsigned int n, i;
    char *name;
    if (!XQueryTree(d, parent, &root, &up, &kids, &n)) return 0;
    for (i = 0; i < n && !found; i++) {
        name = NULL;
        if (XFetchName(d, kids[i], &name) && name) {
            if (strcasecmp(name, title) == 0) found = kids[i];
            XFree(name);
        } else if (depth > 0) {
            found = titled(d, kids[i], title, depth - 1);  /* a window manager's frame */
        }
    }
    if (kids) XFree(kids);
    return found;
}

/* The process that owns the window, from the X-Resource extension; 0 when unknown. */
static pid_t ownerPid(Display *d, Window w) {
    XResClientIdSpec spec = { w, XRES_CLIENT_ID_PID_MASK };
    XResClientIdValue *ids = NULL;
    long n = 0, i;
    pid_t pid = 0;
    if (XResQueryClientIds(d, 1, &spec, &n, &ids) != Success) return 0;
    for (i = 0; i < n && pid <= 0; i++) pid = XResGetClientPid(&ids[i]);
    XResClientIdsDestroy(n, ids);
    return pid > 0 ? pid : 0;
}

void *FindWindowA(const char *className, const char *windowName) {
    Display *d;
    Window w = 0, root, up, *kids = NULL;
    unsigned int n;
    (void)className;
    if (!windowName || !*windowName) return NULL;
    pthread_mutex_lock(&lock);
    if ((d = display())) {
        w = titled(d, DefaultRootWindow(d), windowName, 1);
        /* Mono's handle is the client window, the first child of the titled (whole) window. */
        if (w && XQueryTree(d, w, &root, &up, &kids, &n) && n > 0) w = kids[0];
        if (kids) XFree(kids);
    }
    pthread_mutex_unlock(&lock);
    return (void *)(uintptr_t)w;
}

/* EnumWindows hands the callback each titled top-level window, as FindWindowA gives it, the top of
 * the stacking order (the newest) first, until the callback answers 0; GetWindowTextA copies the
 * title of such a window (the window around it). */
static int collect(Display *d, Window parent, Window *out, int n, int depth) {
    Window root, up, *kids = NULL, *inner = NULL;
    unsigned int k, m, i;
    char *name;
    if (!XQueryTree(d, parent, &root, &up, &kids, &k)) return n;
    for (i = k; i-- > 0 && n < 1024;) {
        name = NULL;
        if (XFetchName(d, kids[i], &name) && name) {
            XFree(name);
            if (XQueryTree(d, kids[i], &root, &up, &inner, &m) && m > 0) out[n++] = inner[0];
            if (inner) XFree(inner);
            inner = NULL;
        } else if (depth > 0) {
            n = collect(d, kids[i], out, n, depth - 1);
        }
    }
    if (kids) XFree(kids);
    return n;
}

int EnumWindows(int (*proc)(void *, intptr_t), intptr_t lParam) {
    Window found[1024];
    int n = 0, i;
    pthread_mutex_lock(&lock);
    if (display()) n = collect(dpy, DefaultRootWindow(dpy), found, 0, 1);
    pthread_mutex_unlock(&lock);
    for (i = 0; i < n; i++) if (!proc((void *)(uintptr_t)found[i], lParam)) break;
    return 1;
}

int GetWindowTextA(void *hWnd, char *text, int max) {
    Window root, up = 0, *kids = NULL;
    unsigned int n;
    char *name = NULL;
    if (!text || max <= 0) return 0;
    *text = 0;
    pthread_mutex_lock(&lock);
    if (hWnd && display()) {
        xError = 0;
        if (XQueryTree(dpy, (Window)(uintptr_t)hWnd, &root, &up, &kids, &n) && !xError
            && XFetchName(dpy, up, &name) && name) {
            snprintf(text, max, "%s", name);
            XFree(name);
        }
        if (kids) XFree(kids);
    }
    pthread_mutex_unlock(&lock);
    return (int)strlen(text);
}

static int attributes(void *hWnd, XWindowAttributes *a) {
    Display *d;
    int ok = 0;
    if (!hWnd) return 0;
    pthread_mutex_lock(&lock);
    if ((d = display())) {
        xError = 0;
        ok = XGetWindowAttributes(d, (Window)(uintptr_t)hWnd, a) && !xError;
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

int IsWindow(void *hWnd) { XWindowAttributes a; return attributes(hWnd, &a); }
int IsWindowVisible(void *hWnd) { XWindowAttributes a; return attributes(hWnd, &a) && a.map_state == IsViewable; }

/* Sends the message to a window of another process; 1 when the event went out. */
static int post(void *hWnd, int msg, long wParam, long lParam) {
    Display *d;
    XEvent e;
    int sent = 0;
    if (!hWnd) return 0;
    pthread_mutex_lock(&lock);
    if ((d = display()) && ownerPid(d, (Window)(uintptr_t)hWnd) != getpid()) {
        memset(&e, 0, sizeof e);
        e.xclient.type = ClientMessage;
        e.xclient.window = (Window)(uintptr_t)hWnd;
        e.xclient.message_type = XInternAtom(d, "_SWF_PostMessageAtom", False);
        e.xclient.format = 32;
        e.xclient.data.l[0] = (long)(uintptr_t)hWnd;
        e.xclient.data.l[1] = msg;
        e.xclient.data.l[2] = wParam;
        e.xclient.data.l[3] = lParam;
        xError = 0;
        XSendEvent(d, e.xclient.window, False, 0, &e);
        XSync(d, False);
        sent = !xError;
    }
    pthread_mutex_unlock(&lock);
    return sent;
}

void *PostMessageA(void *hWnd, int msg, int wParam, int lParam) { return (void *)(intptr_t)post(hWnd, msg, wParam, lParam); }

void *SendMessageA(void *hWnd, int msg, intptr_t wParam, intptr_t lParam) {
    if (msg == WM_COPYDATA && lParam) {
        void *block = copyDataBlock((const COPYDATASTRUCT *)lParam);
        if (!block) return NULL;
        lParam = (intptr_t)block;
    }
    post(hWnd, msg, (int)wParam, (int)lParam);
    return NULL;
}

short GetKeyState(int virtKey) { (void)virtKey; return 0; }
short GetAsyncKeyState(int vKey) { (void)vKey; return 0; }
int GetForegroundWindow(void) { return 0; }
/* Placing a window (the input box keeps itself topmost): the windows of this process belong to
 * Mono's own window system, so nothing is moved; the call reports success. */
int SetWindowPos(void *hWnd, void *after, int x, int y, int cx, int cy, unsigned int flags) {
    (void)hWnd; (void)after; (void)x; (void)y; (void)cx; (void)cy; (void)flags; return 1;
}
/* Hiding a text box's caret (a display's measure, when it gets the focus): the text boxes of this
 * process are Mono's own, which draws their caret itself, so nothing is hidden and the call says so. */
int HideCaret(void *hWnd) { (void)hWnd; return 0; }
