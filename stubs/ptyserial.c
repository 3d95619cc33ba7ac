/* Stand-in for a serial adapter's modem-control lines. A pseudo-terminal has none, so Mono's
 * SerialPort.Open fails on it ("Inappropriate ioctl for device"). Preloaded (LD_PRELOAD), this
 * ioctl lets TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC succeed where the kernel answers ENOTTY;
 * TIOCMGET then reports no lines. C, because only native code can stand there.
 * Build: gcc -shared -fPIC -o stubs/ptyserial.so stubs/ptyserial.c -ldl */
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
    if (result == -1 && errno == ENOTTY && (request == TIOCMGET || request == TIOCMSET ||
                                            request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return result;
}
