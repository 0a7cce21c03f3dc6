/*
 * Stand-in for the native libdivecomputer and the dive computer behind it, built as
 * libdivecomputer-0.so so that the download window's code runs where neither can be had.
 * It exports only the calls the program makes on its download path, with the library's
 * calling conventions, and plays a dive computer from a text file.
 *
 * The port name given to dc_device_open is the path of a text file that stands for the dive
 * computer's memory. Blank lines and lines starting with # are skipped. Optional header lines
 * before the first dive give the unit's device info:
 *     model 12        firmware 3        serial 4711
 * Each dive starts with its date and time, followed by one line per sample and by gas changes:
 *     dive 2024-05-01 10:30:00
 *     0 0.0 24.5 200        time in seconds, depth in metres, temperature in °C, tank pressure in bar
 *     60 12.3 22.0 190
 *     gas 32 0              from the next sample on, the diver breathes 32 % O2 and 0 % He
 *     120 18.0 21.0 170
 * A dive's fingerprint is its date and time as written ("2024-05-01 10:30:00"). The dives are
 * handed over newest first, and the transfer stops at the dive whose fingerprint was set.
 */
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define EXPORT __attribute__((visibility("default")))

enum { DC_STATUS_SUCCESS = 0, DC_STATUS_DONE = 1, DC_STATUS_UNSUPPORTED = -1, DC_STATUS_INVALIDARGS = -2,
       DC_STATUS_NOMEMORY = -3, DC_STATUS_NODEVICE = -4, DC_STATUS_NOACCESS = -5, DC_STATUS_IO = -6,
       DC_STATUS_DATAFORMAT = -9 };
enum { DC_EVENT_WAITING = 1, DC_EVENT_PROGRESS = 2, DC_EVENT_DEVINFO = 4, DC_EVENT_CLOCK = 8 };
enum { DC_FIELD_DIVETIME, DC_FIELD_MAXDEPTH, DC_FIELD_AVGDEPTH, DC_FIELD_GASMIX_COUNT, DC_FIELD_GASMIX };
enum { DC_SAMPLE_TIME, DC_SAMPLE_DEPTH, DC_SAMPLE_PRESSURE, DC_SAMPLE_TEMPERATURE, DC_SAMPLE_EVENT };
enum { SAMPLE_EVENT_GASCHANGE2 = 25 };
enum { DC_LOGLEVEL_INFO = 3 };

typedef struct { unsigned int type; unsigned int size; const void *data; } dc_vendor_t;
typedef union {
    unsigned int time;
    double depth;
    struct { unsigned int tank; double value; } pressure;
    double temperature;
    struct { unsigned int type, time, flags, value; } event;
    unsigned int rbt, heartbeat, bearing;
    dc_vendor_t vendor;
    double setpoint, ppo2, cns;
    struct { unsigned int type; unsigned int time; double depth; } deco;
} dc_sample_value_t;
typedef struct { unsigned int current, maximum; } dc_event_progress_t;
typedef struct { unsigned int model, firmware, serial; } dc_event_devinfo_t;
typedef struct { unsigned int devtime; long long systime; } dc_event_clock_t;
typedef struct { int year, month, day, hour, minute, second; } dc_datetime_t;
typedef struct { double helium, oxygen, nitrogen; } dc_gasmix_t;

typedef void (*dc_logfunc_t)(void *context, int loglevel, const char *file, unsigned int line,
                             const char *function, const char *message, void *userdata);
typedef void (*dc_event_callback_t)(void *device, int event, const void *data, void *userdata);
typedef int (*dc_dive_callback_t)(const unsigned char *data, unsigned int size,
                                  const unsigned char *fingerprint, unsigned int fsize, void *userdata);
typedef void (*dc_sample_callback_t)(int type, dc_sample_value_t value, void *userdata);

typedef struct { int loglevel; dc_logfunc_t logfunc; void *userdata; } dc_context_t;
typedef struct { const char *vendor, *product; unsigned int family; } dc_descriptor_t;
typedef struct { size_t next; } dc_iterator_t;
typedef struct dc_device_t {
    struct dc_device_t *next_open;
    const dc_descriptor_t *descriptor;
    char *memory;
    unsigned int events;
    dc_event_callback_t event_callback;
    void *event_userdata;
    char fingerprint[32];
} dc_device_t;
typedef struct { char *data; } dc_parser_t;

