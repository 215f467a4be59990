/* Stand-in for a real serial port's driver, no part of the program: an LD_PRELOAD shim that lets
   Mono's SerialPort open the unit stand-in's pty. A pty has no modem lines, so TIOCMGET/TIOCMBIS/
   TIOCMBIC answer 0 there, and it takes no parity bit, so tcsetattr drops PARENB/PARODD there.
   Build: gcc -shared -fPIC -o stubs/ptyshim.so stubs/ptyshim.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <sys/stat.h>
#include <sys/sysmacros.h>
#include <termios.h>

static int is_pty(int fd)
{
	struct stat st;
	return fstat(fd, &st) == 0 && S_ISCHR(st.st_mode) && major(st.st_rdev) >= 136 && major(st.st_rdev) <= 143;
}

int ioctl(int fd, unsigned long request, ...)
{
	static int (*real_ioctl)(int, unsigned long, ...);
	va_list ap;
	void *arg;

	va_start(ap, request);
	arg = va_arg(ap, void *);
	va_end(ap);
	if (!real_ioctl)
		real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
	if ((request == TIOCMGET || request == TIOCMBIS || request == TIOCMBIC) && is_pty(fd)) {
		if (request == TIOCMGET)
			*(int *)arg = 0;
		return 0;
	}
	return real_ioctl(fd, request, arg);
}

int tcsetattr(int fd, int actions, const struct termios *tio)
{
	static int (*real_tcsetattr)(int, int, const struct termios *);
	struct termios copy = *tio;

	if (!real_tcsetattr)
		real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
	if (is_pty(fd))
		copy.c_cflag &= ~(PARENB | PARODD);
	return real_tcsetattr(fd, actions, &copy);
}
