/*
 * Stand-in for a serial port's modem lines (RTS, DTR, ...), which the radio stand-in's
 * pseudo-terminal does not have. Preloaded (LD_PRELOAD=libmodemlines.so): where the kernel
 * answers ENOTTY to TIOCMGET, TIOCMSET, TIOCMBIS or TIOCMBIC, it keeps the line bits itself and
 * succeeds, so that RtsEnable works on the stand-in as on a real port. Every other call goes to
 * the real ioctl.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

static int lines;

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, ...);
    if (!real)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    va_list args;
    va_start(args, request);
    void *argument = va_arg(args, void *);
    va_end(args);

    int result = real(fd, request, argument);
    if (result != -1 || errno != ENOTTY)
        return result;
    int *bits = argument;
    switch (request) {
    case TIOCMGET: *bits = lines; return 0;
    case TIOCMSET: lines = *bits; return 0;
    case TIOCMBIS: lines |= *bits; return 0;
    case TIOCMBIC: lines &= ~*bits; return 0;
    default: return result;
    }
}
