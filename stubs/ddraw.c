/* Stand-in for ddraw.dll (a renderer and a display device: nothing reaches a screen). Mono loads
   it as libddraw.so. DirectDrawCreateEx gives an IDirectDraw7 with a few display modes; surfaces
   are 32-bit pixels in memory, with Blt (stretching, source and destination colour keys, colour
   fill, mirroring), BltFast, Lock, Flip of the primary with its back buffer, and GetDC giving a
   GDI+ graphics over the pixels, which Mono's Graphics.FromHdc clones. The primary is shown by
   writing it as a PNG file, named by DDRAW_PRIMARY, after each Flip and each blit onto it; each
   Blt, BltFast and Flip is a line in the file named by DDRAW_LOG. Slots are numbered as API.vb
   declares them, after the three IUnknown slots; the others answer "not implemented". */
#include <stdlib.h>
#include <time.h>
#include "com.h"
#include "log.h"

#define DD_OK 0
#define DDERR_INVALIDPARAMS ((int32_t)0x80070057)
#define DDERR_INVALIDMODE ((int32_t)0x88760078)
#define DDERR_INVALIDRECT ((int32_t)0x88760096)
#define DDERR_NOCOOPERATIVELEVELSET ((int32_t)0x887600D4)
#define DDERR_NOCOLORKEY ((int32_t)0x887600D7)
#define DDERR_NOTFOUND ((int32_t)0x887600FF)
#define DDERR_OUTOFVIDEOMEMORY ((int32_t)0x8876017C)
#define DDERR_SURFACEBUSY ((int32_t)0x887601AE)
#define DDERR_VERTICALBLANKINPROGRESS ((int32_t)0x88760219)
#define DDERR_PRIMARYSURFACEALREADYEXISTS ((int32_t)0x88760234)
#define DDERR_NOCLIPPERATTACHED ((int32_t)0x88760238)
#define DDERR_NOPALETTEATTACHED ((int32_t)0x8876023C)
#define DDERR_BLTFASTCANTCLIP ((int32_t)0x8876023E)
#define DDERR_NOTFLIPPABLE ((int32_t)0x88760246)
#define DDERR_NOTLOCKED ((int32_t)0x88760248)
#define DDERR_CANTCREATEDC ((int32_t)0x88760249)
#define DDERR_NODC ((int32_t)0x8876024A)

#define DDSCL_FULLSCREEN 0x1
#define DDSCL_NORMAL 0x8
#define DDSCL_EXCLUSIVE 0x10
#define DDSD_CAPS 0x1
#define DDSD_HEIGHT 0x2
#define DDSD_WIDTH 0x4
#define DDSD_PITCH 0x8
#define DDSD_BACKBUFFERCOUNT 0x20
#define DDSD_LPSURFACE 0x800
#define DDSD_PIXELFORMAT 0x1000
#define DDSD_REFRESHRATE 0x40000
#define DDSCAPS_BACKBUFFER 0x4
#define DDSCAPS_COMPLEX 0x8
#define DDSCAPS_FLIP 0x10
#define DDSCAPS_FRONTBUFFER 0x20
#define DDSCAPS_OFFSCREENPLAIN 0x40
#define DDSCAPS_PRIMARYSURFACE 0x200
#define DDSCAPS_SYSTEMMEMORY 0x800
#define DDSCAPS_VIDEOMEMORY 0x4000
#define DDSCAPS_VISIBLE 0x8000
#define DDSCAPS_LOCALVIDMEM 0x10000000
#define DDPF_RGB 0x40
#define DDPF_PALETTEINDEXED8 0x20
#define DDEDM_REFRESHRATES 0x1
#define DDENUMSURFACES_ALL 0x1
#define DDENUMSURFACES_DOESEXIST 0x10
#define DDENUMRET_CANCEL 0
#define DDBLT_COLORFILL 0x400
#define DDBLT_DDFX 0x800
#define DDBLT_KEYDEST 0x2000
#define DDBLT_KEYSRC 0x8000
#define DDBLTFAST_SRCCOLORKEY 0x1
#define DDBLTFAST_DESTCOLORKEY 0x2
#define DDBLTFX_MIRRORLEFTRIGHT 0x2
#define DDBLTFX_MIRRORUPDOWN 0x4
#define DDCKEY_DESTBLT 0x2
#define DDCKEY_SRCBLT 0x8
#define DDPCAPS_4BIT 0x1
#define DDPCAPS_8BIT 0x4
#define DDPCAPS_1BIT 0x100
#define DDPCAPS_2BIT 0x200
#define DDCAPS_BLT 0x40
#define DDCAPS_BLTSTRETCH 0x200
#define DDCAPS_COLORKEY 0x400000
#define DDCAPS_BLTCOLORFILL 0x4000000
#define DDCKEYCAPS_DESTBLT 0x2
#define DDCKEYCAPS_SRCBLT 0x200
#define DDFXCAPS_BLTMIRRORLEFTRIGHT 0x40
#define DDFXCAPS_BLTMIRRORUPDOWN 0x80
#define DDFXCAPS_BLTSTRETCHX 0x4000
#define DDFXCAPS_BLTSTRETCHY 0x10000
#define VIDEO_MEMORY (16u << 20)
#define KEY_MASK 0xFFFFFFu

