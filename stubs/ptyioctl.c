/* Stand-in for a real serial line's modem lines: preloaded (LD_PRELOAD) so that Mono's
   SerialPort can open a pseudo-terminal. Linux refuses TIOCMGET and TIOCMSET on one with
   ENOTTY; here those two succeed (no line is set) and every other call goes on unchanged. */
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
    int ris;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    ris = real_ioctl(fd, request, arg);
    if (ris == -1 && errno == ENOTTY && (request == TIOCMGET || request == TIOCMSET)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        ris = 0;
    }
    return ris;
}
