/* Stand-in for WSQ_library.dll, the native WSQ image library that the demo calls through
 * P/Invoke. The real library can't be had here: this one holds only the entry points that the
 * program calls. An HBITMAP is a libgdiplus GpBitmap, as under Mono; image formats other than
 * WSQ are read and written by ImageMagick's MagickWand.
 *
 * Its WSQ is NOT FBI WSQ. No package here encodes FBI WSQ and a real codec would outgrow the
 * program, so its WSQ bytes are a plain lossless container of its own: the marker "WSQSTAND",
 * width, height, ppi and comment length as 32-bit little-endian integers, the comment, then
 * the 8-bit gray pixels row by row. Being lossless, the encoder takes a bit rate and does not
 * use it. Bytes not in that form are refused. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <wand/MagickWand.h>

/* The libgdiplus calls used; libgdiplus ships no header. Its BitmapData has private fields
 * after the public ones, hence the padding. */
typedef struct { uint32_t Width, Height; int32_t Stride, PixelFormat; unsigned char *Scan0; char pad[256]; } BitmapData;
typedef struct { int X, Y, Width, Height; } GpRect;
#define PixelFormat32bppARGB 0x26200A
#define GdiplusNotInitialized 18
typedef struct { uint32_t GdiplusVersion; void *DebugEventCallback; int SuppressBackgroundThread, SuppressExternalCodecs; } GdiplusStartupInput;
int GdiplusStartup(uintptr_t *, const GdiplusStartupInput *, void *);
int GdipCreateBitmapFromScan0(int, int, int, int, unsigned char *, void **);
int GdipGetImageWidth(void *, unsigned *);
int GdipGetImageHeight(void *, unsigned *);
int GdipBitmapLockBits(void *, const GpRect *, unsigned, int, BitmapData *);
int GdipBitmapUnlockBits(void *, BitmapData *);

/* The file type codes of the Save dialog: 1 is WSQ, the others name MagickWand's format. */
static const char *formats[] = { NULL, "WSQ", "BMP", "TIFF", "PNG", "JPEG", "TGA", "SGI", "JP2", "J2K" };

static unsigned char *wsq_encode(const unsigned char *gray, int w, int h, int ppi, const char *comment, int *len)
{
    int32_t head[4] = { w, h, ppi, comment ? (int32_t)strlen(comment) : 0 };
    size_t n = 24 + head[3] + (size_t)w * h;
    unsigned char *out = malloc(n);
    memcpy(out, "WSQSTAND", 8);
    memcpy(out + 8, head, 16);
    memcpy(out + 24, comment ? comment : "", head[3]);
    memcpy(out + 24 + head[3], gray, (size_t)w * h);
    *len = (int)n;
    return out;
}

/* The gray pixels in malloc'd memory, or NULL when the bytes are not the stand-in's WSQ. */
static unsigned char *wsq_decode(const unsigned char *in, int len, int *w, int *h, int *ppi, char **comment)
{
    int32_t head[4];
    if (!in || len < 24 || memcmp(in, "WSQSTAND", 8))
        return NULL;
    memcpy(head, in + 8, 16);
    if (head[0] <= 0 || head[1] <= 0 || head[3] < 0 || 24 + (int64_t)head[3] + (int64_t)head[0] * head[1] != len)
        return NULL;
    *w = head[0], *h = head[1], *ppi = head[2];
    *comment = calloc(head[3] + 1, 1);
    memcpy(*comment, in + 24, head[3]);
    unsigned char *gray = malloc((size_t)*w * *h);
    memcpy(gray, in + 24 + head[3], (size_t)*w * *h);
    return gray;
}

