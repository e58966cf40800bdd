/*
 * Stands in for coredll, the Windows CE system library, which has no build for Linux.
 * It holds only what the code calls: PlaySound (MiscRoutines.myBeep, Lib "coredll.dll")
 * and the serial calls of the 002 part's SerialPort class (Lib "Coredll"), done over
 * POSIX termios. "COMn:" opens the file named COMn in the working directory, such as a
 * socat pseudo-terminal link; a handle is the file descriptor. Failures return what the
 * class tests for: -1 from CreateFile, 0 from the others.
 *
 * Build: gcc -shared -fPIC -o libcoredll.so coredll.c -lpthread
 * and name it for both spellings: ln -sf libcoredll.so libCoredll.so
 */
#include <fcntl.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <string.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

#define MAXFD 1024

/* DCB as SerialPort.vb declares it (Ansi: Char fields are one byte); 28 bytes. */
typedef struct {
    int32_t DCBlength;
    int32_t BitRate;
    int32_t Bits;
    int16_t wReserved;
    int16_t XonLim;
    int16_t XoffLim;
    uint8_t ByteSize;
    uint8_t Parity;
    uint8_t StopBits;
    char XonChar;
    char XoffChar;
    char ErrorChar;
    char EofChar;
    char EvtChar;
    int16_t wReserved1;
} DCB;

typedef struct {
    int32_t ReadIntervalTimeout;
    int32_t ReadTotalTimeoutMultiplier;
    int32_t ReadTotalTimeoutConstant;
    int32_t WriteTotalTimeoutMultiplier;
    int32_t WriteTotalTimeoutConstant;
} COMMTIMEOUTS;

typedef struct {
    int32_t fBitFields;
    int32_t cbInQue;
    int32_t cbOutQue;
} COMSTAT;

#define FPARITY 0x2
#define FOUTXCTSFLOW 0x4
#define PURGE_TXCLEAR 0x4
#define PURGE_RXCLEAR 0x8
#define SETRTS 3
#define CLRRTS 4
#define SETDTR 5
#define CLRDTR 6
#define CTS_ON 0x10
#define DSR_ON 0x20
#define RING_ON 0x40
#define RLSD_ON 0x80

/* ReadTotalTimeoutConstant of each handle, in milliseconds. */
static int read_timeout[MAXFD];
/* Held by ReadFile while it waits, so CloseHandle never frees a descriptor under a wait
   (a number closed there could be handed to another file before the wait ends). */
static pthread_mutex_t fd_lock[MAXFD] = { [0 ... MAXFD - 1] = PTHREAD_MUTEX_INITIALIZER };

static const struct { int32_t rate; speed_t code; } speeds[] = {
    { 110, B110 }, { 300, B300 }, { 600, B600 }, { 1200, B1200 }, { 2400, B2400 },
    { 4800, B4800 }, { 9600, B9600 }, { 19200, B19200 }, { 38400, B38400 },
    { 57600, B57600 }, { 115200, B115200 }, { 230400, B230400 }
};
#define NSPEEDS (sizeof speeds / sizeof speeds[0])

static int valid(int32_t h) { return h >= 0 && h < MAXFD; }

static long now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000L + t.tv_nsec / 1000000L;
}

/* Windows CE plays the sound; here there is none to play, so it only reports success. */
int32_t PlaySound(const char *sound, void *module, int32_t flags)
{
    (void)sound; (void)module; (void)flags;
    return 1;
}

int32_t CreateFile(const char *name, int32_t access, int32_t share, int32_t security,
                   int32_t disposition, int32_t flags, int32_t templ)
{
    char path[256];
    size_t n = strlen(name);
    struct termios t;
    int fd;

    (void)access; (void)share; (void)security; (void)disposition; (void)flags; (void)templ;
    if (n == 0 || n >= sizeof path)
        return -1;
    memcpy(path, name, n + 1);
    if (path[n - 1] == ':')
        path[n - 1] = '\0';
    /* O_NONBLOCK so that a line without carrier does not hold up the open. */
    fd = open(path, O_RDWR | O_NOCTTY | O_NONBLOCK);
    if (fd < 0)
        return -1;
    if (!valid(fd)) {
        close(fd);
        return -1;
    }
    fcntl(fd, F_SETFL, 0);
    if (tcgetattr(fd, &t) == 0) {
        cfmakeraw(&t);
        t.c_cflag |= CLOCAL | CREAD;
        t.c_cc[VMIN] = 0;
        t.c_cc[VTIME] = 0;
        tcsetattr(fd, TCSANOW, &t);
    }
    read_timeout[fd] = 0;
    return fd;
}

