/* Stand-in for the USB/LPT printer-port driver WinIoLibApi.dll that 016_WinIoLibNet P/Invokes (mapped from
   "WinIoLibApi.dll" by WinIoLibNet.dll.config). Each local port name is a stand-in device on TCP
   (stubs/PjlPrinter), listed one per line in the file named by WINIOLIB_PORTS_FILE (default
   /tmp/pjlprinter/usb-ports.conf) as "PORTNAME host port IEEE-1284-ID". A port's bytes go over one TCP
   connection per port name. Status values are WinIoLibNetFxStatus: 0 Fail, 1 Success. No spooler queue
   uses these ports, so none is paused. */
#include <errno.h>
#include <netdb.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <unistd.h>

#define MAXPORTS 16
#define ST_FAIL 0
#define ST_SUCCESS 1

typedef struct { char name[64]; char host[128]; char port[16]; char id[1024]; int fd; } port_t;
typedef struct { int32_t nPortType; void *uHandle; } IOLIBHANDLE;

static port_t ports[MAXPORTS];
static int nports = -1;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static void load(void)
{
    const char *fn = getenv("WINIOLIB_PORTS_FILE");
    char line[1400];
    FILE *f;
    nports = 0;
    f = fopen(fn ? fn : "/tmp/pjlprinter/usb-ports.conf", "r");
    if (!f) return;
    while (nports < MAXPORTS && fgets(line, sizeof line, f)) {
        port_t *p = &ports[nports];
        line[strcspn(line, "\r\n")] = 0;
        if (sscanf(line, "%63s %127s %15s %1023[^\n]", p->name, p->host, p->port, p->id) == 4) {
            p->fd = -1;
            nports++;
        }
    }
    fclose(f);
}

static port_t *find(const char *name)
{
    int i;
    if (nports < 0) load();
    for (i = 0; name && i < nports; i++)
        if (strcasecmp(ports[i].name, name) == 0) return &ports[i];
    return NULL;
}

static int dial(port_t *p)
{
    struct addrinfo hints = { 0 }, *ai;
    int fd;
    hints.ai_socktype = SOCK_STREAM;
    if (getaddrinfo(p->host, p->port, &hints, &ai) != 0) return -1;
    fd = socket(ai->ai_family, ai->ai_socktype, 0);
    if (fd >= 0 && connect(fd, ai->ai_addr, ai->ai_addrlen) != 0) { close(fd); fd = -1; }
    freeaddrinfo(ai);
    return fd;
}

/* The device answers when a connection to it can be made. */
static int answers(port_t *p)
{
    int fd;
    if (!p) return 0;
    if (p->fd >= 0) return 1;
    fd = dial(p);
    if (fd < 0) return 0;
    close(fd);
    return 1;
}

static int connected(port_t *p)
{
    if (p->fd < 0) p->fd = dial(p);
    return p->fd >= 0;
}

int IOLib_PausePrinter(const char *printer) { return 1; }
int IOLib_IsPrinterPaused(const char *printer) { return 0; }
int IOLib_ResumePrinter(const char *printer) { return 1; }

int IOLib_WritePort(const char *path, int type, const unsigned char *data, int n, int waitMs)
{
    port_t *p;
    int st = ST_FAIL;
    pthread_mutex_lock(&lock);
    p = find(path);
    if (p && connected(p)) {
        if (send(p->fd, data, n, MSG_NOSIGNAL) == n) st = ST_SUCCESS;
        else { close(p->fd); p->fd = -1; }
    }
    pthread_mutex_unlock(&lock);
    return st;
}

