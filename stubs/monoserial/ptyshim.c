/* Stand-in for what a real serial port has and a pseudo-terminal lacks, for Mono's SerialPort on
 * the probe stand-in's pty. Loaded with LD_PRELOAD into the program that opens the port.
 * - Modem lines: SerialPort.Open sets DTR and RTS with the modem-line ioctls, which a pty refuses
 *   ("Inappropriate ioctl for device"), so the open fails. When the real ioctl fails for
 *   TIOCMGET, TIOCMSET, TIOCMBIS or TIOCMBIC, this answers with success from a kept modem-line
 *   state, as a serial port would. Every other call goes to the real ioctl unchanged.
 * - A serial port starts empty when opened; a pty keeps bytes that came in before it was last
 *   closed (the fob replies, say). Opening a pty (/dev/pts/N) discards its pending input.
 * Build: gcc -shared -fPIC -O2 -o libptyshim.so ptyshim.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <fcntl.h>
#include <stdarg.h>
#include <string.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

static int lines = TIOCM_CTS | TIOCM_DSR | TIOCM_CD; /* as if a device were attached */

int ioctl(int fd, unsigned long req, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int r;

    va_start(ap, req);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    r = real(fd, req, arg);
    if (r != -1)
        return r;
    switch (req) {
    case TIOCMGET: *(int *)arg = lines; return 0;
    case TIOCMSET: lines = *(int *)arg; return 0;
    case TIOCMBIS: lines |= *(int *)arg; return 0;
    case TIOCMBIC: lines &= ~*(int *)arg; return 0;
    }
    return r;
}

/* Opens through the real symbol, then empties a pty's pending input. */
static int open_as(const char *sym, const char *path, int flags, va_list ap)
{
    int (*real)(const char *, int, ...) = (int (*)(const char *, int, ...))dlsym(RTLD_NEXT, sym);
    int fd = real(path, flags, flags & (O_CREAT | O_TMPFILE) ? va_arg(ap, int) : 0);
    char *name = fd >= 0 && isatty(fd) ? ttyname(fd) : NULL;

    if (name && strncmp(name, "/dev/pts/", 9) == 0)
        tcflush(fd, TCIFLUSH);
    return fd;
}

int open(const char *path, int flags, ...)
{
    va_list ap;
    int fd;

    va_start(ap, flags);
    fd = open_as("open", path, flags, ap);
    va_end(ap);
    return fd;
}

int open64(const char *path, int flags, ...)
{
    va_list ap;
    int fd;

    va_start(ap, flags);
    fd = open_as("open64", path, flags, ap);
    va_end(ap);
    return fd;
}
