/*
 * Stand-in for the Windows DLL entry points that the program's Declare lines name (winmm, gdi32,
 * kernel32), which do not exist under Mono. Built into libwinapi.so and reached through the
 * dllmap lines in src/App.config.
 *
 * MCI devices are kept in a small table: they open, play, pause, stop, seek and report their mode,
 * position and length as the real driver does, with time in milliseconds, and play nothing. A WAV
 * element's length comes from its header; any other element has no length, so it ends at once.
 * One wave-out device is reported, with a volume that is kept. The performance counter counts
 * microseconds. GetDeviceCaps answers for a 600-dpi printer with Letter paper and 1/4-inch
 * unprintable margins.
 */
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <time.h>

#define MCI_OPEN 0x803
#define MCI_CLOSE 0x804
#define MCI_PLAY 0x806
#define MCI_SEEK 0x807
#define MCI_STOP 0x808
#define MCI_PAUSE 0x809
#define MCI_SET 0x80D
#define MCI_STATUS 0x814
#define MCI_RESUME 0x855

#define MCI_FROM 4
#define MCI_TO 8
#define MCI_OPEN_ELEMENT 0x200
#define MCI_SEEK_TO_START 0x100
#define MCI_SEEK_TO_END 0x200
#define MCI_STATUS_ITEM 0x100

#define MCI_STATUS_LENGTH 1
#define MCI_STATUS_POSITION 2
#define MCI_STATUS_MODE 4
#define MCI_STATUS_READY 7

#define MCI_MODE_STOP 525
#define MCI_MODE_PLAY 526
#define MCI_MODE_PAUSE 529

#define MCIERR_INVALID_DEVICE_ID 257
#define MCIERR_UNRECOGNIZED_COMMAND 261
#define MCIERR_FILE_NOT_FOUND 275
#define MCIERR_OUTOFRANGE 263
#define MCIERR_OUT_OF_MEMORY 264

#define MAX_DEVICES 64

typedef struct {
    int used;
    int mode;
    long length;     /* ms */
    long position;   /* ms, while not playing */
    long end;        /* ms, where play stops */
    long started;    /* clock ms when play began at position */
} device_t;

static device_t devices[MAX_DEVICES + 1];
static int volume = -1;

/* The parameter blocks as the program declares them: 32-bit fields, strings as pointers. */
typedef struct { int32_t callback; int32_t device_id; const char *type; const char *element; const char *alias; } open_params;
typedef struct { int32_t callback; int32_t from; int32_t to; } play_params;
typedef struct { int32_t callback; int32_t value; int32_t item; int32_t track; } status_params;

static long now_ms(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec * 1000L + ts.tv_nsec / 1000000L;
}

/* Milliseconds of sound in a RIFF/WAVE file, 0 for anything else; -1 when it cannot be opened. */
static long wave_length(const char *path)
{
    FILE *f = fopen(path, "rb");
    unsigned char head[12], chunk[8];
    long bytes_per_second = 0, result = 0;
    if (!f) return -1;
    if (fread(head, 1, 12, f) == 12 && !memcmp(head, "RIFF", 4) && !memcmp(head + 8, "WAVE", 4)) {
        while (fread(chunk, 1, 8, f) == 8) {
            long size = chunk[4] | chunk[5] << 8 | chunk[6] << 16 | (long)chunk[7] << 24;
            if (!memcmp(chunk, "fmt ", 4)) {
                unsigned char fmt[12];
                if (fread(fmt, 1, 12, f) != 12) break;
                bytes_per_second = fmt[8] | fmt[9] << 8 | fmt[10] << 16 | (long)fmt[11] << 24;
                fseek(f, size - 12, SEEK_CUR);
            } else if (!memcmp(chunk, "data", 4)) {
                if (bytes_per_second > 0) result = size * 1000L / bytes_per_second;
                break;
            } else {
                fseek(f, size, SEEK_CUR);
            }
        }
    }
    fclose(f);
    return result;
}

/* Brings a playing device up to date: it stops by itself once it reaches its end. */
static void update(device_t *d)
{
    if (d->mode == MCI_MODE_PLAY) {
        long at = d->position + (now_ms() - d->started);
        if (at >= d->end) {
            d->position = d->end;
            d->mode = MCI_MODE_STOP;
        }
    }
}

static long current_position(device_t *d)
{
    update(d);
    return d->mode == MCI_MODE_PLAY ? d->position + (now_ms() - d->started) : d->position;
}

