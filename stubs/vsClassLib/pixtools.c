/*
 * pixtools.c - STAND-IN for the native vision library: the pixel tools.
 *
 * Copy, Threshold, Convolve, EdgeFilter, binary and grey morphology, Boxcar, Arithmetic and Transform
 * (the measuring pixel tools are in pixcount.c).
 * The real tools run pipelined on the maker's image hardware with many more options; these do the
 * plain version of each operation on the 8-bit grey plane of the handles they are given: 3x3
 * neighbourhoods, nearest or bilinear sampling, exact counts.  A tool with an output image writes the
 * rect's result into the output's rect of the same size centred at dOutCenter; in and out may be the
 * same image (the tool then reads from a copy).
 */
#include "pixtools.h"
#include <time.h>

/* ------------------------------------------------------------------ shared helpers */

int pxArea(const VsImg *img, const VsPixRect *pr, PxArea *a)
{
    a->pr = *pr;
    a->axis = fabs(pr->uy) < PX_EPS || fabs(pr->ux) < PX_EPS;
    if (!(pr->w > 0) || !(pr->h > 0) || fabs(pr->cx) > 1e8 || fabs(pr->cy) > 1e8 || pr->w > 1e8 || pr->h > 1e8) {
        a->x0 = a->y0 = 0;
        a->x1 = a->y1 = -1;
        a->clipped = 1;
        return -1;
    }
    int r = vsPixRectBounds(pr, img, &a->x0, &a->y0, &a->x1, &a->y1);
    a->clipped = r != 0;
    return r < 0 ? -1 : 0;
}

int pxSrcOpen(PxSrc *s, const VsImg *img, int x0, int y0, int x1, int y1, int margin, int copy)
{
    s->owned = NULL;
    if (!copy) {
        s->p = img->pbBuf;
        s->span = img->iSpan;
        s->ox = s->oy = 0;
        s->w = img->iWidth;
        s->h = img->iHeight;
        return 0;
    }
    x0 = pxClampI(x0 - margin, 0, img->iWidth - 1);
    y0 = pxClampI(y0 - margin, 0, img->iHeight - 1);
    x1 = pxClampI(x1 + margin, 0, img->iWidth - 1);
    y1 = pxClampI(y1 + margin, 0, img->iHeight - 1);
    s->ox = x0;
    s->oy = y0;
    s->w = s->span = x1 - x0 + 1;
    s->h = y1 - y0 + 1;
    s->owned = malloc((size_t)s->w * s->h);
    if (!s->owned)
        return -1;
    for (int y = 0; y < s->h; y++)
        memcpy(s->owned + (size_t)y * s->w, img->pbBuf + (size_t)(y + y0) * img->iSpan + x0, s->w);
    s->p = s->owned;
    return 0;
}

void pxSrcClose(PxSrc *s)
{
    free(s->owned);
    s->owned = NULL;
}

int pxSobel4(const PxSrc *s, int x, int y)
{
    int a = pxGet(s, x - 1, y - 1), b = pxGet(s, x, y - 1), c = pxGet(s, x + 1, y - 1);
    int d = pxGet(s, x - 1, y), f = pxGet(s, x + 1, y);
    int g = pxGet(s, x - 1, y + 1), h = pxGet(s, x, y + 1), i = pxGet(s, x + 1, y + 1);
    int gx = (c + 2 * f + i) - (a + 2 * d + g), gy = (g + 2 * h + i) - (a + 2 * b + c);
    return (int)(sqrt((double)gx * gx + (double)gy * gy) / 4 + 0.5);
}

double pxAreaScale(const VsImg *img, double px, double py)
{
    double x0, y0, x1, y1, x2, y2;
    vsToWorld(img, px, py, &x0, &y0);
    vsToWorld(img, px + 1, py, &x1, &y1);
    vsToWorld(img, px, py + 1, &x2, &y2);
    return fabs((x1 - x0) * (y2 - y0) - (y1 - y0) * (x2 - x0));
}

double pxMsNow(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec * 1e3 + ts.tv_nsec / 1e6;
}

static int msbMask(int msb) { return (1 << (msb + 1)) - 1; }

/* The output offset in pixels: where the output rect (centred at outCenter, world units of out) sits relative to pr. */
static void outOffset(const VsImg *out, const double *outCenter, const VsPixRect *pr, int *dx, int *dy)
{
    double ox, oy;
    vsToPixel(out, outCenter[0], outCenter[1], &ox, &oy);
    *dx = (int)floor(ox - pr->cx + 0.5);
    *dy = (int)floor(oy - pr->cy + 0.5);
}

/* Input rect into the input overlay, output rect into the output overlay, as the display modes ask. */
static void drawInOut(VsImg *in, const VsPixRect *pr, int inMode, VsImg *out, int dx, int dy, int outMode)
{
    int c = vsGraphicsColor(inMode, VS_OVL_GREEN);
    if (c)
        vsOvlRect(in, pr, c);
    c = vsGraphicsColor(outMode, VS_OVL_GREEN);
    if (c) {
        VsPixRect o = *pr;
        o.cx += dx;
        o.cy += dy;
        vsOvlRect(out, &o, c);
    }
}

/* ------------------------------------------------------------------ one-input pixel operations */

/* Computes one output value (or on/off for binary output) of the pixel (x, y) of the input. */
typedef int (*PxFn)(const void *ctx, const PxSrc *s, int x, int y);

typedef struct PxJob {
    VsImg *in, *out;
    VsPixRect pr;
    int dx, dy, margin;
    PxFn fn;
    const void *ctx;
    int binary, protect, bit;           /* binary output: 255 / 0, or only bit `bit` when protect */
    int clipped;                        /* result: part of the rect or of the output fell outside */
} PxJob;

/* Runs job->fn over the rect; 0 when done, -1 when the rect misses the input, -2 when out of memory. */
static int pxRun(PxJob *job)
{
    PxArea a;
    PxSrc s;
    if (pxArea(job->in, &job->pr, &a) < 0)
        return -1;
    job->clipped = a.clipped;
    if (pxSrcOpen(&s, job->in, a.x0, a.y0, a.x1, a.y1, job->margin, job->in->pbBuf == job->out->pbBuf) < 0)
        return -2;
    VsImg *out = job->out;
    uint8_t mask = (uint8_t)(1u << (job->bit & 7));
    for (int y = a.y0; y <= a.y1; y++) {
        int oy = y + job->dy;
        if (oy < 0 || oy >= out->iHeight) {
            job->clipped = 1;
            continue;
        }
        for (int x = a.x0; x <= a.x1; x++) {
            if (!pxInside(&a, x, y))
                continue;
            int ox = x + job->dx;
            if (ox < 0 || ox >= out->iWidth) {
                job->clipped = 1;
                continue;
            }
            int v = job->fn(job->ctx, &s, x, y);
            uint8_t *q = vsPix(out, ox, oy);
            if (!job->binary)
                *q = (uint8_t)pxClampI(v, 0, 255);
            else if (job->protect)
                *q = v ? (uint8_t)(*q | mask) : (uint8_t)(*q & ~mask);
            else
                *q = v ? 255 : 0;
        }
    }
    pxSrcClose(&s);
    vsImgModified(out);
    return 0;
}