int32_t CloseHandle(int32_t h)
{
    int r;
    if (!valid(h))
        return 0;
    pthread_mutex_lock(&fd_lock[h]);
    r = close(h);
    pthread_mutex_unlock(&fd_lock[h]);
    return r == 0;
}

int32_t GetCommState(int32_t h, DCB *dcb)
{
    struct termios t;
    speed_t sp;
    size_t i;

    if (!valid(h) || tcgetattr(h, &t) != 0)
        return 0;
    memset(dcb, 0, sizeof *dcb);
    dcb->DCBlength = sizeof *dcb;
    sp = cfgetospeed(&t);
    for (i = 0; i < NSPEEDS; i++)
        if (speeds[i].code == sp)
            dcb->BitRate = speeds[i].rate;
    switch (t.c_cflag & CSIZE) {
    case CS5: dcb->ByteSize = 5; break;
    case CS6: dcb->ByteSize = 6; break;
    case CS7: dcb->ByteSize = 7; break;
    default: dcb->ByteSize = 8; break;
    }
    if (t.c_cflag & PARENB) {
        dcb->Bits |= FPARITY;
        if (t.c_cflag & CMSPAR)
            dcb->Parity = (t.c_cflag & PARODD) ? 3 : 4;   /* mark : space */
        else
            dcb->Parity = (t.c_cflag & PARODD) ? 1 : 2;   /* odd : even */
    }
    dcb->StopBits = (t.c_cflag & CSTOPB) ? 2 : 0;
    if (t.c_cflag & CRTSCTS)
        dcb->Bits |= FOUTXCTSFLOW;
    return 1;
}

/* Speed, data bits, parity, stop bits and CTS/RTS flow control to termios, in raw mode.
   termios has no 1.5 stop bits: they become 2. A speed termios has no code for fails. */
int32_t SetCommState(int32_t h, DCB *dcb)
{
    struct termios t;
    size_t i;

    if (!valid(h) || tcgetattr(h, &t) != 0)
        return 0;
    cfmakeraw(&t);
    t.c_cflag |= CLOCAL | CREAD;
    t.c_cc[VMIN] = 0;
    t.c_cc[VTIME] = 0;
    for (i = 0; i < NSPEEDS && speeds[i].rate != dcb->BitRate; i++)
        ;
    if (i == NSPEEDS)
        return 0;
    cfsetispeed(&t, speeds[i].code);
    cfsetospeed(&t, speeds[i].code);
    t.c_cflag &= ~(CSIZE | PARENB | PARODD | CMSPAR | CSTOPB | CRTSCTS);
    switch (dcb->ByteSize) {
    case 5: t.c_cflag |= CS5; break;
    case 6: t.c_cflag |= CS6; break;
    case 7: t.c_cflag |= CS7; break;
    default: t.c_cflag |= CS8; break;
    }
    switch (dcb->Parity) {
    case 1: t.c_cflag |= PARENB | PARODD; break;            /* odd */
    case 2: t.c_cflag |= PARENB; break;                     /* even */
    case 3: t.c_cflag |= PARENB | PARODD | CMSPAR; break;   /* mark */
    case 4: t.c_cflag |= PARENB | CMSPAR; break;            /* space */
    }
    if (dcb->StopBits != 0)
        t.c_cflag |= CSTOPB;
    if (dcb->Bits & FOUTXCTSFLOW)
        t.c_cflag |= CRTSCTS;
    return tcsetattr(h, TCSANOW, &t) == 0;
}

