/* Stand-in for the one gdi32 call the suite makes that Mono's libgdiplus lacks: GetDeviceCaps, asked
 * for the screen's physical and logical vertical resolution (CalneZa FontModule.FontScale). Under X
 * there is no separate logical desktop size, so both are the X screen's size (read through libX11,
 * loaded at run time); the logical pixels per inch are 96. Built as Bin/libgdi32.so; CalneZa.dll.config
 * sends gdi32.dll here. */
#include <dlfcn.h>

enum { HORZRES = 8, VERTRES = 10, LOGPIXELSX = 88, LOGPIXELSY = 90, DESKTOPVERTRES = 117, DESKTOPHORZRES = 118 };

static int screen_size(int height)
{
    static void *x11;
    if (!x11) x11 = dlopen("libX11.so.6", RTLD_LAZY);
    if (!x11) return 0;
    void *(*open_display)(const char *) = (void *(*)(const char *))dlsym(x11, "XOpenDisplay");
    int (*default_screen)(void *) = (int (*)(void *))dlsym(x11, "XDefaultScreen");
    int (*size)(void *, int) = (int (*)(void *, int))dlsym(x11, height ? "XDisplayHeight" : "XDisplayWidth");
    int (*close_display)(void *) = (int (*)(void *))dlsym(x11, "XCloseDisplay");
    void *display = open_display ? open_display(0) : 0;
    if (!display) return 0;
    int value = size(display, default_screen(display));
    close_display(display);
    return value;
}

int GetDeviceCaps(void *hdc, int index)
{
    (void)hdc;
    switch (index) {
    case VERTRES: case DESKTOPVERTRES: return screen_size(1);
    case HORZRES: case DESKTOPHORZRES: return screen_size(0);
    case LOGPIXELSX: case LOGPIXELSY: return 96;
    default: return 0;
    }
}
