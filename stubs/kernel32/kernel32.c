/* Stand-in for the few Windows kernel32 serial-port functions that MelsaZo's Rs232 class
 * calls (non-overlapped mode), used so that the driver runs here under Mono on a Linux
 * serial device or pseudo-terminal. MelsaZo.dll.config maps "kernel32" and "kernel32.dll"
 * to this library.
 *
 * CreateFile("COMn") opens the device named by the environment variable MELSAZO_COMn,
 * or else /dev/ttyS(n-1). Handles are the file descriptors. */
#include <errno.h>
#include <fcntl.h>
#include <poll.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

/* Same field order as Rs232.DCB (Pack = 1). */
#pragma pack(push, 1)
typedef struct {
    int DCBlength, BaudRate, Bits1;
    short wReserved, XonLim, XoffLim;
    unsigned char ByteSize, Parity, StopBits, XonChar, XoffChar, ErrorChar, EofChar, EvtChar;
    short wReserved2;
} DCB;

typedef struct {
    int ReadIntervalTimeout, ReadTotalTimeoutMultiplier, ReadTotalTimeoutConstant;
    int WriteTotalTimeoutMultiplier, WriteTotalTimeoutConstant;
} COMMTIMEOUTS;
#pragma pack(pop)

#define MAX_FD 1024
static int read_timeout[MAX_FD]; /* ms, per handle; 0 until SetCommTimeouts */
static int last_error;

static int fail(void) { last_error = errno; return 0; }

int CreateFile(const char *name, int access, int share, int sec, int disposition, int flags, int templ)
{
    char var[32], dev[32];
    const char *path;
    int fd, n;
    if (sscanf(name, "COM%d", &n) != 1) { last_error = ENOENT; return -1; }
    snprintf(var, sizeof var, "MELSAZO_COM%d", n);
    path = getenv(var);
    if (path == NULL) { snprintf(dev, sizeof dev, "/dev/ttyS%d", n - 1); path = dev; }
    fd = open(path, O_RDWR | O_NOCTTY);
    if (fd < 0 || fd >= MAX_FD) { if (fd >= 0) close(fd); last_error = errno; return -1; }
    read_timeout[fd] = 0;
    return fd;
}

int CloseHandle(int h) { return close(h) == 0 ? 1 : fail(); }

int ClearCommError(int h, int errors, int stat) { return 1; }

int SetupComm(int h, int inQueue, int outQueue) { return 1; }

/* Flags: 4 = TXCLEAR, 8 = RXCLEAR (the abort flags have nothing to abort here). */
int PurgeComm(int h, int flags)
{
    int q = (flags & 8) && (flags & 4) ? TCIOFLUSH : (flags & 8) ? TCIFLUSH : (flags & 4) ? TCOFLUSH : -1;
    if (q >= 0 && tcflush(h, q) != 0) return fail();
    return 1;
}

static const int bauds[] = { 600, B600, 1200, B1200, 2400, B2400, 4800, B4800, 9600, B9600,
                             19200, B19200, 38400, B38400, 57600, B57600, 115200, B115200, 0 };

int GetCommState(int h, DCB *dcb)
{
    struct termios t;
    speed_t sp;
    int i;
    if (tcgetattr(h, &t) != 0) return fail();
    memset(dcb, 0, sizeof *dcb);
    dcb->DCBlength = sizeof *dcb;
    sp = cfgetospeed(&t);
    for (i = 0; bauds[i]; i += 2) if ((speed_t)bauds[i + 1] == sp) dcb->BaudRate = bauds[i];
    switch (t.c_cflag & CSIZE) { case CS5: dcb->ByteSize = 5; break; case CS6: dcb->ByteSize = 6; break;
                                 case CS7: dcb->ByteSize = 7; break; default: dcb->ByteSize = 8; }
    dcb->Parity = !(t.c_cflag & PARENB) ? 0 : (t.c_cflag & CMSPAR) ? 3 : (t.c_cflag & PARODD) ? 1 : 2;
    dcb->StopBits = (t.c_cflag & CSTOPB) ? 2 : 0;
    return 1;
}