static const GUID IID_IDirectDraw7 = {0x15E65EC0, 0x3B9C, 0x11D2, {0xB9, 0x2F, 0x00, 0x60, 0x97, 0x97, 0xEA, 0x5B}};
static const GUID IID_IDirectDrawSurface7 = {0x06675A80, 0x3B9B, 0x11D2, {0xB9, 0x2F, 0x00, 0x60, 0x97, 0x97, 0xEA, 0x5B}};
static const GUID IID_IDirectDrawPalette = {0x6C14DB84, 0xA733, 0x11CE, {0xA5, 0x21, 0x00, 0x20, 0xAF, 0x0B, 0xE5, 0x60}};
static const GUID IID_IDirectDrawClipper = {0x6C14DB85, 0xA733, 0x11CE, {0xA5, 0x21, 0x00, 0x20, 0xAF, 0x0B, 0xE5, 0x60}};
static const GUID CLSID_PngEncoder = {0x557CF406, 0x1A04, 0x11D3, {0x9A, 0x73, 0x00, 0x00, 0xF8, 0x1E, 0xF3, 0x2E}};
static const GUID *const dd_iids[] = {&IID_IDirectDraw7, 0};
static const GUID *const surface_iids[] = {&IID_IDirectDrawSurface7, 0};
static const GUID *const palette_iids[] = {&IID_IDirectDrawPalette, 0};
static const GUID *const clipper_iids[] = {&IID_IDirectDrawClipper, 0};

typedef struct { int32_t Left, Top, Right, Bottom; } RECT;
typedef struct { uint32_t lo, hi; } DDCOLORKEY;
typedef struct { uint32_t dwSize, dwFlags, dwFourCC, dwRGBBitCount, dwRBitMask, dwGBitMask, dwBBitMask, dwRGBAlphaBitMask; } DDPIXELFORMAT;
typedef struct { uint32_t dwCaps, dwCaps2, dwCaps3, dwCaps4; } DDSCAPS2;
typedef struct {
    uint32_t dwSize, dwFlags, dwHeight, dwWidth;
    int32_t lPitch;
    uint32_t dwBackBufferCount, dwRefreshRate, dwAlphaBitDepth, dwReserved;
    void *lpSurface;
    DDCOLORKEY ckDestOverlay, ckDestBlt, ckSrcOverlay, ckSrcBlt;
    DDPIXELFORMAT ddpfPixelFormat;
    DDSCAPS2 ddsCaps;
    uint32_t dwTextureStage;
} DDSURFACEDESC2;
/* Native DDBLTFX; lpDDSPattern shares its place with dwFillColor. */
typedef struct {
    uint32_t dwSize, dwDDFX, dwROP, dwDDROP, dwRotationAngle, dwZBufferOpCode, dwZBufferLow, dwZBufferHigh,
        dwZBufferBaseDest, dwZDestConstBitDepth;
    void *lpDDSZBufferDest;
    uint32_t dwZSrcConstBitDepth;
    void *lpDDSZBufferSrc;
    uint32_t dwAlphaEdgeBlendBitDepth, dwAlphaEdgeBlend, dwReserved, dwAlphaDestConstBitDepth;
    void *lpDDSAlphaDest;
    uint32_t dwAlphaSrcConstBitDepth;
    void *lpDDSAlphaSrc;
    void *lpDDSPattern;
    DDCOLORKEY ddckDestColorkey, ddckSrcColorkey;
} DDBLTFX;
typedef struct { uint8_t r, g, b, flags; } PALETTEENTRY;
/* DDCAPS of DirectDraw 7, as 95 DWORDs; these are the indices the stand-in fills. */
enum { CAPS_SIZE = 0, CAPS_CAPS = 1, CAPS_CKEYCAPS = 3, CAPS_FXCAPS = 4, CAPS_PALCAPS = 6, CAPS_VIDMEMTOTAL = 15,
       CAPS_VIDMEMFREE = 16, CAPS_DDSCAPS = 91, CAPS_DWORDS = 95 };

typedef struct { uint32_t w, h, bpp, hz; } Mode;
static const Mode modes[] = {
    {640, 480, 8, 60}, {640, 480, 16, 60}, {640, 480, 32, 60}, {800, 600, 16, 60}, {800, 600, 16, 75},
    {800, 600, 32, 60}, {800, 600, 32, 75}, {1024, 768, 8, 60}, {1024, 768, 16, 60}, {1024, 768, 32, 60},
};
#define MODE_COUNT (int)(sizeof(modes) / sizeof(modes[0]))
#define DESKTOP_MODE 9

typedef struct Surface Surface;
typedef struct { ComObject com; uint32_t caps; int count; PALETTEENTRY entries[256]; } Palette;
typedef struct { ComObject com; void *hwnd; } Clipper;
typedef struct {
    ComObject com;
    uint32_t coop;
    void *hwnd;
    int mode;
    Surface *surfaces;
} DDraw;
struct Surface {
    ComObject com;
    DDraw *dd;
    Surface *next, *back;
    uint32_t w, h, caps;
    uint32_t *pixels;
    int locked;
    void *gp_bitmap, *gp_graphics;
    uint32_t key_set;
    DDCOLORKEY src_key, dest_key;
    Palette *palette;
    Clipper *clipper;
};

static void *dd_vtbl[30], *surface_vtbl[49], *palette_vtbl[7], *clipper_vtbl[9];

/* libgdiplus, for the DC of a surface and the PNG of the primary. */
typedef struct { uint32_t version; void *callback; int32_t no_thread, no_codecs; } GdiplusStartupInput;
int GdiplusStartup(uintptr_t *token, const GdiplusStartupInput *input, void *output);
int GdipCreateBitmapFromScan0(int w, int h, int stride, int format, void *scan0, void **bitmap);
int GdipGetImageGraphicsContext(void *image, void **graphics);
int GdipDeleteGraphics(void *graphics);
int GdipDisposeImage(void *image);
int GdipSaveImageToFile(void *image, const uint16_t *file, const GUID *encoder, const void *params);
#define PixelFormat32bppRGB 0x22009

static void gdiplus_start(void)
{
    static uintptr_t token;
    if (token) return;
    GdiplusStartupInput in = {1, 0, 0, 0};
    GdiplusStartup(&token, &in, 0);
}

