/*
 * pixtools.h - STAND-IN for the native vision library: small helpers shared by the pixel tool files
 * (pixtools.c, pixcount.c, connectivity.c, correlate.c).  Not exported.
 */
#ifndef PIXTOOLS_H
#define PIXTOOLS_H

#include "vsInternal.h"

#define PX_EPS 1e-9

/* A tool rect laid onto an image: the rect in pixels and the clipped box of pixels whose centres lie in it. */
typedef struct PxArea {
    VsPixRect pr;
    int x0, y0, x1, y1;                 /* inclusive, inside the image */
    int axis;                           /* axis aligned: every pixel of the box belongs to the rect */
    int clipped;                        /* part of the rect lies outside the image */
} PxArea;

/* Fills a; returns -1 when no pixel of the rect lies in the image. */
int pxArea(const VsImg *img, const VsPixRect *pr, PxArea *a);

static inline int pxInside(const PxArea *a, int x, int y)
{
    return a->axis || vsPixRectContains(&a->pr, x, y);
}

/* Nearest pixel index of a coordinate (pixel centres at integers, halves go down like the rect rule). */
static inline int pxNearest(double v) { return (int)ceil(v - 0.5 - PX_EPS); }

static inline int pxClampI(int v, int lo, int hi) { return v < lo ? lo : (v > hi ? hi : v); }

/* A readable window of grey pixels in image coordinates; reads outside it are clamped to its edge. */
typedef struct PxSrc {
    const uint8_t *p;
    int span, ox, oy, w, h;
    uint8_t *owned;
} PxSrc;

/* The box [x0..x1] x [y0..y1] widened by margin (clipped to the image); copied when copy != 0, else read in place. */
int pxSrcOpen(PxSrc *s, const VsImg *img, int x0, int y0, int x1, int y1, int margin, int copy);
void pxSrcClose(PxSrc *s);

static inline int pxGet(const PxSrc *s, int x, int y)
{
    x = pxClampI(x - s->ox, 0, s->w - 1);
    y = pxClampI(y - s->oy, 0, s->h - 1);
    return s->p[(size_t)y * s->span + x];
}

/* Sobel gradient magnitude / 4 (a step of height d gives about d). */
int pxSobel4(const PxSrc *s, int x, int y);

/* World units squared per pixel near pixel (px, py). */
double pxAreaScale(const VsImg *img, double px, double py);

/* Milliseconds from a monotonic clock. */
double pxMsNow(void);

static inline int pxFail(uint32_t flags) { return (flags & 0xFFFFu) ? -1 : 0; }

#endif
