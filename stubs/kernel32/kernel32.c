/* Stand-in for the kernel32.dll calls of VMSToolLib: SetEnvironmentVariable, GetLastError and the named-pipe server calls.
 * A pipe \\.\pipe\NAME is the Unix socket /tmp/NAME.pipe; a handle is a socket descriptor. */
#include <stdlib.h>
#include <string.h>
#include <errno.h>
#include <unistd.h>
#include <sys/socket.h>
#include <sys/stat.h>
#include <sys/un.h>

#define ERROR_BROKEN_PIPE 109

static __thread unsigned int last_error;

static int fail(void)
{
	last_error = errno;
	return 0;
}

unsigned int GetLastError(void)
{
	return last_error;
}

int SetEnvironmentVariable(const char *name, const char *value)
{
	if ((value ? setenv(name, value, 1) : unsetenv(name)) != 0) return fail();
	return 1;
}

/* the listening socket of each pipe name, shared by its instances */
static struct { char path[108]; int fd; } listeners[16];

static int same_socket(int a, long b)
{
	struct stat sa, sb;
	return fstat(a, &sa) == 0 && fstat(b, &sb) == 0 && sa.st_ino == sb.st_ino && sa.st_dev == sb.st_dev;
}

/* each instance is a descriptor of the pipe's listening socket until ConnectNamedPipe */
long CreateNamedPipe(const char *name, unsigned int openMode, unsigned int pipeMode, unsigned int maxInstances,
	unsigned int outBufferSize, unsigned int inBufferSize, unsigned int defaultTimeOut, void *securityAttributes)
{
	struct sockaddr_un addr;
	const char *base = strrchr(name, '\\');
	int i, fd, free_i = -1;
	memset(&addr, 0, sizeof addr);
	addr.sun_family = AF_UNIX;
	base = base ? base + 1 : name;
	if (strlen(base) + sizeof "/tmp/.pipe" > sizeof addr.sun_path) { last_error = ENAMETOOLONG; return -1; }
	strcat(strcat(strcpy(addr.sun_path, "/tmp/"), base), ".pipe");
	for (i = 0; i < 16; i++) {
		if (listeners[i].fd > 0 && strcmp(listeners[i].path, addr.sun_path) == 0) {
			fd = dup(listeners[i].fd);
			return fd < 0 ? (fail(), -1) : fd;
		}
		if (listeners[i].fd <= 0 && free_i < 0) free_i = i;
	}
	if (free_i < 0) { last_error = EMFILE; return -1; }
	unlink(addr.sun_path);
	fd = socket(AF_UNIX, SOCK_STREAM, 0);
	if (fd < 0 || bind(fd, (struct sockaddr *)&addr, sizeof addr) != 0 || listen(fd, 16) != 0) {
		fail();
		if (fd >= 0) close(fd);
		return -1;
	}
	strcpy(listeners[free_i].path, addr.sun_path);
	listeners[free_i].fd = fd;
	fd = dup(fd);
	return fd < 0 ? (fail(), -1) : fd;
}

/* waits for a client; the handle then stands for that client's connection */
int ConnectNamedPipe(long pipe, void *overlapped)
{
	int i, c = accept((int)pipe, NULL, NULL);
	if (c < 0) {
		fail();
		for (i = 0; i < 16; i++) {
			if (listeners[i].fd > 0 && same_socket(listeners[i].fd, pipe)) {
				unlink(listeners[i].path);
				close(listeners[i].fd);
				listeners[i].fd = 0;
			}
		}
		return 0;
	}
	dup2(c, (int)pipe);
	close(c);
	return 1;
}

/* fails with ERROR_BROKEN_PIPE once the client has closed its end, as a Windows pipe does */
int ReadFile(long file, void *buffer, unsigned int toRead, unsigned int *read_bytes, void *overlapped)
{
	ssize_t n = read(file, buffer, toRead);
	*read_bytes = n > 0 ? (unsigned int)n : 0;
	if (n < 0) return fail();
	if (n == 0) { last_error = ERROR_BROKEN_PIPE; return 0; }
	return 1;
}

int FlushFileBuffers(long file)
{
	return 1;
}

/* also ends a ConnectNamedPipe that is still waiting on this pipe */
int DisconnectNamedPipe(long pipe)
{
	if (shutdown(pipe, SHUT_RDWR) != 0 && errno != ENOTCONN) return fail();
	return 1;
}

int CloseHandle(long handle)
{
	if (close(handle) != 0) return fail();
	return 1;
}