/* Parses "baud=9600 parity=N data=8 stop=1" into the DCB. */
int BuildCommDCB(const char *def, DCB *dcb)
{
    int baud, data, stop;
    char parity;
    const char *p;
    if (sscanf(def, "baud=%d parity=%c data=%d stop=%d", &baud, &parity, &data, &stop) != 4 ||
        (p = strchr("NOEM", parity)) == NULL || data < 5 || data > 8 || stop < 1 || stop > 2) {
        last_error = EINVAL;
        return 0;
    }
    dcb->BaudRate = baud;
    dcb->Parity = (unsigned char)(p - "NOEM");
    dcb->ByteSize = (unsigned char)data;
    dcb->StopBits = stop == 2 ? 2 : 0;
    return 1;
}

/* Raw mode with the DCB's baud rate, data bits, parity and stop bits. */
int SetCommState(int h, DCB *dcb)
{
    static const int sizes[] = { CS5, CS6, CS7, CS8 };
    struct termios t;
    int i, speed = -1;
    for (i = 0; bauds[i]; i += 2) if (bauds[i] == dcb->BaudRate) speed = bauds[i + 1];
    if (speed < 0 || dcb->ByteSize < 5 || dcb->ByteSize > 8 || dcb->Parity > 3) { last_error = EINVAL; return 0; }
    if (tcgetattr(h, &t) != 0) return fail();
    cfmakeraw(&t);
    cfsetispeed(&t, speed);
    cfsetospeed(&t, speed);
    t.c_cflag &= ~(CSIZE | PARENB | PARODD | CMSPAR | CSTOPB | CRTSCTS);
    t.c_cflag |= sizes[dcb->ByteSize - 5] | CLOCAL | CREAD;
    if (dcb->Parity) t.c_cflag |= PARENB | (dcb->Parity != 2 ? PARODD : 0) | (dcb->Parity == 3 ? CMSPAR : 0);
    if (dcb->StopBits == 2) t.c_cflag |= CSTOPB;
    t.c_cc[VMIN] = 0;
    t.c_cc[VTIME] = 0;
    return tcsetattr(h, TCSANOW, &t) == 0 ? 1 : fail();
}

int SetCommTimeouts(int h, COMMTIMEOUTS *to)
{
    if (h < 0 || h >= MAX_FD) { last_error = EBADF; return 0; }
    read_timeout[h] = to->ReadTotalTimeoutConstant;
    return 1;
}

int WriteFile(int h, const unsigned char *buf, int count, int *written, void *overlapped)
{
    int done = 0;
    while (done < count) {
        ssize_t n = write(h, buf + done, count - done);
        if (n < 0) { if (errno == EINTR) continue; *written = done; return fail(); }
        done += n;
    }
    *written = done;
    return 1;
}

static long now_ms(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec * 1000L + ts.tv_nsec / 1000000L;
}

/* Waits until count bytes have come or the total read timeout has passed; like the
 * Windows call, a timeout is a success with fewer bytes read. */
int ReadFile(int h, unsigned char *buf, int count, int *read_count, void *overlapped)
{
    long deadline = now_ms() + read_timeout[h];
    int got = 0;
    while (got < count) {
        struct pollfd p = { h, POLLIN, 0 };
        long left = deadline - now_ms();
        int r;
        if (left <= 0) break;
        r = poll(&p, 1, (int)left);
        if (r < 0) { if (errno == EINTR) continue; *read_count = got; return fail(); }
        if (r == 0) break;
        ssize_t n = read(h, buf + got, count - got);
        if (n < 0) { if (errno == EINTR || errno == EAGAIN) continue; *read_count = got; return fail(); }
        if (n == 0) break;
        got += n;
    }
    *read_count = got;
    return 1;
}

int GetLastError(void) { return last_error; }

/* Only the system-message form (the caller passes FORMAT_MESSAGE_FROM_SYSTEM). */
int FormatMessageA(int flags, int source, int id, int lang, char *buf, int size, int args)
{
    if (size <= 0) return 0;
    snprintf(buf, size, "%s", strerror(id));
    return (int)strlen(buf);
}
