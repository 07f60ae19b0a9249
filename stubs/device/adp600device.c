/*
 * Stand-in for the instrument's native libraries, for running 002_ADP600 on Linux under Mono.
 * It replaces, through <dllmap> entries in 002's app.config:
 *   FTD2XX.DLL                            - the three FTDI USB-serial links (D2XX_mod.vb), with a
 *                                           plain polarimeter board, temperature controller and
 *                                           RFID badge reader behind them
 *   \SDMemory\ADP600\TX53_RFM340-DLL.DLL  - board DLL: Version, KeyBuild, FPGA_Control,
 *                                           BackLight, USB_Printer_Print
 *   Ntlmssp.dll                           - NTLMSetUserInfo, NTLMDeleteUser
 *   coredll.dll                           - PeekMessage, GetSystemTime, SetSystemTime
 *   TX53WinCEUSBDLL.dll                   - the USB PC-link (usbcomms.vb), carried over a pty
 * Only the entry points the project calls are exported, with the signatures of its Declares.
 *
 * Settings (environment variables). ADP600_SAMPLE_ROTATION, ADP600_LAMP_FAIL and ADP600_RFID_TAG
 * may hold the value itself or the absolute path of a file holding it; they are read again each
 * time they are needed, so a file lets them change while the program runs.
 *   ADP600_SAMPLE_ROTATION  optical rotation of the sample in degrees (default 0, the empty cell)
 *   ADP600_LAMP_FAIL        1 makes the lamp fail
 *   ADP600_RFID_TAG         10 hex digits of the badge held at the reader; the reader sends it
 *                           once each time the value changes to a new one (empty: no badge)
 *   ADP600_PRINTER_FILE     file the USB printer output is appended to
 *   ADP600_USBLINK          path where the PC-link's pty appears (unset: no PC-link)
 *   ADP600_CLOCK_FILE       file SetSystemTime appends the UTC time asked for to
 *
 * Build: gcc -shared -fPIC -O2 -o libadp600device.so adp600device.c -lm -lpthread
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <fcntl.h>
#include <math.h>
#include <pthread.h>
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

#define EXPORT __attribute__((visibility("default")))

enum { FT_OK = 0, FT_INVALID_HANDLE = 1, FT_DEVICE_NOT_FOUND = 2, FT_INVALID_PARAMETER = 6 };

#define ZERO_OFFSET 0.05   /* null of the empty cell in degrees: what a zero takes away */
#define STEPS_PER_DEGREE 200.0
#define AMBIENT 22.0
#define TEC_TAU 10.0       /* seconds for the cell to move most of the way to its target */

static pthread_mutex_t mx = PTHREAD_MUTEX_INITIALIZER;

static int64_t now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return (int64_t)t.tv_sec * 1000 + t.tv_nsec / 1000000;
}

/* Reads setting name into out; a value starting with '/' names a file holding it. */
static int setting(const char *name, char *out, size_t n)
{
    const char *v = getenv(name);
    out[0] = 0;
    if (!v || !*v) return 0;
    if (v[0] == '/') {
        FILE *f = fopen(v, "r");
        if (!f) return 0;
        if (!fgets(out, (int)n, f)) out[0] = 0;
        fclose(f);
    } else {
        snprintf(out, n, "%s", v);
    }
    size_t len = strlen(out);
    while (len && isspace((unsigned char)out[len - 1])) out[--len] = 0;
    return len > 0;
}

/* ---------------------------------------------------------------- links and their queues */

struct chunk { struct chunk *next; int64_t due; int len, pos; char data[]; };

struct link {
    const char *desc, *serial;
    int open, timeout;
    struct chunk *head, *tail;
    char cmd[256];
    int cmdlen, incmd;
};

/* Each serial is the one the instrument database holds (modpolarimeter.vb). */
static struct link links[3] = {
    { .desc = "FT232R USB UART", .serial = "POL0001", .timeout = 3000 },
    { .desc = "FT232R USB UART", .serial = "TEC0001", .timeout = 3000 },
    { .desc = "FT232R USB UART", .serial = "RFD0001", .timeout = 3000 },
};
enum { POL, TEC, RFID };