static const dc_descriptor_t descriptors[] = {
    { "Suunto", "Vyper", 0x10002 },
    { "Suunto", "D9", 0x10004 },
    { "Uwatec", "Aladin Pro", 0x30000 },
    { "Uwatec", "Galileo Sol", 0x30002 },
    { "Seemann", "XP5", 0x30002 },
    { "Oceanic", "Veo 1.0", 0x40000 },
    { "Oceanic", "Atom 2.0", 0x40002 },
    { "Oceanic", "OC1", 0x40002 },
    { "Oceanic", "OC1", 0x40002 },
    { "Mares", "Nemo", 0x50000 },
    { "Shearwater", "Predator", 0xA0000 },
};

static dc_device_t *open_devices;

/* Context */

EXPORT int dc_context_new(dc_context_t **out)
{
    *out = calloc(1, sizeof(dc_context_t));
    return *out ? DC_STATUS_SUCCESS : DC_STATUS_NOMEMORY;
}

EXPORT int dc_context_free(dc_context_t *context)
{
    free(context);
    return DC_STATUS_SUCCESS;
}

EXPORT int dc_context_set_loglevel(dc_context_t *context, int loglevel)
{
    context->loglevel = loglevel;
    return DC_STATUS_SUCCESS;
}

EXPORT int dc_context_set_logfunc(dc_context_t *context, dc_logfunc_t logfunc, void *userdata)
{
    context->logfunc = logfunc;
    context->userdata = userdata;
    return DC_STATUS_SUCCESS;
}

/* Descriptors */

EXPORT int dc_descriptor_iterator(dc_iterator_t **out)
{
    *out = calloc(1, sizeof(dc_iterator_t));
    return *out ? DC_STATUS_SUCCESS : DC_STATUS_NOMEMORY;
}

EXPORT int dc_iterator_next(dc_iterator_t *iterator, const dc_descriptor_t **item)
{
    if (iterator->next >= sizeof(descriptors) / sizeof(descriptors[0]))
        return DC_STATUS_DONE;
    *item = &descriptors[iterator->next++];
    return DC_STATUS_SUCCESS;
}

EXPORT int dc_iterator_free(dc_iterator_t *iterator)
{
    free(iterator);
    return DC_STATUS_SUCCESS;
}

EXPORT const char *dc_descriptor_get_vendor(const dc_descriptor_t *descriptor) { return descriptor->vendor; }
EXPORT const char *dc_descriptor_get_product(const dc_descriptor_t *descriptor) { return descriptor->product; }
EXPORT unsigned int dc_descriptor_get_type(const dc_descriptor_t *descriptor) { return descriptor->family; }

/* Device */

EXPORT int dc_device_open(dc_device_t **out, dc_context_t *context, const dc_descriptor_t *descriptor, const char *name)
{
    *out = NULL;
    FILE *file = name ? fopen(name, "rb") : NULL;
    if (!file)
        return errno == ENOENT || !name ? DC_STATUS_NODEVICE : errno == EACCES ? DC_STATUS_NOACCESS : DC_STATUS_IO;
    dc_device_t *device = calloc(1, sizeof(dc_device_t));
    fseek(file, 0, SEEK_END);
    long size = ftell(file);
    rewind(file);
    device->memory = calloc(1, size > 0 ? size + 1 : 1);
    if (size > 0 && fread(device->memory, 1, size, file) != (size_t)size) {
        fclose(file);
        free(device->memory);
        free(device);
        return DC_STATUS_IO;
    }
    fclose(file);
    device->descriptor = descriptor;
    device->next_open = open_devices;
    open_devices = device;
    if (context && context->logfunc && context->loglevel >= DC_LOGLEVEL_INFO)
        context->logfunc(context, DC_LOGLEVEL_INFO, __FILE__, __LINE__, __func__, name, context->userdata);
    *out = device;
    return DC_STATUS_SUCCESS;
}

/* Closing a handle that is not open, as after a failed open, does nothing. */
EXPORT int dc_device_close(dc_device_t *device)
{
    for (dc_device_t **link = &open_devices; *link; link = &(*link)->next_open) {
        if (*link == device) {
            *link = device->next_open;
            free(device->memory);
            free(device);
            return DC_STATUS_SUCCESS;
        }
    }
    return DC_STATUS_SUCCESS;
}

EXPORT unsigned int dc_device_get_type(dc_device_t *device)
{
    return device->descriptor ? device->descriptor->family : 0;
}

