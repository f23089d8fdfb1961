/* Stand-in for EFILibCrypt.dll: files written encrypted and read back decrypted. Built as
 * Bin/EFILibCrypt.dll. A file is "EFC1", the data length (4 bytes, least significant first) and
 * the data XORed with a stream drawn from the key given to setKey (0 until then). Results: 0 done,
 * 1 file not opened, 2 not a file of this kind, 3 buffer too small. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include "unixpath.h"

static unsigned int key;

unsigned int getSeed(void) { return (unsigned int)time(NULL) ^ (unsigned int)rand(); }

int setKey(unsigned int k) { key = k; return 0; }

static void crypt_data(unsigned char *data, unsigned int size) {
    unsigned int s = key ^ 0x9E3779B9u, i;
    for (i = 0; i < size; i++) {
        s ^= s << 13; s ^= s >> 17; s ^= s << 5;
        data[i] ^= (unsigned char)s;
    }
}

static int read_header(FILE *f, unsigned int *size) {
    unsigned char h[8];
    if (fread(h, 1, 8, f) != 8 || memcmp(h, "EFC1", 4) != 0) return 2;
    *size = h[4] | (h[5] << 8) | (h[6] << 16) | ((unsigned int)h[7] << 24);
    return 0;
}

int getReadFileBufferSize(const char *filename, unsigned int *size) {
    char p[4096];
    FILE *f = fopen(unix_path(filename, p, sizeof p), "rb");
    int r;
    *size = 0;
    if (!f) return 1;
    r = read_header(f, size);
    fclose(f);
    return r;
}

int readFile(const char *filename, unsigned char *buffer, unsigned int *size) {
    unsigned int n;
    char p[4096];
    FILE *f = fopen(unix_path(filename, p, sizeof p), "rb");
    int r;
    if (!f) return 1;
    r = read_header(f, &n);
    if (!r && n > *size) r = 3;
    if (!r && fread(buffer, 1, n, f) != n) r = 2;
    fclose(f);
    if (r) return r;
    crypt_data(buffer, n);
    *size = n;
    return 0;
}

int writeFile(const char *filename, const unsigned char *buffer, unsigned int size) {
    unsigned char h[8] = {'E', 'F', 'C', '1', size & 0xFF, (size >> 8) & 0xFF, (size >> 16) & 0xFF, size >> 24};
    unsigned char *data = malloc(size ? size : 1);
    char p[4096];
    FILE *f = fopen(unix_path(filename, p, sizeof p), "wb");
    int ok;
    if (!f || !data) { if (f) fclose(f); free(data); return 1; }
    memcpy(data, buffer, size);
    crypt_data(data, size);
    ok = fwrite(h, 1, 8, f) == 8 && fwrite(data, 1, size, f) == size;
    free(data);
    return (fclose(f) == 0 && ok) ? 0 : 1;
}
