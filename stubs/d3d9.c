/* Stand-in for d3d9.dll (a renderer: no window, no drawing). Mono loads it as libd3d9.so.
   Direct3DCreate9 gives an IDirect3D9 whose CreateDevice gives a device; the device makes
   one-level A8R8G8B8 textures held in memory, which LockRect and UnlockRect open and close.
   Slots are numbered as API.vb declares them, after the three IUnknown slots. */
#include <stdlib.h>
#include "com.h"

#define D3D_SDK_VERSION 32
#define D3DERR_INVALIDCALL ((int32_t)0x8876086C)
#define D3DFMT_A8R8G8B8 21
#define MAX_TEXTURE_SIZE 4096

static const GUID IID_IDirect3D9 = {0x81BDCBCA, 0x64D4, 0x426D, {0xAE, 0x8D, 0xAD, 0x01, 0x47, 0xF4, 0x27, 0x5C}};
static const GUID IID_IDirect3DDevice9 = {0xD0223B96, 0xBF7A, 0x43FD, {0x92, 0xBD, 0xA4, 0x3B, 0x0D, 0x82, 0xB9, 0xEB}};
static const GUID IID_IDirect3DResource9 = {0x05EEC05D, 0x8F7D, 0x4362, {0xB9, 0x99, 0xD1, 0xBA, 0xF3, 0x57, 0xC7, 0x04}};
static const GUID IID_IDirect3DBaseTexture9 = {0x580CA87E, 0x1D3C, 0x4D54, {0x99, 0x1D, 0xB7, 0xD3, 0xE3, 0xC2, 0x98, 0xCE}};
static const GUID IID_IDirect3DTexture9 = {0x85C31227, 0x3DE5, 0x4F00, {0x9B, 0x3A, 0xF1, 0x1A, 0xC3, 0x8C, 0x18, 0xB5}};

static const GUID *const d3d_iids[] = {&IID_IDirect3D9, 0};
static const GUID *const device_iids[] = {&IID_IDirect3DDevice9, 0};
static const GUID *const texture_iids[] = {&IID_IDirect3DTexture9, &IID_IDirect3DBaseTexture9, &IID_IDirect3DResource9, 0};

typedef struct { int32_t Left, Top, Right, Bottom; } RECT;
typedef struct { int32_t Pitch; void *pBits; } D3DLOCKED_RECT;

typedef struct {
    ComObject com;
    uint32_t width, height;
    int locked;
    uint8_t *bits;
} Texture;

static void *d3d_vtbl[17], *device_vtbl[119], *texture_vtbl[22];

static void free_object(ComObject *o) { free(o); }

static void free_texture(ComObject *o)
{
    free(((Texture *)o)->bits);
    free(o);
}

/* IDirect3DTexture9 slot 19 */
static int32_t texture_LockRect(Texture *t, uint32_t level, D3DLOCKED_RECT *locked, const RECT *rect, uint32_t flags)
{
    (void)flags;
    if (level != 0 || !locked || t->locked) return D3DERR_INVALIDCALL;
    int32_t pitch = (int32_t)t->width * 4;
    uint8_t *p = t->bits;
    if (rect) {
        if (rect->Left < 0 || rect->Top < 0 || rect->Right > (int32_t)t->width || rect->Bottom > (int32_t)t->height ||
            rect->Left >= rect->Right || rect->Top >= rect->Bottom)
            return D3DERR_INVALIDCALL;
        p += rect->Top * pitch + rect->Left * 4;
    }
    t->locked = 1;
    locked->Pitch = pitch;
    locked->pBits = p;
    return S_OK;
}

/* IDirect3DTexture9 slot 20 */
static int32_t texture_UnlockRect(Texture *t, uint32_t level)
{
    if (level != 0 || !t->locked) return D3DERR_INVALIDCALL;
    t->locked = 0;
    return S_OK;
}

/* IDirect3DDevice9 slot 23 */
static int32_t device_CreateTexture(ComObject *dev, uint32_t width, uint32_t height, uint32_t levels, uint32_t usage,
                                    int32_t format, int32_t pool, Texture **out, void *shared)
{
    (void)dev; (void)usage; (void)pool;
    if (!out || shared) return D3DERR_INVALIDCALL;
    *out = 0;
    if (levels > 1 || format != D3DFMT_A8R8G8B8 || width == 0 || height == 0 ||
        width > MAX_TEXTURE_SIZE || height > MAX_TEXTURE_SIZE)
        return D3DERR_INVALIDCALL;
    Texture *t = calloc(1, sizeof(Texture));
    t->bits = calloc((size_t)width * height, 4);
    t->width = width;
    t->height = height;
    com_init(&t->com, texture_vtbl, texture_iids, free_texture);
    *out = t;
    return S_OK;
}

/* IDirect3D9 slot 16 */
static int32_t d3d_CreateDevice(ComObject *d3d, uint32_t adapter, int32_t type, void *focus, uint32_t behavior,
                                void *params, ComObject **out)
{
    (void)d3d; (void)type; (void)focus; (void)behavior;
    if (!out || !params || adapter != 0) return D3DERR_INVALIDCALL;
    ComObject *dev = calloc(1, sizeof(ComObject));
    com_init(dev, device_vtbl, device_iids, free_object);
    *out = dev;
    return S_OK;
}

ComObject *Direct3DCreate9(uint32_t sdkVersion)
{
    if (sdkVersion != D3D_SDK_VERSION) return 0;
    if (!d3d_vtbl[0]) {
        com_vtable(d3d_vtbl, 17);
        d3d_vtbl[16] = (void *)d3d_CreateDevice;
        com_vtable(device_vtbl, 119);
        device_vtbl[23] = (void *)device_CreateTexture;
        com_vtable(texture_vtbl, 22);
        texture_vtbl[19] = (void *)texture_LockRect;
        texture_vtbl[20] = (void *)texture_UnlockRect;
    }
    ComObject *d3d = calloc(1, sizeof(ComObject));
    com_init(d3d, d3d_vtbl, d3d_iids, free_object);
    return d3d;
}