/* Binds in and out images and the rect of a one-input tool; 0 when both images are valid. */
static int jobBegin(PxJob *job, vsHandle hIn, vsHandle hOut, const VsStToolRect *rect, const double *outCenter)
{
    memset(job, 0, sizeof *job);
    job->in = vsImg(hIn);
    job->out = vsImg(hOut);
    if (!job->in || !job->out)
        return -1;
    vsToolRectToPix(job->in, rect, &job->pr);
    outOffset(job->out, outCenter, &job->pr, &job->dx, &job->dy);
    return 0;
}

/* Sets the rect and output centre defaults shared by the one-input tools. */
static void initRect(VsStToolRect *dst, double *outCenter, const VsStToolRect *src)
{
    if (src)
        *dst = *src;
    outCenter[0] = dst->dCenter[0];
    outCenter[1] = dst->dCenter[1];
}

/* ------------------------------------------------------------------ Copy */

enum {
    COPY_INVALID_CAM_IMAGE = 1, COPY_INVALID_INPUT_MSB = 8, COPY_INVALID_OUTPUT_MSB = 16, COPY_INVALID_BIT_DEPTH = 32,
    COPY_INVALID_INPUT_RECT = 256, COPY_INVALID_OUTPUT_RECT = 512, COPY_INVALID_ZOOM_FACTOR = 1024,
    COPY_ALLOC_FAILED = 2, COPY_INPUT_RECT_CLIPPED = 131072, COPY_OUTPUT_RECT_CLIPPED = 262144
};

