/* Stand-in for a USB serial adapter's modem lines, loaded with LD_PRELOAD.
 * A pty has no RTS/DTR lines, so Mono's SerialPort.Open fails there with
 * "Inappropriate ioctl for device". This ioctl passes every call on; only where
 * the kernel answers ENOTTY to TIOCMGET, TIOCMSET, TIOCMBIS or TIOCMBIC does it
 * keep the lines' bits itself. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

static int modem_lines;

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    va_start(args, request);
    int *arg = va_arg(args, int *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = dlsym(RTLD_NEXT, "ioctl");
    int result = real_ioctl(fd, request, arg);
    if (result == -1 && errno == ENOTTY) {
        switch (request) {
        case TIOCMGET: *arg = modem_lines; return 0;
        case TIOCMSET: modem_lines = *arg; return 0;
        case TIOCMBIS: modem_lines |= *arg; return 0;
        case TIOCMBIC: modem_lines &= ~*arg; return 0;
        }
    }
    return result;
}