EXPORT int dc_device_set_events(dc_device_t *device, unsigned int events, dc_event_callback_t callback, void *userdata)
{
    device->events = events;
    device->event_callback = callback;
    device->event_userdata = userdata;
    return DC_STATUS_SUCCESS;
}

EXPORT int dc_device_set_fingerprint(dc_device_t *device, const unsigned char *data, unsigned int size)
{
    if (size >= sizeof(device->fingerprint))
        return DC_STATUS_INVALIDARGS;
    memcpy(device->fingerprint, data, size);
    device->fingerprint[size] = '\0';
    return DC_STATUS_SUCCESS;
}

static void emit(dc_device_t *device, int event, const void *data)
{
    if (device->event_callback && (device->events & event))
        device->event_callback(device, event, data, device->event_userdata);
}

/* The next line of text from *cursor, without its line break and leading blanks. */
static char *next_line(char **cursor, char *line, size_t size)
{
    while (**cursor) {
        size_t length = strcspn(*cursor, "\r\n");
        size_t copy = length < size - 1 ? length : size - 1;
        memcpy(line, *cursor, copy);
        line[copy] = '\0';
        *cursor += length;
        *cursor += strspn(*cursor, "\r\n");
        char *text = line + strspn(line, " \t");
        if (*text && *text != '#')
            return text;
    }
    return NULL;
}

typedef struct { const char *start; size_t size; char fingerprint[20]; } dive_t;

static int newest_first(const void *a, const void *b)
{
    return strcmp(((const dive_t *)b)->fingerprint, ((const dive_t *)a)->fingerprint);
}

EXPORT int dc_device_foreach(dc_device_t *device, dc_dive_callback_t callback, void *userdata)
{
    dc_event_devinfo_t devinfo = { 0, 0, 0 };
    dive_t *dives = NULL;
    size_t count = 0;
    char line[256], *cursor = device->memory, *text;
    const char *line_start = cursor;
    while ((text = next_line(&cursor, line, sizeof(line)))) {
        if (strncmp(text, "dive ", 5) == 0) {
            dives = realloc(dives, (count + 1) * sizeof(dive_t));
            dives[count].start = line_start;
            snprintf(dives[count].fingerprint, sizeof(dives[count].fingerprint), "%s", text + 5);
            count++;
        } else if (count == 0) {
            sscanf(text, "model %u", &devinfo.model);
            sscanf(text, "firmware %u", &devinfo.firmware);
            sscanf(text, "serial %u", &devinfo.serial);
        }
        if (count > 0)
            dives[count - 1].size = (size_t)(cursor - dives[count - 1].start);
        line_start = cursor;
    }

    dc_event_clock_t clock = { 0, (long long)time(NULL) };
    dc_event_progress_t progress = { 0, (unsigned int)count };
    emit(device, DC_EVENT_DEVINFO, &devinfo);
    emit(device, DC_EVENT_CLOCK, &clock);
    qsort(dives, count, sizeof(dive_t), newest_first);
    for (size_t i = 0; i < count; i++) {
        if (strcmp(dives[i].fingerprint, device->fingerprint) == 0)
            break;
        progress.current = (unsigned int)i + 1;
        int go_on = callback((const unsigned char *)dives[i].start, (unsigned int)dives[i].size,
                             (const unsigned char *)dives[i].fingerprint, (unsigned int)strlen(dives[i].fingerprint), userdata);
        emit(device, DC_EVENT_PROGRESS, &progress);
        if (!go_on)
            break;
    }
    free(dives);
    return DC_STATUS_SUCCESS;
}

/* Parser */

EXPORT int dc_parser_new(dc_parser_t **out, dc_device_t *device)
{
    (void)device;
    *out = calloc(1, sizeof(dc_parser_t));
    return *out ? DC_STATUS_SUCCESS : DC_STATUS_NOMEMORY;
}

EXPORT int dc_parser_set_data(dc_parser_t *parser, const unsigned char *data, unsigned int size)
{
    free(parser->data);
    parser->data = malloc(size + 1);
    memcpy(parser->data, data, size);
    parser->data[size] = '\0';
    return DC_STATUS_SUCCESS;
}

EXPORT int dc_parser_destroy(dc_parser_t *parser)
{
    if (parser)
        free(parser->data);
    free(parser);
    return DC_STATUS_SUCCESS;
}

