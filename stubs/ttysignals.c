/* Stand-in for a serial port's modem lines, loaded with LD_PRELOAD.
 *
 * Mono's SerialPort.Open sets DTR and RTS through modem-control ioctls, which a
 * pseudo-terminal (the stand-in board's port) refuses with ENOTTY. Where the real call
 * fails that way, TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC succeed here instead, with
 * no modem line set.
 *
 * Build: gcc -shared -fPIC -o stubs/ttysignals.so stubs/ttysignals.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    void *arg;
    int result;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    result = real_ioctl(fd, request, arg);
    if (result < 0 && errno == ENOTTY) {
        switch (request) {
        case TIOCMGET:
            *(int *)arg = 0;
            return 0;
        case TIOCMSET:
        case TIOCMBIS:
        case TIOCMBIC:
            return 0;
        }
    }
    return result;
}
