/* Stand-in for the GPS receiver: a pseudo-terminal, linked at PATH, on which it writes an NMEA
   0183 $GPGGA and $GPRMC sentence, with their checksums, once a second for each line of ROUTE,
   starting again after the last. A line holds "lat lng" in decimal degrees (south and west
   negative); any other line is sent as no fix.
   Usage: gpsfake PATH ROUTE */
#define _GNU_SOURCE
#include <fcntl.h>
#include <math.h>
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

static const char *link_path;

static void stop(int sig)
{
    unlink(link_path);
    _exit(0);
}

static void send_sentence(int fd, const char *body)
{
    unsigned char sum = 0;
    char line[200];
    for (const char *p = body; *p; p++)
        sum ^= (unsigned char)*p;
    int n = snprintf(line, sizeof line, "$%s*%02X\r\n", body, sum);
    if (write(fd, line, n) < 0)
        perror("write");
}

/* ddmm.mmmm,H (dddmm.mmmm,H for longitude) */
static void nmea_angle(char *out, size_t size, double value, int digits, char pos, char neg)
{
    double a = fabs(value);
    int degrees = (int)a;
    snprintf(out, size, "%0*d%07.4f,%c", digits, degrees, (a - degrees) * 60, value < 0 ? neg : pos);
}

int main(int argc, char **argv)
{
    if (argc != 3) {
        fprintf(stderr, "usage: %s PATH ROUTE\n", argv[0]);
        return 2;
    }
    link_path = argv[1];
    FILE *route = fopen(argv[2], "r");
    if (!route) {
        perror(argv[2]);
        return 1;
    }
    int master = posix_openpt(O_RDWR | O_NOCTTY);
    if (master < 0 || grantpt(master) || unlockpt(master)) {
        perror("posix_openpt");
        return 1;
    }
    /* Held open and raw, so that sentences wait for a reader instead of being echoed or lost. */
    int slave = open(ptsname(master), O_RDWR | O_NOCTTY);
    struct termios raw;
    tcgetattr(slave, &raw);
    cfmakeraw(&raw);
    tcsetattr(slave, TCSANOW, &raw);
    unlink(link_path);
    if (symlink(ptsname(master), link_path)) {
        perror(link_path);
        return 1;
    }
    signal(SIGINT, stop);
    signal(SIGTERM, stop);

    char line[200], body[160], lat[32], lng[32], hms[16], date[16];
    for (;;) {
        if (!fgets(line, sizeof line, route)) {
            rewind(route);
            if (!fgets(line, sizeof line, route))
                return 1;
        }
        time_t now = time(NULL);
        struct tm *t = gmtime(&now);
        strftime(hms, sizeof hms, "%H%M%S.00", t);
        strftime(date, sizeof date, "%d%m%y", t);
        double la, lo;
        if (sscanf(line, "%lf %lf", &la, &lo) == 2) {
            nmea_angle(lat, sizeof lat, la, 2, 'N', 'S');
            nmea_angle(lng, sizeof lng, lo, 3, 'E', 'W');
            snprintf(body, sizeof body, "GPGGA,%s,%s,%s,1,08,0.9,50.0,M,0.0,M,,", hms, lat, lng);
            send_sentence(master, body);
            snprintf(body, sizeof body, "GPRMC,%s,A,%s,%s,0.0,0.0,%s,,,A", hms, lat, lng, date);
            send_sentence(master, body);
        } else {
            snprintf(body, sizeof body, "GPGGA,%s,,,,,0,00,99.9,,M,,M,,", hms);
            send_sentence(master, body);
            snprintf(body, sizeof body, "GPRMC,%s,V,,,,,,,%s,,,N", hms, date);
            send_sentence(master, body);
        }
        /* Nobody reads: the old sentences are dropped, so a reader starts at the current one. */
        int waiting = 0;
        if (ioctl(slave, FIONREAD, &waiting) == 0 && waiting > 1024)
            tcflush(slave, TCIFLUSH);
        sleep(1);
    }
}