EXPORT int dc_parser_get_datetime(dc_parser_t *parser, dc_datetime_t *datetime)
{
    char line[256], *cursor = parser->data, *text = next_line(&cursor, line, sizeof(line));
    if (!text || sscanf(text, "dive %d-%d-%d %d:%d:%d", &datetime->year, &datetime->month, &datetime->day,
                        &datetime->hour, &datetime->minute, &datetime->second) != 6)
        return DC_STATUS_DATAFORMAT;
    return DC_STATUS_SUCCESS;
}

typedef struct { unsigned int time; double depth, temperature, pressure; } sample_t;

/* Reads the next sample or gas change of a dive; returns 1 for a sample, 2 for a gas, 0 at the end. */
static int next_entry(char **cursor, sample_t *sample, unsigned int *o2, unsigned int *he)
{
    char line[256], *text;
    while ((text = next_line(cursor, line, sizeof(line)))) {
        if (sscanf(text, "gas %u %u", o2, he) == 2)
            return 2;
        if (sscanf(text, "%u %lf %lf %lf", &sample->time, &sample->depth, &sample->temperature, &sample->pressure) == 4)
            return 1;
    }
    return 0;
}

EXPORT int dc_parser_get_field(dc_parser_t *parser, int type, unsigned int flags, void *value)
{
    sample_t sample;
    unsigned int o2, he, gases[16][2], gascount = 0, samples = 0, divetime = 0;
    double maxdepth = 0, depthsum = 0;
    char *cursor = parser->data;
    int entry;
    while ((entry = next_entry(&cursor, &sample, &o2, &he))) {
        if (entry == 1) {
            divetime = sample.time;
            maxdepth = sample.depth > maxdepth ? sample.depth : maxdepth;
            depthsum += sample.depth;
            samples++;
        } else if (gascount < 16) {
            gases[gascount][0] = o2;
            gases[gascount++][1] = he;
        }
    }
    switch (type) {
    case DC_FIELD_DIVETIME:
        *(unsigned int *)value = divetime;
        return DC_STATUS_SUCCESS;
    case DC_FIELD_MAXDEPTH:
        *(double *)value = maxdepth;
        return DC_STATUS_SUCCESS;
    case DC_FIELD_AVGDEPTH:
        *(double *)value = samples ? depthsum / samples : 0;
        return DC_STATUS_SUCCESS;
    case DC_FIELD_GASMIX_COUNT:
        *(unsigned int *)value = gascount;
        return DC_STATUS_SUCCESS;
    case DC_FIELD_GASMIX:
        if (flags >= gascount)
            return DC_STATUS_INVALIDARGS;
        ((dc_gasmix_t *)value)->oxygen = gases[flags][0] / 100.0;
        ((dc_gasmix_t *)value)->helium = gases[flags][1] / 100.0;
        ((dc_gasmix_t *)value)->nitrogen = 1.0 - (gases[flags][0] + gases[flags][1]) / 100.0;
        return DC_STATUS_SUCCESS;
    }
    return DC_STATUS_UNSUPPORTED;
}

/* Each sample row gives time, temperature, pressure and a pending gas change; its depth comes last. */
EXPORT int dc_parser_samples_foreach(dc_parser_t *parser, dc_sample_callback_t callback, void *userdata)
{
    sample_t sample;
    unsigned int o2, he;
    int gaschange = 0, entry;
    char *cursor = parser->data;
    dc_sample_value_t value;
    while ((entry = next_entry(&cursor, &sample, &o2, &he))) {
        if (entry == 2) {
            gaschange = 1;
            continue;
        }
        memset(&value, 0, sizeof(value));
        value.time = sample.time;
        callback(DC_SAMPLE_TIME, value, userdata);
        memset(&value, 0, sizeof(value));
        value.temperature = sample.temperature;
        callback(DC_SAMPLE_TEMPERATURE, value, userdata);
        memset(&value, 0, sizeof(value));
        value.pressure.tank = 0;
        value.pressure.value = sample.pressure;
        callback(DC_SAMPLE_PRESSURE, value, userdata);
        if (gaschange) {
            memset(&value, 0, sizeof(value));
            value.event.type = SAMPLE_EVENT_GASCHANGE2;
            value.event.time = sample.time;
            value.event.value = o2 | (he << 16);
            callback(DC_SAMPLE_EVENT, value, userdata);
            gaschange = 0;
        }
        memset(&value, 0, sizeof(value));
        value.depth = sample.depth;
        callback(DC_SAMPLE_DEPTH, value, userdata);
    }
    return DC_STATUS_SUCCESS;
}