static struct link *link_of(int h)
{
    if (h < 1 || h > 3 || !links[h - 1].open) return NULL;
    return &links[h - 1];
}

/* Queues bytes the device sends; they become readable at their due time, in order. */
static void send_at(struct link *l, int64_t due, const char *s, int len)
{
    struct chunk *c = malloc(sizeof *c + len);
    if (l->tail && l->tail->due > due) due = l->tail->due;
    c->next = NULL; c->due = due; c->len = len; c->pos = 0;
    memcpy(c->data, s, len);
    if (l->tail) l->tail->next = c; else l->head = c;
    l->tail = c;
}

static void sendf(struct link *l, int delay, const char *fmt, ...)
{
    char buf[2048];
    va_list ap;
    va_start(ap, fmt);
    int n = vsnprintf(buf, sizeof buf, fmt, ap);
    va_end(ap);
    send_at(l, now_ms() + delay, buf, n);
}

static void drop_from(struct link *l, int64_t after)
{
    struct chunk **p = &l->head, *c;
    l->tail = NULL;
    while ((c = *p)) {
        if (c->due > after) { *p = c->next; free(c); }
        else { l->tail = c; p = &c->next; }
    }
}

static int avail(struct link *l)
{
    int64_t t = now_ms();
    int n = 0;
    for (struct chunk *c = l->head; c && c->due <= t; c = c->next) n += c->len - c->pos;
    return n;
}

static int take(struct link *l, unsigned char *buf, int n)
{
    int64_t t = now_ms();
    int got = 0;
    while (got < n && l->head && l->head->due <= t) {
        struct chunk *c = l->head;
        int k = c->len - c->pos;
        if (k > n - got) k = n - got;
        memcpy(buf + got, c->data + c->pos, k);
        c->pos += k; got += k;
        if (c->pos == c->len) { l->head = c->next; if (!l->head) l->tail = NULL; free(c); }
    }
    return got;
}

/* ---------------------------------------------------------------- temperature controller */

static struct {
    double chamber, probe;
    int64_t last;
    int32_t reg[256];
} tec = { AMBIENT, AMBIENT, 0, { 0 } };

/* The cell follows the controller's set value (hundredths, command 1c) with a first-order lag;
   the probe reads 1.65 degrees above it. Without power or a set value it drifts to ambient. */
static void tec_update(void)
{
    int64_t t = now_ms();
    if (tec.last) {
        double a = 1 - exp(-(t - tec.last) / 1000.0 / TEC_TAU);
        int on = tec.reg[0x46] == 1 && tec.reg[0x50] != 0;
        double target = on ? tec.reg[0x50] / 100.0 : AMBIENT;
        tec.chamber += a * (target - tec.chamber);
        tec.probe += a * ((on ? target + 1.65 : AMBIENT) - tec.probe);
    }
    tec.last = t;
}

static const unsigned char tec_readback[][2] = {
    { 0x26, 0x5a }, { 0x27, 0x5b }, { 0x1d, 0x51 }, { 0x1e, 0x52 }, { 0x1f, 0x53 }, { 0x25, 0x59 },
    { 0x0c, 0x5c }, { 0x0d, 0x5d }, { 0x2d, 0x46 }, { 0x34, 0x4c }, { 0x1c, 0x50 },
};

/* Frame "*" + address(2) + command(2) [+ data(8)] + checksum(2) + CR; reply "*" + data(8) +
   checksum(2) + "^". */
