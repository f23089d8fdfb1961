/* Stand-in for EFILibCrypt.dll: files written encrypted and read back decrypted. Built as
 * Bin/EFILibCrypt.dll. A file is the header "ENCRYPTED by EFILibCrypt.dll" (which the device
 * readers look for), the data length (4 bytes, least significant first) and the data XORed with a
 * stream drawn from the key given to setKey (0 until then); a file without the header is read as
 * it is. Results: 0 done, 1 file not opened, 3 buffer too small. */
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

#define HEADER "ENCRYPTED by EFILibCrypt.dll"
#define HEADER_LENGTH 28

/* The data's length; *plain tells a file without the header, read from its start. */
static int read_header(FILE *f, unsigned int *size, int *plain) {
    unsigned char h[HEADER_LENGTH + 4];
    *plain = fread(h, 1, sizeof h, f) != sizeof h || memcmp(h, HEADER, HEADER_LENGTH) != 0;
    if (*plain) {
        fseek(f, 0, SEEK_END);
        *size = (unsigned int)ftell(f);
        fseek(f, 0, SEEK_SET);
    } else {
        *size = h[HEADER_LENGTH] | (h[HEADER_LENGTH + 1] << 8) | (h[HEADER_LENGTH + 2] << 16) | ((unsigned int)h[HEADER_LENGTH + 3] << 24);
    }
    return 0;
}

int getReadFileBufferSize(const char *filename, unsigned int *size) {
    char p[4096];
    FILE *f = fopen(unix_path(filename, p, sizeof p), "rb");
    int r, plain;
    *size = 0;
    if (!f) return 1;
    r = read_header(f, size, &plain);
    fclose(f);
    return r;
}

int readFile(const char *filename, unsigned char *buffer, unsigned int *size) {
    unsigned int n;
    char p[4096];
    FILE *f = fopen(unix_path(filename, p, sizeof p), "rb");
    int r, plain;
    if (!f) return 1;
    r = read_header(f, &n, &plain);
    if (!r && n > *size) r = 3;
    if (!r && fread(buffer, 1, n, f) != n) r = 1;
    fclose(f);
    if (r) return r;
    if (!plain) crypt_data(buffer, n);
    *size = n;
    return 0;
}

int writeFile(const char *filename, const unsigned char *buffer, unsigned int size) {
    unsigned char h[HEADER_LENGTH + 4] = HEADER;
    unsigned char *data = malloc(size ? size : 1);
    char p[4096];
    FILE *f = fopen(unix_path(filename, p, sizeof p), "wb");
    int ok;
    if (!f || !data) { if (f) fclose(f); free(data); return 1; }
    h[HEADER_LENGTH] = size & 0xFF; h[HEADER_LENGTH + 1] = (size >> 8) & 0xFF;
    h[HEADER_LENGTH + 2] = (size >> 16) & 0xFF; h[HEADER_LENGTH + 3] = size >> 24;
    memcpy(data, buffer, size);
    crypt_data(data, size);
    ok = fwrite(h, 1, sizeof h, f) == sizeof h && fwrite(data, 1, size, f) == size;
    free(data);
    return (fclose(f) == 0 && ok) ? 0 : 1;
}
