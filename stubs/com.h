/* The COM plumbing that the native stand-ins share: an object is a vtable pointer followed by a
   reference count, the interface ids it answers to and what frees it. Mono's COM interop calls the
   vtable slots directly. Slots that a stand-in leaves alone give E_NOTIMPL. */
#ifndef STUB_COM_H
#define STUB_COM_H
#include <stdint.h>
#include <string.h>

typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;

typedef struct ComObject ComObject;
struct ComObject {
    void **vtbl;
    int refs;
    const GUID *const *iids; /* NULL-terminated */
    void (*destroy)(ComObject *);
};

#define S_OK 0
#define E_NOTIMPL ((int32_t)0x80004001)
#define E_NOINTERFACE ((int32_t)0x80004002)
#define E_POINTER ((int32_t)0x80004003)

static const GUID IID_IUnknown = {0, 0, 0, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};

static int32_t com_QueryInterface(ComObject *o, const GUID *iid, void **out)
{
    if (!out) return E_POINTER;
    int ok = memcmp(iid, &IID_IUnknown, sizeof(GUID)) == 0;
    for (const GUID *const *p = o->iids; !ok && *p; p++) ok = memcmp(iid, *p, sizeof(GUID)) == 0;
    if (!ok) { *out = 0; return E_NOINTERFACE; }
    o->refs++;
    *out = o;
    return S_OK;
}

static uint32_t com_AddRef(ComObject *o) { return (uint32_t)++o->refs; }

static uint32_t com_Release(ComObject *o)
{
    int r = --o->refs;
    if (r == 0 && o->destroy) o->destroy(o);
    return (uint32_t)r;
}

static int32_t com_NotImplemented(void) { return E_NOTIMPL; }

/* Fills a vtable of n slots: IUnknown first, then "not implemented" until a stand-in sets a slot. */
static void com_vtable(void **vt, int n)
{
    vt[0] = (void *)com_QueryInterface;
    vt[1] = (void *)com_AddRef;
    vt[2] = (void *)com_Release;
    for (int i = 3; i < n; i++) vt[i] = (void *)com_NotImplemented;
}

static void com_init(ComObject *o, void **vt, const GUID *const *iids, void (*destroy)(ComObject *))
{
    o->vtbl = vt;
    o->refs = 1;
    o->iids = iids;
    o->destroy = destroy;
}
#endif