static void show_primary(Surface *s)
{
    const char *path = getenv("DDRAW_PRIMARY");
    if (!(s->caps & DDSCAPS_PRIMARYSURFACE) || !path) return;
    uint16_t wide[4096];
    size_t n = 0;
    for (; path[n] && n < 4095; n++) wide[n] = (uint8_t)path[n];
    wide[n] = 0;
    /* The image is opaque whatever the unused top byte of each pixel holds. */
    size_t count = (size_t)s->w * s->h;
    uint32_t *opaque = malloc(count * 4);
    for (size_t i = 0; i < count; i++) opaque[i] = s->pixels[i] | 0xFF000000u;
    void *bmp = 0;
    gdiplus_start();
    if (GdipCreateBitmapFromScan0((int)s->w, (int)s->h, (int)s->w * 4, PixelFormat32bppRGB, opaque, &bmp) == 0) {
        GdipSaveImageToFile(bmp, wide, &CLSID_PngEncoder, 0);
        GdipDisposeImage(bmp);
    }
    free(opaque);
}

static void pixel_format(DDPIXELFORMAT *pf, uint32_t bpp)
{
    memset(pf, 0, sizeof(*pf));
    pf->dwSize = sizeof(*pf);
    pf->dwRGBBitCount = bpp;
    if (bpp == 8) {
        pf->dwFlags = DDPF_RGB | DDPF_PALETTEINDEXED8;
    } else if (bpp == 16) {
        pf->dwFlags = DDPF_RGB;
        pf->dwRBitMask = 0xF800; pf->dwGBitMask = 0x07E0; pf->dwBBitMask = 0x001F;
    } else {
        pf->dwFlags = DDPF_RGB;
        pf->dwRBitMask = 0xFF0000; pf->dwGBitMask = 0xFF00; pf->dwBBitMask = 0xFF;
    }
}

static uint32_t video_memory_used(DDraw *dd)
{
    uint32_t used = 0;
    for (Surface *s = dd->surfaces; s; s = s->next)
        if (s->caps & DDSCAPS_VIDEOMEMORY) used += s->w * s->h * 4;
    return used;
}

static void describe(Surface *s, DDSURFACEDESC2 *d)
{
    uint32_t size = d->dwSize;
    memset(d, 0, sizeof(*d));
    d->dwSize = size;
    d->dwFlags = DDSD_CAPS | DDSD_HEIGHT | DDSD_WIDTH | DDSD_PITCH | DDSD_PIXELFORMAT;
    d->dwWidth = s->w;
    d->dwHeight = s->h;
    d->lPitch = (int32_t)s->w * 4;
    if (s->back) { d->dwFlags |= DDSD_BACKBUFFERCOUNT; d->dwBackBufferCount = 1; }
    if (s->key_set & DDCKEY_SRCBLT) d->ckSrcBlt = s->src_key;
    if (s->key_set & DDCKEY_DESTBLT) d->ckDestBlt = s->dest_key;
    pixel_format(&d->ddpfPixelFormat, 32);
    d->ddsCaps.dwCaps = s->caps;
}

/* A rectangle of all zeros, as a Nothing RECT arrives, stands for the whole surface. */
static RECT whole_or(const RECT *r, Surface *s)
{
    RECT all = {0, 0, (int32_t)s->w, (int32_t)s->h};
    if (!r || (r->Left == 0 && r->Top == 0 && r->Right == 0 && r->Bottom == 0)) return all;
    return *r;
}

static int inside(const RECT *r, Surface *s)
{
    return r->Left >= 0 && r->Top >= 0 && r->Right <= (int32_t)s->w && r->Bottom <= (int32_t)s->h &&
           r->Left < r->Right && r->Top < r->Bottom;
}

/* ---- palette and clipper ---- */

static void destroy_plain(ComObject *o) { free(o); }

static int32_t palette_GetCaps(Palette *p, uint32_t *caps) { *caps = p->caps; return DD_OK; }

static int32_t palette_GetEntries(Palette *p, uint32_t flags, uint32_t base, uint32_t count, PALETTEENTRY *out)
{
    (void)flags;
    if (!out || base + count > (uint32_t)p->count) return DDERR_INVALIDPARAMS;
    memcpy(out, p->entries + base, count * sizeof(PALETTEENTRY));
    return DD_OK;
}

static int32_t palette_SetEntries(Palette *p, uint32_t flags, uint32_t first, uint32_t count, const PALETTEENTRY *in)
{
    (void)flags;
    if (!in || first + count > (uint32_t)p->count) return DDERR_INVALIDPARAMS;
    memcpy(p->entries + first, in, count * sizeof(PALETTEENTRY));
    return DD_OK;
}

static int32_t clipper_GetHWnd(Clipper *c, void **hwnd) { *hwnd = c->hwnd; return DD_OK; }
static int32_t clipper_SetHWnd(Clipper *c, uint32_t flags, void *hwnd) { (void)flags; c->hwnd = hwnd; return DD_OK; }

/* ---- surface ---- */

static void surface_destroy(ComObject *o)
{
    Surface *s = (Surface *)o;
    for (Surface **p = &s->dd->surfaces; *p; p = &(*p)->next)
        if (*p == s) { *p = s->next; break; }
    if (s->gp_graphics) GdipDeleteGraphics(s->gp_graphics);
    if (s->gp_bitmap) GdipDisposeImage(s->gp_bitmap);
    if (s->back) com_Release(&s->back->com);
    if (s->palette) com_Release(&s->palette->com);
    if (s->clipper) com_Release(&s->clipper->com);
    com_Release(&s->dd->com);
    free(s->pixels);
    free(s);
}

