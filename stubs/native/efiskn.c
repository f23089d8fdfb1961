/* Stand-in for efiskN.dll: the CRC16 that device XML files carry in their trailing
 * "<!--CRC[0xhhll]-->" comment (CRC-16/CCITT: polynomial 0x1021, start 0xFFFF; crc_b1 is the
 * high byte). Built as Bin/efiskN.dll. */
void crc16(const unsigned char *buffer, int length, unsigned char *crc_b1, unsigned char *crc_b2) {
    unsigned int crc = 0xFFFF;
    int i, bit;
    for (i = 0; i < length; i++) {
        crc ^= (unsigned int)buffer[i] << 8;
        for (bit = 0; bit < 8; bit++) crc = (crc & 0x8000) ? ((crc << 1) ^ 0x1021) & 0xFFFF : (crc << 1) & 0xFFFF;
    }
    *crc_b1 = crc >> 8;
    *crc_b2 = crc & 0xFF;
}

/* The key EFILibCrypt's setKey takes for the seed its getSeed gave (protected device files): the
 * stand-in library draws its stream from the key alone, and its files are read back by any
 * process, so the key is the same, 0, whatever the seed. */
unsigned int sAkA(unsigned int seed) {
    (void)seed;
    return 0;
}
