/*
 * STAND-IN for the Pocket PC's coredll.dll serial-port calls (CreateFile, ReadFile, WriteFile,
 * CloseHandle) that BluetoothComms uses for its Bluetooth serial ports: a device, not to be had
 * here. A port "COMn:" is a named pipe "COMn" in the current folder, made when missing, so two
 * copies of the program started in one folder, one with In 8 / Out 7 and the other with
 * In 7 / Out 8, reach each other. Each WriteFile sends one message with its length in front,
 * and ReadFile returns one such message, or success with no bytes after a short wait when
 * nothing came, as a serial port's read timeout does; a read of no bytes takes nothing. Mono loads it as libcoredll.so.
 */
#include <fcntl.h>
#include <poll.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

#define READ_WAIT_MS 200
#define MAX_HANDLES 4096

/* Handles are numbered from 1 and never given out twice, so a read still pending on a closed
 * handle fails instead of reading a port opened later under the same file descriptor. */
static int handle_fds[MAX_HANDLES];
static int handle_count;

static int fd_of(int handle)
{
    return handle >= 1 && handle <= handle_count ? handle_fds[handle - 1] : -1;
}

int CreateFile(const char *name, int access, int share, int security, int disposition,
               int flags, int template_file)
{
    char path[64];
    size_t len = strlen(name);
    if (len == 0 || len >= sizeof path) return -1;
    strcpy(path, name);
    if (path[len - 1] == ':') path[len - 1] = '\0';
    mkfifo(path, 0666);
    /* Opened for reading and writing, a named pipe opens at once whether or not a peer is there. */
    int fd = open(path, O_RDWR);
    if (fd < 0 || handle_count == MAX_HANDLES) return -1;
    handle_fds[handle_count] = fd;
    return ++handle_count;
}

static int read_all(int fd, unsigned char *buf, int count)
{
    int done = 0;
    while (done < count) {
        int n = (int)read(fd, buf + done, count - done);
        if (n <= 0) return 0;
        done += n;
    }
    return 1;
}

int ReadFile(int handle, unsigned char *buffer, int size, int *bytes_read, int *overlapped)
{
    int fd = fd_of(handle);
    struct pollfd p = { fd, POLLIN, 0 };
    unsigned char head[2], skip;
    int length, kept, i;
    *bytes_read = 0;
    if (fd < 0) return 0;
    if (size == 0) return 1;
    if (poll(&p, 1, READ_WAIT_MS) <= 0) return fd_of(handle) == fd;
    if (fd_of(handle) != fd || !read_all(fd, head, 2)) return 0;
    length = head[0] << 8 | head[1];
    kept = length < size ? length : size;
    if (!read_all(fd, buffer, kept)) return 0;
    /* What does not fit the buffer is dropped, so the next read starts at the next message. */
    for (i = kept; i < length; i++)
        if (!read_all(fd, &skip, 1)) return 0;
    *bytes_read = kept;
    return 1;
}

int WriteFile(int handle, const unsigned char *buffer, int count, int *bytes_written, int overlapped)
{
    unsigned char message[2 + 512];
    *bytes_written = 0;
    if (count < 0 || count > 512) return 0;
    message[0] = (unsigned char)(count >> 8);
    message[1] = (unsigned char)count;
    memcpy(message + 2, buffer, count);
    /* One write under the pipe's atomic size keeps a message whole. */
    if (write(fd_of(handle), message, count + 2) != count + 2) return 0;
    *bytes_written = count;
    return 1;
}

int CloseHandle(int handle)
{
    int fd = fd_of(handle);
    if (fd < 0) return 0;
    handle_fds[handle - 1] = -1;
    return close(fd) == 0;
}
