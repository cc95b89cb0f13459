/* Stand-in for the OMR engine recoomr.dll, an outside native library that can't be had here.
 * Only what Form1 calls through the Declares of src/OMRDemo/OMRDemo.vb: sessions, TIFF images read
 * with libtiff, and the mark density and size of a rectangle. Built as librecoomr.so beside the exe. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <tiffio.h>

typedef struct { int open; double density, size; } Session;
typedef struct { int session; uint32_t width, height; unsigned char *dark; } Image;

static Session *sessions;
static int session_count;
static Image *images;
static int image_count;

static Session *session_of(int32_t handle)
{
    return handle > 0 && handle <= session_count && sessions[handle - 1].open ? &sessions[handle - 1] : NULL;
}

static Image *image_of(int32_t session, int32_t handle)
{
    Image *image = handle > 0 && handle <= image_count ? &images[handle - 1] : NULL;
    return image && image->dark && image->session == session ? image : NULL;
}

int32_t OMR_Init(const char *name, const char *key)
{
    Session *grown = realloc(sessions, (session_count + 1) * sizeof *sessions);
    (void)name;
    (void)key;
    if (!grown)
        return 0;
    sessions = grown;
    sessions[session_count] = (Session){1, 0, 0};
    return ++session_count;
}

void OMR_FreeImage(int32_t session, int32_t handle)
{
    Image *image = image_of(session, handle);
    if (image) {
        free(image->dark);
        image->dark = NULL;
    }
}

void OMR_Done(int32_t session)
{
    int i;
    if (!session_of(session))
        return;
    for (i = 1; i <= image_count; i++)
        OMR_FreeImage(session, i);
    sessions[session - 1].open = 0;
}

/* Reads the TIFF, keeping for each pixel whether it is dark: luminance under half scale. */
int32_t OMR_LoadImage(int32_t session, const char *file_name)
{
    char *path;
    TIFF *tif;
    uint32_t width = 0, height = 0, *raster = NULL, i;
    unsigned char *dark = NULL;
    int slot;
    if (!session_of(session) || !file_name)
        return 0;
    path = strdup(file_name);
    for (i = 0; path && path[i]; i++)
        if (path[i] == '\\')
            path[i] = '/';
    tif = path ? TIFFOpen(path, "r") : NULL;
    free(path);
    if (!tif)
        return 0;
    TIFFGetField(tif, TIFFTAG_IMAGEWIDTH, &width);
    TIFFGetField(tif, TIFFTAG_IMAGELENGTH, &height);
    if (width && height) {
        raster = _TIFFmalloc((tmsize_t)width * height * sizeof(uint32_t));
        dark = malloc((size_t)width * height);
    }
    if (raster && dark && TIFFReadRGBAImageOriented(tif, width, height, raster, ORIENTATION_TOPLEFT, 0)) {
        for (i = 0; i < width * height; i++)
            dark[i] = 299 * TIFFGetR(raster[i]) + 587 * TIFFGetG(raster[i]) + 114 * TIFFGetB(raster[i]) < 128000;
    } else {
        free(dark);
        dark = NULL;
    }
    _TIFFfree(raster);
    TIFFClose(tif);
    if (!dark)
        return 0;
    for (slot = 0; slot < image_count && images[slot].dark; slot++)
        ;
    if (slot == image_count) {
        Image *grown = realloc(images, (image_count + 1) * sizeof *images);
        if (!grown) {
            free(dark);
            return 0;
        }
        images = grown;
        image_count++;
    }
    images[slot] = (Image){session, width, height, dark};
    return slot + 1;
}

/* Left and top are inside the rectangle, right and bottom outside; it is clipped to the image. */
int32_t OMR_Recognize(int32_t session, int32_t handle, int32_t left, int32_t top, int32_t right, int32_t bottom)
{
    Session *s = session_of(session);
    Image *image = image_of(session, handle);
    long x, y, dark = 0, area, min_x, min_y, max_x = -1, max_y = -1;
    if (!s || !image)
        return 0;
    if (left < 0)
        left = 0;
    if (top < 0)
        top = 0;
    if (right > (long)image->width)
        right = image->width;
    if (bottom > (long)image->height)
        bottom = image->height;
    min_x = right;
    min_y = bottom;
    for (y = top; y < bottom; y++)
        for (x = left; x < right; x++)
            if (image->dark[y * image->width + x]) {
                dark++;
                if (x < min_x) min_x = x;
                if (x > max_x) max_x = x;
                if (y < min_y) min_y = y;
                if (y > max_y) max_y = y;
            }
    area = right > left && bottom > top ? (long)(right - left) * (bottom - top) : 0;
    s->density = dark ? 100.0 * dark / area : 0;
    s->size = dark ? 100.0 * (max_x - min_x + 1) * (max_y - min_y + 1) / area : 0;
    return 1;
}

int32_t OMR_GetMarkDensityPercent(int32_t session, double *value)
{
    Session *s = session_of(session);
    if (!s)
        return 0;
    *value = s->density;
    return 1;
}

int32_t OMR_GetMarkSizePercent(int32_t session, double *value)
{
    Session *s = session_of(session);
    if (!s)
        return 0;
    *value = s->size;
    return 1;
}
