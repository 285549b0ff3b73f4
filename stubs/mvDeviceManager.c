/* Stand-in for the mvDeviceManager library (a camera): only the functions that MainForm calls.
   One camera with one serial; its frames are the 8-bit binary PGM files in the folder named by
   MV_CAMERA_FRAMES, in name order, one per request, starting again after the last. Pixel buffers
   lie below 4 GiB, since their address travels in a 32-bit Integer. */
#include <dirent.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/mman.h>

enum {
    DMR_NO_ERROR = 0, DMR_DEV_NOT_FOUND = -2100, DMR_DRV_ALREADY_IN_USE = -2102,
    DMR_NOT_INITIALIZED = -2104, DMR_INVALID_PARAMETER = -2108, DEV_HANDLE_INVALID = -2111,
    DEV_INVALID_REQUEST_NUMBER = -2116, DEV_NO_FREE_REQUEST_AVAILABLE = -2118,
    DEV_WAIT_FOR_REQUEST_FAILED = -2119, DMR_INPUT_BUFFER_TOO_SMALL = -2123, DEV_INTERNAL_ERROR = -2124
};
enum { dmdsmSerial = 1, ibpfMono8 = 1, REQUESTS = 4, HDMR = 1, HDEV = 0x100, HDRV = 0x200 };
enum { FREE, QUEUED, LOCKED };

static const char serial[] = "FILECAM001";
static int initialized, found, opened, nextFrame, nextSeq;
static char folder[4096];
static struct {
    int state, seq, width, height;
    size_t room;
    unsigned char *pixels;
} req[REQUESTS];

static int isFrame(const struct dirent *e)
{
    size_t n = strlen(e->d_name);
    return n > 4 && strcmp(e->d_name + n - 4, ".pgm") == 0;
}

/* The number of frame files; with path, also the path of frame i in name order, counted round. */
static int frames(int i, char *path, size_t room)
{
    struct dirent **list;
    int n = scandir(folder, &list, isFrame, alphasort);
    if (n <= 0)
        return 0;
    if (path)
        snprintf(path, room, "%s/%s", folder, list[i % n]->d_name);
    for (int k = 0; k < n; k++)
        free(list[k]);
    free(list);
    return n;
}

static int matches(const char *s, const char *p, char wildcard)
{
    if (*p == '\0')
        return *s == '\0';
    if (*p == wildcard)
        return matches(s, p + 1, wildcard) || (*s && matches(s + 1, p, wildcard));
    return *s == *p && matches(s + 1, p + 1, wildcard);
}

/* Memory for a frame at an address that fits in 32 bits, or NULL. */
static unsigned char *lowMemory(size_t size)
{
    for (uintptr_t hint = 0x10000000; hint + size <= 0x100000000; hint += 0x10000000) {
        void *p = mmap((void *)hint, size, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS, -1, 0);
        if (p == MAP_FAILED)
            return NULL;
        if ((uintptr_t)p + size <= 0x100000000)
            return p;
        munmap(p, size);
    }
    return NULL;
}

static int readFrame(const char *path, int r)
{
    int width, height, maxval;
    FILE *f = fopen(path, "rb");
    if (!f)
        return 0;
    int ok = fscanf(f, "P5 %d %d %d", &width, &height, &maxval) == 3 && fgetc(f) != EOF
             && width > 0 && height > 0 && maxval > 0 && maxval <= 255;
    size_t size = ok ? (size_t)width * height : 0;
    if (ok && req[r].room < size) {
        if (req[r].pixels)
            munmap(req[r].pixels, req[r].room);
        req[r].pixels = lowMemory(size);
        req[r].room = req[r].pixels ? size : 0;
        ok = req[r].pixels != NULL;
    }
    ok = ok && fread(req[r].pixels, 1, size, f) == size;
    fclose(f);
    if (ok) {
        req[r].width = width;
        req[r].height = height;
    }
    return ok;
}

static void closeDevice(void)
{
    for (int r = 0; r < REQUESTS; r++) {
        if (req[r].pixels)
            munmap(req[r].pixels, req[r].room);
        memset(&req[r], 0, sizeof req[r]);
    }
    opened = 0;
}

static int checkDriver(int hDrv)
{
    if (!initialized)
        return DMR_NOT_INITIALIZED;
    return opened && hDrv == HDRV ? DMR_NO_ERROR : DEV_HANDLE_INVALID;
}

static int checkRequest(int hDrv, int r)
{
    int err = checkDriver(hDrv);
    if (err == DMR_NO_ERROR && (r < 0 || r >= REQUESTS || req[r].state != LOCKED))
        err = DEV_INVALID_REQUEST_NUMBER;
    return err;
}

int DMR_Init(int *hdmr)
{
    initialized = 1;
    *hdmr = HDMR;
    return DMR_NO_ERROR;
}

int DMR_Close(void)
{
    closeDevice();
    initialized = found = 0;
    return DMR_NO_ERROR;
}

int DMR_GetDevice(int *hDev, int searchMode, const char *pSearchString, int devNr, char wildcard)
{
    if (!initialized)
        return DMR_NOT_INITIALIZED;
    if (searchMode != dmdsmSerial)
        return DMR_INVALID_PARAMETER;
    const char *setting = getenv("MV_CAMERA_FRAMES");
    snprintf(folder, sizeof folder, "%s", setting ? setting : "");
    found = frames(0, NULL, 0) > 0 && devNr == 0 && matches(serial, pSearchString, wildcard);
    if (!found)
        return DMR_DEV_NOT_FOUND;
    *hDev = HDEV;
    return DMR_NO_ERROR;
}

