/* Stand-in for winmm.dll's MIDI output (a device: no synthesizer). Mono loads it as libwinmm.so.
   Every call appends one line to the file named by MIDIOUT_LOG, so what was played can be read. */
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>
#include <stdarg.h>

#define MMSYSERR_NOERROR 0
#define MMSYSERR_BADDEVICEID 2
#define MMSYSERR_INVALHANDLE 5

static int device_open;
static uint32_t volume = 0x80008000u;

static void log_line(const char *fmt, ...)
{
    const char *path = getenv("MIDIOUT_LOG");
    if (!path) return;
    FILE *f = fopen(path, "a");
    if (!f) return;
    va_list ap;
    va_start(ap, fmt);
    vfprintf(f, fmt, ap);
    va_end(ap);
    fputc('\n', f);
    fclose(f);
}

static int valid(void *h) { return h == &device_open && device_open; }

uint32_t midiOutGetNumDevs(void)
{
    log_line("midiOutGetNumDevs 1");
    return 1;
}

/* uDeviceID 0 is the only device; 0xFFFFFFFF (-1) is the mapper, which opens it too. */
uint32_t midiOutOpen(void **phmo, uint32_t uDeviceID, void *callback, void *instance, uint32_t flags)
{
    (void)callback; (void)instance; (void)flags;
    log_line("midiOutOpen %d", (int32_t)uDeviceID);
    if (uDeviceID != 0 && uDeviceID != 0xFFFFFFFFu) return MMSYSERR_BADDEVICEID;
    device_open = 1;
    *phmo = &device_open;
    return MMSYSERR_NOERROR;
}

uint32_t midiOutShortMsg(void *hmo, uint32_t msg)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    log_line("midiOutShortMsg %08X", msg);
    return MMSYSERR_NOERROR;
}

uint32_t midiOutReset(void *hmo)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    log_line("midiOutReset");
    return MMSYSERR_NOERROR;
}

uint32_t midiOutClose(void *hmo)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    device_open = 0;
    log_line("midiOutClose");
    return MMSYSERR_NOERROR;
}

uint32_t midiOutGetVolume(void *hmo, uint32_t *pdwVolume)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    *pdwVolume = volume;
    log_line("midiOutGetVolume %08X", volume);
    return MMSYSERR_NOERROR;
}

uint32_t midiOutSetVolume(void *hmo, uint32_t dwVolume)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    volume = dwVolume;
    log_line("midiOutSetVolume %08X", dwVolume);
    return MMSYSERR_NOERROR;
}
