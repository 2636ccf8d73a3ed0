/*
 * Stand-in for the transceiver on the COM port (FT-991A, FT-991, FTX-1, IC-9700, IC-7100), a
 * device that is not to be had here.
 *
 *     radio [-t] [-e] NAME
 *
 * Opens a pseudo-terminal, links NAME in the current directory to it (Mono opens "COM5" as a
 * path), and prints each command that arrives on a line of its own: a Yaesu text command as
 * sent, with its frequency in Hz; an Icom CI-V frame as hex, with what it means. A frame that
 * asks the TX/RX status is answered as a radio does: receiving, or transmitting with -t. With -e,
 * each CI-V frame is echoed back, as a radio with CI-V echo on does, in the same write as its reply.
 * Removes the link when it is ended by SIGINT or SIGTERM.
 */
#define _GNU_SOURCE
#include <fcntl.h>
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <termios.h>
#include <unistd.h>

static const char *link_name;

static void stop(int signal)
{
    (void)signal;
    unlink(link_name);
    _exit(0);
}

/* Five BCD bytes, two digits a byte, the lowest pair first. */
static long long from_bcd(const unsigned char *bcd)
{
    long long hz = 0;
    for (int i = 4; i >= 0; i--)
        hz = hz * 100 + (bcd[i] >> 4) * 10 + (bcd[i] & 0x0F);
    return hz;
}

static void civ_frame(int pty, const unsigned char *frame, int length, int transmitting, int echo)
{
    unsigned char out[256 + 8];
    int sent = echo ? length : 0;
    memcpy(out, frame, sent);
    for (int i = 0; i < length; i++)
        printf("%02X ", frame[i]);
    unsigned char command = length > 5 ? frame[4] : 0;
    if (command == 0x07 && length == 7) {
        printf(" VFO select %02X\n", frame[5]);
    } else if (command == 0x00 && length == 11) {
        printf(" frequency %lld Hz\n", from_bcd(frame + 5));
    } else if (command == 0x25 && length == 12) {
        printf(" VFO %02X frequency %lld Hz\n", frame[5], from_bcd(frame + 6));
    } else if (command == 0x1C && length == 7 && frame[5] == 0x00) {
        unsigned char reply[] = {0xFE, 0xFE, frame[3], frame[2], 0x1C, 0x00, transmitting, 0xFD};
        printf(" TX/RX status asked, answered %02X\n", transmitting);
        memcpy(out + sent, reply, sizeof reply);
        sent += sizeof reply;
    } else {
        printf(" unknown\n");
    }
    write(pty, out, sent);
}

int main(int argc, char **argv)
{
    int transmitting = 0, echo = 0, option;
    while ((option = getopt(argc, argv, "te")) != -1) {
        if (option == 't')
            transmitting = 1;
        else if (option == 'e')
            echo = 1;
        else
            argc = 0;
    }
    if (optind != argc - 1) {
        fprintf(stderr, "usage: radio [-t] [-e] NAME\n");
        return 2;
    }
    link_name = argv[argc - 1];

    int pty = posix_openpt(O_RDWR | O_NOCTTY);
    if (pty < 0 || grantpt(pty) < 0 || unlockpt(pty) < 0)
        return perror("pseudo-terminal"), 1;
    /* Held open, and raw, so that the line stays up between the programs' opens. */
    int line = open(ptsname(pty), O_RDWR | O_NOCTTY);
    struct termios raw;
    tcgetattr(line, &raw);
    cfmakeraw(&raw);
    tcsetattr(line, TCSANOW, &raw);
    unlink(link_name);
    if (symlink(ptsname(pty), link_name) < 0)
        return perror(link_name), 1;
    signal(SIGINT, stop);
    signal(SIGTERM, stop);
    setvbuf(stdout, NULL, _IOLBF, 0);
    printf("radio on %s\n", link_name);

    unsigned char buffer[256];
    int used = 0;
    for (;;) {
        ssize_t got = read(pty, buffer + used, sizeof buffer - used);
        if (got <= 0)
            continue;
        used += got;
        int start = 0;
        for (int i = 0; i < used; i++) {
            if (buffer[start] == '\r' || buffer[start] == '\n') {
                start = i + 1;
            } else if (buffer[start] == 0xFE && buffer[i] == 0xFD) {
                civ_frame(pty, buffer + start, i - start + 1, transmitting, echo);
                start = i + 1;
            } else if (buffer[start] != 0xFE && buffer[i] == ';') {
                printf("%.*s  %lld Hz\n", i - start + 1, (char *)buffer + start, atoll((char *)buffer + start + 2));
                start = i + 1;
            }
        }
        memmove(buffer, buffer + start, used - start);
        used = used - start == sizeof buffer ? 0 : used - start;
    }
}
