/* Stand-in for bingen.dll: builds the production file (HDR) that the programmer loads, from the
 * programming parameters and the binary data file. Built as Bin/bingen.dll. The file is plain:
 * a text header ("HDR1", then one "name=value" line per parameter and the ECU info), an empty
 * line, then FlashCodeSize bytes of data (the data file padded with 0xFF). It is never
 * encrypted, because encryption needs the dongle or a good interface: dongleIsConnected,
 * dongleContainKeys and isGoodInterface always answer 0 (licence checks stay in force), and
 * flagCrypt comes back 0. Results: 0 done, 1 data file missing, 2 output not created,
 * 3 data larger than the flash area or no flash area. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "unixpath.h"

static const char *names[] = {"AppId", "ProtocolType", "KernelId", "BitRateKernel", "FrameDelay", "FlashCodeSize",
                              "FlashCodeStart", "SerialNumberStart", "SerialNumberEnd", "AskBaseCANIdApplication",
                              "AnswerBaseCANIdApplication", "AskBaseCANIdKernel", "AnswerBaseCANIdKernel",
                              "CrpOutputIgnored", "AppExtendedId", "KernelExtendedId"};

static const char *messages[] = {"", "The data file cannot be opened", "The production file cannot be created",
                                 "The data do not fit the flash area"};

short dongleIsConnected(void) { return 0; }
short dongleContainKeys(void) { return 0; }
short isGoodInterface(void) { return 0; }

static short generate(int count, const int *par, const char *ecuInfo, const char *fileIn, const char *fileOut, unsigned char *flagCrypt) {
    int i, size = par[5];
    long n;
    unsigned char *data;
    char p1[4096], p2[4096];
    FILE *in, *out;
    if (size <= 0) return 3;
    in = fopen(unix_path(fileIn, p1, sizeof p1), "rb");
    if (!in) return 1;
    data = malloc(size + 1);
    if (!data) { fclose(in); return 3; }
    memset(data, 0xFF, size);
    n = (long)fread(data, 1, size + 1, in);
    fclose(in);
    if (n > size) { free(data); return 3; }
    out = fopen(unix_path(fileOut, p2, sizeof p2), "wb");
    if (!out) { free(data); return 2; }
    fprintf(out, "HDR1\r\n");
    for (i = 0; i < count && i < 16; i++) fprintf(out, "%s=%d\r\n", names[i], par[i]);
    fprintf(out, "EcuInfo=%s\r\n\r\n", ecuInfo ? ecuInfo : "");
    n = (long)fwrite(data, 1, size, out);
    free(data);
    if (fclose(out) != 0 || n != size) return 2;
    *flagCrypt = 0;
    return 0;
}

short binaryGenerator(const int *parIni, const char *ecuInfo, const char *fileIn, const char *fileOut, unsigned char *flagCrypt) {
    return generate(14, parIni, ecuInfo, fileIn, fileOut, flagCrypt);
}

short binaryGeneratorV2(int parIniSize, const int *parIni, const char *ecuInfo, const char *fileIn, const char *fileOut, unsigned char *flagCrypt) {
    return generate(parIniSize, parIni, ecuInfo, fileIn, fileOut, flagCrypt);
}

/* The file names come as the characters of .NET strings (UTF-16, zero-ended). */
static char *utf8(const unsigned short *s) {
    size_t n = 0, i, o = 0;
    char *r;
    while (s[n]) n++;
    r = malloc(3 * n + 1);
    for (i = 0; r && i < n; i++) {
        unsigned int c = s[i];
        if (c < 0x80) r[o++] = c;
        else if (c < 0x800) { r[o++] = 0xC0 | (c >> 6); r[o++] = 0x80 | (c & 0x3F); }
        else { r[o++] = 0xE0 | (c >> 12); r[o++] = 0x80 | ((c >> 6) & 0x3F); r[o++] = 0x80 | (c & 0x3F); }
    }
    if (r) r[o] = 0;
    return r;
}

short binaryGeneratorUnicode(int parIniSize, const int *parIni, const char *ecuInfo, const unsigned short *fileIn, const unsigned short *fileOut, unsigned char *flagCrypt) {
    char *in = utf8(fileIn), *out = utf8(fileOut);
    short r = (in && out) ? generate(parIniSize, parIni, ecuInfo, in, out, flagCrypt) : 2;
    free(in);
    free(out);
    return r;
}

void binaryGenerator_getErrorMsg(short errorCode, char *errorMsg, short errorMsgLength) {
    if (errorMsgLength > 0 && errorCode >= 0 && errorCode < 4) snprintf(errorMsg, errorMsgLength, "%s", messages[errorCode]);
}
