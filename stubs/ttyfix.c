/*
 * Stand-in for a real serial adapter's driver, loaded with LD_PRELOAD into every run and test
 * of the tool and into the stand-in unit.
 *
 * Mono's SerialPort cannot open a pseudo-terminal as it is: a pty answers ENOTTY to the modem
 * line ioctls (RTS/DTR) and to TIOCGSERIAL/TIOCSSERIAL, which Mono uses for a rate such as 31250.
 * Here exactly those ioctls succeed where the device answers ENOTTY, so the tool opens the
 * stand-in unit's pty. /dev/ttyS* is refused as a port in use: on these machines it is the
 * machine's own console, and no run may open it.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <stdarg.h>
#include <string.h>
#include <sys/ioctl.h>
#include <linux/serial.h>

static int refused(const char *path)
{
    return path != NULL && strncmp(path, "/dev/ttyS", 9) == 0;
}

static int open_through(const char *name, const char *path, int flags, va_list ap)
{
    int (*real)(const char *, int, ...) = (int (*)(const char *, int, ...))dlsym(RTLD_NEXT, name);
    mode_t mode = ((flags & O_CREAT) || (flags & O_TMPFILE) == O_TMPFILE) ? va_arg(ap, mode_t) : 0;

    if (refused(path)) {
        errno = EBUSY;
        return -1;
    }
    return real(path, flags, mode);
}

int open(const char *path, int flags, ...)
{
    va_list ap;
    va_start(ap, flags);
    int fd = open_through("open", path, flags, ap);
    va_end(ap);
    return fd;
}

int open64(const char *path, int flags, ...)
{
    va_list ap;
    va_start(ap, flags);
    int fd = open_through("open64", path, flags, ap);
    va_end(ap);
    return fd;
}

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);

    if (real == NULL)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int rc = real(fd, request, arg);
    if (rc != -1 || errno != ENOTTY)
        return rc;

    switch (request) {
    case TIOCMGET:
        /* The stand-in's lines are always up. */
        *(int *)arg = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;
        return 0;
    case TIOCGSERIAL:
        memset(arg, 0, sizeof(struct serial_struct));
        ((struct serial_struct *)arg)->baud_base = 31250;
        return 0;
    case TIOCMSET:
    case TIOCMBIS:
    case TIOCMBIC:
    case TIOCSSERIAL:
        return 0;
    }
    return rc;
}
