/* Stand-in for a serial cable's modem lines (DTR and the rest), which a pty does not have.
   Loaded with LD_PRELOAD into mono, it makes TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC succeed
   where the real call fails with ENOTTY (TIOCMGET then reads no line set), and changes nothing
   else. Mono's SerialPort accepts only EINVAL from these calls, and fails to open a pty without it. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    va_start(args, request);
    void *arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int result = real_ioctl(fd, request, arg);
    int modem = request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC;
    if (result == -1 && errno == ENOTTY && modem) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return result;
}