static void *bitmap_from_bgra(const unsigned char *bgra, int w, int h)
{
    void *bitmap = NULL;
    BitmapData data;
    GpRect rect = { 0, 0, w, h };
    int status = GdipCreateBitmapFromScan0(w, h, 0, PixelFormat32bppARGB, NULL, &bitmap);
    if (status == GdiplusNotInitialized) {
        /* The host has not used System.Drawing yet: libgdiplus is started here, as Windows needs
         * nothing started to hand out an HBITMAP. */
        uintptr_t token;
        GdiplusStartupInput input = { 1, NULL, 0, 0 };
        if (!GdiplusStartup(&token, &input, NULL))
            status = GdipCreateBitmapFromScan0(w, h, 0, PixelFormat32bppARGB, NULL, &bitmap);
    }
    if (status || GdipBitmapLockBits(bitmap, &rect, 2, PixelFormat32bppARGB, &data))
        return NULL;
    for (int y = 0; y < h; y++)
        memcpy(data.Scan0 + (size_t)y * data.Stride, bgra + (size_t)y * w * 4, (size_t)w * 4);
    GdipBitmapUnlockBits(bitmap, &data);
    return bitmap;
}

static unsigned char *bitmap_to_bgra(void *bitmap, int *w, int *h)
{
    unsigned width, height;
    BitmapData data;
    if (!bitmap || GdipGetImageWidth(bitmap, &width) || GdipGetImageHeight(bitmap, &height))
        return NULL;
    GpRect rect = { 0, 0, (int)width, (int)height };
    if (GdipBitmapLockBits(bitmap, &rect, 1, PixelFormat32bppARGB, &data))
        return NULL;
    unsigned char *bgra = malloc((size_t)width * height * 4);
    for (unsigned y = 0; y < height; y++)
        memcpy(bgra + (size_t)y * width * 4, data.Scan0 + (size_t)y * data.Stride, (size_t)width * 4);
    GdipBitmapUnlockBits(bitmap, &data);
    *w = (int)width, *h = (int)height;
    return bgra;
}

/* The decoded image as 32-bit BGRA pixels, or NULL when the bytes are not the stand-in's WSQ. */
static unsigned char *wsq_to_bgra(const unsigned char *bytes, int len, int *w, int *h, int *ppi, char **comment)
{
    unsigned char *gray = wsq_decode(bytes, len, w, h, ppi, comment), *bgra;
    if (!gray)
        return NULL;
    bgra = malloc((size_t)*w * *h * 4);
    for (size_t i = 0; i < (size_t)*w * *h; i++) {
        bgra[4 * i] = bgra[4 * i + 1] = bgra[4 * i + 2] = gray[i];
        bgra[4 * i + 3] = 255;
    }
    free(gray);
    return bgra;
}

/* Writes the image in the format of the type code: 1 when the file is written, else 0. */
static short save_bgra(const unsigned char *bgra, int w, int h, int ppi, const char *comment, const char *file, int type)
{
    short written = 0;
    if (!bgra || !file || type < 1 || type > 9)
        return 0;
    if (type == 1) {
        unsigned char *gray = malloc((size_t)w * h), *bytes;
        const unsigned char *p = bgra;
        int len;
        for (size_t i = 0; i < (size_t)w * h; i++, p += 4)
            gray[i] = (unsigned char)((114 * p[0] + 587 * p[1] + 299 * p[2] + 500) / 1000);
        bytes = wsq_encode(gray, w, h, ppi, comment, &len);
        FILE *f = fopen(file, "wb");
        written = f && fwrite(bytes, 1, len, f) == (size_t)len;
        if (f && fclose(f))
            written = 0;
        free(gray);
        free(bytes);
    } else {
        char *name = malloc(strlen(file) + 8);
        sprintf(name, "%s:%s", formats[type], file);
        MagickWandGenesis();
        MagickWand *wand = NewMagickWand();
        written = MagickConstituteImage(wand, w, h, "BGRP", CharPixel, bgra) && MagickWriteImage(wand, name);
        DestroyMagickWand(wand);
        free(name);
    }
    return written;
}