int IOLib_ReadPort(const char *path, int type, unsigned char *buf, unsigned int size, int32_t *pnRead, unsigned int waitMs)
{
    port_t *p;
    int fd, st = ST_FAIL;
    *pnRead = 0;
    pthread_mutex_lock(&lock);
    p = find(path);
    fd = p && connected(p) ? p->fd : -1;
    pthread_mutex_unlock(&lock);
    if (fd < 0) return ST_FAIL;
    {
        struct pollfd pf = { fd, POLLIN, 0 };
        int r;
        /* A signal (Mono's GC stops threads with one) interrupts the wait; it is no port error. */
        while ((r = poll(&pf, 1, (int)waitMs)) < 0 && errno == EINTR)
            ;
        if (r == 0) return ST_SUCCESS;
        if (r > 0) {
            /* Another thread reading the same port may have taken the bytes since the wait: then none are read. */
            ssize_t n = recv(fd, buf, size, MSG_DONTWAIT);
            if (n > 0) { *pnRead = (int32_t)n; st = ST_SUCCESS; }
            else if (n < 0 && (errno == EAGAIN || errno == EWOULDBLOCK || errno == EINTR)) st = ST_SUCCESS;
        }
    }
    if (st == ST_FAIL) {
        pthread_mutex_lock(&lock);
        if (p->fd == fd) { close(fd); p->fd = -1; }
        pthread_mutex_unlock(&lock);
    }
    return st;
}

int IOLib_OpenPort(const char *path, int type, IOLIBHANDLE *h)
{
    port_t *p;
    int ok;
    pthread_mutex_lock(&lock);
    p = find(path);
    ok = p && connected(p);
    if (ok) { h->nPortType = type; h->uHandle = p; }
    pthread_mutex_unlock(&lock);
    return ok;
}

int IOLib_ClosePort(IOLIBHANDLE *h)
{
    port_t *p = h ? (port_t *)h->uHandle : NULL;
    pthread_mutex_lock(&lock);
    if (p && p->fd >= 0) { close(p->fd); p->fd = -1; }
    pthread_mutex_unlock(&lock);
    return 1;
}

int IOLib_WritePortEx(IOLIBHANDLE *h, const unsigned char *data, int n, int waitMs)
{
    port_t *p = h ? (port_t *)h->uHandle : NULL;
    return p ? IOLib_WritePort(p->name, h->nPortType, data, n, waitMs) : ST_FAIL;
}

int IOLib_OkayToSendPJLToDevice(const char *path, int type)
{
    int r;
    pthread_mutex_lock(&lock);
    r = answers(find(path));
    pthread_mutex_unlock(&lock);
    return r;
}

int IOLib_WillPrinterRespondToPjl(const char *path, int type)
{
    return IOLib_OkayToSendPJLToDevice(path, type);
}

int IOLib_PortNameFromDevicePath(const char *path, int type, char *buf, unsigned int size)
{
    if (!path || strlen(path) >= size) return ST_FAIL;
    memset(buf, 0, size);
    strcpy(buf, path);
    return ST_SUCCESS;
}

int IOLib_GetAllPrinterNames(const char *portName, const char *sep, char **names, int32_t *pnFound)
{
    *names = NULL;
    *pnFound = 0;
    return ST_SUCCESS;
}

/* The names of the ports whose device answers, joined by sep, in malloc memory; found = their count. */
int IOLib_Discovery_USB(const char *sep, char **arr, intptr_t *found)
{
    int i, n = 0;
    size_t len = 1;
    char *s;
    pthread_mutex_lock(&lock);
    if (nports < 0) load();
    for (i = 0; i < nports; i++) len += strlen(ports[i].name) + strlen(sep);
    s = calloc(1, len);
    for (i = 0; i < nports; i++) {
        if (!answers(&ports[i])) continue;
        if (n++) strcat(s, sep);
        strcat(s, ports[i].name);
    }
    pthread_mutex_unlock(&lock);
    *arr = s;
    *found = n;
    return 1;
}

int IOLib_Discovery_LPT(const char *sep, char **arr, intptr_t *found)
{
    *arr = NULL;
    *found = 0;
    return 1;
}

int GetDevicePropertiesFromDevicePath(const char *printer, char **str)
{
    *str = NULL;
    return 0;
}

int IOLib_QueryDeviceID(const char *path, char *buf, unsigned int size, int32_t *pnRead)
{
    port_t *p;
    int st = ST_FAIL;
    *pnRead = 0;
    pthread_mutex_lock(&lock);
    p = find(path);
    if (p && answers(p) && strlen(p->id) < size) {
        strcpy(buf, p->id);
        *pnRead = (int32_t)strlen(p->id) + 1;
        st = ST_SUCCESS;
    }
    pthread_mutex_unlock(&lock);
    return st;
}
