/* Stand-in for lib_data2s19.dll: writes a binary file as Motorola S-records. Built as
 * Bin/lib_data2s19.dll. The address width (2, 3 or 4 bytes) picks S1/S9, S2/S8 or S3/S7
 * records; each data record holds up to 16 bytes. */
#include <stdio.h>
#include <string.h>
#include "unixpath.h"

static const char *messages[] = {"", "Cannot open the binary file", "Cannot create the S-record file",
                                 "Address size must be 2, 3 or 4 bytes", "Data do not fit the address space"};

static void record(FILE *out, char type, int addrSize, unsigned int address, const unsigned char *data, int n) {
    unsigned int sum = addrSize + n + 1;
    int i;
    fprintf(out, "S%c%02X", type, addrSize + n + 1);
    for (i = addrSize - 1; i >= 0; i--) {
        fprintf(out, "%02X", (address >> (8 * i)) & 0xFF);
        sum += (address >> (8 * i)) & 0xFF;
    }
    for (i = 0; i < n; i++) { fprintf(out, "%02X", data[i]); sum += data[i]; }
    fprintf(out, "%02X\r\n", ~sum & 0xFF);
}

int data2s19_bin2SRecord(const char *binFile, const char *srecFile, unsigned int addrSize, unsigned int startAddress, unsigned int unused1, unsigned int unused2) {
    unsigned char data[16];
    char p1[4096], p2[4096];
    unsigned long long address = startAddress, limit;
    size_t n;
    FILE *in, *out;
    (void)unused1; (void)unused2;
    if (addrSize < 2 || addrSize > 4) return 3;
    limit = 1ULL << (8 * addrSize);
    in = fopen(unix_path(binFile, p1, sizeof p1), "rb");
    if (!in) return 1;
    srecFile = unix_path(srecFile, p2, sizeof p2);
    out = fopen(srecFile, "wb");
    if (!out) { fclose(in); return 2; }
    record(out, '0', 2, 0, (const unsigned char *)"bin", 3);
    while ((n = fread(data, 1, sizeof data, in)) > 0) {
        if (address + n > limit) { fclose(in); fclose(out); remove(srecFile); return 4; }
        record(out, '0' + addrSize - 1, addrSize, (unsigned int)address, data, (int)n);
        address += n;
    }
    record(out, '0' + 11 - addrSize, addrSize, startAddress, data, 0);
    fclose(in);
    return fclose(out) == 0 ? 0 : 2;
}

void data2s19_getError(int errorCode, char *errorString, int size) {
    if (size > 0 && errorCode >= 0 && errorCode < 5) snprintf(errorString, size, "%s", messages[errorCode]);
}
