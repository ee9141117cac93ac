/*
 * pixcount.c - STAND-IN for the native vision library: the measuring pixel tools.
 *
 * Histogram, Projection, CountPixels (upright rect), CountRotPixels (rotated rect or its inscribed ellipse),
 * AutoGainOffset and ClearGrip.  The real tools are tuned hardware pipelines; these count and sum the
 * pixels they are given exactly, with a Sobel gradient (divided by 4, so a step of height d gives about
 * d) wherever an edge test is asked for.
 */
#include "pixtools.h"

static int msbMask(int msb) { return (1 << (msb + 1)) - 1; }

/* Default rect of a measuring tool: the whole image, in world units. */
static void wholeImageRect(const VsImg *img, VsStToolRect *r)
{
    double x0, y0, x1, y1;
    vsToWorld(img, (img->iWidth - 1) / 2.0, (img->iHeight - 1) / 2.0, &r->dCenter[0], &r->dCenter[1]);
    vsToWorld(img, -0.5, -0.5, &x0, &y0);
    vsToWorld(img, img->iWidth - 0.5, img->iHeight - 0.5, &x1, &y1);
    r->dAngle = 0;
    r->dWidth = fabs(x1 - x0);
    r->dHeight = fabs(y1 - y0);
}

/* ------------------------------------------------------------------ Histogram */

enum {
    HISTOGRAM_INVALID_CAM_IMAGE = 1, HISTOGRAM_INVALID_MSB = 2, HISTOGRAM_RECT_OUT_BOUND = 4, HISTOGRAM_ALLOC_FAILED = 8,
    HISTOGRAM_RECT_CLIPPED = 0x10000
};

VS_API int32_t vsCreateHistogram(vsHandle oCamImage, int32_t iInMSB, const VsStToolRect *ptToolRect, VsStHistogram *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_HISTOGRAM;
    pt->oCamImage = oCamImage;
    if (ptToolRect)
        pt->tToolRect = *ptToolRect;
    pt->iInMSB = iInMSB;
    pt->iNumBins = (iInMSB >= 0 && iInMSB <= 7) ? 1 << (iInMSB + 1) : 256;
    pt->plData = calloc(256, sizeof(int32_t));
    if (!pt->plData)
        pt->iResultFlags = HISTOGRAM_ALLOC_FAILED;
    if (!vsImg(oCamImage))
        pt->iResultFlags |= HISTOGRAM_INVALID_CAM_IMAGE;
    return pt->iResultFlags ? -1 : 0;
}

VS_API int32_t vsHistogram(VsStHistogram *pt)
{
    if (!pt)
        return -1;
    VsImg *img = vsImg(pt->oCamImage);
    VsPixRect pr;
    PxArea a;
    if (!img)
        return pt->iResultFlags = HISTOGRAM_INVALID_CAM_IMAGE, -1;
    if (pt->iInMSB < 0 || pt->iInMSB > 7)
        return pt->iResultFlags = HISTOGRAM_INVALID_MSB, -1;
    if (!pt->plData && !(pt->plData = calloc(256, sizeof(int32_t))))
        return pt->iResultFlags = HISTOGRAM_ALLOC_FAILED, -1;
    memset(pt->plData, 0, 256 * sizeof(int32_t));
    pt->iNumBins = 1 << (pt->iInMSB + 1);
    vsToolRectToPix(img, &pt->tToolRect, &pr);
    if (pxArea(img, &pr, &a) < 0)
        return pt->iResultFlags = HISTOGRAM_RECT_OUT_BOUND, -1;
    int mask = msbMask(pt->iInMSB);
    for (int y = a.y0; y <= a.y1; y++) {
        const uint8_t *row = vsPix(img, 0, y);
        for (int x = a.x0; x <= a.x1; x++)
            if (pxInside(&a, x, y))
                pt->plData[row[x] & mask]++;
    }
    pt->iResultFlags = a.clipped ? HISTOGRAM_RECT_CLIPPED : 0;
    return 0;
}

void vsDisposeHistogram(void *p)
{
    VsStHistogram *pt = p;
    free(pt->plData);
    pt->plData = NULL;
}

/* ------------------------------------------------------------------ Projection */