int DMR_OpenDevice(int hDev, int *hDrv)
{
    if (!initialized)
        return DMR_NOT_INITIALIZED;
    if (!found || hDev != HDEV)
        return DEV_HANDLE_INVALID;
    if (opened)
        return DMR_DRV_ALREADY_IN_USE;
    opened = 1;
    nextFrame = 0;
    *hDrv = HDRV;
    return DMR_NO_ERROR;
}

int DMR_CloseDevice(int hDev, int hDrv)
{
    int err = checkDriver(hDrv);
    if (err == DMR_NO_ERROR && hDev != HDEV)
        err = DEV_HANDLE_INVALID;
    if (err == DMR_NO_ERROR)
        closeDevice();
    return err;
}

int DMR_ImageRequestSingle(int hDrv, int requestCtrl, int *pRequestUsed)
{
    char path[8192];
    int err = checkDriver(hDrv), r = 0;
    if (err != DMR_NO_ERROR)
        return err;
    while (r < REQUESTS && req[r].state != FREE)
        r++;
    if (r == REQUESTS)
        return DEV_NO_FREE_REQUEST_AVAILABLE;
    int n = frames(nextFrame, path, sizeof path);
    if (n == 0)
        return DEV_INTERNAL_ERROR;
    nextFrame = (nextFrame + 1) % n;
    if (!readFrame(path, r))
        return DEV_INTERNAL_ERROR;
    req[r].state = QUEUED;
    req[r].seq = nextSeq++;
    *pRequestUsed = r;
    return DMR_NO_ERROR;
}

int DMR_ImageRequestWaitFor(int hDrv, int timeout_ms, int queueNr, int *requestNr)
{
    int err = checkDriver(hDrv), oldest = -1;
    if (err != DMR_NO_ERROR)
        return err;
    for (int r = 0; r < REQUESTS; r++)
        if (req[r].state == QUEUED && (oldest < 0 || req[r].seq < req[oldest].seq))
            oldest = r;
    if (oldest < 0)
        return DEV_WAIT_FOR_REQUEST_FAILED;
    req[oldest].state = LOCKED;
    *requestNr = oldest;
    return DMR_NO_ERROR;
}

int DMR_GetImageRequestBufferData(int hDrv, int requestNr, int *bytesPerPixel, int *channelCount,
                                  int *height, int *width, int *size, int *pixelFormat, int *pData)
{
    int err = checkRequest(hDrv, requestNr);
    if (err != DMR_NO_ERROR)
        return err;
    *bytesPerPixel = 1;
    *channelCount = 1;
    *height = req[requestNr].height;
    *width = req[requestNr].width;
    *size = req[requestNr].width * req[requestNr].height;
    *pixelFormat = ibpfMono8;
    *pData = (int)(uintptr_t)req[requestNr].pixels;
    return DMR_NO_ERROR;
}

int DMR_GetImageRequestBufferChannelData(int hDrv, int requestNr, int channelNr, int *channelOffset,
                                         int *linePitch, int *pixelPitch, char *channelDesc, int channelDescSize)
{
    int err = checkRequest(hDrv, requestNr);
    if (err == DMR_NO_ERROR && channelNr != 0)
        err = DMR_INVALID_PARAMETER;
    if (err != DMR_NO_ERROR)
        return err;
    *channelOffset = 0;
    *linePitch = req[requestNr].width;
    *pixelPitch = 1;
    if (channelDescSize > 0)
        snprintf(channelDesc, channelDescSize, "Mono");
    return DMR_NO_ERROR;
}

/* Copies the width x height area at xOff, yOff between buffer and the request's pixels. */
static int copyArea(int hDrv, int requestNr, int xOff, int yOff, int width, int height,
                    unsigned char *buffer, int bufSize, int toRequest)
{
    int err = checkRequest(hDrv, requestNr);
    if (err != DMR_NO_ERROR)
        return err;
    if (xOff < 0 || yOff < 0 || width < 0 || height < 0
        || xOff + width > req[requestNr].width || yOff + height > req[requestNr].height)
        return DMR_INVALID_PARAMETER;
    if (bufSize < width * height)
        return DMR_INPUT_BUFFER_TOO_SMALL;
    for (int y = 0; y < height; y++) {
        unsigned char *line = req[requestNr].pixels + (size_t)(yOff + y) * req[requestNr].width + xOff;
        if (toRequest)
            memcpy(line, buffer + (size_t)y * width, width);
        else
            memcpy(buffer + (size_t)y * width, line, width);
    }
    return DMR_NO_ERROR;
}

int DMR_GetImageRequestBufferImageData(int hDrv, int requestNr, int xOff, int yOff, int width, int height,
                                       unsigned char *buffer, int bufSize)
{
    return copyArea(hDrv, requestNr, xOff, yOff, width, height, buffer, bufSize, 0);
}

int DMR_SetImageRequestBufferImageData(int hDrv, int requestNr, int xOff, int yOff, int width, int height,
                                       unsigned char *buffer, int bufSize)
{
    return copyArea(hDrv, requestNr, xOff, yOff, width, height, buffer, bufSize, 1);
}

int DMR_ImageRequestUnlock(int hDrv, int requestNr)
{
    int err = checkRequest(hDrv, requestNr);
    if (err == DMR_NO_ERROR)
        req[requestNr].state = FREE;
    return err;
}
