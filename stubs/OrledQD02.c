/* Stand-in for the QD02 ringlight's native driver library OrledQD02: not the maker's code, and
 * no device behind it. It simulates up to eight ringlights, so that the program runs where the
 * device and its driver cannot be had. The ringlights present come from the environment
 * variable QD02_DEVICES, a bit mask (bit i = a ringlight at logical address i; unset means one
 * at address 0; a negative value is returned by QD02_Enumerate as a failed bus).
 * Built as libOrledQD02.so by src/qd02demo.vbproj where the OS is not Windows. */
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <time.h>

enum { OK = 0, DEVICE_NOT_FOUND = -1, DEVICE_OPEN = -2, DEVICE_CLOSED = -3, INVALID_ARG = -6,
       TIMEOUT = -9, WAS_SHUTDOWN = -11 };
enum { EV_TEMP = 0x01, EV_CONFIG = 0x08, EV_POWER = 0x10, EV_STROBE = 0x20, EV_SOFT = 0x80,
       STATUS_POWER = 0x80 };
enum { MAX_DEVICES = 8, QUEUE_LENGTH = 32, AMBIENT = 25, HW_REV = 2,
       API_VERSION = 1 << 24 | 0 << 16 | 1, FW_VERSION = 2 << 24 | 3 << 16 | 0 };

/* Laid out as QD02Device.vb marshals it: sequential, natural alignment, 28 bytes. */
typedef struct {
    uint8_t EventFlags;
    uint16_t NotificationID, Timestamp;
    uint8_t QuadrantEnables, Brightness, CrosshairEnable, StatusFlags, Temperature[4];
    uint8_t IlluminationMode;
    uint16_t CrosshairOntime, StrobeDelay, StrobeDuration;
    uint8_t MaxIntensity;
    uint32_t DroppedNotifications;
} NOTIFICATION;

typedef struct {
    uint8_t RunningBootloader;
    uint32_t FwVersion;
} FIRMWAREINFO;

typedef struct {
    uint8_t power, quadrants, intensity, maxintensity, mode, crosshair;
    uint16_t ontime, delay, duration;
} SETTINGS;

#define DEFAULTS { .quadrants = 15, .intensity = 128, .maxintensity = 255, .ontime = 500, .duration = 100 }

static struct ringlight {
    int open, shutdown, monitor;
    SETTINGS now, saved;
    NOTIFICATION queue[QUEUE_LENGTH];
    int head, count;
    uint16_t lastid;
    uint32_t dropped;
    uint64_t opened, lasttemp;
} ringlights[MAX_DEVICES] = { [0 ... MAX_DEVICES - 1] = { .now = DEFAULTS, .saved = DEFAULTS } };

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t changed = PTHREAD_COND_INITIALIZER;

static uint64_t milliseconds(void)
{
    struct timespec t;
    clock_gettime(CLOCK_REALTIME, &t);
    return (uint64_t)t.tv_sec * 1000 + t.tv_nsec / 1000000;
}

static int32_t present(void)
{
    const char *mask = getenv("QD02_DEVICES");
    return mask ? (int32_t)strtol(mask, NULL, 0) : 1;
}

/* The open ringlight at an address, or NULL; called with the lock held. */
static struct ringlight *opened(int32_t logaddr)
{
    return logaddr >= 0 && logaddr < MAX_DEVICES && ringlights[logaddr].open ? &ringlights[logaddr] : NULL;
}

/* Queues one notification carrying the whole current state; called with the lock held. */
static void notify(struct ringlight *d, uint8_t events)
{
    NOTIFICATION n = { events, ++d->lastid, (uint16_t)(milliseconds() - d->opened), d->now.quadrants,
                       d->now.intensity, d->now.crosshair, d->now.power ? STATUS_POWER : 0 };
    /* Lit quadrants run warmer than ambient, the more so the brighter they are. */
    for (int i = 0; i < 4; i++)
        n.Temperature[i] = AMBIENT + (d->now.power && (d->now.quadrants >> i & 1) ? d->now.intensity / 16 : 0);
    n.IlluminationMode = d->now.mode;
    n.CrosshairOntime = d->now.ontime;
    n.StrobeDelay = d->now.delay;
    n.StrobeDuration = d->now.duration;
    n.MaxIntensity = d->now.maxintensity;
    if (d->count == QUEUE_LENGTH) {
        d->dropped++;
        return;
    }
    n.DroppedNotifications = d->dropped;
    d->queue[(d->head + d->count++) % QUEUE_LENGTH] = n;
    pthread_cond_broadcast(&changed);
}

enum { POWER, QUADRANTS, INTENSITY, MAXINTENSITY, MODE, CROSSHAIR, ONTIME, STROBE, SAVE, RESTORE,
       MONITOR, TRIGGER_STROBE, TRIGGER_NOTIFICATION, SHUTDOWN, CLOSE };