enum {
    PROJ_INVALID_CAM_IMAGE = 0x1, PROJ_INVALID_SHIFT = 0x4, PROJ_RECT_OUT_BOUND = 0x8, PROJ_ALLOC_FAILED = 0x20,
    PROJ_RECT_CLIPPED = 0x10000
};

VS_API int32_t vsCreateProjection(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iShift, VsStProjection *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_PROJECTION;
    pt->oCamImage = oCamImage;
    if (ptToolRect)
        pt->tToolRect = *ptToolRect;
    pt->iShift = iShift;
    pt->yDrawData = pt->yDrawRectangle = pt->yPositiveImage = -1;
    if (!vsImg(oCamImage)) {
        pt->iResultFlags = PROJ_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

/* Column i / row j of the rect along its own axes: sample (i, j) at s = -w/2 + i + 0.5, t = -h/2 + j + 0.5. */
VS_API int32_t vsProjection(VsStProjection *pt)
{
    if (!pt)
        return -1;
    VsImg *img = vsImg(pt->oCamImage);
    VsPixRect pr;
    PxArea a;
    if (!img)
        return pt->iResultFlags = PROJ_INVALID_CAM_IMAGE, -1;
    if (pt->iShift < -8 || pt->iShift > 8)
        return pt->iResultFlags = PROJ_INVALID_SHIFT, -1;
    vsToolRectToPix(img, &pt->tToolRect, &pr);
    if (pxArea(img, &pr, &a) < 0)
        return pt->iResultFlags = PROJ_RECT_OUT_BOUND, -1;
    int nx = (int)floor(pr.w + 0.5), ny = (int)floor(pr.h + 0.5);
    if (nx < 1 || ny < 1)
        return pt->iResultFlags = PROJ_RECT_OUT_BOUND, -1;
    uint16_t *px = realloc(pt->pwXProjData, sizeof(uint16_t) * nx);
    if (px)
        pt->pwXProjData = px;
    uint16_t *py = realloc(pt->pwYProjData, sizeof(uint16_t) * ny);
    if (py)
        pt->pwYProjData = py;
    double *sx = calloc(nx, sizeof(double)), *sy = calloc(ny, sizeof(double));
    int *cx = calloc(nx, sizeof(int)), *cy = calloc(ny, sizeof(int));
    if (!px || !py || !sx || !sy || !cx || !cy) {
        free(sx), free(sy), free(cx), free(cy);
        return pt->iResultFlags = PROJ_ALLOC_FAILED, -1;
    }
    double su = pr.w / nx, sv = pr.h / ny;
    for (int j = 0; j < ny; j++)
        for (int i = 0; i < nx; i++) {
            double x, y;
            vsPixRectPoint(&pr, -pr.w / 2 + (i + 0.5) * su, -pr.h / 2 + (j + 0.5) * sv, &x, &y);
            int xi = pxNearest(x), yi = pxNearest(y);
            if (xi < 0 || yi < 0 || xi >= img->iWidth || yi >= img->iHeight)
                continue;
            int v = *vsPix(img, xi, yi);
            if (!pt->yPositiveImage)
                v = 255 - v;
            sx[i] += v, cx[i]++;
            sy[j] += v, cy[j]++;
        }
    double scale = ldexp(1.0, -pt->iShift), mx = 0, my = 0;
    int lx = 0, ly = 0;
    for (int i = 0; i < nx; i++) {
        int v = cx[i] ? (int)floor(sx[i] / cx[i] * scale + 0.5) : 0;
        pt->pwXProjData[i] = (uint16_t)pxClampI(v, 0, 65535);
        mx += pt->pwXProjData[i];
        if (pt->pwXProjData[i] > lx)
            lx = pt->pwXProjData[i];
    }
    for (int j = 0; j < ny; j++) {
        int v = cy[j] ? (int)floor(sy[j] / cy[j] * scale + 0.5) : 0;
        pt->pwYProjData[j] = (uint16_t)pxClampI(v, 0, 65535);
        my += pt->pwYProjData[j];
        if (pt->pwYProjData[j] > ly)
            ly = pt->pwYProjData[j];
    }
    free(sx), free(sy), free(cx), free(cy);
    pt->iNumXData = nx;
    pt->iNumYData = ny;
    pt->wXLevel = (int16_t)(lx > 32767 ? 32767 : lx);
    pt->wYLevel = (int16_t)(ly > 32767 ? 32767 : ly);
    pt->dXProjMean = mx / nx;
    pt->dYProjMean = my / ny;
    int c = vsGraphicsColor(pt->eDisplayMode, VS_OVL_YELLOW);
    if (c) {
        if (pt->yDrawRectangle)
            vsOvlRect(img, &pr, c);
        if (pt->yDrawData) {
            /* column profile rising from the bottom edge, row profile from the left edge; full scale = 255 */
            double full = 255 * scale, x0 = 0, y0 = 0, x, y;
            for (int i = 0; i < nx; i++) {
                vsPixRectPoint(&pr, -pr.w / 2 + (i + 0.5) * su, pr.h / 2 - pt->pwXProjData[i] / full * pr.h, &x, &y);
                if (i)
                    vsOvlLine(img, x0, y0, x, y, c);
                x0 = x, y0 = y;
            }
            for (int j = 0; j < ny; j++) {
                vsPixRectPoint(&pr, -pr.w / 2 + pt->pwYProjData[j] / full * pr.w, -pr.h / 2 + (j + 0.5) * sv, &x, &y);
                if (j)
                    vsOvlLine(img, x0, y0, x, y, c);
                x0 = x, y0 = y;
            }
        }
    }
    pt->iResultFlags = a.clipped ? PROJ_RECT_CLIPPED : 0;
    return 0;
}

void vsDisposeProjection(void *p)
{
    VsStProjection *pt = p;
    free(pt->pwXProjData);
    free(pt->pwYProjData);
    pt->pwXProjData = pt->pwYProjData = NULL;
}

/* ------------------------------------------------------------------ CountPixels */

enum {
    PIXCNTR_INVALID_CAM_IMAGE = 1, PIXCNTR_INVALID_BITPLANE = 4, PIXCNTR_INVALID_MODE = 8, PIXCNTR_RECT_OUT_BOUND = 16,
    PIXCNTR_RECT_CLIPPED = 65536, PIXCNTR_ZERO_COUNT = 131072
};
enum { PIXCNTR_BINARY_STATS, PIXCNTR_GRAYSCALE_STATS };

VS_API int32_t vsCreatePixelCounter(vsHandle oCamImage, int32_t eMode, int32_t iBitPlane, const VsStToolRect *ptToolRect,
                                    int32_t yCountWhitePixels, VsStPixelCounter *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_PIXELCOUNTER;
    pt->oCamImage = oCamImage;
    pt->eMode = eMode;
    pt->iBitPlane = iBitPlane;
    pt->yCountWhitePixels = yCountWhitePixels;
    if (ptToolRect)
        pt->tToolRect = *ptToolRect;
    if (!vsImg(oCamImage)) {
        pt->iResultFlags = PIXCNTR_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

VS_API int32_t vsCountPixels(VsStPixelCounter *pt)
{
    if (!pt)
        return -1;
    VsImg *img = vsImg(pt->oCamImage);
    VsPixRect pr;
    PxArea a;
    uint32_t fl = 0;
    if (!img)
        return pt->iResultFlags = PIXCNTR_INVALID_CAM_IMAGE, -1;
    if (pt->eMode != PIXCNTR_BINARY_STATS && pt->eMode != PIXCNTR_GRAYSCALE_STATS)
        return pt->iResultFlags = PIXCNTR_INVALID_MODE, -1;
    if (pt->eMode == PIXCNTR_BINARY_STATS && (pt->iBitPlane < 0 || pt->iBitPlane > 7))
        return pt->iResultFlags = PIXCNTR_INVALID_BITPLANE, -1;
    vsToolRectToPix(img, &pt->tToolRect, &pr);
    if (pxArea(img, &pr, &a) < 0)
        return pt->iResultFlags = PIXCNTR_RECT_OUT_BOUND, -1;
    if (a.clipped)
        fl |= PIXCNTR_RECT_CLIPPED;
    int bin = pt->eMode == PIXCNTR_BINARY_STATS, want = pt->yCountWhitePixels != 0, bit = pt->iBitPlane & 7;
    int n = 0, mn = 255, mx = 0;
    double sum = 0, sumsq = 0, sx = 0, sy = 0;
    for (int y = a.y0; y <= a.y1; y++) {
        const uint8_t *row = vsPix(img, 0, y);
        for (int x = a.x0; x <= a.x1; x++) {
            if (!pxInside(&a, x, y))
                continue;
            int v = row[x];
            if (bin) {
                if (((v >> bit) & 1) != want)
                    continue;
                sx += x, sy += y;
            } else {
                sum += v, sumsq += (double)v * v;
                if (v < mn)
                    mn = v;
                if (v > mx)
                    mx = v;
            }
            n++;
        }
    }
    pt->iPixelCount = n;
    pt->dArea = n * pxAreaScale(img, pr.cx, pr.cy);
    if (bin) {
        pt->dCentroid[0] = pt->dCentroid[1] = 0;
        if (n)
            vsToWorld(img, sx / n, sy / n, &pt->dCentroid[0], &pt->dCentroid[1]);
        else
            fl |= PIXCNTR_ZERO_COUNT;
    } else {
        pt->dPixelSum = sum;
        pt->dPixelSumSqr = sumsq;
        pt->iMinPixelVal = n ? mn : 0;
        pt->iMaxPixelVal = n ? mx : 0;
        pt->dMean = n ? sum / n : 0;
        pt->dStdDev = n ? sqrt(fmax(0, sumsq / n - pt->dMean * pt->dMean)) : 0;
    }
    int c = vsGraphicsColor(pt->eDisplayMode, VS_OVL_GREEN);
    if (c) {
        vsOvlRect(img, &pr, c);
        if (bin && n)
            vsOvlCross(img, sx / n, sy / n, 4, c);
    }
    pt->iResultFlags = fl;
    return 0;
}

void vsDisposePixelCounter(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ CountRotPixels */

enum {
    PIXCNT_ROT_INVALID_CAM_IMAGE = 1, PIXCNT_ROT_EMPTY_RECT = 2, PIXCNT_ROT_INVALID_MODE = 8,
    PIXCNT_ROT_RECT_OUT_BOUND = 16, PIXCNT_ROT_ZERO_MASK = 4096, PIXCNT_ROT_RECT_CLIPPED = 65536
};
enum { PIXCNT_ROT_BINARY_STATS, PIXCNT_ROT_GRAYSCALE_STATS, PIXCNT_ROT_EDGE_COUNT };
enum {
    SHOW_MASK = 1, SHOW_TRANSFORMED, SHOW_EDGE_IMAGE, SHOW_THRESHOLDED, SHOW_ANDED_IMAGE, SHOW_PIXEL_BOUNDARIES,
    SHOW_PIXEL_COUNTS, SHOW_ANGLES_AND_NUMBER, SHOW_DIVISION_LINES, SHOW_CIRCULAR_PIXELS, SHOW_SAMPLING_POINTS
};

VS_API int32_t vsCreatePixRotCnt(vsHandle oCamImage, VsStPixCntRot *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_PIXCNTROT;
    pt->oCamImage = oCamImage;
    pt->iEdgeThreshold = 128;
    pt->yCountWhitePixels = -1;
    VsImg *img = vsImg(oCamImage);
    if (!img) {
        pt->iResultFlags = PIXCNT_ROT_INVALID_CAM_IMAGE;
        return -1;
    }
    wholeImageRect(img, &pt->tToolRect);
    return 0;
}

/* The ellipse inscribed in the rect, as a polygon. */
static void ovlEllipse(VsImg *img, const VsPixRect *pr, int c)
{
    int n = (int)(pr->w + pr->h) + 8;
    double x0 = 0, y0 = 0;
    for (int k = 0; k <= n; k++) {
        double a = 2 * M_PI * k / n, x, y;
        vsPixRectPoint(pr, pr->w / 2 * cos(a), pr->h / 2 * sin(a), &x, &y);
        if (k)
            vsOvlLine(img, x0, y0, x, y, c);
        x0 = x, y0 = y;
    }
}

VS_API int32_t vsCountRotPixels(VsStPixCntRot *pt)
{
    if (!pt)
        return -1;
    VsImg *img = vsImg(pt->oCamImage);
    VsPixRect pr;
    PxArea a;
    PxSrc s;
    uint32_t fl = 0;
    if (!img)
        return pt->iResultFlags = PIXCNT_ROT_INVALID_CAM_IMAGE, -1;
    if (pt->eMode < PIXCNT_ROT_BINARY_STATS || pt->eMode > PIXCNT_ROT_EDGE_COUNT)
        return pt->iResultFlags = PIXCNT_ROT_INVALID_MODE, -1;
    if (!(pt->tToolRect.dWidth > 0) || !(pt->tToolRect.dHeight > 0))
        return pt->iResultFlags = PIXCNT_ROT_EMPTY_RECT, -1;
    vsToolRectToPix(img, &pt->tToolRect, &pr);
    if (pxArea(img, &pr, &a) < 0)
        return pt->iResultFlags = PIXCNT_ROT_RECT_OUT_BOUND, -1;
    if (a.clipped)
        fl |= PIXCNT_ROT_RECT_CLIPPED;
    pxSrcOpen(&s, img, 0, 0, 0, 0, 0, 0);
    int c = vsGraphicsColor(pt->eDisplayMode, VS_OVL_GREEN), show = pt->iShowStage, circ = pt->yCircular != 0;
    int mode = pt->eMode, thr = pt->iEdgeThreshold, white = pt->yCountWhitePixels != 0;
    int nmask = 0, nbin = 0, nedge = 0, mn = 255, mx = 0;
    double sum = 0, sumsq = 0, sx = 0, sy = 0, ia = 2 / pr.w, ib = 2 / pr.h;
    for (int y = a.y0; y <= a.y1; y++)
        for (int x = a.x0; x <= a.x1; x++) {
            double dx = x - pr.cx, dy = y - pr.cy;
            double u = dx * pr.ux + dy * pr.uy, v = dx * pr.vx + dy * pr.vy;
            if (!pxInside(&a, x, y) || (circ && (u * ia) * (u * ia) + (v * ib) * (v * ib) > 1))
                continue;
            int p = pxGet(&s, x, y), hit = 0;
            nmask++;
            if (mode == PIXCNT_ROT_BINARY_STATS) {
                if ((p >= thr) == white) {
                    nbin++, hit = 1;
                    sx += x, sy += y;
                }
            } else if (mode == PIXCNT_ROT_GRAYSCALE_STATS) {
                sum += p, sumsq += (double)p * p;
                if (p < mn)
                    mn = p;
                if (p > mx)
                    mx = p;
            } else if (pxSobel4(&s, x, y) >= thr) {
                nedge++, hit = 1;
            }
            if (c && (show == SHOW_MASK || show == SHOW_SAMPLING_POINTS ||
                      (hit && (show == SHOW_EDGE_IMAGE || show == SHOW_THRESHOLDED || show == SHOW_ANDED_IMAGE))))
                vsOvlPoint(img, x, y, c);
        }
    if (!nmask)
        return pt->iResultFlags = fl | PIXCNT_ROT_ZERO_MASK, -1;
    pt->iMaskPixelCount = nmask;
    pt->iBinaryCount = nbin;
    pt->iEdgeCount = nedge;
    pt->dCentroid[0] = pt->dCentroid[1] = 0;
    if (nbin)
        vsToWorld(img, sx / nbin, sy / nbin, &pt->dCentroid[0], &pt->dCentroid[1]);
    if (mode == PIXCNT_ROT_GRAYSCALE_STATS) {
        pt->dPixelSum = sum;
        pt->dPixelSumSqr = sumsq;
        pt->iMinPixelVal = mn;
        pt->iMaxPixelVal = mx;
        pt->dMean = sum / nmask;
        pt->dStdDev = sqrt(fmax(0, sumsq / nmask - pt->dMean * pt->dMean));
    }
    if (c) {
        double x0, y0, x1, y1;
        if (circ || show == SHOW_CIRCULAR_PIXELS)   /* the mask's outline */
            ovlEllipse(img, &pr, c);
        else
            vsOvlRect(img, &pr, c);
        if (show == SHOW_PIXEL_COUNTS) {
            /* a gauge along the rect's left edge: the counted fraction of the mask (grey: the mean / 255) */
            double f = mode == PIXCNT_ROT_BINARY_STATS ? (double)nbin / nmask
                       : mode == PIXCNT_ROT_EDGE_COUNT ? (double)nedge / nmask : pt->dMean / 255;
            vsPixRectPoint(&pr, -pr.w / 2 + 2, pr.h / 2, &x0, &y0);
            vsPixRectPoint(&pr, -pr.w / 2 + 2, pr.h / 2 - f * pr.h, &x1, &y1);
            vsOvlLine(img, x0, y0, x1, y1, c);
            vsOvlCross(img, x1, y1, 2, c);
        } else if (show == SHOW_ANGLES_AND_NUMBER) {
            vsPixRectPoint(&pr, pr.w / 2, 0, &x1, &y1);
            vsOvlLine(img, pr.cx, pr.cy, x1, y1, c);
        } else if (show == SHOW_DIVISION_LINES) {
            vsPixRectPoint(&pr, -pr.w / 2, 0, &x0, &y0);
            vsPixRectPoint(&pr, pr.w / 2, 0, &x1, &y1);
            vsOvlLine(img, x0, y0, x1, y1, c);
            vsPixRectPoint(&pr, 0, -pr.h / 2, &x0, &y0);
            vsPixRectPoint(&pr, 0, pr.h / 2, &x1, &y1);
            vsOvlLine(img, x0, y0, x1, y1, c);
        }
        vsImgModified(img);
    }
    pt->iResultFlags = fl;
    return 0;
}

void vsDisposePixCntRot(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ AutoGainOffset */

enum {
    AUTOGAIN_INVALID_CAM_IMAGE = 1, AUTOGAIN_TOOL_OUTSIDE_IMAGE = 4, AUTOGAIN_IMAGE_TOO_SATURATED = 8,
    AUTOGAIN_INVALID_SATURATION_THRESHOLD = 32, AUTOGAIN_TOOL_CLIPPED_BY_IMAGE = 65536
};

VS_API int32_t vsCreateAutoGainOffset(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iMaxInMSB,
                                      int32_t lAllowedLowSaturate, int32_t lAllowedHighSaturate, int32_t yApply,
                                      VsStAutoGainOffset *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_AUTOGAIN;
    pt->oCamImage = oCamImage;
    if (ptToolRect)
        pt->tToolRect = *ptToolRect;
    pt->iMaxInMSB = iMaxInMSB;
    pt->lAllowedLowSaturate = lAllowedLowSaturate;
    pt->lAllowedHighSaturate = lAllowedHighSaturate;
    pt->bAvoidLow = 10;
    pt->bAvoidHigh = 245;
    pt->yApply = yApply;
    pt->dGain = 1;
    if (!vsImg(oCamImage)) {
        pt->iResultFlags = AUTOGAIN_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

VS_API int32_t vsAutoGainOffset(VsStAutoGainOffset *pt)
{
    if (!pt)
        return -1;
    VsImg *img = vsImg(pt->oCamImage);
    VsPixRect pr;
    PxArea a;
    int64_t hist[256] = {0};
    if (!img)
        return pt->iResultFlags = AUTOGAIN_INVALID_CAM_IMAGE, -1;
    if (pt->lAllowedLowSaturate < 0 || pt->lAllowedHighSaturate < 0 || pt->bAvoidHigh <= pt->bAvoidLow)
        return pt->iResultFlags = AUTOGAIN_INVALID_SATURATION_THRESHOLD, -1;
    vsToolRectToPix(img, &pt->tToolRect, &pr);
    if (pxArea(img, &pr, &a) < 0)
        return pt->iResultFlags = AUTOGAIN_TOOL_OUTSIDE_IMAGE, -1;
    int mask = msbMask(pxClampI(pt->iMaxInMSB, 0, 7)), lo = 0, hi = mask;
    for (int y = a.y0; y <= a.y1; y++)
        for (int x = a.x0; x <= a.x1; x++)
            if (pxInside(&a, x, y))
                hist[*vsPix(img, x, y) & mask]++;
    /* lo: at most lAllowedLowSaturate pixels lie below it; hi: at most lAllowedHighSaturate above it */
    for (int64_t cum = 0; lo < mask && (cum += hist[lo]) <= pt->lAllowedLowSaturate; lo++)
        ;
    for (int64_t cum = 0; hi > 0 && (cum += hist[hi]) <= pt->lAllowedHighSaturate; hi--)
        ;
    if (hi <= lo)
        return pt->iResultFlags = AUTOGAIN_IMAGE_TOO_SATURATED, -1;
    pt->dGain = (double)(pt->bAvoidHigh - pt->bAvoidLow) / (hi - lo);
    pt->dOffset = pt->bAvoidLow - pt->dGain * lo;
    if (pt->yApply && img->ptState) {
        img->ptState->dGain = pt->dGain;
        img->ptState->dOffset = pt->dOffset;
    }
    pt->iResultFlags = a.clipped ? AUTOGAIN_TOOL_CLIPPED_BY_IMAGE : 0;
    return 0;
}

void vsDisposeAutoGainOffset(void *pt) { (void)pt; }

/* ------------------------------------------------------------------ ClearGrip */

enum {
    CLEARGRIP_INVALID_CAM_IMAGE = 1, CLEARGRIP_EMPTY_MASK = 4, CLEARGRIP_RECT_OUT_BOUND = 8, CLEARGRIP_ALLOC_FAILED = 32,
    CLEARGRIP_RECT_CLIPPED = 65536
};
enum { CLEARGRIP_DISPLAY_MASK = 1, CLEARGRIP_DISPLAY_TRANSFORMED, CLEARGRIP_DISPLAY_EDGE_IMAGE, CLEARGRIP_DISPLAY_ANDED_IMAGE };
#define CLEARGRIP_MASK_WIDTH 640

VS_API int32_t vsCreateClearGrip(vsHandle oCamImage, const uint8_t *pbMask, int32_t iMaskLen, double dLowCenterY,
                                 double dUpCenterY, VsStClearGrip *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_CLEARGRIP;
    pt->oCamImage = oCamImage;
    pt->dLowCenterY = dLowCenterY;
    pt->dUpCenterY = dUpCenterY;
    pt->dCenterX = (CLEARGRIP_MASK_WIDTH - 1) / 2.0;
    pt->dCenterY = dLowCenterY;
    pt->iEdgeThreshold = 20;
    pt->iMaskWidth = CLEARGRIP_MASK_WIDTH;
    pt->iMaskHeight = pbMask && iMaskLen > 0 ? iMaskLen / CLEARGRIP_MASK_WIDTH : 0;
    if (pt->iMaskHeight > 0) {
        size_t n = (size_t)pt->iMaskWidth * pt->iMaskHeight;
        if (!(pt->pbMask = malloc(n)))
            pt->iResultFlags = CLEARGRIP_ALLOC_FAILED;
        else
            memcpy(pt->pbMask, pbMask, n);
    }
    if (!vsImg(oCamImage))
        pt->iResultFlags |= CLEARGRIP_INVALID_CAM_IMAGE;
    return pt->iResultFlags ? -1 : 0;
}

/* Footprint pixel at mask coordinates (mx, my), 0 outside the mask. */
static int maskAt(const VsStClearGrip *pt, int mx, int my)
{
    return mx >= 0 && my >= 0 && mx < pt->iMaskWidth && my < pt->iMaskHeight && pt->pbMask[(size_t)my * pt->iMaskWidth + mx];
}

VS_API int32_t vsClearGrip(VsStClearGrip *pt)
{
    if (!pt)
        return -1;
    VsImg *img = vsImg(pt->oCamImage);
    uint32_t fl = 0;
    if (!img)
        return pt->iResultFlags = CLEARGRIP_INVALID_CAM_IMAGE, -1;
    /* the footprint's bounding box in mask coordinates */
    int mx0 = pt->iMaskWidth, my0 = pt->iMaskHeight, mx1 = -1, my1 = -1;
    for (int y = 0; pt->pbMask && y < pt->iMaskHeight; y++)
        for (int x = 0; x < pt->iMaskWidth; x++)
            if (pt->pbMask[(size_t)y * pt->iMaskWidth + x]) {
                if (x < mx0) mx0 = x;
                if (x > mx1) mx1 = x;
                if (y < my0) my0 = y;
                if (y > my1) my1 = y;
            }
    if (mx1 < 0)
        return pt->iArea = pt->iEdgeCount = 0, pt->iResultFlags = CLEARGRIP_EMPTY_MASK, -1;
    /* placement: mask point (m - ref) rotated by dAngle, then moved to the centre (pixels) */
    double refx = (CLEARGRIP_MASK_WIDTH - 1) / 2.0, refy = pt->dUpCenterY, cx, cy;
    double ca = cos(pt->dAngle * M_PI / 180), sa = sin(pt->dAngle * M_PI / 180);
    vsToPixel(img, pt->dCenterX, pt->dCenterY, &cx, &cy);
    double bx[4], by[4], minx = 1e300, miny = 1e300, maxx = -1e300, maxy = -1e300;
    for (int k = 0; k < 4; k++) {
        double ux = ((k == 1 || k == 2) ? mx1 + 0.5 : mx0 - 0.5) - refx, uy = (k >= 2 ? my1 + 0.5 : my0 - 0.5) - refy;
        bx[k] = cx + ca * ux - sa * uy;
        by[k] = cy + sa * ux + ca * uy;
        minx = fmin(minx, bx[k]), maxx = fmax(maxx, bx[k]);
        miny = fmin(miny, by[k]), maxy = fmax(maxy, by[k]);
    }
    int x0 = (int)floor(minx), x1 = (int)ceil(maxx), y0 = (int)floor(miny), y1 = (int)ceil(maxy);
    if (x1 < 0 || y1 < 0 || x0 >= img->iWidth || y0 >= img->iHeight || fabs(cx) > 1e8 || fabs(cy) > 1e8)
        return pt->iArea = pt->iEdgeCount = 0, pt->iResultFlags = CLEARGRIP_RECT_OUT_BOUND, -1;
    int clipped = 0;
    int cx0 = pxClampI(x0, 0, img->iWidth - 1), cx1 = pxClampI(x1, 0, img->iWidth - 1);
    int cy0 = pxClampI(y0, 0, img->iHeight - 1), cy1 = pxClampI(y1, 0, img->iHeight - 1);
    PxSrc s;
    pxSrcOpen(&s, img, 0, 0, 0, 0, 0, 0);
    int c = vsGraphicsColor(pt->eDisplayMode, VS_OVL_RED), show = pt->iShowStage, area = 0, edges = 0;
    for (int y = y0; y <= y1; y++)
        for (int x = x0; x <= x1; x++) {
            /* inverse placement: the mask pixel under image pixel (x, y) */
            double dx = x - cx, dy = y - cy;
            int mx = pxNearest(ca * dx + sa * dy + refx), my = pxNearest(-sa * dx + ca * dy + refy);
            int in = maskAt(pt, mx, my);
            if (x < cx0 || x > cx1 || y < cy0 || y > cy1) {
                clipped |= in;
                continue;
            }
            int edge = (in || (c && show == CLEARGRIP_DISPLAY_EDGE_IMAGE)) && pxSobel4(&s, x, y) >= pt->iEdgeThreshold;
            area += in;
            edges += in && edge;
            if (!c)
                continue;
            if ((show == CLEARGRIP_DISPLAY_EDGE_IMAGE && edge) || (show == CLEARGRIP_DISPLAY_ANDED_IMAGE && in && edge))
                vsOvlPoint(img, x, y, c);
            else if (show == CLEARGRIP_DISPLAY_TRANSFORMED && in &&
                     !(maskAt(pt, mx - 1, my) && maskAt(pt, mx + 1, my) && maskAt(pt, mx, my - 1) && maskAt(pt, mx, my + 1)))
                vsOvlPoint(img, x, y, c);
        }
    if (c && show == CLEARGRIP_DISPLAY_MASK)    /* the footprint's outline where it was drawn, at its own reference */
        for (int y = my0; y <= my1; y++)
            for (int x = mx0; x <= mx1; x++)
                if (maskAt(pt, x, y) &&
                    !(maskAt(pt, x - 1, y) && maskAt(pt, x + 1, y) && maskAt(pt, x, y - 1) && maskAt(pt, x, y + 1)))
                    vsOvlPoint(img, x, y, c);
    if (c && pt->yShowBox)
        for (int k = 0; k < 4; k++)
            vsOvlLine(img, bx[k], by[k], bx[(k + 1) & 3], by[(k + 1) & 3], c);
    if (c)
        vsImgModified(img);
    pt->iArea = area;
    pt->iEdgeCount = edges;
    if (clipped)
        fl |= CLEARGRIP_RECT_CLIPPED;
    pt->iResultFlags = fl;
    return 0;
}

void vsDisposeClearGrip(void *p)
{
    VsStClearGrip *pt = p;
    free(pt->pbMask);
    pt->pbMask = NULL;
}