static Surface *surface_new(DDraw *dd, uint32_t w, uint32_t h, uint32_t caps)
{
    Surface *s = calloc(1, sizeof(Surface));
    com_init(&s->com, surface_vtbl, surface_iids, surface_destroy);
    s->dd = dd;
    com_AddRef(&dd->com);
    s->w = w;
    s->h = h;
    s->caps = caps;
    s->pixels = calloc((size_t)w * h, 4);
    s->next = dd->surfaces;
    dd->surfaces = s;
    return s;
}

static int busy(Surface *s) { return s->locked || s->gp_graphics; }

/* Copies src (or fills, when src is NULL) into dst of s, stretched to fit, nearest pixel. */
static void blit(Surface *s, RECT d, Surface *src, RECT r, uint32_t fill, uint32_t fx, uint32_t flags)
{
    int dw = d.Right - d.Left, dh = d.Bottom - d.Top, sw = r.Right - r.Left, sh = r.Bottom - r.Top;
    uint32_t *copy = 0;
    if (src) { /* the source rows first, so a blit within one surface reads what was there */
        copy = malloc((size_t)sw * sh * 4);
        for (int y = 0; y < sh; y++) memcpy(copy + y * sw, src->pixels + (r.Top + y) * src->w + r.Left, (size_t)sw * 4);
    }
    for (int y = 0; y < dh; y++) {
        int sy = y * sh / dh;
        if (fx & DDBLTFX_MIRRORUPDOWN) sy = sh - 1 - sy;
        uint32_t *row = s->pixels + (d.Top + y) * s->w + d.Left;
        for (int x = 0; x < dw; x++) {
            uint32_t p = fill;
            if (copy) {
                int sx = x * sw / dw;
                if (fx & DDBLTFX_MIRRORLEFTRIGHT) sx = sw - 1 - sx;
                p = copy[sy * sw + sx];
                if ((flags & DDBLT_KEYSRC) && (p & KEY_MASK) >= (src->src_key.lo & KEY_MASK) &&
                    (p & KEY_MASK) <= (src->src_key.hi & KEY_MASK))
                    continue;
            }
            if ((flags & DDBLT_KEYDEST) && ((row[x] & KEY_MASK) < (s->dest_key.lo & KEY_MASK) ||
                                            (row[x] & KEY_MASK) > (s->dest_key.hi & KEY_MASK)))
                continue;
            row[x] = p;
        }
    }
    free(copy);
}

static int32_t check_keys(Surface *s, Surface *src, uint32_t flags)
{
    if ((flags & DDBLT_KEYSRC) && !(src && (src->key_set & DDCKEY_SRCBLT))) return DDERR_NOCOLORKEY;
    if ((flags & DDBLT_KEYDEST) && !(s->key_set & DDCKEY_DESTBLT)) return DDERR_NOCOLORKEY;
    return DD_OK;
}

/* slot 5 */
static int32_t surface_Blt(Surface *s, const RECT *dst, Surface *src, const RECT *srcRect, uint32_t flags, const DDBLTFX *fx)
{
    RECT d = whole_or(dst, s);
    stub_log("DDRAW_LOG", "Blt %d,%d,%d,%d", d.Left, d.Top, d.Right, d.Bottom);
    if (busy(s) || (src && busy(src))) return DDERR_SURFACEBUSY;
    if (!(flags & DDBLT_COLORFILL) && !src) return DDERR_INVALIDPARAMS;
    if ((flags & (DDBLT_COLORFILL | DDBLT_DDFX)) && !fx) return DDERR_INVALIDPARAMS;
    int32_t hr = check_keys(s, (flags & DDBLT_COLORFILL) ? 0 : src, flags);
    if (hr) return hr;
    RECT r = {0, 0, 1, 1};
    if (!(flags & DDBLT_COLORFILL)) {
        r = whole_or(srcRect, src);
        if (!inside(&r, src)) return DDERR_INVALIDRECT;
    }
    if (d.Left >= d.Right || d.Top >= d.Bottom) return DDERR_INVALIDRECT;
    if (!inside(&d, s)) {
        if (!s->clipper) return DDERR_INVALIDRECT;
        /* A clipper trims the destination to the surface and the source in proportion. */
        int dw = d.Right - d.Left, dh = d.Bottom - d.Top, sw = r.Right - r.Left, sh = r.Bottom - r.Top;
        RECT c = {d.Left < 0 ? 0 : d.Left, d.Top < 0 ? 0 : d.Top, d.Right > (int32_t)s->w ? (int32_t)s->w : d.Right,
                  d.Bottom > (int32_t)s->h ? (int32_t)s->h : d.Bottom};
        if (c.Left >= c.Right || c.Top >= c.Bottom) return DD_OK;
        RECT t = {r.Left + (c.Left - d.Left) * sw / dw, r.Top + (c.Top - d.Top) * sh / dh,
                  r.Right - (d.Right - c.Right) * sw / dw, r.Bottom - (d.Bottom - c.Bottom) * sh / dh};
        if (t.Left >= t.Right || t.Top >= t.Bottom) return DD_OK;
        d = c;
        if (!(flags & DDBLT_COLORFILL)) r = t;
    }
    if (flags & DDBLT_COLORFILL)
        blit(s, d, 0, r, (uint32_t)(uintptr_t)fx->lpDDSPattern, 0, flags & DDBLT_KEYDEST);
    else
        blit(s, d, src, r, 0, (flags & DDBLT_DDFX) ? fx->dwDDFX : 0, flags);
    show_primary(s);
    return DD_OK;
}

