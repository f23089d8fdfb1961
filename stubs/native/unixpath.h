/* File names come from .NET code written for Windows. Under MONO_IOMAP Mono reads '\' as '/',
 * so the stand-ins do the same to open the files the managed code wrote. */
#include <stdlib.h>
#include <stdio.h>

static const char *unix_path(const char *name, char *out, size_t size) {
    size_t i;
    if (!name || !getenv("MONO_IOMAP")) return name;
    snprintf(out, size, "%s", name);
    for (i = 0; out[i]; i++)
        if (out[i] == '\\') out[i] = '/';
    return out;
}
