/* Stand-in for the modem lines of a real serial port (LD_PRELOAD shim).
 * Mono opens a serial port with modem-line ioctls (TIOCMGET, TIOCMSET, TIOCMBIS, TIOCMBIC),
 * which the kernel refuses on a pseudo-terminal ("Inappropriate ioctl for device"). Where it
 * refuses them, this shim lets them succeed: no line is reported set, and setting one does
 * nothing. Every other ioctl, and these on a real port, go to the C library unchanged. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list ap;
    void *arg;
    int result;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    result = real_ioctl(fd, request, arg);
    if (result == -1 && (errno == ENOTTY || errno == EINVAL)) {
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
