/* Stand-in for EcbClientDLL.dll, the client library of the ECU communication server
 * ("ECServer TCP/IP"), and for the server and the ECU behind it. Built as Bin/EcbClientDLL.dll.
 * openCommunication accepts an address of this machine only; the ECU memory is one image file,
 * <temp>/EcbClientDLL-ecu.img, shared by every program of the suite (bytes never written read as
 * 0); the static-table start address is the 32-bit word, most significant byte first, at image
 * address 0 (0 there means no table); every CAN frame sent is answered by one frame with the same
 * data on the answer id the interface was set to; the permission key read is all zeros: it grants
 * nothing. The ECU is off while the file <temp>/EcbClientDLL-ecu.off exists (the operator's switch):
 * it then answers nothing. Seen off and then on again, it starts in its kernel, which takes the
 * programmer's frames instead of echoing them: it sends its power-on frame (5) each time it is read
 * until the programming starts (FF AA 2A 55 AA 5A), which it acknowledges (the flash erased) with
 * 6; it takes the start address and size (8 bytes: address, 0, 3-byte size; after the
 * acknowledgement 2 bytes: size, or 6: 3-byte address and size), writes the data frames into the
 * image from that address and answers the 16-bit sum of the bytes received, most significant byte
 * first, once the size is reached (after each data block while it has none); then the application
 * runs again.
 * Only the ecbObj_ functions that SyneBex and CtrlWinClass declare are here. */
#include <arpa/inet.h>
#include <fcntl.h>
#include <netinet/in.h>
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <unistd.h>

typedef unsigned char byte;

typedef struct { short idr[4]; byte nbytes; short data[8]; } can_pkt;      /* TipoPacchettoCan_Ext */
typedef struct { unsigned int memAddr, memAddrEnd; byte idDevice, value; } var_location;
typedef struct { short allMyChannelsAreWorking; byte idDevice, protVers; int baseCANId, maskCANId; } short_info;

static int connected, last_error;
static char server_ip[64];
static unsigned int answer_id;
static can_pkt queue[256];
static int q_head, q_count;
static int seen_off, kernel;
static unsigned int kernel_addr, kernel_size, kernel_count, kernel_sum;

static const char *temp_dir(void) { const char *t = getenv("TMPDIR"); return (t && *t) ? t : "/tmp"; }

static void temp_path(char *out, size_t n, const char *name) { snprintf(out, n, "%s/%s", temp_dir(), name); }

static int open_image(void) {
    char path[512];
    temp_path(path, sizeof path, "EcbClientDLL-ecu.img");
    return open(path, O_RDWR | O_CREAT, 0666);
}

static int powered(void) {
    char path[512];
    temp_path(path, sizeof path, "EcbClientDLL-ecu.off");
    if (access(path, F_OK) != 0) return 1;
    seen_off = 1;
    return 0;
}

static byte image_io(unsigned int address, byte *buffer, int length, int write) {
    int fd;
    ssize_t done;
    if (!connected || length <= 0 || !powered()) { last_error = -1; return 0; }
    fd = open_image();
    if (fd < 0) { last_error = -2; return 0; }
    if (write) done = pwrite(fd, buffer, length, address);
    else {
        memset(buffer, 0, length);
        done = pread(fd, buffer, length, address);
        if (done >= 0) done = length;
    }
    close(fd);
    last_error = (done == length) ? 1 : -2;
    return done == length;
}

static void answer(const byte *data, int length) {
    while (length > 0) {
        can_pkt *p = &queue[(q_head + q_count) % 256];
        int i, n = length > 8 ? 8 : length;
        if (q_count == 256) return;
        memset(p, 0, sizeof *p);
        for (i = 0; i < 4; i++) p->idr[i] = (answer_id >> (8 * (3 - i))) & 0xFF;
        p->nbytes = n;
        for (i = 0; i < n; i++) p->data[i] = data[i];
        q_count++;
        data += n;
        length -= n;
    }
}

/* The kernel's side of the programming: a frame of the programmer, or (data) a block of its data. */
static void kernel_frame(const byte *b, int n, int data) {
    static const byte start[6] = {0xFF, 0xAA, 0x2A, 0x55, 0xAA, 0x5A};
    byte ack = 6, sum[2];
    int i;
    if (data) {
        image_io(kernel_addr + kernel_count, (byte *)b, n, 1);
        for (i = 0; i < n; i++) kernel_sum += b[i];
        kernel_count += n;
        if (kernel_count < kernel_size) return;
        sum[0] = (kernel_sum >> 8) & 0xFF;
        sum[1] = kernel_sum & 0xFF;
        answer(sum, 2);
        if (kernel_size) kernel = 0;
    } else if (n >= 6 && memcmp(b, start, 6) == 0) {
        kernel = 2;
        answer(&ack, 1);
    } else if (n == 8) {
        kernel_addr = ((unsigned int)b[0] << 24) | (b[1] << 16) | (b[2] << 8) | b[3];
        kernel_size = (b[5] << 16) | (b[6] << 8) | b[7];
    } else if (n == 6) {
        kernel_addr = (b[0] << 16) | (b[1] << 8) | b[2];
        kernel_size = (b[3] << 16) | (b[4] << 8) | b[5];
    } else if (n == 2) kernel_size = (b[0] << 8) | b[1];
}