/* slot 7: no stretching, and refused while a clipper is attached, as BltFast does not clip. */
static int32_t surface_BltFast(Surface *s, uint32_t x, uint32_t y, Surface *src, const RECT *srcRect, uint32_t trans)
{
    stub_log("DDRAW_LOG", "BltFast %d,%d", (int32_t)x, (int32_t)y);
    if (!src) return DDERR_INVALIDPARAMS;
    if (s->clipper) return DDERR_BLTFASTCANTCLIP;
    if (busy(s) || busy(src)) return DDERR_SURFACEBUSY;
    uint32_t flags = ((trans & DDBLTFAST_SRCCOLORKEY) ? DDBLT_KEYSRC : 0) | ((trans & DDBLTFAST_DESTCOLORKEY) ? DDBLT_KEYDEST : 0);
    int32_t hr = check_keys(s, src, flags);
    if (hr) return hr;
    RECT r = whole_or(srcRect, src);
    RECT d = {(int32_t)x, (int32_t)y, (int32_t)x + r.Right - r.Left, (int32_t)y + r.Bottom - r.Top};
    if (!inside(&r, src) || !inside(&d, s)) return DDERR_INVALIDRECT;
    blit(s, d, src, r, 0, 0, flags);
    show_primary(s);
    return DD_OK;
}

/* slot 11 */
static int32_t surface_Flip(Surface *s, Surface *target, uint32_t flags)
{
    (void)flags;
    stub_log("DDRAW_LOG", "Flip");
    if (!s->back || (target && target != s->back)) return DDERR_NOTFLIPPABLE;
    if (busy(s) || busy(s->back)) return DDERR_SURFACEBUSY;
    uint32_t *p = s->pixels;
    s->pixels = s->back->pixels;
    s->back->pixels = p;
    show_primary(s);
    return DD_OK;
}

/* slot 12 */
static int32_t surface_GetAttachedSurface(Surface *s, const DDSCAPS2 *caps, Surface **out)
{
    if (!out || !caps) return DDERR_INVALIDPARAMS;
    if (!s->back || (caps->dwCaps & ~s->back->caps)) return DDERR_NOTFOUND;
    com_AddRef(&s->back->com);
    *out = s->back;
    return DD_OK;
}

static int32_t surface_Ok(void) { return DD_OK; }

/* slot 14: the wrapper passes a DDSCAPS, so only dwCaps is written. */
static int32_t surface_GetCaps(Surface *s, uint32_t *caps) { *caps = s->caps; return DD_OK; }

static int32_t attached(ComObject *o, void **out, int32_t none)
{
    if (!out) return DDERR_INVALIDPARAMS;
    *out = o;
    if (!o) return none;
    com_AddRef(o);
    return DD_OK;
}

static int32_t surface_GetClipper(Surface *s, void **out) { return attached(s->clipper ? &s->clipper->com : 0, out, DDERR_NOCLIPPERATTACHED); }
static int32_t surface_GetPalette(Surface *s, void **out) { return attached(s->palette ? &s->palette->com : 0, out, DDERR_NOPALETTEATTACHED); }

/* slot 16 */
static int32_t surface_GetColorKey(Surface *s, uint32_t flag, DDCOLORKEY *key)
{
    if (!key || (flag != DDCKEY_SRCBLT && flag != DDCKEY_DESTBLT)) return DDERR_INVALIDPARAMS;
    if (!(s->key_set & flag)) return DDERR_NOCOLORKEY;
    *key = flag == DDCKEY_SRCBLT ? s->src_key : s->dest_key;
    return DD_OK;
}

/* slot 29: a NULL key takes the key away. */
static int32_t surface_SetColorKey(Surface *s, uint32_t flag, const DDCOLORKEY *key)
{
    if (flag != DDCKEY_SRCBLT && flag != DDCKEY_DESTBLT) return DDERR_INVALIDPARAMS;
    if (!key) { s->key_set &= ~flag; return DD_OK; }
    if (flag == DDCKEY_SRCBLT) s->src_key = *key; else s->dest_key = *key;
    s->key_set |= flag;
    return DD_OK;
}

/* slot 17 */
static int32_t surface_GetDC(Surface *s, void **hdc)
{
    if (!hdc) return DDERR_INVALIDPARAMS;
    if (busy(s)) return DDERR_SURFACEBUSY;
    gdiplus_start();
    if (GdipCreateBitmapFromScan0((int)s->w, (int)s->h, (int)s->w * 4, PixelFormat32bppRGB, s->pixels, &s->gp_bitmap) != 0)
        return DDERR_CANTCREATEDC;
    if (GdipGetImageGraphicsContext(s->gp_bitmap, &s->gp_graphics) != 0) {
        GdipDisposeImage(s->gp_bitmap);
        s->gp_bitmap = 0;
        return DDERR_CANTCREATEDC;
    }
    *hdc = s->gp_graphics;
    return DD_OK;
}

/* slot 26 */
static int32_t surface_ReleaseDC(Surface *s, void *hdc)
{
    if (!s->gp_graphics || hdc != s->gp_graphics) return DDERR_NODC;
    GdipDeleteGraphics(s->gp_graphics);
    GdipDisposeImage(s->gp_bitmap);
    s->gp_graphics = s->gp_bitmap = 0;
    return DD_OK;
}

/* slot 21 */
static int32_t surface_GetPixelFormat(Surface *s, DDPIXELFORMAT *pf)
{
    (void)s;
    if (!pf) return DDERR_INVALIDPARAMS;
    pixel_format(pf, 32);
    return DD_OK;
}

/* slot 22 */
static int32_t surface_GetSurfaceDesc(Surface *s, DDSURFACEDESC2 *d)
{
    if (!d || d->dwSize != sizeof(DDSURFACEDESC2)) return DDERR_INVALIDPARAMS;
    describe(s, d);
    return DD_OK;
}

