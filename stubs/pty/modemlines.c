/*
 * Stand-in for the modem lines of a serial adapter, which a pty lacks. Preloaded into Mono
 * (LD_PRELOAD=libmodemlines.so) so that SerialPort.Open works on the socat pty of the dongle
 * stand-in: when a modem-line ioctl fails with ENOTTY on a tty, it answers from a line state
 * kept here instead.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <unistd.h>

static int lines = TIOCM_CTS | TIOCM_DSR | TIOCM_CAR;

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    int *arg, ret;

    va_start(ap, request);
    arg = va_arg(ap, int *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    ret = real_ioctl(fd, request, arg);
    if (ret != -1 || errno != ENOTTY || !isatty(fd))
        return ret;
    switch (request) {
    case TIOCMGET: *arg = lines; return 0;
    case TIOCMSET: lines = *arg; return 0;
    case TIOCMBIS: lines |= *arg; return 0;
    case TIOCMBIC: lines &= ~*arg; return 0;
    }
    errno = ENOTTY;
    return -1;
}