/* Only the total constant is kept: the class sets interval and multiplier to 0. */
int32_t SetCommTimeouts(int32_t h, COMMTIMEOUTS *ct)
{
    if (!valid(h))
        return 0;
    read_timeout[h] = ct->ReadTotalTimeoutConstant;
    return 1;
}

/* The queues of a POSIX terminal have fixed sizes: nothing to set. */
int32_t SetupComm(int32_t h, int32_t inq, int32_t outq)
{
    (void)inq; (void)outq;
    return valid(h) && fcntl(h, F_GETFD) != -1;
}

int32_t PurgeComm(int32_t h, int32_t flags)
{
    int r = 0;
    if (!valid(h))
        return 0;
    if (flags & PURGE_TXCLEAR)
        r |= tcflush(h, TCOFLUSH);
    if (flags & PURGE_RXCLEAR)
        r |= tcflush(h, TCIFLUSH);
    return r == 0;
}

/* Returns when n bytes have come or ReadTotalTimeoutConstant milliseconds have passed,
   with what has come (a constant of 0 returns at once with what is waiting). */
int32_t ReadFile(int32_t h, uint8_t *buf, int32_t n, int32_t *nread, void *overlapped)
{
    struct pollfd p;
    long deadline;
    int32_t got = 0;
    int ok = 1;
    ssize_t r;

    (void)overlapped;
    *nread = 0;
    if (!valid(h))
        return 0;
    pthread_mutex_lock(&fd_lock[h]);
    deadline = now_ms() + read_timeout[h];
    while (got < n) {
        long left = deadline - now_ms();
        p.fd = h;
        p.events = POLLIN;
        if (poll(&p, 1, left > 0 ? (int)left : 0) <= 0)
            break;
        if (p.revents & POLLNVAL) {
            ok = 0;
            break;
        }
        r = read(h, buf + got, n - got);
        if (r <= 0) {
            ok = r == 0;
            break;
        }
        got += r;
    }
    pthread_mutex_unlock(&fd_lock[h]);
    *nread = got;
    return ok;
}

int32_t WriteFile(int32_t h, const uint8_t *buf, int32_t n, int32_t *nwritten, void *overlapped)
{
    int32_t done = 0;
    ssize_t r;

    (void)overlapped;
    *nwritten = 0;
    if (!valid(h))
        return 0;
    while (done < n) {
        r = write(h, buf + done, n - done);
        if (r < 0)
            return 0;
        done += r;
        *nwritten = done;
    }
    return 1;
}

int32_t EscapeCommFunction(int32_t h, int32_t func)
{
    int bits;
    unsigned long req;

    switch (func) {
    case SETRTS: req = TIOCMBIS; bits = TIOCM_RTS; break;
    case CLRRTS: req = TIOCMBIC; bits = TIOCM_RTS; break;
    case SETDTR: req = TIOCMBIS; bits = TIOCM_DTR; break;
    case CLRDTR: req = TIOCMBIC; bits = TIOCM_DTR; break;
    default: return 0;
    }
    return valid(h) && ioctl(h, req, &bits) == 0;
}

int32_t GetCommModemStatus(int32_t h, int32_t *status)
{
    int m;

    *status = 0;
    if (!valid(h) || ioctl(h, TIOCMGET, &m) != 0)
        return 0;
    if (m & TIOCM_CTS) *status |= CTS_ON;
    if (m & TIOCM_DSR) *status |= DSR_ON;
    if (m & TIOCM_RNG) *status |= RING_ON;
    if (m & TIOCM_CAR) *status |= RLSD_ON;
    return 1;
}

/* lpErrors is a 32-bit pointer in the class's declaration and is left alone; the class
   passes none. */
int32_t ClearCommError(int32_t h, int32_t errors, COMSTAT *stat)
{
    int in = 0, out = 0;

    (void)errors;
    if (!valid(h) || ioctl(h, FIONREAD, &in) != 0 || ioctl(h, TIOCOUTQ, &out) != 0)
        return 0;
    if (stat) {
        stat->fBitFields = 0;
        stat->cbInQue = in;
        stat->cbOutQue = out;
    }
    return 1;
}