/* slot 25 */
static int32_t surface_Lock(Surface *s, const RECT *rect, DDSURFACEDESC2 *d, uint32_t flags, void *event)
{
    (void)flags;
    if (!d || d->dwSize != sizeof(DDSURFACEDESC2) || event) return DDERR_INVALIDPARAMS;
    if (busy(s)) return DDERR_SURFACEBUSY;
    RECT r = whole_or(rect, s);
    if (!inside(&r, s)) return DDERR_INVALIDRECT;
    describe(s, d);
    d->dwFlags |= DDSD_LPSURFACE;
    d->lpSurface = s->pixels + r.Top * s->w + r.Left;
    s->locked = 1;
    return DD_OK;
}

/* slot 32 */
static int32_t surface_Unlock(Surface *s, void *rect)
{
    (void)rect;
    if (!s->locked) return DDERR_NOTLOCKED;
    s->locked = 0;
    return DD_OK;
}

static int32_t surface_SetClipper(Surface *s, Clipper *c)
{
    if (c) com_AddRef(&c->com);
    if (s->clipper) com_Release(&s->clipper->com);
    s->clipper = c;
    return DD_OK;
}

static int32_t surface_SetPalette(Surface *s, Palette *p)
{
    if (p) com_AddRef(&p->com);
    if (s->palette) com_Release(&s->palette->com);
    s->palette = p;
    return DD_OK;
}

/* slot 36 */
static int32_t surface_GetDDInterface(Surface *s, void **out) { return attached(&s->dd->com, out, DD_OK); }

/* ---- IDirectDraw7 ---- */

static void dd_destroy(ComObject *o) { free(o); }

static int32_t dd_SetCooperativeLevel(DDraw *dd, void *hwnd, uint32_t flags)
{
    int normal = (flags & DDSCL_NORMAL) != 0, exclusive = (flags & DDSCL_EXCLUSIVE) != 0;
    if (normal == exclusive || (exclusive && (!(flags & DDSCL_FULLSCREEN) || !hwnd))) return DDERR_INVALIDPARAMS;
    dd->coop = flags;
    dd->hwnd = hwnd;
    return DD_OK;
}

static int32_t dd_CreateClipper(DDraw *dd, uint32_t flags, Clipper **out, void *outer)
{
    (void)dd; (void)flags;
    if (!out || outer) return DDERR_INVALIDPARAMS;
    Clipper *c = calloc(1, sizeof(Clipper));
    com_init(&c->com, clipper_vtbl, clipper_iids, destroy_plain);
    *out = c;
    return DD_OK;
}

static int32_t dd_CreatePalette(DDraw *dd, uint32_t caps, const PALETTEENTRY *entries, Palette **out, void *outer)
{
    (void)dd;
    int count = (caps & DDPCAPS_8BIT) ? 256 : (caps & DDPCAPS_4BIT) ? 16 : (caps & DDPCAPS_2BIT) ? 4 : (caps & DDPCAPS_1BIT) ? 2 : 0;
    if (!out || outer || !entries || !count) return DDERR_INVALIDPARAMS;
    Palette *p = calloc(1, sizeof(Palette));
    com_init(&p->com, palette_vtbl, palette_iids, destroy_plain);
    p->caps = caps;
    p->count = count;
    memcpy(p->entries, entries, count * sizeof(PALETTEENTRY));
    *out = p;
    return DD_OK;
}

/* A primary takes the display mode's size; with BACKBUFFERCOUNT, FLIP and COMPLEX it gets one
   back buffer. Other surfaces need a width and a height. */
static int32_t dd_CreateSurface(DDraw *dd, const DDSURFACEDESC2 *d, Surface **out, void *outer)
{
    if (!out || outer || !d || d->dwSize != sizeof(DDSURFACEDESC2) || !(d->dwFlags & DDSD_CAPS)) return DDERR_INVALIDPARAMS;
    if (!dd->coop) return DDERR_NOCOOPERATIVELEVELSET;
    uint32_t caps = d->ddsCaps.dwCaps, w, h;
    int chain = 0;
    if (caps & DDSCAPS_PRIMARYSURFACE) {
        for (Surface *s = dd->surfaces; s; s = s->next)
            if (s->caps & DDSCAPS_PRIMARYSURFACE) return DDERR_PRIMARYSURFACEALREADYEXISTS;
        w = modes[dd->mode].w;
        h = modes[dd->mode].h;
        chain = (d->dwFlags & DDSD_BACKBUFFERCOUNT) && d->dwBackBufferCount > 0;
        if (chain && (caps & (DDSCAPS_FLIP | DDSCAPS_COMPLEX)) != (DDSCAPS_FLIP | DDSCAPS_COMPLEX)) return DDERR_INVALIDPARAMS;
        caps |= DDSCAPS_VISIBLE | (chain ? DDSCAPS_FRONTBUFFER : 0);
    } else {
        if ((d->dwFlags & (DDSD_WIDTH | DDSD_HEIGHT)) != (DDSD_WIDTH | DDSD_HEIGHT) || !d->dwWidth || !d->dwHeight)
            return DDERR_INVALIDPARAMS;
        w = d->dwWidth;
        h = d->dwHeight;
    }
    if (!(caps & DDSCAPS_SYSTEMMEMORY)) {
        caps |= DDSCAPS_VIDEOMEMORY | DDSCAPS_LOCALVIDMEM;
        if (video_memory_used(dd) + w * h * 4 * (chain ? 2 : 1) > VIDEO_MEMORY) return DDERR_OUTOFVIDEOMEMORY;
    }
    Surface *s = surface_new(dd, w, h, caps);
    if (chain) s->back = surface_new(dd, w, h, (caps & ~(DDSCAPS_PRIMARYSURFACE | DDSCAPS_VISIBLE | DDSCAPS_FRONTBUFFER)) | DDSCAPS_BACKBUFFER);
    *out = s;
    return DD_OK;
}