void *_CreateBMPFromWSQByteArray(const unsigned char *bytes, int len)
{
    int w, h, ppi;
    char *comment = NULL;
    unsigned char *bgra = wsq_to_bgra(bytes, len, &w, &h, &ppi, &comment);
    if (!bgra)
        return NULL;
    void *bitmap = bitmap_from_bgra(bgra, w, h);
    free(bgra);
    free(comment);
    return bitmap;
}

void *_CreateBMPFromFile(const char *file)
{
    void *bitmap = NULL;
    unsigned char *bytes = NULL;
    long len = -1;
    FILE *f = fopen(file, "rb");
    if (!f)
        return NULL;
    if (!fseek(f, 0, SEEK_END) && (len = ftell(f)) > 0 && len < INT32_MAX && !fseek(f, 0, SEEK_SET)) {
        bytes = malloc(len);
        if (fread(bytes, 1, len, f) == (size_t)len)
            bitmap = _CreateBMPFromWSQByteArray(bytes, (int)len);
    }
    fclose(f);
    free(bytes);
    if (bitmap || len <= 0)
        return bitmap;
    MagickWandGenesis();
    MagickWand *wand = NewMagickWand();
    if (MagickReadImage(wand, file)) {
        size_t w = MagickGetImageWidth(wand), h = MagickGetImageHeight(wand);
        unsigned char *bgra = malloc(w * h * 4);
        if (MagickExportImagePixels(wand, 0, 0, w, h, "BGRA", CharPixel, bgra))
            bitmap = bitmap_from_bgra(bgra, (int)w, (int)h);
        free(bgra);
    }
    DestroyMagickWand(wand);
    return bitmap;
}

short _SaveBMPToFile(void *bitmap, const char *file, short type)
{
    int w, h;
    unsigned char *bgra = bitmap_to_bgra(bitmap, &w, &h);
    short written = save_bgra(bgra, w, h, 500, NULL, file, type);
    free(bgra);
    return written;
}

short _SaveWSQByteArrayToImageFile(const unsigned char *bytes, int len, const char *file, short type)
{
    int w, h, ppi;
    char *comment = NULL;
    unsigned char *bgra = wsq_to_bgra(bytes, len, &w, &h, &ppi, &comment);
    short written = save_bgra(bgra, w, h, ppi, comment, file, type);
    free(bgra);
    free(comment);
    return written;
}

short _WSQ_decode_stream(const unsigned char *bytes, int len, unsigned char **pixels, int *w, int *h, int *ppi, char **comment)
{
    *comment = NULL;
    *pixels = wsq_decode(bytes, len, w, h, ppi, comment);
    return *pixels != NULL;
}

short _WSQ_encode_stream(const unsigned char *pixels, int w, int h, double bitrate, int ppi, const char *comment, unsigned char **bytes, int *len)
{
    (void)bitrate;
    *bytes = wsq_encode(pixels, w, h, ppi, comment, len);
    return 1;
}

/* This machine's serial number: a hash of /etc/machine-id, else of the host name. */
char *_GenerateSerialNumber(void)
{
    char id[256] = "", *serial = malloc(20);
    uint64_t hash = 14695981039346656037ULL;
    FILE *f = fopen("/etc/machine-id", "r");
    if (!f || !fgets(id, sizeof id, f))
        gethostname(id, sizeof id - 1);
    if (f)
        fclose(f);
    for (char *p = id; *p && *p != '\n'; p++)
        hash = (hash ^ (unsigned char)*p) * 1099511628211ULL;
    sprintf(serial, "%04X-%04X-%04X-%04X", (unsigned)(hash >> 48), (unsigned)(hash >> 32) & 0xFFFF,
            (unsigned)(hash >> 16) & 0xFFFF, (unsigned)hash & 0xFFFF);
    return serial;
}

/* The licence check. The stand-in has no licence server behind it: it refuses every code. */
short _UnlockWSQLibrary(const char *code)
{
    (void)code;
    return 0;
}
