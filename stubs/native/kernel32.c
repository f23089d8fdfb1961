/* Stand-in for the Windows kernel32.dll calls the suite makes that Mono does not serve. Built as
 * Bin/libkernel32.so, the name Mono probes for "kernel32". Mono's own config sends "kernel32.dll"
 * (any case) to its internal table, so the assemblies that declare that name carry a dllmap
 * (kernel32.dll.config, copied as CalneZa.dll.config) pointing it here. LoadLibraryA looks for the
 * library first in this file's own folder (the programs' Bin folder), ignoring letter case as
 * Windows does, so it finds the stand-ins named EcbClientDLL.dll, bingen.dll and so on. */
#define _GNU_SOURCE
#include <dirent.h>
#include <dlfcn.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <sys/time.h>
#include <time.h>
#include <unistd.h>
#include "unixpath.h"

void *LoadLibraryA(const char *name) {
    Dl_info self;
    char dir[1024], path[2048];
    DIR *d;
    struct dirent *e;
    void *h = NULL;
    if (!name || !*name) return NULL;
    if (!strchr(name, '/') && dladdr((void *)LoadLibraryA, &self) && self.dli_fname) {
        snprintf(dir, sizeof dir, "%s", self.dli_fname);
        *(strrchr(dir, '/') ? strrchr(dir, '/') : dir) = 0;
        d = opendir(*dir ? dir : ".");
        while (d && (e = readdir(d)))
            if (strcasecmp(e->d_name, name) == 0) {
                snprintf(path, sizeof path, "%s/%s", *dir ? dir : ".", e->d_name);
                h = dlopen(path, RTLD_NOW);
                break;
            }
        if (d) closedir(d);
        if (h) return h;
    }
    return dlopen(name, RTLD_NOW);
}

void *GetProcAddress(void *module, const char *procName) { return module && procName ? dlsym(module, procName) : NULL; }

int FreeLibrary(void *module) { return module && dlclose(module) == 0; }

typedef struct { uint16_t year, month, dayOfWeek, day, hour, minute, second, milliseconds; } SYSTEMTIME;

void GetLocalTime(SYSTEMTIME *st) {
    struct timeval tv;
    struct tm t;
    gettimeofday(&tv, NULL);
    localtime_r(&tv.tv_sec, &t);
    st->year = t.tm_year + 1900;
    st->month = t.tm_mon + 1;
    st->dayOfWeek = t.tm_wday;
    st->day = t.tm_mday;
    st->hour = t.tm_hour;
    st->minute = t.tm_min;
    st->second = t.tm_sec;
    st->milliseconds = tv.tv_usec / 1000;
}

/* The callers declare every argument and the result As Long (64 bits). A share mode of 0 asks
 * for the file alone: a lock another process holds makes the open fail, as on Windows. */
int64_t CreateFileA(const char *fileName, int64_t access, int64_t shareMode, int64_t security, int64_t disposition, int64_t flags, int64_t templ) {
    int mode = (access & 0x40000000) ? ((access & 0x80000000) ? O_RDWR : O_WRONLY) : O_RDONLY;
    char p[4096];
    int fd;
    (void)security; (void)flags; (void)templ;
    if (disposition == 1) mode |= O_CREAT | O_EXCL;          /* CREATE_NEW */
    else if (disposition == 2) mode |= O_CREAT | O_TRUNC;    /* CREATE_ALWAYS */
    else if (disposition == 4) mode |= O_CREAT;              /* OPEN_ALWAYS */
    else if (disposition == 5) mode |= O_TRUNC;              /* TRUNCATE_EXISTING */
    fd = open(unix_path(fileName, p, sizeof p), mode, 0666);
    if (fd >= 0 && shareMode == 0 && lockf(fd, (mode & O_ACCMODE) == O_RDONLY ? F_TEST : F_TLOCK, 0) != 0) {
        close(fd);
        fd = -1;
    }
    return fd;
}

int64_t CloseHandle(int64_t handle) { return handle >= 0 && close((int)handle) == 0; }