typedef int32_t (*EnumModesCallback)(DDSURFACEDESC2 *, void *);
typedef int32_t (*EnumSurfacesCallback)(Surface *, DDSURFACEDESC2 *, void *);

static void mode_desc(DDSURFACEDESC2 *d, const Mode *m, uint32_t hz)
{
    memset(d, 0, sizeof(*d));
    d->dwSize = sizeof(*d);
    d->dwFlags = DDSD_HEIGHT | DDSD_WIDTH | DDSD_PITCH | DDSD_PIXELFORMAT | DDSD_REFRESHRATE;
    d->dwWidth = m->w;
    d->dwHeight = m->h;
    d->lPitch = (int32_t)(m->w * m->bpp / 8);
    d->dwRefreshRate = hz;
    pixel_format(&d->ddpfPixelFormat, m->bpp);
}

/* Without DDEDM_REFRESHRATES a size and depth is listed once, with a rate of 0. */
static int32_t dd_EnumDisplayModes(DDraw *dd, uint32_t flags, void *filter, void *context, EnumModesCallback cb)
{
    (void)dd; (void)filter;
    if (!cb) return DDERR_INVALIDPARAMS;
    for (int i = 0; i < MODE_COUNT; i++) {
        int seen = 0;
        for (int j = 0; j < i && !(flags & DDEDM_REFRESHRATES); j++)
            seen |= modes[j].w == modes[i].w && modes[j].h == modes[i].h && modes[j].bpp == modes[i].bpp;
        if (seen) continue;
        DDSURFACEDESC2 d;
        mode_desc(&d, &modes[i], (flags & DDEDM_REFRESHRATES) ? modes[i].hz : 0);
        if (cb(&d, context) == DDENUMRET_CANCEL) break;
    }
    return DD_OK;
}

static int32_t dd_EnumSurfaces(DDraw *dd, uint32_t flags, void *filter, void *context, EnumSurfacesCallback cb)
{
    (void)filter;
    if (!cb || !(flags & DDENUMSURFACES_ALL) || !(flags & DDENUMSURFACES_DOESEXIST)) return DDERR_INVALIDPARAMS;
    for (Surface *s = dd->surfaces; s; s = s->next) {
        DDSURFACEDESC2 d;
        d.dwSize = sizeof(d);
        describe(s, &d);
        if (cb(s, &d, context) == DDENUMRET_CANCEL) break;
    }
    return DD_OK;
}

static int32_t dd_GetCaps(DDraw *dd, uint32_t *driver, uint32_t *hel)
{
    uint32_t *both[2] = {driver, hel};
    for (int i = 0; i < 2; i++) {
        uint32_t *c = both[i];
        if (!c) continue;
        if (c[CAPS_SIZE] != CAPS_DWORDS * 4) return DDERR_INVALIDPARAMS;
        memset(c + 1, 0, (CAPS_DWORDS - 1) * 4);
        c[CAPS_CAPS] = DDCAPS_BLT | DDCAPS_BLTSTRETCH | DDCAPS_COLORKEY | DDCAPS_BLTCOLORFILL;
        c[CAPS_CKEYCAPS] = DDCKEYCAPS_SRCBLT | DDCKEYCAPS_DESTBLT;
        c[CAPS_FXCAPS] = DDFXCAPS_BLTMIRRORLEFTRIGHT | DDFXCAPS_BLTMIRRORUPDOWN | DDFXCAPS_BLTSTRETCHX | DDFXCAPS_BLTSTRETCHY;
        c[CAPS_PALCAPS] = DDPCAPS_8BIT;
        c[CAPS_VIDMEMTOTAL] = VIDEO_MEMORY;
        c[CAPS_VIDMEMFREE] = VIDEO_MEMORY - video_memory_used(dd);
        c[CAPS_DDSCAPS] = DDSCAPS_BACKBUFFER | DDSCAPS_COMPLEX | DDSCAPS_FLIP | DDSCAPS_FRONTBUFFER | DDSCAPS_OFFSCREENPLAIN |
                          DDSCAPS_PRIMARYSURFACE | DDSCAPS_SYSTEMMEMORY | DDSCAPS_VIDEOMEMORY | DDSCAPS_VISIBLE;
    }
    return DD_OK;
}

static int32_t dd_GetDisplayMode(DDraw *dd, DDSURFACEDESC2 *d)
{
    if (!d || d->dwSize != sizeof(DDSURFACEDESC2)) return DDERR_INVALIDPARAMS;
    mode_desc(d, &modes[dd->mode], modes[dd->mode].hz);
    return DD_OK;
}

static int32_t dd_GetGDISurface(DDraw *dd, void **out)
{
    for (Surface *s = dd->surfaces; s; s = s->next)
        if (s->caps & DDSCAPS_PRIMARYSURFACE) return attached(&s->com, out, DD_OK);
    return attached(0, out, DDERR_NOTFOUND);
}

static int32_t dd_GetMonitorFrequency(DDraw *dd, uint32_t *hz) { *hz = modes[dd->mode].hz; return DD_OK; }

/* The beam runs over the visible lines and then a vertical blank of a twentieth as many, at the
   mode's refresh rate. */
static uint32_t beam_line(DDraw *dd, uint32_t *lines)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    const Mode *m = &modes[dd->mode];
    uint64_t period = 1000000000ull / m->hz, now = (uint64_t)t.tv_sec * 1000000000ull + (uint64_t)t.tv_nsec;
    *lines = m->h + m->h / 20;
    return (uint32_t)((now % period) * *lines / period);
}

static int32_t dd_GetScanLine(DDraw *dd, uint32_t *line)
{
    uint32_t lines;
    *line = beam_line(dd, &lines);
    return *line >= modes[dd->mode].h ? DDERR_VERTICALBLANKINPROGRESS : DD_OK;
}