byte ecbObj_openCommunication(const char *ipAddress, unsigned short port) {
    struct sockaddr_in a;
    int s = socket(AF_INET, SOCK_DGRAM, 0);
    (void)port;
    memset(&a, 0, sizeof a);
    a.sin_family = AF_INET;
    /* The server runs on this machine: an address it can bind to is one of its own. */
    connected = s >= 0 && ipAddress && inet_pton(AF_INET, ipAddress, &a.sin_addr) == 1 &&
                bind(s, (struct sockaddr *)&a, sizeof a) == 0;
    if (s >= 0) close(s);
    if (connected) snprintf(server_ip, sizeof server_ip, "%s", ipAddress);
    last_error = connected ? 1 : -1;
    return connected;
}

byte ecbObj_closeCommunication(void) { connected = 0; q_count = 0; kernel = 0; return 1; }
byte ecbObj_isConnected(void) { return connected; }
byte ecbObj_interfaceIsPresent(void) { return connected; }

int ecbObj_getErrorCodeLastOperation(int *subCode) { *subCode = 0; return last_error; }

byte ecbObj_GetID(const char *clientName, short *client_Id) {
    if (!connected || !clientName) return 0;
    *client_Id = (short)(getpid() % 32000 + 1);
    return 1;
}

/* One client at a time holds the server: the holder's process id is kept in a lock file. */
static int lock_owner(void) {
    char path[512];
    int pid = 0;
    FILE *f;
    temp_path(path, sizeof path, "EcbClientDLL-lock.pid");
    f = fopen(path, "r");
    if (f) { if (fscanf(f, "%d", &pid) != 1) pid = 0; fclose(f); }
    if (pid > 0 && pid != getpid() && kill(pid, 0) != 0) pid = 0;
    return pid;
}

static void set_owner(int pid) {
    char path[512];
    FILE *f;
    temp_path(path, sizeof path, "EcbClientDLL-lock.pid");
    f = fopen(path, "w");
    if (f) { fprintf(f, "%d\n", pid); fclose(f); }
}

byte ecbObj_SetLock(void) {
    int owner = lock_owner();
    if (!connected || (owner && owner != getpid())) return 0;
    set_owner(getpid());
    return 1;
}

byte ecbObj_SetUnlock(void) {
    if (!connected || lock_owner() != getpid()) return 0;
    set_owner(0);
    return 1;
}

byte ecbObj_IsMyTurn(void) { int owner = lock_owner(); return connected && (!owner || owner == getpid()); }

byte ecbObj_enableWrenCAN(void) { return connected; }
byte ecbObj_disableWrenCAN(void) { return connected; }
byte ecbObj_setSpacingTransmissionTime(int spt) { (void)spt; return connected; }
byte ecbObj_clearBufferInterface(void) { q_count = 0; return connected; }

const char *ecbObj_getCANBitRateList(int *optionCount) { *optionCount = 4; return "125;250;500;1000"; }

const char *ecbObj_listaServerRemotiAttivi(int *numServers) {
    static char list[384];
    char host[256] = "localhost";
    gethostname(host, sizeof host - 1);
    snprintf(list, sizeof list, "%s,%s;", host, connected ? server_ip : "127.0.0.1");
    *numServers = 1;
    return list;
}

byte ecbObj_readHwPermissionKeyWithFlag(byte *arrayAutorizzazioni, int dim, byte realRead) {
    (void)realRead;
    if (!connected) { last_error = -1; return 0; }
    memset(arrayAutorizzazioni, 0, dim);
    return 1;
}

byte ecbObj_identificazioneInterfaccia(int *versioneFW, int *numSeriale, int *codiceCliente) {
    if (!connected) return 0;
    *versioneFW = 0x01000000;
    *numSeriale = 0;
    *codiceCliente = 0;
    return 1;
}

static byte set_interface(int idCANBase, int baudRate, byte *baudrateChanged, byte *busSet) {
    answer_id = (unsigned int)idCANBase;
    *baudrateChanged = connected && baudRate > 0;
    if (busSet) *busSet = connected;
    return connected;
}