static void tec_command(struct link *l, const char *c)
{
    int len = (int)strlen(c), cmd;
    uint32_t v = 0;
    char data[9];
    if ((len != 6 && len != 14) || sscanf(c + 2, "%2x", &cmd) != 1) return;
    tec_update();
    if (len == 14) {
        memcpy(data, c + 4, 8); data[8] = 0;
        v = (uint32_t)strtoul(data, NULL, 16);
        int r = cmd;
        for (size_t i = 0; i < sizeof tec_readback / sizeof tec_readback[0]; i++)
            if (tec_readback[i][0] == cmd) r = tec_readback[i][1];
        tec.reg[r] = (int32_t)v;
    } else if (cmd == 0x01) {
        v = (uint32_t)(int32_t)lround(tec.chamber * 100);
    } else if (cmd == 0x06) {
        v = (uint32_t)(int32_t)lround(tec.probe * 100);
    } else if (cmd == 0x02) {
        double p = tec.reg[0x46] == 1 && tec.reg[0x50] ? (tec.reg[0x50] / 100.0 - tec.chamber) * 200 : 0;
        v = (uint32_t)(int32_t)lround(p > 511 ? 511 : p < -511 ? -511 : p);
    } else {
        v = (uint32_t)tec.reg[cmd];
    }
    snprintf(data, sizeof data, "%08x", v);
    int sum = 0;
    for (int i = 0; i < 8; i++) sum += (unsigned char)data[i];
    sendf(l, 5, "*%s%02x^", data, sum & 0xff);
}

/* ---------------------------------------------------------------- polarimeter board */

static struct {
    int lamp, fans, polpos, filterpos;
    int64_t scanend;   /* a measurement streams until then; ESC before it stops it */
} pol;

static int lamp_failed(void)
{
    char v[64];
    return setting("ADP600_LAMP_FAIL", v, sizeof v) && strcmp(v, "0") != 0;
}

static double sample_rotation(void)
{
    char v[64];
    return setting("ADP600_SAMPLE_ROTATION", v, sizeof v) ? atof(v) : 0.0;
}

/* Detector intensity at a polariser position: lowest at the null, rising to the window's edge. */
static int signal_at(int pos, double null, double halfwidth)
{
    double d = (pos - null) / halfwidth;
    double v = 150 + 3600 * d * d;
    return (int)lround(v > 4095 ? 4095 : v);
}

static double sample_null(void)
{
    double null = (sample_rotation() + ZERO_OFFSET) * STEPS_PER_DEGREE;
    while (null > 90 * STEPS_PER_DEGREE) null -= 180 * STEPS_PER_DEGREE;
    while (null < -90 * STEPS_PER_DEGREE) null += 180 * STEPS_PER_DEGREE;
    return null;
}

/* [M<scans> <steps> ...]: per scan, steps frames <n position intensity> around the null of the
   sample, then <m position minimum>; after the last scan <t ...>. */
static void pol_measure(struct link *l, const char *args)
{
    int scans = 1, steps = 300;
    sscanf(args, "%d %d", &scans, &steps);
    if (scans < 1) scans = 1;
    if (scans > 11) scans = 11;
    if (steps < 10) steps = 10;
    if (steps > 1001) steps = 1001;
    if (!pol.lamp || lamp_failed()) { sendf(l, 50, "[Error - The lamp is off]"); return; }
    double null = sample_null();
    int first = (int)lround(null) - steps / 2;
    int64_t t = now_ms() + 200;
    char line[64];
    for (int s = 0; s < scans; s++) {
        int min = 4095;
        for (int i = 0; i < steps; i++, t++) {
            int v = signal_at(first + i, null, steps / 2.0);
            if (v < min) min = v;
            send_at(l, t, line, snprintf(line, sizeof line, "<n %d %d>\n\r", first + i, v));
        }
        t += 100;
        send_at(l, t, line, snprintf(line, sizeof line, "<m %ld %d>\n\r", lround(null), min));
    }
    send_at(l, t, line, snprintf(line, sizeof line, "<t 2000 0>\n\r"));
    pol.polpos = (int)lround(null);
    pol.scanend = t;
}

