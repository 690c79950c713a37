/* Stand-in for the display calls of user32.dll and gdi32.dll (the display is a device: no screen
   changes). Mono loads it as libuser32.so; MngDDraw.dll.config points that assembly's gdi32.dll at
   it too, since Mono's global configuration sends gdi32.dll to libgdiplus, which has no
   GetDeviceCaps. It starts in 1024x768, 32 bits, 60 Hz: the mode that the README's Xvfb display
   reports. */
#include <stdint.h>
#include <string.h>

#define DISP_CHANGE_SUCCESSFUL 0
#define DISP_CHANGE_BADMODE (-2)
#define DISP_CHANGE_BADFLAGS (-4)
#define CDS_TEST 2
#define CDS_FULLSCREEN 4
#define ENUM_CURRENT_SETTINGS 0xFFFFFFFFu
#define VREFRESH 116
#define DM_BITSPERPEL 0x40000
#define DM_PELSWIDTH 0x80000
#define DM_PELSHEIGHT 0x100000
#define DM_DISPLAYFREQUENCY 0x400000

typedef struct {
    char dmDeviceName[32];
    uint16_t dmSpecVersion, dmDriverVersion, dmSize, dmDriverExtra;
    uint32_t dmFields;
    int32_t dmPositionX, dmPositionY;
    uint32_t dmDisplayOrientation, dmDisplayFixedOutput;
    int16_t dmColor, dmDuplex, dmYResolution, dmTTOption, dmCollate;
    char dmFormName[32];
    uint16_t dmLogPixels;
    uint32_t dmBitsPerPel, dmPelsWidth, dmPelsHeight, dmDisplayFlags, dmDisplayFrequency;
    uint32_t dmICMMethod, dmICMIntent, dmMediaType, dmDitherType, dmReserved1, dmReserved2, dmPanningWidth, dmPanningHeight;
} DEVMODEA;

typedef struct { uint32_t w, h, bpp, hz; } Mode;

static const Mode modes[] = {
    {640, 480, 8, 60}, {640, 480, 16, 60}, {640, 480, 32, 60},
    {800, 600, 16, 60}, {800, 600, 32, 60}, {800, 600, 32, 75},
    {1024, 768, 8, 60}, {1024, 768, 16, 60}, {1024, 768, 32, 60}, {1024, 768, 32, 75},
    {1280, 1024, 32, 60},
};
#define MODE_COUNT (int)(sizeof(modes) / sizeof(modes[0]))
#define START_MODE 8

static int current = START_MODE;

static void fill(DEVMODEA *dm, const Mode *m)
{
    memset(dm, 0, sizeof(*dm));
    strcpy(dm->dmDeviceName, "StandInDisplay");
    dm->dmSize = sizeof(*dm);
    dm->dmFields = DM_BITSPERPEL | DM_PELSWIDTH | DM_PELSHEIGHT | DM_DISPLAYFREQUENCY;
    dm->dmBitsPerPel = m->bpp;
    dm->dmPelsWidth = m->w;
    dm->dmPelsHeight = m->h;
    dm->dmDisplayFrequency = m->hz;
}

int32_t EnumDisplaySettingsA(const char *device, uint32_t iModeNum, DEVMODEA *dm)
{
    (void)device;
    if (iModeNum == ENUM_CURRENT_SETTINGS) { fill(dm, &modes[current]); return 1; }
    if (iModeNum >= (uint32_t)MODE_COUNT) return 0;
    fill(dm, &modes[iModeNum]);
    return 1;
}

/* A NULL mode goes back to the starting mode; a refresh rate of 0 takes the first rate listed. */
int32_t ChangeDisplaySettingsA(const DEVMODEA *dm, uint32_t flags)
{
    int found = -1;
    if (!dm) found = START_MODE;
    for (int i = 0; dm && i < MODE_COUNT && found < 0; i++)
        if (modes[i].w == dm->dmPelsWidth && modes[i].h == dm->dmPelsHeight && modes[i].bpp == dm->dmBitsPerPel &&
            (dm->dmDisplayFrequency == 0 || modes[i].hz == dm->dmDisplayFrequency))
            found = i;
    if (flags != 0 && flags != CDS_TEST && flags != CDS_FULLSCREEN) return DISP_CHANGE_BADFLAGS;
    if (found < 0) return DISP_CHANGE_BADMODE;
    if (flags != CDS_TEST) current = found;
    return DISP_CHANGE_SUCCESSFUL;
}

static int screen_dc;

void *GetDC(void *hWnd)
{
    (void)hWnd;
    return &screen_dc;
}

int32_t ReleaseDC(void *hWnd, void *hDC)
{
    (void)hWnd;
    return hDC == &screen_dc;
}

/* gdi32: VREFRESH is the current refresh rate; other indices are not kept. */
int32_t GetDeviceCaps(void *hDC, int32_t index)
{
    if (hDC != &screen_dc) return 0;
    return index == VREFRESH ? (int32_t)modes[current].hz : 0;
}