int mciSendCommandA(int device_id, int message, int flags, void *params)
{
    device_t *d;
    if (message == MCI_OPEN) {
        open_params *p = params;
        long length = 0;
        int id;
        if (flags & MCI_OPEN_ELEMENT) {
            length = p && p->element ? wave_length(p->element) : -1;
            if (length < 0) return MCIERR_FILE_NOT_FOUND;
        }
        for (id = 1; id <= MAX_DEVICES && devices[id].used; id++) {}
        if (id > MAX_DEVICES) return MCIERR_OUT_OF_MEMORY;
        memset(&devices[id], 0, sizeof(device_t));
        devices[id].used = 1;
        devices[id].mode = MCI_MODE_STOP;
        devices[id].length = length;
        if (p) p->device_id = id;
        return 0;
    }
    if (device_id < 1 || device_id > MAX_DEVICES || !devices[device_id].used) return MCIERR_INVALID_DEVICE_ID;
    d = &devices[device_id];
    switch (message) {
    case MCI_CLOSE:
        d->used = 0;
        return 0;
    case MCI_PLAY: {
        play_params *p = params;
        long from = (flags & MCI_FROM) && p ? p->from : current_position(d);
        long to = (flags & MCI_TO) && p ? p->to : d->length;
        if (from < 0 || from > d->length || to > d->length) return MCIERR_OUTOFRANGE;
        d->position = from;
        d->end = to;
        d->started = now_ms();
        d->mode = MCI_MODE_PLAY;
        update(d);
        return 0;
    }
    case MCI_PAUSE:
        d->position = current_position(d);
        if (d->mode == MCI_MODE_PLAY) d->mode = MCI_MODE_PAUSE;
        return 0;
    case MCI_RESUME:
        if (d->mode == MCI_MODE_PAUSE) {
            d->started = now_ms();
            d->mode = MCI_MODE_PLAY;
        }
        return 0;
    case MCI_STOP:
        d->position = current_position(d);
        d->mode = MCI_MODE_STOP;
        return 0;
    case MCI_SEEK: {
        play_params *p = params;
        d->mode = MCI_MODE_STOP;
        if (flags & MCI_SEEK_TO_START) d->position = 0;
        else if (flags & MCI_SEEK_TO_END) d->position = d->length;
        else if ((flags & MCI_TO) && p) {
            if (p->to < 0 || p->to > d->length) return MCIERR_OUTOFRANGE;
            d->position = p->to;
        }
        return 0;
    }
    case MCI_SET:
        return 0;
    case MCI_STATUS: {
        status_params *p = params;
        if (!(flags & MCI_STATUS_ITEM) || !p) return MCIERR_UNRECOGNIZED_COMMAND;
        switch (p->item) {
        case MCI_STATUS_LENGTH: p->value = (int32_t)d->length; return 0;
        case MCI_STATUS_POSITION: p->value = (int32_t)current_position(d); return 0;
        case MCI_STATUS_MODE: update(d); p->value = d->mode; return 0;
        case MCI_STATUS_READY: p->value = 1; return 0;
        default: return MCIERR_UNRECOGNIZED_COMMAND;
        }
    }
    default:
        return MCIERR_UNRECOGNIZED_COMMAND;
    }
}

int mciGetErrorStringA(int error, char *text, int length)
{
    const char *message;
    switch (error) {
    case MCIERR_INVALID_DEVICE_ID: message = "Invalid device ID."; break;
    case MCIERR_UNRECOGNIZED_COMMAND: message = "The driver cannot recognize the command."; break;
    case MCIERR_OUTOFRANGE: message = "The parameter is out of range."; break;
    case MCIERR_OUT_OF_MEMORY: message = "Not enough memory."; break;
    case MCIERR_FILE_NOT_FOUND: message = "The file was not found."; break;
    default: return 0;
    }
    if (!text || length <= 0) return 0;
    snprintf(text, (size_t)length, "%s", message);
    return 1;
}

int waveOutGetNumDevs(void) { return 1; }

int waveOutGetVolume(int device, int *value)
{
    if (device != 0 && device != -1) return 2;
    *value = volume;
    return 0;
}

int waveOutSetVolume(int device, int value)
{
    if (device != 0 && device != -1) return 2;
    volume = value;
    return 0;
}

int QueryPerformanceFrequency(int64_t *frequency)
{
    *frequency = 1000000;
    return 1;
}

int QueryPerformanceCounter(int64_t *count)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    *count = (int64_t)ts.tv_sec * 1000000 + ts.tv_nsec / 1000;
    return 1;
}

/* HORZRES 8, VERTRES 10, LOGPIXELSX 88, LOGPIXELSY 90, PHYSICALWIDTH 110, PHYSICALHEIGHT 111,
   PHYSICALOFFSETX 112, PHYSICALOFFSETY 113: a 600-dpi printer, Letter paper, 1/4-inch margins. */
int GetDeviceCaps(void *hdc, int index)
{
    (void)hdc;
    switch (index) {
    case 8: return 8 * 600;
    case 10: return (int)(10.5 * 600);
    case 88: case 90: return 600;
    case 110: return (int)(8.5 * 600);
    case 111: return 11 * 600;
    case 112: case 113: return 150;
    default: return 0;
    }
}
