/*
 * Stand-in for the modem lines (DTR, RTS, CTS, DSR, CD) of a serial port, on a pseudo-terminal.
 *
 * A pty has no modem lines: ioctl TIOCMGET/TIOCMSET/TIOCMBIS/TIOCMBIC fail on it with ENOTTY,
 * and Mono's SerialPort.Open calls TIOCMGET (to set DTR), so it cannot open the stand-in cradle's
 * pty. Loaded with LD_PRELOAD, this library lets such an ioctl on a pty answer as a serial port
 * would: the lines read back what was set, CTS, DSR and CD stay on. Every other ioctl, and these
 * ones on any other file, go to the C library unchanged.
 *
 * Build: gcc -shared -fPIC -O2 -o modemlines.so modemlines.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <sys/stat.h>
#include <sys/sysmacros.h>
#include <sys/types.h>

#define MAX_FD 4096
#define LINES_ON (TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CAR)
#define LINES_SET (TIOCM_DTR | TIOCM_RTS)

static int lines[MAX_FD];
static dev_t line_dev[MAX_FD];

/* Unix98 pty slaves have majors 136..143; the multiplexer /dev/ptmx (master side) is 5,2. */
static int is_pty(int fd, dev_t *dev)
{
    struct stat st;
    if (fstat(fd, &st) != 0 || !S_ISCHR(st.st_mode))
        return 0;
    *dev = st.st_rdev;
    return (major(st.st_rdev) >= 136 && major(st.st_rdev) <= 143) ||
           (major(st.st_rdev) == 5 && minor(st.st_rdev) == 2);
}

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int ret, saved;
    dev_t dev;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");

    ret = real_ioctl(fd, request, arg);
    if (ret == 0 || (errno != ENOTTY && errno != EINVAL))
        return ret;
    if (request != TIOCMGET && request != TIOCMSET && request != TIOCMBIS && request != TIOCMBIC)
        return ret;
    saved = errno;
    if (fd < 0 || fd >= MAX_FD || arg == 0 || !is_pty(fd, &dev)) {
        errno = saved;
        return ret;
    }
    /* A new file on this descriptor starts with the lines of a freshly opened port. */
    if (line_dev[fd] != dev || lines[fd] == 0) {
        line_dev[fd] = dev;
        lines[fd] = LINES_ON;
    }
    switch (request) {
    case TIOCMGET:
        *(int *)arg = lines[fd];
        break;
    case TIOCMSET:
        lines[fd] = (lines[fd] & ~LINES_SET) | (*(int *)arg & LINES_SET);
        break;
    case TIOCMBIS:
        lines[fd] |= *(int *)arg & LINES_SET;
        break;
    case TIOCMBIC:
        lines[fd] &= ~(*(int *)arg & LINES_SET);
        break;
    }
    /* CTS, DSR and CD stay on, so lines[fd] is never 0 here. */
    lines[fd] |= TIOCM_CTS | TIOCM_DSR | TIOCM_CAR;
    errno = 0;
    return 0;
}