/* [C]/[C1]: the self-test report, one labelled line per item, lines ended by LF CR. */
static void pol_diagnostics(struct link *l)
{
    int fail = lamp_failed();
    tec_update();
    sendf(l, 500,
          "[CPU 1.2V reference....... 1.21\n\r"
          "CPU 0V analog ground..... 0.00\n\r"
          "CPU 3.3V analog supply... 3.30\n\r"
          "CPU 1.65V battery........ 1.64\n\r"
          "PCB 3.3V reference....... 3.30\n\r"
          "PCB 3.3V logic supply.... 3.31\n\r"
          "PCB ref ground (Volts)... 0.06\n\r"
          "PCB 5V analogue supply... 5.01\n\r"
          "PCB 12.0V supply......... 12.02\n\r"
          "Lamp supply (Volts)...... 6.10\n\r"
          "Lamp positive sense line. %s\n\r"
          "Lamp negative sense line. 0.05\n\r"
          "Lamp voltage............. %s\n\r"
          "Lamp on current (Amps)... %s\n\r"
          "Lamp off current (Amps).. 0.01\n\r"
          "PMT HT voltage........... 650\n\r"
          "PMT TIA range............ 3\n\r"
          "PMT gain setting......... 128\n\r"
          "PMT current (uA)......... 2.50\n\r"
          "HOME sensor position..... 2048\n\r"
          "..position change of 50.. 62\n\r"
          "Polariser step counter... %d\n\r"
          "Polariser angle ('A)..... %.3f\n\r"
          "Filter limit switch...... Detected\n\r"
          "Temp probe 1 (Raw)....... %ld\n\r"
          "Temp probe 1 ('C)........ %.2f\n\r"
          "Temp probe 2 (Raw)....... %ld\n\r"
          "Temp probe 2 ('C)........ %.2f\n\r"
          "Fans - power cycle....... %s]",
          fail ? "0.00" : "5.95", fail ? "0.00" : "5.90", fail ? "0.00" : "1.70",
          pol.polpos, pol.polpos / STEPS_PER_DEGREE,
          lround(tec.chamber * 40), tec.chamber, lround(tec.probe * 40), tec.probe,
          pol.fans ? "On" : "Off");
}

static void pol_command(struct link *l, char opener, char *c)
{
    int a = 0, b = 0;
    (void)opener;
    while (*c == ' ') c++;
    switch (c[0]) {
    case 'V':
        sendf(l, 5, "[37-660.01.05.0]\n\r");
        break;
    case 'v':
        sendf(l, 5, "%s", pol.lamp && !lamp_failed() ? "[OK]" : "[Error - The lamp is off]");
        break;
    case 'L':
        pol.lamp = atoi(c + 1) & 1;
        sendf(l, 20, "[OK]\n\r");
        break;
    case 'F':
        pol.fans = atoi(c + 1) & 1;
        sendf(l, 5, "[OK]\n\r");
        break;
    case 'R':
        if (sscanf(c + 1, "%d %d", &a, &b) == 2) {
            int *pos = a == 0 ? &pol.polpos : &pol.filterpos;
            int dist = abs(b - *pos);
            *pos = b;
            sendf(l, 50 + (dist > 40000 ? 2000 : dist / 20), "[R%d %d]\n\r>", a, b);
        } else {
            sendf(l, 5, "[?]\n\r>");
        }
        break;
    case 'r':
        sendf(l, 100, "[OK]");
        break;
    case 'H':
        pol.polpos = 0;
        sendf(l, 300, "<h1 0>\n\r");
        break;
    case 'u':
        sendf(l, 5, "[OK]\n\r");
        break;
    case 'C':
        pol_diagnostics(l);
        break;
    case 'Q':
        sendf(l, 5, "[Q %d 128 3 2048 %d]\n\r", pol.polpos,
              pol.lamp && !lamp_failed() ? signal_at(pol.polpos, sample_null(), 200) : 0);
        break;
    case 'p':
        sendf(l, 5, "[ 2048]\n\r");
        break;
    case 'M':
        pol_measure(l, c + 1);
        break;
    default:
        sendf(l, 5, "[?]\n\r");
    }
}

/* Commands are framed [..] or <..>; ESC stops a measurement that is still streaming. */
static void pol_byte(struct link *l, unsigned char ch)
{
    if (ch == 27) {
        int64_t t = now_ms();
        if (pol.scanend > t) {
            drop_from(l, t);
            pol.scanend = 0;
            sendf(l, 20, "[Error - The reading has been stopped]");
        }
    } else if (ch == '[' || ch == '<') {
        l->incmd = ch; l->cmdlen = 0;
    } else if (l->incmd && (ch == ']' || ch == '>')) {
        l->cmd[l->cmdlen] = 0;
        pol_command(l, (char)l->incmd, l->cmd);
        l->incmd = 0;
    } else if (l->incmd && ch >= 0x20 && l->cmdlen < (int)sizeof l->cmd - 1) {
        l->cmd[l->cmdlen++] = (char)ch;
    }
}