static int32_t dd_GetVerticalBlankStatus(DDraw *dd, int32_t *in_blank)
{
    uint32_t lines;
    *in_blank = beam_line(dd, &lines) >= modes[dd->mode].h;
    return DD_OK;
}

static int32_t dd_RestoreDisplayMode(DDraw *dd) { dd->mode = DESKTOP_MODE; return DD_OK; }

static int32_t dd_SetDisplayMode(DDraw *dd, uint32_t w, uint32_t h, uint32_t bpp, uint32_t hz, uint32_t flags)
{
    (void)flags;
    for (int i = 0; i < MODE_COUNT; i++)
        if (modes[i].w == w && modes[i].h == h && modes[i].bpp == bpp && (hz == 0 || modes[i].hz == hz)) {
            dd->mode = i;
            return DD_OK;
        }
    return DDERR_INVALIDMODE;
}

static int32_t dd_GetAvailableVidMem(DDraw *dd, void *caps, uint32_t *total, uint32_t *free_bytes)
{
    (void)caps;
    if (total) *total = VIDEO_MEMORY;
    if (free_bytes) *free_bytes = VIDEO_MEMORY - video_memory_used(dd);
    return DD_OK;
}

static int32_t dd_GetSurfaceFromDC(DDraw *dd, void *hdc, void **out)
{
    for (Surface *s = dd->surfaces; s; s = s->next)
        if (hdc && s->gp_graphics == hdc) return attached(&s->com, out, DD_OK);
    return attached(0, out, DDERR_NOTFOUND);
}

static void init_vtables(void)
{
    com_vtable(dd_vtbl, 30);
    dd_vtbl[4] = (void *)dd_CreateClipper;
    dd_vtbl[5] = (void *)dd_CreatePalette;
    dd_vtbl[6] = (void *)dd_CreateSurface;
    dd_vtbl[8] = (void *)dd_EnumDisplayModes;
    dd_vtbl[9] = (void *)dd_EnumSurfaces;
    dd_vtbl[10] = (void *)surface_Ok; /* FlipToGDISurface */
    dd_vtbl[11] = (void *)dd_GetCaps;
    dd_vtbl[12] = (void *)dd_GetDisplayMode;
    dd_vtbl[14] = (void *)dd_GetGDISurface;
    dd_vtbl[15] = (void *)dd_GetMonitorFrequency;
    dd_vtbl[16] = (void *)dd_GetScanLine;
    dd_vtbl[17] = (void *)dd_GetVerticalBlankStatus;
    dd_vtbl[19] = (void *)dd_RestoreDisplayMode;
    dd_vtbl[20] = (void *)dd_SetCooperativeLevel;
    dd_vtbl[21] = (void *)dd_SetDisplayMode;
    dd_vtbl[22] = (void *)surface_Ok; /* WaitForVerticalBlank */
    dd_vtbl[23] = (void *)dd_GetAvailableVidMem;
    dd_vtbl[24] = (void *)dd_GetSurfaceFromDC;
    dd_vtbl[25] = (void *)surface_Ok; /* RestoreAllSurfaces */
    dd_vtbl[26] = (void *)surface_Ok; /* TestCooperativeLevel */

    com_vtable(surface_vtbl, 49);
    surface_vtbl[5] = (void *)surface_Blt;
    surface_vtbl[7] = (void *)surface_BltFast;
    surface_vtbl[11] = (void *)surface_Flip;
    surface_vtbl[12] = (void *)surface_GetAttachedSurface;
    surface_vtbl[13] = (void *)surface_Ok; /* GetBltStatus */
    surface_vtbl[14] = (void *)surface_GetCaps;
    surface_vtbl[15] = (void *)surface_GetClipper;
    surface_vtbl[16] = (void *)surface_GetColorKey;
    surface_vtbl[17] = (void *)surface_GetDC;
    surface_vtbl[18] = (void *)surface_Ok; /* GetFlipStatus */
    surface_vtbl[20] = (void *)surface_GetPalette;
    surface_vtbl[21] = (void *)surface_GetPixelFormat;
    surface_vtbl[22] = (void *)surface_GetSurfaceDesc;
    surface_vtbl[24] = (void *)surface_Ok; /* IsLost */
    surface_vtbl[25] = (void *)surface_Lock;
    surface_vtbl[26] = (void *)surface_ReleaseDC;
    surface_vtbl[27] = (void *)surface_Ok; /* Restore */
    surface_vtbl[28] = (void *)surface_SetClipper;
    surface_vtbl[29] = (void *)surface_SetColorKey;
    surface_vtbl[31] = (void *)surface_SetPalette;
    surface_vtbl[32] = (void *)surface_Unlock;
    surface_vtbl[36] = (void *)surface_GetDDInterface;

    com_vtable(palette_vtbl, 7);
    palette_vtbl[3] = (void *)palette_GetCaps;
    palette_vtbl[4] = (void *)palette_GetEntries;
    palette_vtbl[6] = (void *)palette_SetEntries;

    com_vtable(clipper_vtbl, 9);
    clipper_vtbl[4] = (void *)clipper_GetHWnd;
    clipper_vtbl[8] = (void *)clipper_SetHWnd;
}

int32_t DirectDrawCreateEx(const GUID *driver, void **out, const GUID *iid, void *outer)
{
    (void)driver;
    if (!out || outer || !iid || memcmp(iid, &IID_IDirectDraw7, sizeof(GUID)) != 0) return DDERR_INVALIDPARAMS;
    if (!dd_vtbl[0]) init_vtables();
    DDraw *dd = calloc(1, sizeof(DDraw));
    com_init(&dd->com, dd_vtbl, dd_iids, dd_destroy);
    dd->mode = DESKTOP_MODE;
    *out = dd;
    return DD_OK;
}
