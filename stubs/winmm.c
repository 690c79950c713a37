/* Stand-in for winmm.dll's MIDI output (a device: no synthesizer). Mono loads it as libwinmm.so.
   Every call appends one line to the file named by MIDIOUT_LOG, so what was played can be read. */
#include <stdint.h>
#include "log.h"

#define MMSYSERR_NOERROR 0
#define MMSYSERR_BADDEVICEID 2
#define MMSYSERR_INVALHANDLE 5

static int device_open;
static uint32_t volume = 0x80008000u;

static int valid(void *h) { return h == &device_open && device_open; }

uint32_t midiOutGetNumDevs(void)
{
    stub_log("MIDIOUT_LOG", "midiOutGetNumDevs 1");
    return 1;
}

/* uDeviceID 0 is the only device; 0xFFFFFFFF (-1) is the mapper, which opens it too. */
uint32_t midiOutOpen(void **phmo, uint32_t uDeviceID, void *callback, void *instance, uint32_t flags)
{
    (void)callback; (void)instance; (void)flags;
    stub_log("MIDIOUT_LOG", "midiOutOpen %d", (int32_t)uDeviceID);
    if (uDeviceID != 0 && uDeviceID != 0xFFFFFFFFu) return MMSYSERR_BADDEVICEID;
    device_open = 1;
    *phmo = &device_open;
    return MMSYSERR_NOERROR;
}

uint32_t midiOutShortMsg(void *hmo, uint32_t msg)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    stub_log("MIDIOUT_LOG", "midiOutShortMsg %08X", msg);
    return MMSYSERR_NOERROR;
}

uint32_t midiOutReset(void *hmo)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    stub_log("MIDIOUT_LOG", "midiOutReset");
    return MMSYSERR_NOERROR;
}

uint32_t midiOutClose(void *hmo)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    device_open = 0;
    stub_log("MIDIOUT_LOG", "midiOutClose");
    return MMSYSERR_NOERROR;
}

uint32_t midiOutGetVolume(void *hmo, uint32_t *pdwVolume)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    *pdwVolume = volume;
    stub_log("MIDIOUT_LOG", "midiOutGetVolume %08X", volume);
    return MMSYSERR_NOERROR;
}

uint32_t midiOutSetVolume(void *hmo, uint32_t dwVolume)
{
    if (!valid(hmo)) return MMSYSERR_INVALHANDLE;
    volume = dwVolume;
    stub_log("MIDIOUT_LOG", "midiOutSetVolume %08X", dwVolume);
    return MMSYSERR_NOERROR;
}