static void tec_byte(struct link *l, unsigned char ch)
{
    if (ch == '*') {
        l->incmd = 1; l->cmdlen = 0;
    } else if (l->incmd && ch == '\r') {
        l->cmd[l->cmdlen] = 0;
        tec_command(l, l->cmd);
        l->incmd = 0;
    } else if (l->incmd && l->cmdlen < (int)sizeof l->cmd - 1) {
        l->cmd[l->cmdlen++] = (char)ch;
    }
}

/* ---------------------------------------------------------------- RFID reader */

static char rfid_last[64];

/* Sends STX + id(10 hex) + XOR checksum(2 hex) + CR LF ETX when a new badge is presented. */
static void rfid_poll(struct link *l)
{
    char v[64];
    setting("ADP600_RFID_TAG", v, sizeof v);
    if (strcmp(v, rfid_last) == 0) return;
    snprintf(rfid_last, sizeof rfid_last, "%s", v);
    if (strlen(v) != 10 || strspn(v, "0123456789abcdefABCDEF") != 10) return;
    unsigned x = 0, byte;
    for (int i = 0; i < 5; i++) { sscanf(v + 2 * i, "%2x", &byte); x ^= byte; }
    sendf(l, 0, "\x02%s%02X\r\n\x03", v, x);
}

/* ---------------------------------------------------------------- FTD2XX.DLL */

EXPORT int FT_ListDevices(void *arg1, void *arg2, uint32_t flags)
{
    if (flags == 0x80000000u) { *(int32_t *)arg1 = 3; return FT_OK; }
    int idx = (int32_t)(intptr_t)arg1;
    if (!(flags & 0x40000000u) || idx < 0 || idx > 2 || !arg2) return FT_INVALID_PARAMETER;
    const char *s = (flags & 3) == 1 ? links[idx].serial : (flags & 3) == 2 ? links[idx].desc : NULL;
    if (!s) return FT_INVALID_PARAMETER;
    strcpy((char *)arg2, s);
    return FT_OK;
}

EXPORT int FT_Open(int idx, int32_t *handle)
{
    if (idx < 0 || idx > 2) return FT_DEVICE_NOT_FOUND;
    pthread_mutex_lock(&mx);
    links[idx].open = 1;
    links[idx].incmd = 0;
    drop_from(&links[idx], INT64_MIN);
    pthread_mutex_unlock(&mx);
    *handle = idx + 1;
    return FT_OK;
}

EXPORT int FT_Close(int h)
{
    pthread_mutex_lock(&mx);
    struct link *l = link_of(h);
    if (l) { l->open = 0; drop_from(l, INT64_MIN); }
    pthread_mutex_unlock(&mx);
    return l ? FT_OK : FT_INVALID_HANDLE;
}

static int check(int h)
{
    pthread_mutex_lock(&mx);
    int ok = link_of(h) != NULL;
    pthread_mutex_unlock(&mx);
    return ok ? FT_OK : FT_INVALID_HANDLE;
}

EXPORT int FT_SetBaudRate(int h, int baud) { (void)baud; return check(h); }
EXPORT int FT_SetDataCharacteristics(int h, unsigned char bits, unsigned char stop, unsigned char parity)
{
    (void)bits; (void)stop; (void)parity;
    return check(h);
}
EXPORT int FT_SetFlowControl(int h, short flow, unsigned char xon, unsigned char xoff)
{
    (void)flow; (void)xon; (void)xoff;
    return check(h);
}

EXPORT int FT_SetTimeouts(int h, int readtimeout, int writetimeout)
{
    (void)writetimeout;
    pthread_mutex_lock(&mx);
    struct link *l = link_of(h);
    if (l) l->timeout = readtimeout;
    pthread_mutex_unlock(&mx);
    return l ? FT_OK : FT_INVALID_HANDLE;
}

