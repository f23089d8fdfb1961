/* Stand-in for lib_s19tobin.dll: reads Motorola S-records (S1/S2/S3 data) into a binary file
 * covering startAddress..endAddress inclusive. Built as Bin/lib_s19tobin.dll. When both addresses
 * are 0 the range is the one the records cover, and it is handed back. Bytes no record gives are
 * 0xFF when fill is nonzero, 0 otherwise. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "unixpath.h"

static const char *messages[] = {"", "Cannot open the S-record file", "Bad S-record line",
                                 "Cannot create the binary file", "Empty or wrong address range"};

static int hex(const char *s) {
    int v = 0, i;
    for (i = 0; i < 2; i++) {
        char c = s[i];
        v = v * 16 + (c >= '0' && c <= '9' ? c - '0' : c >= 'A' && c <= 'F' ? c - 'A' + 10 : c >= 'a' && c <= 'f' ? c - 'a' + 10 : -256);
    }
    return v;
}

/* Calls found(address, byte) for every data byte; returns 0 or 2 for a bad line. */
static int scan(FILE *in, void (*found)(unsigned int, int, void *), void *ctx) {
    char line[1024];
    while (fgets(line, sizeof line, in)) {
        int count, addrSize, i, sum, v;
        unsigned int address = 0;
        if (line[0] != 'S') continue;
        if (line[1] < '1' || line[1] > '3') continue;
        addrSize = line[1] - '0' + 1;
        count = hex(line + 2);
        if (count < addrSize + 1 || strlen(line) < (size_t)(4 + 2 * count)) return 2;
        sum = count;
        for (i = 0; i < count; i++) {
            v = hex(line + 4 + 2 * i);
            if (v < 0) return 2;
            sum += v;
            if (i < addrSize) address = (address << 8) | v;
        }
        if ((sum & 0xFF) != 0xFF) return 2;
        for (i = addrSize; i < count - 1; i++) found(address + (i - addrSize), hex(line + 4 + 2 * i), ctx);
    }
    return 0;
}

typedef struct { unsigned int lo, hi; int any; unsigned char *image; } range;

static void widen(unsigned int a, int v, void *ctx) {
    range *r = ctx;
    (void)v;
    if (!r->any || a < r->lo) r->lo = a;
    if (!r->any || a > r->hi) r->hi = a;
    r->any = 1;
}

static void place(unsigned int a, int v, void *ctx) {
    range *r = ctx;
    if (a >= r->lo && a <= r->hi) r->image[a - r->lo] = (unsigned char)v;
}

int s19tobin_doConversionEB(const char *srecFile, const char *binFile, unsigned char fill, unsigned int *startAddress, unsigned int *endAddress) {
    range r = {*startAddress, *endAddress, 0, NULL};
    char p1[4096], p2[4096];
    FILE *in = fopen(unix_path(srecFile, p1, sizeof p1), "r"), *out;
    int err;
    size_t size;
    if (!in) return 1;
    if (*startAddress == 0 && *endAddress == 0) {
        if ((err = scan(in, widen, &r)) != 0 || !r.any) { fclose(in); return err ? err : 4; }
        rewind(in);
    }
    if (r.hi < r.lo) { fclose(in); return 4; }
    size = (size_t)(r.hi - r.lo) + 1;
    r.image = malloc(size);
    if (!r.image) { fclose(in); return 4; }
    memset(r.image, fill ? 0xFF : 0, size);
    err = scan(in, place, &r);
    fclose(in);
    if (!err) {
        out = fopen(unix_path(binFile, p2, sizeof p2), "wb");
        if (!out) err = 3;
        else {
            if (fwrite(r.image, 1, size, out) != size) err = 3;
            if (fclose(out) != 0) err = 3;
        }
    }
    free(r.image);
    if (!err) { *startAddress = r.lo; *endAddress = r.hi; }
    return err;
}

int s19tobin_getErrorMsg(int errorCode, char *message, int size) {
    if (size <= 0 || errorCode < 0 || errorCode > 4) return 1;
    snprintf(message, size, "%s", messages[errorCode]);
    return 0;
}