VS_API int32_t vsCreateCopy(vsHandle oInCamImage, int32_t yWorldSpace, const VsStToolRect *ptToolRect, int32_t yProtection,
                            vsHandle oOutCamImage, VsStCopy *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_COPY;
    pt->oInCamImage = oInCamImage;
    pt->oOutCamImage = oOutCamImage;
    pt->yWorldSpace = yWorldSpace;
    pt->yProtection = yProtection;
    initRect(&pt->tToolRect, pt->dOutCenter, ptToolRect);
    pt->iInMSB = pt->iOutMSB = 7;
    pt->iBitDepth = 8;
    pt->dXZoom = pt->dYZoom = 1;
    if (!vsImg(oInCamImage) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = COPY_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

VS_API int32_t vsCopy(VsStCopy *pt)
{
    if (!pt)
        return -1;
    uint32_t fl = 0;
    VsImg *in = vsImg(pt->oInCamImage), *out = vsImg(pt->oOutCamImage);
    if (!in || !out)
        fl |= COPY_INVALID_CAM_IMAGE;
    if (pt->iInMSB < 0 || pt->iInMSB > 7)
        fl |= COPY_INVALID_INPUT_MSB;
    if (pt->iOutMSB < 0 || pt->iOutMSB > 7)
        fl |= COPY_INVALID_OUTPUT_MSB;
    if (!fl && (pt->iBitDepth < 1 || pt->iBitDepth > pt->iInMSB + 1 || pt->iBitDepth > pt->iOutMSB + 1))
        fl |= COPY_INVALID_BIT_DEPTH;
    if (!(pt->dXZoom > 0 && pt->dXZoom <= 64) || !(pt->dYZoom > 0 && pt->dYZoom <= 64))
        fl |= COPY_INVALID_ZOOM_FACTOR;
    if (fl)
        return pt->iResultFlags = fl, -1;

    VsPixRect pr;
    double ocx, ocy;
    if (pt->yWorldSpace) {
        vsToolRectToPix(in, &pt->tToolRect, &pr);
        vsToPixel(out, pt->dOutCenter[0], pt->dOutCenter[1], &ocx, &ocy);
    } else {
        vsToolRectAsPix(&pt->tToolRect, &pr);
        ocx = pt->dOutCenter[0];
        ocy = pt->dOutCenter[1];
    }
    PxArea a;
    if (pxArea(in, &pr, &a) < 0)
        return pt->iResultFlags = COPY_INVALID_INPUT_RECT, -1;
    if (a.clipped)
        fl |= COPY_INPUT_RECT_CLIPPED;
    int ow = (int)floor(pr.w * pt->dXZoom + 0.5), oh = (int)floor(pr.h * pt->dYZoom + 0.5);
    int ox0 = (int)ceil(ocx - ow / 2.0 - PX_EPS), oy0 = (int)ceil(ocy - oh / 2.0 - PX_EPS);
    if (ow < 1 || oh < 1 || ox0 + ow <= 0 || oy0 + oh <= 0 || ox0 >= out->iWidth || oy0 >= out->iHeight)
        return pt->iResultFlags = fl | COPY_INVALID_OUTPUT_RECT, -1;
    if (ox0 < 0 || oy0 < 0 || ox0 + ow > out->iWidth || oy0 + oh > out->iHeight)
        fl |= COPY_OUTPUT_RECT_CLIPPED;

    PxSrc s;
    if (pxSrcOpen(&s, in, a.x0, a.y0, a.x1, a.y1, 1, in->pbBuf == out->pbBuf) < 0)
        return pt->iResultFlags = fl | COPY_ALLOC_FAILED, -1;
    /* sub-samples per output pixel: one (nearest), or all the input pixels it covers (pyramid) */
    int ns = pt->yPyramid ? pxClampI((int)ceil(1 / pt->dXZoom - 1e-6), 1, 16) : 1;
    int nt = pt->yPyramid ? pxClampI((int)ceil(1 / pt->dYZoom - 1e-6), 1, 16) : 1;
    int depth = pt->iBitDepth, inShift = pt->iInMSB + 1 - depth, outShift = pt->iOutMSB + 1 - depth;
    int dmask = msbMask(depth - 1), obits = dmask << outShift;
    double su = pr.w / ow, sv = pr.h / oh;   /* rect units per output pixel */
    for (int j = 0; j < oh; j++) {
        int oy = oy0 + j;
        if (oy < 0 || oy >= out->iHeight)
            continue;
        int jj = pt->yMirrorV ? oh - 1 - j : j;
        for (int i = 0; i < ow; i++) {
            int ox = ox0 + i;
            if (ox < 0 || ox >= out->iWidth)
                continue;
            int ii = pt->yMirrorH ? ow - 1 - i : i, sum = 0, n = 0;
            for (int kt = 0; kt < nt; kt++) {
                double t = -pr.h / 2 + (jj + (kt + 0.5) / nt) * sv;
                for (int ks = 0; ks < ns; ks++) {
                    double sc = -pr.w / 2 + (ii + (ks + 0.5) / ns) * su, x, y;
                    vsPixRectPoint(&pr, sc, t, &x, &y);
                    int xi = pxNearest(x), yi = pxNearest(y);
                    if (xi < 0 || yi < 0 || xi >= in->iWidth || yi >= in->iHeight)
                        continue;
                    sum += (pxGet(&s, xi, yi) >> inShift) & dmask;
                    n++;
                }
            }
            if (!n)
                continue;
            int v = (sum + n / 2) / n;
            uint8_t *q = vsPix(out, ox, oy);
            *q = (uint8_t)(pt->yProtection ? ((*q & ~obits) | (v << outShift)) : (v << outShift));
        }
    }
    pxSrcClose(&s);
    vsImgModified(out);
    int c = vsGraphicsColor(pt->eInDisplayMode, VS_OVL_GREEN);
    if (c)
        vsOvlRect(in, &pr, c);
    c = vsGraphicsColor(pt->eOutDisplayMode, VS_OVL_GREEN);
    if (c) {
        VsPixRect o = {ox0 + (ow - 1) / 2.0, oy0 + (oh - 1) / 2.0, 1, 0, 0, 1, ow, oh, 0};
        vsOvlRect(out, &o, c);
    }
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeCopy(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ Threshold */

enum {
    THRESHOLD_INVALID_CAM_IMAGE = 0x1, THRESHOLD_INVALID_BITPLANE = 0x4, THRESHOLD_INVALID_MSB = 0x8,
    THRESHOLD_RECT_OUT_BOUND = 0x20, THRESHOLD_ALLOC_FAILED = 0x80, THRESHOLD_RECT_CLIPPED = 0x10000
};

VS_API int32_t vsCreateThreshold(vsHandle oInCamImage, int32_t iInMSB, int32_t lBlackToWhite, int32_t lWhiteToBlack,
                                 const VsStToolRect *ptToolRect, vsHandle oOutCamImage, int32_t iOutBitPlane,
                                 int32_t yProtectBits, VsStThreshold *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_THRESHOLD;
    pt->oInCamImage = oInCamImage;
    pt->oOutCamImage = oOutCamImage;
    pt->iMaxInMSB = pt->iMaxOutBitPlane = 7;
    initRect(&pt->tToolRect, pt->dOutCenter, ptToolRect);
    pt->iInMSB = iInMSB;
    pt->lBlackToWhite = lBlackToWhite;
    pt->lWhiteToBlack = lWhiteToBlack;
    pt->iOutBitPlane = iOutBitPlane;
    pt->yProtectBits = yProtectBits;
    if (!vsImg(oInCamImage) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = THRESHOLD_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

typedef struct { int mask, lo, hi; } ThreshCtx;

static int threshFn(const void *c, const PxSrc *s, int x, int y)
{
    const ThreshCtx *t = c;
    int v = pxGet(s, x, y) & t->mask;
    return v >= t->lo && v <= t->hi;
}

VS_API int32_t vsThreshold(VsStThreshold *pt)
{
    if (!pt)
        return -1;
    PxJob job;
    uint32_t fl = 0;
    if (jobBegin(&job, pt->oInCamImage, pt->oOutCamImage, &pt->tToolRect, pt->dOutCenter) < 0)
        return pt->iResultFlags = THRESHOLD_INVALID_CAM_IMAGE, -1;
    if (pt->iInMSB < 0 || pt->iInMSB > 7)
        fl |= THRESHOLD_INVALID_MSB;
    if (pt->iOutBitPlane < 0 || pt->iOutBitPlane > 7)
        fl |= THRESHOLD_INVALID_BITPLANE;
    if (fl)
        return pt->iResultFlags = fl, -1;
    ThreshCtx ctx = {msbMask(pt->iInMSB), pt->lBlackToWhite, pt->lWhiteToBlack};
    job.fn = threshFn;
    job.ctx = &ctx;
    job.binary = 1;
    job.protect = pt->yProtectBits;
    job.bit = pt->iOutBitPlane;
    int r = pxRun(&job);
    if (r == -1)
        fl |= THRESHOLD_RECT_OUT_BOUND;
    else if (r == -2)
        fl |= THRESHOLD_ALLOC_FAILED;
    else {
        if (job.clipped)
            fl |= THRESHOLD_RECT_CLIPPED;
        drawInOut(job.in, &job.pr, pt->eInDisplayMode, job.out, job.dx, job.dy, pt->eOutDisplayMode);
    }
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeThreshold(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ Convolve */

enum {
    CONV_INVALID_CAM_IMAGE = 1, CONV_INVALID_MSB = 4, CONV_INVALID_SHIFT_AMOUNT = 8, CONV_INVALID_KERNEL_SIZE = 16,
    CONV_INVALID_KERNEL_INDEX = 32, CONV_RECT_OUT_BOUND = 64, CONV_ALLOC_FAILED = 128, CONV_RECT_CLIPPED = 65536
};
enum {
    CONV_FILTER_NONE, CONV_FILTER_IDENTITY, CONV_FILTER_SHARP, CONV_FILTER_LOWPASS, CONV_FILTER_LAPLACIAN,
    CONV_FILTER_GAUSSIAN, CONV_FILTER_LAPLACIAN_GAUSSIAN, CONV_FILTER_EDGE_H, CONV_FILTER_EDGE_V, CONV_FILTER_EDGE_DL,
    CONV_FILTER_EDGE_DR, CONV_FILTER_LOWPASS_H, CONV_FILTER_LOWPASS_V
};

/* The predefined kernels: width, height and weights row by row. */
static const struct { int w, h; int k[25]; } kConvKernels[] = {
    [CONV_FILTER_IDENTITY] = {3, 3, {0, 0, 0, 0, 1, 0, 0, 0, 0}},
    [CONV_FILTER_SHARP] = {3, 3, {0, -1, 0, -1, 5, -1, 0, -1, 0}},
    [CONV_FILTER_LOWPASS] = {3, 3, {1, 1, 1, 1, 1, 1, 1, 1, 1}},
    [CONV_FILTER_LAPLACIAN] = {3, 3, {-1, -1, -1, -1, 8, -1, -1, -1, -1}},
    [CONV_FILTER_GAUSSIAN] = {3, 3, {1, 2, 1, 2, 4, 2, 1, 2, 1}},
    [CONV_FILTER_LAPLACIAN_GAUSSIAN] = {5, 5, {0, 0, -1, 0, 0, 0, -1, -2, -1, 0, -1, -2, 16, -2, -1, 0, -1, -2, -1, 0,
                                               0, 0, -1, 0, 0}},
    [CONV_FILTER_EDGE_H] = {3, 3, {-1, -2, -1, 0, 0, 0, 1, 2, 1}},
    [CONV_FILTER_EDGE_V] = {3, 3, {-1, 0, 1, -2, 0, 2, -1, 0, 1}},
    [CONV_FILTER_EDGE_DL] = {3, 3, {0, 1, 2, -1, 0, 1, -2, -1, 0}},
    [CONV_FILTER_EDGE_DR] = {3, 3, {2, 1, 0, 1, 0, -1, 0, -1, -2}},
    [CONV_FILTER_LOWPASS_H] = {3, 1, {1, 1, 1}},
    [CONV_FILTER_LOWPASS_V] = {1, 3, {1, 1, 1}},
};

VS_API int32_t vsCreateConvolve(vsHandle oInCamImage, int32_t iInMSB, const VsStToolRect *ptToolRect, vsHandle oOutCamImage,
                                VsStConvolve *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_CONVOLVE;
    pt->oInCamImage = oInCamImage;
    pt->oOutCamImage = oOutCamImage;
    initRect(&pt->tToolRect, pt->dOutCenter, ptToolRect);
    pt->yPreDefinedKernel = -1;
    pt->vbFilterType = CONV_FILTER_IDENTITY;
    pt->iKernelRadius = 1;
    pt->iInMSB = iInMSB;
    pt->iOutMSB = 7;
    if (!vsImg(oInCamImage) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = CONV_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

VS_API int32_t vsDefineConvolveKernel(VsStConvolve *pt, int32_t iKernelIndex, int32_t iWidth, int32_t iHeight,
                                      const int16_t *psKernel)
{
    if (!pt)
        return -1;
    if (iKernelIndex < 0 || iKernelIndex >= VS_MAX_CONV_KERNELS)
        return pt->iResultFlags = CONV_INVALID_KERNEL_INDEX, -1;
    if (!psKernel || iWidth < 1 || iHeight < 1 || iWidth > 15 || iHeight > 15 || !(iWidth & 1) || !(iHeight & 1))
        return pt->iResultFlags = CONV_INVALID_KERNEL_SIZE, -1;
    int16_t *k = malloc(sizeof(int16_t) * iWidth * iHeight);
    if (!k)
        return pt->iResultFlags = CONV_ALLOC_FAILED, -1;
    memcpy(k, psKernel, sizeof(int16_t) * iWidth * iHeight);
    free(pt->psKernel[iKernelIndex]);
    pt->psKernel[iKernelIndex] = k;
    pt->iKernelWidth[iKernelIndex] = iWidth;
    pt->iKernelHeight[iKernelIndex] = iHeight;
    pt->iResultFlags = 0;
    return 0;
}

typedef struct { int w, h, k[225], div, shift, absval, mask; } ConvCtx;

static int convFn(const void *c, const PxSrc *s, int x, int y)
{
    const ConvCtx *k = c;
    int sum = 0, n = 0;
    for (int j = 0; j < k->h; j++)
        for (int i = 0; i < k->w; i++, n++)
            if (k->k[n])
                sum += k->k[n] * (pxGet(s, x + i - k->w / 2, y + j - k->h / 2) & k->mask);
    if (k->absval && sum < 0)
        sum = -sum;
    if (sum < 0)
        return 0;
    return k->div > 1 ? (sum + k->div / 2) / k->div : sum >> k->shift;
}

VS_API int32_t vsConvolve(VsStConvolve *pt)
{
    if (!pt)
        return -1;
    PxJob job;
    uint32_t fl = 0;
    ConvCtx ctx;
    if (jobBegin(&job, pt->oInCamImage, pt->oOutCamImage, &pt->tToolRect, pt->dOutCenter) < 0)
        return pt->iResultFlags = CONV_INVALID_CAM_IMAGE, -1;
    if (pt->iInMSB < 0 || pt->iInMSB > 7)
        return pt->iResultFlags = CONV_INVALID_MSB, -1;
    memset(&ctx, 0, sizeof ctx);
    ctx.mask = msbMask(pt->iInMSB);
    ctx.absval = pt->yAbsoluteValue;
    if (pt->yPreDefinedKernel) {
        int f = pt->vbFilterType;
        if (f < CONV_FILTER_NONE || f > CONV_FILTER_LOWPASS_V)
            return pt->iResultFlags = CONV_INVALID_KERNEL_INDEX, -1;
        if (f == CONV_FILTER_NONE)
            return pt->iResultFlags = 0, 0;
        ctx.w = kConvKernels[f].w;
        ctx.h = kConvKernels[f].h;
        for (int n = 0; n < ctx.w * ctx.h; n++)
            ctx.div += (ctx.k[n] = kConvKernels[f].k[n]);
    } else {
        int i = pt->iKernelIndex;
        if (i < 0 || i >= VS_MAX_CONV_KERNELS || !pt->psKernel[i])
            return pt->iResultFlags = CONV_INVALID_KERNEL_INDEX, -1;
        if (pt->iOutShift < 0 || pt->iOutShift > 30)
            return pt->iResultFlags = CONV_INVALID_SHIFT_AMOUNT, -1;
        ctx.w = pt->iKernelWidth[i];
        ctx.h = pt->iKernelHeight[i];
        if (ctx.w < 1 || ctx.h < 1 || ctx.w > 15 || ctx.h > 15)
            return pt->iResultFlags = CONV_INVALID_KERNEL_SIZE, -1;
        for (int n = 0; n < ctx.w * ctx.h; n++)
            ctx.k[n] = pt->psKernel[i][n];
        ctx.shift = pt->iOutShift;
    }
    job.fn = convFn;
    job.ctx = &ctx;
    job.margin = (ctx.w > ctx.h ? ctx.w : ctx.h) / 2;
    int r = pxRun(&job);
    if (r == -1)
        fl |= CONV_RECT_OUT_BOUND;
    else if (r == -2)
        fl |= CONV_ALLOC_FAILED;
    else {
        if (job.clipped)
            fl |= CONV_RECT_CLIPPED;
        drawInOut(job.in, &job.pr, pt->eInDisplayMode, job.out, job.dx, job.dy, pt->eOutDisplayMode);
    }
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeConvolve(void *p)
{
    VsStConvolve *pt = p;
    for (int i = 0; i < VS_MAX_CONV_KERNELS; i++) {
        free(pt->psKernel[i]);
        pt->psKernel[i] = NULL;
    }
}

/* ------------------------------------------------------------------ EdgeFilter */

enum {
    EFILTER_INVALID_CAM_IMAGE = 1, EFILTER_INVALID_MSB = 4, EFILTER_INVALID_SHIFT = 8, EFILTER_INVALID_OPTION = 16,
    EFILTER_INVALID_BITPLANE = 32, EFILTER_RECT_OUT_BOUND = 128, EFILTER_ALLOC_FAILED = 256, EFILTER_RECT_CLIPPED = 65536
};

VS_API int32_t vsCreateEdgeFilter(vsHandle oInCamImage, int32_t iInMSB, const VsStToolRect *ptToolRect, int32_t eMethod,
                                  int32_t yThreshold, vsHandle oOutCamImage, int32_t iOutBitPlane, int32_t yProtectBits,
                                  VsStEdgeFilter *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_EDGEFILTER;
    pt->oInCamImage = oInCamImage;
    pt->oOutCamImage = oOutCamImage;
    initRect(&pt->tToolRect, pt->dOutCenter, ptToolRect);
    pt->eMethod = eMethod;
    pt->iInMSB = iInMSB;
    pt->yThreshold = yThreshold;
    pt->iThreshold = 32;
    pt->iOutBitPlane = iOutBitPlane;
    pt->yProtectBits = yProtectBits;
    if (!vsImg(oInCamImage) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = EFILTER_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

typedef struct { int method, mask, inShift, thresh, threshold, outShift; } EdgeCtx;

static int edgeFn(const void *c, const PxSrc *s, int x, int y)
{
    const EdgeCtx *e = c;
#define EP(dx, dy) ((pxGet(s, x + (dx), y + (dy)) & e->mask) >> e->inShift)
    double mag;
    if (e->method == 0) {
        int gx = EP(1, -1) + 2 * EP(1, 0) + EP(1, 1) - EP(-1, -1) - 2 * EP(-1, 0) - EP(-1, 1);
        int gy = EP(-1, 1) + 2 * EP(0, 1) + EP(1, 1) - EP(-1, -1) - 2 * EP(0, -1) - EP(1, -1);
        mag = sqrt((double)gx * gx + (double)gy * gy) / 4;
    } else {
        int g1 = EP(1, 1) - EP(0, 0), g2 = EP(1, 0) - EP(0, 1);
        mag = sqrt((double)g1 * g1 + (double)g2 * g2);
    }
#undef EP
    int m = (int)(mag + 0.5);
    return e->thresh ? m >= e->threshold : m >> e->outShift;
}

VS_API int32_t vsEdgeFilter(VsStEdgeFilter *pt)
{
    if (!pt)
        return -1;
    PxJob job;
    uint32_t fl = 0;
    if (jobBegin(&job, pt->oInCamImage, pt->oOutCamImage, &pt->tToolRect, pt->dOutCenter) < 0)
        return pt->iResultFlags = EFILTER_INVALID_CAM_IMAGE, -1;
    if (pt->iInMSB < 0 || pt->iInMSB > 7)
        fl |= EFILTER_INVALID_MSB;
    if (pt->iInShift < 0 || pt->iInShift > 7 || pt->iOutShift < 0 || pt->iOutShift > 15)
        fl |= EFILTER_INVALID_SHIFT;
    if (pt->eMethod != 0 && pt->eMethod != 1)
        fl |= EFILTER_INVALID_OPTION;
    if (pt->yThreshold && (pt->iOutBitPlane < 0 || pt->iOutBitPlane > 7))
        fl |= EFILTER_INVALID_BITPLANE;
    if (fl)
        return pt->iResultFlags = fl, -1;
    EdgeCtx ctx = {pt->eMethod, msbMask(pt->iInMSB), pt->iInShift, pt->yThreshold, pt->iThreshold, pt->iOutShift};
    job.fn = edgeFn;
    job.ctx = &ctx;
    job.margin = 1;
    job.binary = pt->yThreshold != 0;
    job.protect = pt->yProtectBits;
    job.bit = pt->iOutBitPlane;
    int r = pxRun(&job);
    if (r == -1)
        fl |= EFILTER_RECT_OUT_BOUND;
    else if (r == -2)
        fl |= EFILTER_ALLOC_FAILED;
    else {
        if (job.clipped)
            fl |= EFILTER_RECT_CLIPPED;
        drawInOut(job.in, &job.pr, pt->eInDisplayMode, job.out, job.dx, job.dy, pt->eOutDisplayMode);
    }
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeEdgeFilter(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ binary morphology */

enum {
    BMORPH_INVALID_CAM_IMAGE = 1, BMORPH_INVALID_BITPLANE = 4, BMORPH_INVALID_OPERATION = 8, BMORPH_RECT_OUT_BOUND = 32,
    BMORPH_ALLOC_FAILED = 64, BMORPH_RECT_CLIPPED = 65536
};
enum { BMORPH_ERODE, BMORPH_DILATE, BMORPH_BOUNDARY, BMORPH_USER, BMORPH_CLOSE };

VS_API int32_t vsCreateBMorph(vsHandle oInCamImage, int32_t iInBitPlane, const VsStToolRect *ptToolRect, int32_t eOperation,
                              vsHandle oOutCamImage, int32_t iOutBitPlane, int32_t yProtectBits, VsStBMorph *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_BMORPH;
    pt->oInCamImage = oInCamImage;
    pt->oOutCamImage = oOutCamImage;
    initRect(&pt->tToolRect, pt->dOutCenter, ptToolRect);
    pt->iInBitPlane = iInBitPlane;
    pt->eOperation = eOperation;
    pt->iOutBitPlane = iOutBitPlane;
    pt->yProtectBits = yProtectBits;
    if (!vsImg(oInCamImage) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = BMORPH_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

VS_API int32_t vsDefineBMorph(VsStBMorph *pt, int32_t iMapIndex, const uint8_t *pbMap)
{
    if (!pt)
        return -1;
    if (iMapIndex < 0 || iMapIndex >= VS_MAX_BMORPH_MAPS || !pbMap)
        return pt->iResultFlags = BMORPH_INVALID_OPERATION, -1;
    memcpy(pt->ucMaps[iMapIndex], pbMap, 512);
    pt->iMapIndex = iMapIndex;
    pt->iResultFlags = 0;
    return 0;
}

/* The 9-bit neighbourhood code of (x, y) in a 0/1 window: bit k = neighbour k, row-major from the top left. */
static int nbCode(const PxSrc *b, int x, int y)
{
    int code = 0, k = 0;
    for (int j = -1; j <= 1; j++)
        for (int i = -1; i <= 1; i++, k++)
            if (pxGet(b, x + i, y + j))
                code |= 1 << k;
    return code;
}

typedef struct { const PxSrc *bin; int op; const uint8_t *map; } BMorphCtx;

static int bmorphFn(const void *c, const PxSrc *s, int x, int y)
{
    const BMorphCtx *m = c;
    (void)s;
    int code = nbCode(m->bin, x, y);
    switch (m->op) {
    case BMORPH_ERODE: case BMORPH_CLOSE: return code == 511;
    case BMORPH_DILATE: return code != 0;
    case BMORPH_BOUNDARY: return (code & 16) && code != 511;
    default: return m->map[code] != 0;
    }
}

/* A 0/1 window over the box widened by margin: bit `bit` of the image's pixels, or the dilation of another window. */
static int binWindow(PxSrc *w, const VsImg *img, const PxArea *a, int margin, int bit, const PxSrc *dilateOf)
{
    if (pxSrcOpen(w, img, a->x0, a->y0, a->x1, a->y1, margin, 1) < 0)
        return -1;
    for (int y = 0; y < w->h; y++)
        for (int x = 0; x < w->w; x++) {
            uint8_t *q = w->owned + (size_t)y * w->w + x;
            *q = dilateOf ? nbCode(dilateOf, x + w->ox, y + w->oy) != 0 : (*q >> bit) & 1;
        }
    return 0;
}

VS_API int32_t vsBMorph(VsStBMorph *pt)
{
    if (!pt)
        return -1;
    PxJob job;
    PxArea a;
    PxSrc bin, dil;
    uint32_t fl = 0;
    if (jobBegin(&job, pt->oInCamImage, pt->oOutCamImage, &pt->tToolRect, pt->dOutCenter) < 0)
        return pt->iResultFlags = BMORPH_INVALID_CAM_IMAGE, -1;
    if (pt->iInBitPlane < 0 || pt->iInBitPlane > 7 || pt->iOutBitPlane < 0 || pt->iOutBitPlane > 7)
        fl |= BMORPH_INVALID_BITPLANE;
    if (pt->eOperation < BMORPH_ERODE || pt->eOperation > BMORPH_CLOSE ||
        (pt->eOperation == BMORPH_USER && (pt->iMapIndex < 0 || pt->iMapIndex >= VS_MAX_BMORPH_MAPS)))
        fl |= BMORPH_INVALID_OPERATION;
    if (fl)
        return pt->iResultFlags = fl, -1;
    if (pxArea(job.in, &job.pr, &a) < 0)
        return pt->iResultFlags = BMORPH_RECT_OUT_BOUND, -1;
    int close = pt->eOperation == BMORPH_CLOSE;
    if (binWindow(&bin, job.in, &a, 2, pt->iInBitPlane, NULL) < 0)
        return pt->iResultFlags = BMORPH_ALLOC_FAILED, -1;
    if (close && binWindow(&dil, job.in, &a, 1, 0, &bin) < 0) {
        pxSrcClose(&bin);
        return pt->iResultFlags = BMORPH_ALLOC_FAILED, -1;
    }
    BMorphCtx ctx = {close ? &dil : &bin, pt->eOperation, pt->ucMaps[pt->eOperation == BMORPH_USER ? pt->iMapIndex : 0]};
    job.fn = bmorphFn;
    job.ctx = &ctx;
    job.binary = 1;
    job.protect = pt->yProtectBits;
    job.bit = pt->iOutBitPlane;
    int r = pxRun(&job);
    pxSrcClose(&bin);
    if (close)
        pxSrcClose(&dil);
    if (r == -2)
        fl |= BMORPH_ALLOC_FAILED;
    else {
        if (job.clipped)
            fl |= BMORPH_RECT_CLIPPED;
        drawInOut(job.in, &job.pr, pt->eInDisplayMode, job.out, job.dx, job.dy, pt->eOutDisplayMode);
    }
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeBMorph(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ grey morphology */

enum {
    GMORPH_INVALID_CAM_IMAGE = 1, GMORPH_INVALID_MSB = 2, GMORPH_INVALID_OPERATION = 4, GMORPH_RECT_OUT_BOUND = 8,
    GMORPH_ALLOC_FAILED = 16, GMORPH_RECT_CLIPPED = 0x10000
};

VS_API int32_t vsCreateGMorph(vsHandle oInCamImage, int32_t iInMSB, const VsStToolRect *ptToolRect, int32_t eOperation,
                              vsHandle oOutCamImage, VsStGMorph *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_GMORPH;
    pt->oInCamImage = oInCamImage;
    pt->oOutCamImage = oOutCamImage;
    initRect(&pt->tToolRect, pt->dOutCenter, ptToolRect);
    pt->iInMSB = iInMSB;
    pt->eOperation = eOperation;
    if (!vsImg(oInCamImage) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = GMORPH_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

static int gerodeFn(const void *c, const PxSrc *s, int x, int y)
{
    int mask = *(const int *)c, m = 255;
    for (int j = -1; j <= 1; j++)
        for (int i = -1; i <= 1; i++) {
            int v = pxGet(s, x + i, y + j) & mask;
            if (v < m)
                m = v;
        }
    return m;
}

VS_API int32_t vsGMorph(VsStGMorph *pt)
{
    if (!pt)
        return -1;
    PxJob job;
    uint32_t fl = 0;
    if (jobBegin(&job, pt->oInCamImage, pt->oOutCamImage, &pt->tToolRect, pt->dOutCenter) < 0)
        return pt->iResultFlags = GMORPH_INVALID_CAM_IMAGE, -1;
    if (pt->iInMSB < 0 || pt->iInMSB > 7)
        fl |= GMORPH_INVALID_MSB;
    if (pt->eOperation != 0)
        fl |= GMORPH_INVALID_OPERATION;
    if (fl)
        return pt->iResultFlags = fl, -1;
    int mask = msbMask(pt->iInMSB);
    job.fn = gerodeFn;
    job.ctx = &mask;
    job.margin = 1;
    int r = pxRun(&job);
    if (r == -1)
        fl |= GMORPH_RECT_OUT_BOUND;
    else if (r == -2)
        fl |= GMORPH_ALLOC_FAILED;
    else {
        if (job.clipped)
            fl |= GMORPH_RECT_CLIPPED;
        drawInOut(job.in, &job.pr, pt->eInDisplayMode, job.out, job.dx, job.dy, pt->eOutDisplayMode);
    }
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeGMorph(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ Boxcar */

enum {
    BOXCAR_INVALID_CAM_IMAGE = 1, BOXCAR_INVALID_KERNEL_SIZE = 4, BOXCAR_RECT_OUT_BOUND = 8, BOXCAR_ALLOC_FAILED = 16,
    BOXCAR_RECT_CLIPPED = 65536
};

VS_API int32_t vsCreateBoxcar(vsHandle oInCamImage, const VsStToolRect *ptToolRect, vsHandle oOutCamImage, VsStBoxcar *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_BOXCAR;
    pt->oInCamImage = oInCamImage;
    pt->oOutCamImage = oOutCamImage;
    initRect(&pt->tToolRect, pt->dOutCenter, ptToolRect);
    pt->iKernelRadius = 1;
    if (!vsImg(oInCamImage) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = BOXCAR_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

/* Integral image of the (edge-clamped) pixels around the rect's box. */
typedef struct { int64_t *sum; int x0, y0, w, r; } BoxCtx;   /* (x0, y0): image position of the grid's first cell */

static int boxFn(const void *c, const PxSrc *s, int x, int y)
{
    const BoxCtx *b = c;
    (void)s;
    int n = 2 * b->r + 1, i = x - b->r - b->x0, j = y - b->r - b->y0;   /* window: cells i..i+n-1, j..j+n-1 */
    const int64_t *S = b->sum;
    int64_t t = S[(size_t)(j + n) * (b->w + 1) + i + n] - S[(size_t)j * (b->w + 1) + i + n] -
                S[(size_t)(j + n) * (b->w + 1) + i] + S[(size_t)j * (b->w + 1) + i];
    return (int)((t + n * n / 2) / (n * n));
}

VS_API int32_t vsBoxcar(VsStBoxcar *pt)
{
    if (!pt)
        return -1;
    PxJob job;
    PxArea a;
    PxSrc s;
    uint32_t fl = 0;
    if (jobBegin(&job, pt->oInCamImage, pt->oOutCamImage, &pt->tToolRect, pt->dOutCenter) < 0)
        return pt->iResultFlags = BOXCAR_INVALID_CAM_IMAGE, -1;
    int r = pt->iKernelRadius;
    if (r < 0 || r > 127)
        return pt->iResultFlags = BOXCAR_INVALID_KERNEL_SIZE, -1;
    if (pxArea(job.in, &job.pr, &a) < 0)
        return pt->iResultFlags = BOXCAR_RECT_OUT_BOUND, -1;
    BoxCtx ctx = {NULL, a.x0 - r, a.y0 - r, a.x1 - a.x0 + 1 + 2 * r, r};
    int h = a.y1 - a.y0 + 1 + 2 * r;
    ctx.sum = calloc((size_t)(ctx.w + 1) * (h + 1), sizeof(int64_t));
    if (!ctx.sum)
        return pt->iResultFlags = BOXCAR_ALLOC_FAILED, -1;
    pxSrcOpen(&s, job.in, 0, 0, 0, 0, 0, 0);
    for (int j = 0; j < h; j++) {
        int64_t row = 0;
        for (int i = 0; i < ctx.w; i++) {
            row += pxGet(&s, ctx.x0 + i, ctx.y0 + j);
            ctx.sum[(size_t)(j + 1) * (ctx.w + 1) + i + 1] = ctx.sum[(size_t)j * (ctx.w + 1) + i + 1] + row;
        }
    }
    job.fn = boxFn;
    job.ctx = &ctx;
    int rr = pxRun(&job);
    free(ctx.sum);
    if (rr == -2)
        fl |= BOXCAR_ALLOC_FAILED;
    else {
        if (job.clipped)
            fl |= BOXCAR_RECT_CLIPPED;
        drawInOut(job.in, &job.pr, pt->eInDisplayMode, job.out, job.dx, job.dy, pt->eOutDisplayMode);
    }
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeBoxcar(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ Arithmetic */

enum {
    ARITH_INVALID_CAM_IMAGE = 1, ARITH_INVALID_MSB = 4, ARITH_INVALID_SHIFT_VALUE = 8, ARITH_RECT_OUT_BOUND = 16,
    ARITH_INVALID_OPTION = 32, ARITH_UNDEFINED_LUT = 128, ARITH_ALLOC_FAILED = 256, ARITH_RECT_CLIPPED = 65536
};
enum {
    ARITH_ADD, ARITH_SUBTRACT, ARITH_MAXIMUM, ARITH_MINIMUM, ARITH_ACCUMULATE, ARITH_LUT16, ARITH_OR, ARITH_AND,
    ARITH_XOR, ARITH_MULTIPLY, ARITH_SUBTRACT_CLIP, ARITH_DIFFERENCE
};

VS_API int32_t vsCreateArithmetic(vsHandle oInCamImageA, vsHandle oInCamImageB, const VsStToolRect *ptToolRect,
                                  int32_t eOperation, vsHandle oOutCamImage, VsStArithmetic *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_ARITHMETIC;
    pt->oInCamImageA = oInCamImageA;
    pt->oInCamImageB = oInCamImageB;
    pt->oOutCamImage = oOutCamImage;
    initRect(&pt->tToolRectA, pt->dOutCenter, ptToolRect);
    pt->dCenterB[0] = pt->dOutCenter[0];
    pt->dCenterB[1] = pt->dOutCenter[1];
    pt->iInMSB_A = pt->iInMSB_B = pt->iOutMSB = 7;
    pt->eOperation = eOperation;
    if (!vsImg(oInCamImageA) || !vsImg(oInCamImageB) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = ARITH_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

VS_API int32_t vsArithmetic(VsStArithmetic *pt)
{
    if (!pt)
        return -1;
    uint32_t fl = 0;
    VsImg *A = vsImg(pt->oInCamImageA), *B = vsImg(pt->oInCamImageB), *O = vsImg(pt->oOutCamImage);
    if (!A || !B || !O)
        return pt->iResultFlags = ARITH_INVALID_CAM_IMAGE, -1;
    if (pt->iInMSB_A < 0 || pt->iInMSB_A > 7 || pt->iInMSB_B < 0 || pt->iInMSB_B > 7 || pt->iOutMSB < 0 || pt->iOutMSB > 7)
        fl |= ARITH_INVALID_MSB;
    if (pt->iOutShift < 0 || pt->iOutShift > 15)
        fl |= ARITH_INVALID_SHIFT_VALUE;
    if (pt->eOperation == ARITH_LUT16)
        fl |= ARITH_UNDEFINED_LUT;
    else if (pt->eOperation < ARITH_ADD || pt->eOperation > ARITH_DIFFERENCE)
        fl |= ARITH_INVALID_OPTION;
    if (fl)
        return pt->iResultFlags = fl, -1;
    VsPixRect pr;
    PxArea a;
    vsToolRectToPix(A, &pt->tToolRectA, &pr);
    if (pxArea(A, &pr, &a) < 0)
        return pt->iResultFlags = ARITH_RECT_OUT_BOUND, -1;
    int bx, by, dx, dy;
    outOffset(B, pt->dCenterB, &pr, &bx, &by);
    outOffset(O, pt->dOutCenter, &pr, &dx, &dy);
    PxSrc sa, sb;
    if (pxSrcOpen(&sa, A, a.x0, a.y0, a.x1, a.y1, 0, A->pbBuf == O->pbBuf) < 0)
        return pt->iResultFlags = ARITH_ALLOC_FAILED, -1;
    if (pxSrcOpen(&sb, B, pxClampI(a.x0 + bx, 0, B->iWidth - 1), pxClampI(a.y0 + by, 0, B->iHeight - 1),
                  pxClampI(a.x1 + bx, 0, B->iWidth - 1), pxClampI(a.y1 + by, 0, B->iHeight - 1), 0, B->pbBuf == O->pbBuf) < 0) {
        pxSrcClose(&sa);
        return pt->iResultFlags = ARITH_ALLOC_FAILED, -1;
    }
    int ma = msbMask(pt->iInMSB_A), mb = msbMask(pt->iInMSB_B), mo = msbMask(pt->iOutMSB), sh = pt->iOutShift;
    int clipped = a.clipped;
    for (int y = a.y0; y <= a.y1; y++) {
        int yb = y + by, yo = y + dy;
        if (yb < 0 || yb >= B->iHeight || yo < 0 || yo >= O->iHeight) {
            clipped = 1;
            continue;
        }
        for (int x = a.x0; x <= a.x1; x++) {
            int xb = x + bx, xo = x + dx;
            if (!pxInside(&a, x, y))
                continue;
            if (xb < 0 || xb >= B->iWidth || xo < 0 || xo >= O->iWidth) {
                clipped = 1;
                continue;
            }
            int va = pxGet(&sa, x, y) & ma, vb = pxGet(&sb, xb, yb) & mb, v;
            uint8_t *q = vsPix(O, xo, yo);
            switch (pt->eOperation) {
            case ARITH_ADD: v = va + vb; break;
            case ARITH_SUBTRACT: v = va - vb; break;
            case ARITH_MAXIMUM: v = va > vb ? va : vb; break;
            case ARITH_MINIMUM: v = va < vb ? va : vb; break;
            case ARITH_ACCUMULATE: v = *q + va; break;
            case ARITH_OR: v = va | vb; break;
            case ARITH_AND: v = va & vb; break;
            case ARITH_XOR: v = va ^ vb; break;
            case ARITH_MULTIPLY: v = va * vb / 255; break;
            case ARITH_SUBTRACT_CLIP: v = va - vb; break;
            default: v = va > vb ? va - vb : vb - va; break;
            }
            v >>= sh;
            *q = (uint8_t)(pt->eOperation == ARITH_SUBTRACT ? (v & mo) : pxClampI(v, 0, mo));
        }
    }
    pxSrcClose(&sa);
    pxSrcClose(&sb);
    vsImgModified(O);
    if (clipped)
        fl |= ARITH_RECT_CLIPPED;
    drawInOut(A, &pr, pt->eInDisplayMode, O, dx, dy, pt->eOutDisplayMode);
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeArithmetic(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ Transform */

enum {
    TRANSFORM_INVALID_CAM_IMAGE = 1, TRANSFORM_ALLOC_FAILED = 2, TRANSFORM_INVALID_TRANSFORM = 4,
    TRANSFORM_INVALID_INPUT_RECT = 8, TRANSFORM_INVALID_CLIPPING_RECT = 0x10, TRANSFORM_INPUT_RECT_CLIPPED = 0x10000,
    TRANSFORM_CLIPPING_RECT_CLIPPED = 0x20000
};

VS_API int32_t vsCreateTransform(vsHandle oInCamImage, int32_t yBilinear, const VsStToolRect *ptToolRect, vsHandle oOutCamImage,
                                 VsStTransform *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_TRANSFORM;
    pt->oInCamImage = oInCamImage;
    pt->oOutCamImage = oOutCamImage;
    if (ptToolRect)
        pt->tToolRect = pt->tOutClipToolRect = *ptToolRect;
    pt->dTrans[0] = pt->dTrans[4] = pt->dTrans[8] = 1;
    pt->yBilinear = yBilinear;
    if (!vsImg(oInCamImage) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = TRANSFORM_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

VS_API int32_t vsTransform(VsStTransform *pt)
{
    if (!pt)
        return -1;
    uint32_t fl = 0;
    VsImg *in = vsImg(pt->oInCamImage), *out = vsImg(pt->oOutCamImage);
    if (!in || !out)
        return pt->iResultFlags = TRANSFORM_INVALID_CAM_IMAGE, -1;
    double inv[9];
    if (!vsInvert3(pt->dTrans, inv))
        return pt->iResultFlags = TRANSFORM_INVALID_TRANSFORM, -1;
    VsPixRect pin, pclip;
    PxArea ain, aout;
    vsToolRectToPix(in, &pt->tToolRect, &pin);
    vsToolRectToPix(out, &pt->tOutClipToolRect, &pclip);
    if (pxArea(in, &pin, &ain) < 0)
        return pt->iResultFlags = TRANSFORM_INVALID_INPUT_RECT, -1;
    if (pxArea(out, &pclip, &aout) < 0)
        return pt->iResultFlags = TRANSFORM_INVALID_CLIPPING_RECT, -1;
    if (ain.clipped)
        fl |= TRANSFORM_INPUT_RECT_CLIPPED;
    if (aout.clipped)
        fl |= TRANSFORM_CLIPPING_RECT_CLIPPED;
    PxSrc s;
    if (pxSrcOpen(&s, in, ain.x0, ain.y0, ain.x1, ain.y1, 1, in->pbBuf == out->pbBuf) < 0)
        return pt->iResultFlags = fl | TRANSFORM_ALLOC_FAILED, -1;
    /* the input rect, as limits of the sample position (pixels whose centres lie in it, +- half a pixel) */
    double lx0 = ain.x0 - 0.5, lx1 = ain.x1 + 0.5, ly0 = ain.y0 - 0.5, ly1 = ain.y1 + 0.5;
    int bil = pt->yBilinear != 0;
    for (int y = aout.y0; y <= aout.y1; y++) {
        double X = inv[0] * aout.x0 + inv[1] * y + inv[2], Y = inv[3] * aout.x0 + inv[4] * y + inv[5];
        double W = inv[6] * aout.x0 + inv[7] * y + inv[8];
        uint8_t *q = vsPix(out, 0, y);
        for (int x = aout.x0; x <= aout.x1; x++, X += inv[0], Y += inv[3], W += inv[6]) {
            if (fabs(W) < 1e-12 || !pxInside(&aout, x, y))
                continue;
            double u = X / W, v = Y / W;
            if (!(u >= lx0 && u < lx1 && v >= ly0 && v < ly1))
                continue;
            int xi = pxNearest(u), yi = pxNearest(v);
            if (!ain.axis && !vsPixRectContains(&pin, xi, yi))
                continue;
            if (!bil) {
                q[x] = (uint8_t)pxGet(&s, xi, yi);
                continue;
            }
            int fx = (int)floor(u), fy = (int)floor(v);
            double ax = u - fx, ay = v - fy;
            int p00, p10, p01, p11;
            int lx = fx - s.ox, ly = fy - s.oy;
            if (lx >= 0 && ly >= 0 && lx + 1 < s.w && ly + 1 < s.h) {
                const uint8_t *r = s.p + (size_t)ly * s.span + lx;
                p00 = r[0];
                p10 = r[1];
                p01 = r[s.span];
                p11 = r[s.span + 1];
            } else {
                p00 = pxGet(&s, fx, fy);
                p10 = pxGet(&s, fx + 1, fy);
                p01 = pxGet(&s, fx, fy + 1);
                p11 = pxGet(&s, fx + 1, fy + 1);
            }
            double top = p00 + (p10 - p00) * ax, bot = p01 + (p11 - p01) * ax;
            q[x] = (uint8_t)(top + (bot - top) * ay + 0.5);
        }
    }
    pxSrcClose(&s);
    vsImgModified(out);
    int c = vsGraphicsColor(pt->eInDisplayMode, VS_OVL_GREEN);
    if (c)
        vsOvlRect(in, &pin, c);
    c = vsGraphicsColor(pt->eOutDisplayMode, VS_OVL_GREEN);
    if (c)
        vsOvlRect(out, &pclip, c);
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeTransform(void *pt) { (void)pt; }