/* Purging the receive side drops everything the device has not yet handed over. */
EXPORT int FT_Purge(int h, int mask)
{
    pthread_mutex_lock(&mx);
    struct link *l = link_of(h);
    if (l && (mask & 1)) {
        drop_from(l, INT64_MIN);
        if (l == &links[POL]) pol.scanend = 0;
    }
    pthread_mutex_unlock(&mx);
    return l ? FT_OK : FT_INVALID_HANDLE;
}

EXPORT int FT_GetStatus(int h, int32_t *rx, int32_t *tx, int32_t *ev)
{
    pthread_mutex_lock(&mx);
    struct link *l = link_of(h);
    if (l == &links[RFID]) rfid_poll(l);
    if (rx) *rx = l ? avail(l) : 0;
    if (tx) *tx = 0;
    if (ev) *ev = 0;
    pthread_mutex_unlock(&mx);
    return l ? FT_OK : FT_INVALID_HANDLE;
}

/* Waits up to the read timeout for n bytes and returns what there is. */
EXPORT int FT_Read(int h, unsigned char *buf, int n, int32_t *got)
{
    int64_t end = 0;
    int k = 0;
    if (got) *got = 0;
    for (;;) {
        pthread_mutex_lock(&mx);
        struct link *l = link_of(h);
        if (!l) { pthread_mutex_unlock(&mx); return FT_INVALID_HANDLE; }
        if (l == &links[RFID]) rfid_poll(l);
        if (!end) end = now_ms() + l->timeout;
        if (avail(l) >= n - k || now_ms() >= end) {
            k += take(l, buf + k, n - k);
            pthread_mutex_unlock(&mx);
            break;
        }
        pthread_mutex_unlock(&mx);
        usleep(1000);
    }
    if (got) *got = k;
    return FT_OK;
}

/* Never blocks: the device acts on each command as soon as it is complete. */
EXPORT int FT_Write(int h, unsigned char *buf, int n, int32_t *written)
{
    pthread_mutex_lock(&mx);
    struct link *l = link_of(h);
    for (int i = 0; l && i < n; i++) {
        if (l == &links[POL]) pol_byte(l, buf[i]);
        else if (l == &links[TEC]) tec_byte(l, buf[i]);
    }
    pthread_mutex_unlock(&mx);
    if (written) *written = l ? n : 0;
    return l ? FT_OK : FT_INVALID_HANDLE;
}

/* ---------------------------------------------------------------- TX53_RFM340-DLL.DLL */

EXPORT int Version(int32_t *major, int32_t *minor, int32_t *release)
{
    *major = 1; *minor = 2; *release = 0;
    return 0;
}

EXPORT int KeyBuild(int32_t *major, int32_t *minor, int32_t *release)
{
    *major = 1; *minor = 0; *release = 0;
    return 0;
}

EXPORT int FPGA_Control(int readwrite, int address, int32_t *data)
{
    (void)address;
    if (readwrite == 1) *data = 0x12;
    return 0;
}

static int backlight = 100;
EXPORT int BackLight(int value) { backlight = value; return 0; }

/* A length of 0 asks whether the printer is ready (0 = ready); otherwise returns the bytes taken. */
EXPORT int USB_Printer_Print(int length, unsigned char *buffer)
{
    const char *path = getenv("ADP600_PRINTER_FILE");
    if (length > 0 && buffer && path && *path) {
        FILE *f = fopen(path, "ab");
        if (!f) return 0;
        fwrite(buffer, 1, length, f);
        fclose(f);
    }
    return length;
}

/* ---------------------------------------------------------------- Ntlmssp.dll */

EXPORT int NTLMSetUserInfo(const char *user, const char *password)
{
    (void)user; (void)password;
    return 1;
}

EXPORT int NTLMDeleteUser(const char *user) { (void)user; return 1; }

/* ---------------------------------------------------------------- coredll.dll */

EXPORT int PeekMessage(void *msg, void *hwnd, unsigned int first, unsigned int last, unsigned int flags)
{
    (void)msg; (void)hwnd; (void)first; (void)last; (void)flags;
    return 0;
}

typedef struct { uint16_t year, month, dayofweek, day, hour, minute, second, ms; } systemtime;
static time_t clockoffset;

