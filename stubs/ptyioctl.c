/* Stand-in for a serial port's modem lines, preloaded (LD_PRELOAD) under Mono:
   a pseudo-terminal has no DTR/RTS, so TIOCMGET/TIOCMSET answer from a remembered
   value where the real ioctl says ENOTTY. Every other call goes to the real ioctl. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

static int lines;

int ioctl(int fd, unsigned long req, ...)
{
    va_list ap;
    va_start(ap, req);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    static int (*real)(int, unsigned long, void *);
    if (!real)
        real = dlsym(RTLD_NEXT, "ioctl");
    int r = real(fd, req, arg);
    if (r < 0 && errno == ENOTTY && (req == TIOCMGET || req == TIOCMSET)) {
        if (req == TIOCMGET)
            *(int *)arg = lines;
        else
            lines = *(int *)arg;
        r = 0;
    }
    return r;
}
