/*
 * Stand-in for the phone's imaging COM server, reached through CoCreateInstance in ole32.
 * CoCreateInstance hands out an imaging factory whose CreateImageFromFile loads a file with
 * libgdiplus (the device's '\' separators read as '/') and fails for a missing file; each image's
 * Draw paints it on a Graphics handle (Mono's HDC) into a destination given as left, top, right,
 * bottom. Only the slots the program calls do work; the others report E_NOTIMPL.
 */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>

typedef int32_t HRESULT;
typedef uint16_t WCHAR;
typedef struct { int32_t left, top, right, bottom; } RECT;
typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;

#define S_OK 0
#define E_NOINTERFACE ((HRESULT)0x80004002)
#define E_NOTIMPL ((HRESULT)0x80004001)
#define E_FAIL ((HRESULT)0x80004005)

extern int GdipLoadImageFromFile(const WCHAR *filename, void **image);
extern int GdipDisposeImage(void *image);
extern int GdipCreateFromHDC(void *hdc, void **graphics);
extern int GdipDeleteGraphics(void *graphics);
extern int GdipDrawImageRectI(void *graphics, void *image, int x, int y, int width, int height);

typedef struct Object {
    void **vtbl;
    int refs;
    void *image;
} Object;

static const GUID IID_IUnknown = {0x00000000, 0x0000, 0x0000, {0xC0, 0, 0, 0, 0, 0, 0, 0x46}};
static const GUID IID_IImagingFactory = {0x327ABDA7, 0x072B, 0x11D3, {0x9D, 0x7B, 0x00, 0x00, 0xF8, 0x1E, 0xF3, 0x2E}};
static const GUID IID_IImage = {0x327ABDA9, 0x072B, 0x11D3, {0x9D, 0x7B, 0x00, 0x00, 0xF8, 0x1E, 0xF3, 0x2E}};

static void *image_vtbl[];

static HRESULT query_interface(Object *self, const GUID *riid, void **ppv)
{
    const GUID *own = self->vtbl == image_vtbl ? &IID_IImage : &IID_IImagingFactory;
    if (memcmp(riid, &IID_IUnknown, sizeof(GUID)) != 0 && memcmp(riid, own, sizeof(GUID)) != 0) {
        *ppv = NULL;
        return E_NOINTERFACE;
    }
    self->refs++;
    *ppv = self;
    return S_OK;
}

static uint32_t add_ref(Object *self)
{
    return ++self->refs;
}

static uint32_t release(Object *self)
{
    int refs = --self->refs;
    if (refs == 0) {
        if (self->image)
            GdipDisposeImage(self->image);
        free(self);
    }
    return refs;
}

static HRESULT not_implemented(void)
{
    return E_NOTIMPL;
}

static Object *new_object(void **vtbl, void *image)
{
    Object *o = calloc(1, sizeof(Object));
    o->vtbl = vtbl;
    o->refs = 1;
    o->image = image;
    return o;
}

static HRESULT draw(Object *self, void *hdc, const RECT *dst, const RECT *src)
{
    void *graphics = NULL;
    (void)src;
    if (GdipCreateFromHDC(hdc, &graphics) != 0)
        return E_FAIL;
    GdipDrawImageRectI(graphics, self->image, dst->left, dst->top, dst->right - dst->left, dst->bottom - dst->top);
    GdipDeleteGraphics(graphics);
    return S_OK;
}

static HRESULT create_image_from_file(Object *self, const WCHAR *filename, Object **image)
{
    size_t n = 0;
    WCHAR *path;
    void *gdip_image = NULL;
    int status;
    (void)self;
    while (filename[n])
        n++;
    path = malloc((n + 1) * sizeof(WCHAR));
    for (size_t i = 0; i <= n; i++)
        path[i] = filename[i] == '\\' ? '/' : filename[i];
    status = GdipLoadImageFromFile(path, &gdip_image);
    free(path);
    if (status != 0 || gdip_image == NULL) {
        *image = NULL;
        return E_FAIL;
    }
    *image = new_object(image_vtbl, gdip_image);
    return S_OK;
}

/* IImage: QueryInterface, AddRef, Release, GetPhysicalDimension, GetImageInfo, SetImageFlags, Draw */
static void *image_vtbl[] = {
    (void *)query_interface, (void *)add_ref, (void *)release,
    (void *)not_implemented, (void *)not_implemented, (void *)not_implemented, (void *)draw,
};

/* IImagingFactory: QueryInterface, AddRef, Release, CreateImageFromStream, CreateImageFromFile */
static void *factory_vtbl[] = {
    (void *)query_interface, (void *)add_ref, (void *)release,
    (void *)not_implemented, (void *)create_image_from_file,
};

HRESULT CoCreateInstance(const GUID *clsid, void *outer, uint32_t context, const GUID *riid, void **ppv)
{
    Object *factory = new_object(factory_vtbl, NULL);
    HRESULT hr = query_interface(factory, riid, ppv);
    (void)clsid; (void)outer; (void)context;
    release(factory);
    return hr;
}