/* The machine's clock is left alone: the time asked for is recorded and kept as an offset. */
EXPORT unsigned int SetSystemTime(const systemtime *st)
{
    struct tm tm = { 0 };
    tm.tm_year = st->year - 1900; tm.tm_mon = st->month - 1; tm.tm_mday = st->day;
    tm.tm_hour = st->hour; tm.tm_min = st->minute; tm.tm_sec = st->second;
    clockoffset = timegm(&tm) - time(NULL);
    const char *path = getenv("ADP600_CLOCK_FILE");
    if (path && *path) {
        FILE *f = fopen(path, "a");
        if (f) {
            fprintf(f, "%04u-%02u-%02u %02u:%02u:%02u UTC\n", st->year, st->month, st->day,
                    st->hour, st->minute, st->second);
            fclose(f);
        }
    }
    return 1;
}

EXPORT unsigned int GetSystemTime(systemtime *st)
{
    struct timespec ts;
    struct tm tm;
    clock_gettime(CLOCK_REALTIME, &ts);
    time_t t = ts.tv_sec + clockoffset;
    gmtime_r(&t, &tm);
    st->year = tm.tm_year + 1900; st->month = tm.tm_mon + 1; st->dayofweek = tm.tm_wday;
    st->day = tm.tm_mday; st->hour = tm.tm_hour; st->minute = tm.tm_min; st->second = tm.tm_sec;
    st->ms = ts.tv_nsec / 1000000;
    return 1;
}

/* ---------------------------------------------------------------- TX53WinCEUSBDLL.dll */

typedef struct { int32_t usbhandle; int32_t handlesopen; } devicedata;
static int usbmaster = -1, usbslave = -1;

/* Opens a pty and links its far end at ADP600_USBLINK, where a PC-side program talks to it. */
EXPORT int WUSB_OpenPort(devicedata *d)
{
    const char *path = getenv("ADP600_USBLINK");
    if (!path || !*path) return 0;
    pthread_mutex_lock(&mx);
    if (usbmaster < 0) {
        struct termios tio;
        struct stat st;
        int m = posix_openpt(O_RDWR | O_NOCTTY);
        const char *name = m >= 0 && grantpt(m) == 0 && unlockpt(m) == 0 ? ptsname(m) : NULL;
        int s = name ? open(name, O_RDWR | O_NOCTTY) : -1;
        if (s >= 0 && tcgetattr(s, &tio) == 0) { cfmakeraw(&tio); tcsetattr(s, TCSANOW, &tio); }
        if (lstat(path, &st) == 0 && S_ISLNK(st.st_mode)) unlink(path);
        if (s < 0 || symlink(name, path) != 0) {
            if (s >= 0) close(s);
            if (m >= 0) close(m);
            pthread_mutex_unlock(&mx);
            return 0;
        }
        fcntl(m, F_SETFL, fcntl(m, F_GETFL) | O_NONBLOCK);
        usbmaster = m; usbslave = s;
    }
    d->usbhandle = usbmaster;
    d->handlesopen = 1;
    pthread_mutex_unlock(&mx);
    return 1;
}

EXPORT int WUSB_Init(devicedata *d) { return d->handlesopen; }

EXPORT int WUSB_SetTimeOuts(devicedata *d, void *timeouts) { (void)timeouts; return d->handlesopen; }

EXPORT int WUSB_ReadData(devicedata *d, unsigned char *buf, uint32_t len, uint32_t *got)
{
    ssize_t n = d->handlesopen && usbmaster >= 0 ? read(usbmaster, buf, len) : -1;
    *got = n > 0 ? (uint32_t)n : 0;
    return d->handlesopen;
}

EXPORT int WUSB_WriteData(devicedata *d, unsigned char *buf, uint32_t len, uint32_t *wrote)
{
    ssize_t n = d->handlesopen && usbmaster >= 0 ? write(usbmaster, buf, len) : -1;
    *wrote = n > 0 ? (uint32_t)n : 0;
    return d->handlesopen;
}

/* The pty stays, so the PC side keeps its connection across a close and reopen. */
EXPORT void WUSB_ClosePort(devicedata *d) { d->handlesopen = 0; }