byte ecbObj_setCANInterfaceParameters(int idCANBase, int idCANMask, int baudRate, byte *baudrateChanged) {
    (void)idCANMask;
    return set_interface(idCANBase, baudRate, baudrateChanged, NULL);
}

byte ecbObj_setCommIntefaceSettings(int idCANBase, int idCANMask, int baudRate, byte *baudrateChanged, byte outBus, byte *busSet) {
    (void)idCANMask; (void)outBus;
    return set_interface(idCANBase, baudRate, baudrateChanged, busSet);
}

byte ecbObj_setCommIntefaceSettingsWithExtID(int idCANBase, int idCANMask, int baudRate, byte *baudrateChanged, byte outBus, byte *busSet, byte extendedIDFlag, int extID_18BitsMSB) {
    byte r = set_interface(idCANBase, baudRate, baudrateChanged, busSet);
    (void)idCANMask; (void)outBus;
    if (extendedIDFlag) answer_id = ((unsigned int)extID_18BitsMSB << 11) | ((unsigned int)idCANBase & 0x7FF);
    return r;
}

byte ecbObj_getStaticTableStartAddress(byte idCANBase, short cpVersion, unsigned int *startAddress, int letturaDiretta) {
    byte b[4];
    (void)idCANBase; (void)cpVersion; (void)letturaDiretta;
    if (!image_io(0, b, 4, 0)) return 0;
    *startAddress = ((unsigned int)b[0] << 24) | (b[1] << 16) | (b[2] << 8) | b[3];
    if (*startAddress == 0) *startAddress = 0xFFFFFFFFu;
    return 1;
}

byte ecbObj_Set1_8BytesArrayToRealAddress(byte idCANBase, unsigned int address, byte *buffer, byte nByte, short cpVersion) {
    (void)idCANBase; (void)cpVersion;
    return image_io(address, buffer, nByte, 1);
}

byte ecbObj_Get1_8BytesArrayFromRealAddress(byte idCANBase, unsigned int address, short nByte, short cpVersion, int flag, byte *buffer) {
    (void)idCANBase; (void)cpVersion; (void)flag;
    return image_io(address, buffer, nByte, 0);
}

byte ecbObj_letturaBloccoMemoriaECU(byte idCANBase, unsigned int address, int length, int bloccoStandard, byte *buffer) {
    (void)idCANBase; (void)bloccoStandard;
    return image_io(address, buffer, length, 0);
}

/* Each entry names one ECU byte by its address; Value gets that byte from the image. */
byte ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan(var_location *varLocation, int *dimVarLocation, short_info *shortInfo, int dimShortInfo) {
    int i;
    for (i = 0; i < *dimVarLocation; i++)
        if (!image_io(varLocation[i].memAddr, &varLocation[i].value, 1, 0)) return 0;
    for (i = 0; i < dimShortInfo; i++) shortInfo[i].allMyChannelsAreWorking = 1;
    return 1;
}

byte ecbObj_readCanPkt(can_pkt *canpkt) {
    byte on = 5;
    if (!connected) return 0;
    if (seen_off && powered()) {
        seen_off = 0;
        kernel = 1;
        kernel_addr = kernel_size = kernel_count = kernel_sum = 0;
    }
    if (kernel == 1 && q_count == 0) answer(&on, 1);
    if (q_count == 0) {
        memset(canpkt, 0, sizeof *canpkt);
        canpkt->idr[0] = -1;
        return 1;
    }
    *canpkt = queue[q_head];
    q_head = (q_head + 1) % 256;
    q_count--;
    return 1;
}

byte ecbObj_scritturaPacchettoCan(byte idCANBase, byte comandoLunghezza, int lunghezza, byte *buffer) {
    (void)idCANBase; (void)comandoLunghezza;
    if (!connected) return 0;
    if (kernel) kernel_frame(buffer, lunghezza, 0);
    else answer(buffer, lunghezza);
    return 1;
}

byte ecbObj_writeBufferToCAN(int id, byte extendedIdFlag, byte *buffer, int lunghezza, int flags) {
    (void)id; (void)extendedIdFlag; (void)flags;
    if (!connected) return 0;
    answer(buffer, lunghezza);
    return 1;
}

byte ecbObj_sendCanPkts(byte idCANBase, int sizeBuff, byte *buffer, byte flags) {
    (void)idCANBase; (void)flags;
    if (!connected) return 0;
    if (kernel) kernel_frame(buffer, sizeBuff, 1);
    else answer(buffer, sizeBuff);
    return 1;
}