/* Carries out one call on an open ringlight and queues the notification it gives. */
static int32_t apply(int32_t logaddr, int what, unsigned value, unsigned value2)
{
    int32_t ret = OK;
    uint8_t events = EV_CONFIG;
    pthread_mutex_lock(&lock);
    struct ringlight *d = opened(logaddr);
    if (!d) {
        pthread_mutex_unlock(&lock);
        return DEVICE_CLOSED;
    }
    switch (what) {
    case POWER: d->now.power = value != 0; events = EV_POWER; break;
    case QUADRANTS: d->now.quadrants = value & 15; break;
    case INTENSITY:
        if (value > d->now.maxintensity) ret = INVALID_ARG;
        else d->now.intensity = value;
        break;
    case MAXINTENSITY:
        d->now.maxintensity = value;
        if (d->now.intensity > value) d->now.intensity = value;
        break;
    case MODE:
        if (value > 2) ret = INVALID_ARG;
        else d->now.mode = value;
        break;
    case CROSSHAIR: d->now.crosshair = value != 0; break;
    case ONTIME: d->now.ontime = value; break;
    case STROBE: d->now.delay = value; d->now.duration = value2; break;
    case SAVE: d->saved = d->now; events = 0; break;
    case RESTORE: d->now = d->saved; break;
    case MONITOR: d->monitor = value != 0; d->lasttemp = milliseconds(); break;
    case TRIGGER_STROBE: events = EV_STROBE; break;
    case TRIGGER_NOTIFICATION: events = EV_SOFT; break;
    case SHUTDOWN: d->shutdown = 1; events = 0; pthread_cond_broadcast(&changed); break;
    case CLOSE: d->open = 0; events = 0; pthread_cond_broadcast(&changed); break;
    }
    if (ret == OK && events) notify(d, events);
    pthread_mutex_unlock(&lock);
    return ret;
}

int32_t QD02_ApiVersionRead(void) { return API_VERSION; }

int32_t QD02_Enumerate(void) { return present(); }

int32_t QD02_Open(int32_t logaddr, uint16_t *hwrev)
{
    if (logaddr < 0 || logaddr >= MAX_DEVICES) return INVALID_ARG;
    int32_t mask = present(), ret = OK;
    pthread_mutex_lock(&lock);
    struct ringlight *d = &ringlights[logaddr];
    if (mask < 0 || !(mask >> logaddr & 1)) ret = DEVICE_NOT_FOUND;
    else if (d->open) ret = DEVICE_OPEN;
    else {
        d->open = 1;
        d->shutdown = d->monitor = d->count = 0;
        d->opened = milliseconds();
        *hwrev = HW_REV;
    }
    pthread_mutex_unlock(&lock);
    return ret;
}

int32_t QD02_Close(int32_t logaddr) { return apply(logaddr, CLOSE, 0, 0); }
int32_t QD02_Shutdown(int32_t logaddr) { return apply(logaddr, SHUTDOWN, 0, 0); }
int32_t QD02_ConfigStrobe(int32_t logaddr, uint16_t delay, uint16_t duration) { return apply(logaddr, STROBE, delay, duration); }
int32_t QD02_ConfigMode(int32_t logaddr, uint8_t mode) { return apply(logaddr, MODE, mode, 0); }
int32_t QD02_ConfigMaxIntensity(int32_t logaddr, uint8_t intensity) { return apply(logaddr, MAXINTENSITY, intensity, 0); }
int32_t QD02_ConfigCrosshair(int32_t logaddr, uint16_t ontime) { return apply(logaddr, ONTIME, ontime, 0); }
int32_t QD02_ConfigSave(int32_t logaddr) { return apply(logaddr, SAVE, 0, 0); }
int32_t QD02_ConfigRestore(int32_t logaddr) { return apply(logaddr, RESTORE, 0, 0); }
int32_t QD02_ControlPower(int32_t logaddr, uint8_t enable) { return apply(logaddr, POWER, enable, 0); }
int32_t QD02_ControlQuadrants(int32_t logaddr, uint8_t enables) { return apply(logaddr, QUADRANTS, enables, 0); }
int32_t QD02_ControlIntensity(int32_t logaddr, uint8_t level) { return apply(logaddr, INTENSITY, level, 0); }
int32_t QD02_ControlCrosshair(int32_t logaddr, uint8_t enable) { return apply(logaddr, CROSSHAIR, enable, 0); }
int32_t QD02_MonitorTemp(int32_t logaddr, uint8_t enable) { return apply(logaddr, MONITOR, enable, 0); }
int32_t QD02_TriggerStrobe(int32_t logaddr) { return apply(logaddr, TRIGGER_STROBE, 0, 0); }
int32_t QD02_TriggerNotification(int32_t logaddr) { return apply(logaddr, TRIGGER_NOTIFICATION, 0, 0); }

/* Waits for a queued notification; while temperature monitoring is on, one comes about once a
 * second. Shutdown ends the wait, and every later one, until the ringlight is closed. */
int32_t QD02_ReadNotification(int32_t logaddr, NOTIFICATION *notification, uint32_t timeout)
{
    uint64_t end = milliseconds() + timeout;
    int32_t ret;
    pthread_mutex_lock(&lock);
    for (;;) {
        struct ringlight *d = opened(logaddr);
        uint64_t now = milliseconds(), wake = end;
        if (!d) { ret = DEVICE_CLOSED; break; }
        if (d->shutdown) { ret = WAS_SHUTDOWN; break; }
        if (d->monitor && now >= d->lasttemp + 1000) {
            d->lasttemp = now;
            notify(d, EV_TEMP);
        }
        if (d->count) {
            *notification = d->queue[d->head];
            d->head = (d->head + 1) % QUEUE_LENGTH;
            d->count--;
            ret = OK;
            break;
        }
        if (now >= end) { ret = TIMEOUT; break; }
        if (d->monitor && d->lasttemp + 1000 < wake) wake = d->lasttemp + 1000;
        struct timespec until = { (time_t)(wake / 1000), (long)(wake % 1000) * 1000000 };
        pthread_cond_timedwait(&changed, &lock, &until);
    }
    pthread_mutex_unlock(&lock);
    return ret;
}

int32_t QD02_ReadFirmwareInfo(int32_t logaddr, FIRMWAREINFO *info)
{
    pthread_mutex_lock(&lock);
    int32_t ret = opened(logaddr) ? OK : DEVICE_CLOSED;
    pthread_mutex_unlock(&lock);
    if (ret == OK) {
        info->RunningBootloader = 0;
        info->FwVersion = FW_VERSION;
    }
    return ret;
}
