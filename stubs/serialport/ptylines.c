/*
 * Stands in for the line settings of the instrument's serial port COM2, which here is a pseudo-terminal made by
 * socat (002_ADP600/run.sh). Mono's SerialPort.Open sets the RTS line with the ioctls TIOCMGET/TIOCMSET, which a
 * Linux pseudo-terminal refuses (ENOTTY), and the C library refuses 7 data bits with parity on it (EINVAL), so
 * the port would not open. Loaded with LD_PRELOAD, this lets both succeed on a pseudo-terminal: no modem line is
 * reported set and setting one changes nothing; the data bits and parity are taken as 8 bits without parity,
 * which carries the same bytes. Every other call goes to the C library unchanged.
 * Build: gcc -shared -fPIC -O2 -o stubs/serialport/libptylines.so stubs/serialport/ptylines.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <string.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

static int ispty(int fd)
{
	char *name = ttyname(fd);

	return name && strncmp(name, "/dev/pts/", 9) == 0;
}

int ioctl(int fd, unsigned long request, ...)
{
	static int (*real)(int, unsigned long, void *);
	va_list ap;
	void *arg;
	int r;

	va_start(ap, request);
	arg = va_arg(ap, void *);
	va_end(ap);
	if (!real)
		real = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
	r = real(fd, request, arg);
	if (r == -1 && errno == ENOTTY && ispty(fd)) {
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
	return r;
}

int tcsetattr(int fd, int actions, const struct termios *t)
{
	static int (*real)(int, int, const struct termios *);
	struct termios t8;
	int r;

	if (!real)
		real = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
	r = real(fd, actions, t);
	if (r == -1 && errno == EINVAL && ispty(fd)) {
		t8 = *t;
		t8.c_cflag = (t8.c_cflag & ~(CSIZE | PARENB)) | CS8;
		r = real(fd, actions, &t8);
	}
	return r;
}
