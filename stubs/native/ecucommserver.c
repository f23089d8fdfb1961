/* Stand-in for the ECU communication server program (Bin/ECUCommServer.exe, the registry's
 * ECUCommServer FileName). A plain stand-in that just runs, holding a window titled with the
 * server's WinName ("ECServer TCP/IP", as the installer stand-in writes it) where a display is
 * open, kept unmapped as the server sits out of sight: the server's work and the ECU itself live
 * in EcbClientDLL's shared image file (ecbclient.c). A native program, because the clients find
 * the running server by its process name, and Mono names every managed program after the runtime. */
#include <dlfcn.h>
#include <unistd.h>

int main(void) {
    void *x11 = dlopen("libX11.so.6", RTLD_NOW);
    void *(*openDisplay)(const char *) = x11 ? (void *(*)(const char *))dlsym(x11, "XOpenDisplay") : 0;
    void *display = openDisplay ? openDisplay(0) : 0;
    if (display) {
        unsigned long (*defaultRoot)(void *) = (unsigned long (*)(void *))dlsym(x11, "XDefaultRootWindow");
        unsigned long (*create)(void *, unsigned long, int, int, unsigned, unsigned, unsigned, unsigned long, unsigned long) =
            (unsigned long (*)(void *, unsigned long, int, int, unsigned, unsigned, unsigned, unsigned long, unsigned long))dlsym(x11, "XCreateSimpleWindow");
        unsigned long window = create(display, defaultRoot(display), 0, 0, 240, 40, 1, 0, 0xFFFFFF);
        ((int (*)(void *, unsigned long, const char *))dlsym(x11, "XStoreName"))(display, window, "ECServer TCP/IP");
        ((int (*)(void *))dlsym(x11, "XFlush"))(display);
    }
    for (;;) pause();
}
