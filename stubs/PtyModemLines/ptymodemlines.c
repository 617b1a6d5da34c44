/*
 * Stands for the modem-control lines of a real serial port, on a pty.
 *
 * A pty has no modem-control lines, so the kernel refuses TIOCMGET, TIOCMSET, TIOCMBIS and
 * TIOCMBIC on it ("Inappropriate ioctl for device"), and Mono's SerialPort, which sets DTR and
 * RTS when it opens a port, can't open one. Loaded with LD_PRELOAD, this library lets those
 * calls succeed where the device refuses them: it keeps the lines of each such descriptor
 * itself. Every other call goes to the C library unchanged.
 *
 * Built by .ci/run: gcc -shared -fPIC -o libptymodemlines.so ptymodemlines.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <stddef.h>
#include <sys/ioctl.h>

#define MAX_FD 4096

static int lines[MAX_FD];

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list args;
    void *arg;
    int *bits;
    int result;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (real_ioctl == NULL)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    result = real_ioctl(fd, request, arg);
    if (result != -1 || errno != ENOTTY || fd < 0 || fd >= MAX_FD)
        return result;
    bits = (int *)arg;
    switch (request) {
    case TIOCMGET:
        *bits = lines[fd];
        return 0;
    case TIOCMSET:
        lines[fd] = *bits;
        return 0;
    case TIOCMBIS:
        lines[fd] |= *bits;
        return 0;
    case TIOCMBIC:
        lines[fd] &= ~*bits;
        return 0;
    }
    return result;
}
