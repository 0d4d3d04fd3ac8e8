/* Stand-in for Windows' dwmapi.dll, the desktop compositor: only the three calls GHB makes.
   It keeps a table of registered thumbnails and their properties, and draws nothing. */
#include <stdint.h>
#include <string.h>

#define S_OK 0
#define E_INVALIDARG ((int32_t)0x80070057)
#define E_OUTOFMEMORY ((int32_t)0x8007000E)
#define MAX_THUMBS 64

typedef struct { int32_t left, top, right, bottom; } RECT;
typedef struct {
    uint32_t dwFlags;
    RECT rcDestination, rcSource;
    uint8_t opacity;
    int32_t fVisible, fSourceClientAreaOnly;
} DWM_THUMBNAIL_PROPERTIES;
typedef struct { intptr_t handle, dest, src; DWM_THUMBNAIL_PROPERTIES props; } THUMB;

static THUMB thumbs[MAX_THUMBS];
static intptr_t lastHandle;

/* The entry holding handle h; h = 0 finds a free entry. */
static THUMB *find(intptr_t h)
{
    for (int i = 0; i < MAX_THUMBS; i++)
        if (thumbs[i].handle == h)
            return &thumbs[i];
    return NULL;
}

int32_t DwmRegisterThumbnail(intptr_t dest, intptr_t src, intptr_t *thumb)
{
    if (!dest || !src || !thumb)
        return E_INVALIDARG;
    THUMB *t = find(0);
    if (!t)
        return E_OUTOFMEMORY;
    t->handle = ++lastHandle;
    t->dest = dest;
    t->src = src;
    *thumb = t->handle;
    return S_OK;
}

int32_t DwmUpdateThumbnailProperties(intptr_t h, const DWM_THUMBNAIL_PROPERTIES *props)
{
    THUMB *t = h ? find(h) : NULL;
    if (!t || !props)
        return E_INVALIDARG;
    t->props = *props;
    return S_OK;
}

int32_t DwmUnregisterThumbnail(intptr_t h)
{
    THUMB *t = h ? find(h) : NULL;
    if (!t)
        return E_INVALIDARG;
    memset(t, 0, sizeof *t);
    return S_OK;
}
