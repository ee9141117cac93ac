/*
 * finder.c - part of the STAND-IN for the native vision library: FTemplate and Finder.
 *
 * The real finder learns a geometric model of the template.  The stand-in trains by storing the grey
 * pixels of the template rect (and a mask of those inside the image) and finds by normalized correlation
 * (gain and offset when iCorrelationType is GAIN_OFFSET, else gain only) of the template over the search
 * rect, coarse to fine over an image pyramid: at the coarsest level every position is tried at up to ~24
 * angles from dMinAngle to dMaxAngle (steps of about atan(2 / template size)) and a few scales (when min and
 * max differ); the best local maxima are refined level by level (position +/- 2, angle and scale steps
 * halved) and at full resolution to a fraction of a pixel and of a degree.  The pyramid of an image is
 * cached, keyed by the image, its iChanges counter and a hash of its pixels.  dTimeout is in seconds.
 *
 * Template file (vsSaveFTemplate / vsLoadFTemplate), all numbers little-endian, no padding:
 *   offset  size            field
 *   0       4  char[4]      magic "VSFT"
 *   4       4  int32        version = 1
 *   8       4  int32        iWidth   (1 .. 4096)
 *   12      4  int32        iHeight  (1 .. 4096)
 *   16      40 double[5]    tToolRect: dCenter[0], dCenter[1], dAngle, dWidth, dHeight (world units)
 *   56      8  int32[2]     iDepth, iPyramidType
 *   64      48 double[6]    dMinAngle, dMaxAngle, dMinScale[0], dMinScale[1], dMaxScale[0], dMaxScale[1]
 *   112     16 int32[4]     yUniformScaling, iSpeed, iTemplateType, yMultiLayerBuildup
 *   128     16 double[2]    dLoResMinScore, dHiResMinScore
 *   144     16 int32[4]     iAccuracy, iIgnoreValuesAbove, iIgnoreValuesBelow, iCorrelationType
 *   160     8  double       dGainFactor
 *   168     28 int32[7]     iOffsetValue, yAllowNegatives, yAllowPyramidTypeChange, yAllowCorrelationTypeChange,
 *                           iMinimumPyramidDepth, iMaxResultPoints, yComputeTrueNgcScore
 *   196     40 double[5]    tPixelRect: dCenter[0], dCenter[1], dAngle, dWidth, dHeight (pixels of the training image)
 *   236     72 double[9]    dPixelToMM (3 x 3, row major: the training image's pixel -> mm transform)
 *   308     8  double       dTargetAngle
 *   316     8  int32[2]     yCalibrated, yOriginLL
 *   324     W*H uint8       template pixels, row by row (x fastest)
 *   324+W*H W*H uint8       mask, same order: nonzero = the pixel belongs to the template
 *   file size = 324 + 2 * W * H exactly.
 * Checks on load: magic, version, sizes, file length, dMinAngle <= dMaxAngle, 0 < dMinScale[i] <= dMaxScale[i],
 * 1 <= iMaxResultPoints <= 1000, scores within 0..1, at least 16 mask pixels.  A missing file sets
 * FTEMPLATE_OPEN_FAILED, bad content FTEMPLATE_INVALID_TEMPLATE.
 */
#include "vsInternal.h"
#include <pthread.h>
#include <time.h>

/* ResultFlags of ObmeRel.FTemplate */
#define FTEMPLATE_ALLOC_FAILED           0x1u
#define FTEMPLATE_INVALID_ANGLES         0x10u
#define FTEMPLATE_INVALID_CAM_IMAGE      0x20u
#define FTEMPLATE_INVALID_DEPTH          0x40u
#define FTEMPLATE_INVALID_SCALE_FACTORS  0x80u
#define FTEMPLATE_INVALID_TEMPLATE       0x100u
#define FTEMPLATE_IO_FAILED              0x200u
#define FTEMPLATE_OPEN_FAILED            0x1000u
#define FTEMPLATE_TOOL_OUTSIDE_IMAGE     0x2000u
#define FTEMPLATE_TOO_SMALL              0x4000u
#define FTEMPLATE_UNIFORM_TEMPLATE       0x8000u
#define FTEMPLATE_TOOL_CLIPPED_BY_IMAGE  0x20000u

/* ResultFlags of ObmeRel.Finder */
#define FINDER_ALLOC_FAILED                     0x1u
#define FINDER_INVALID_CAM_IMAGE                0x8u
#define FINDER_INVALID_NUMBER_OF_TEMPLATES      0x10u
#define FINDER_INVALID_TEMPLATE                 0x40u
#define FINDER_TOOL_OUTSIDE_IMAGE               0x2000u
#define FINDER_TRAINING_ABORTED                 0x4000u
#define FINDER_TIMED_OUT                        0x400000u
#define FINDER_TOOL_CLIPPED_BY_IMAGE            0x800000u
#define FINDER_TEMPLATE_IMAGE_CALIBS_DIFFERENT  0x2000000u

enum { GAIN_ONLY = 0, GAIN_OFFSET = 1 };
enum { PYRAMID_AVERAGE = 0, PYRAMID_MIN = 1, PYRAMID_MAX = 2 };

#define MAX_LEVELS 6
#define MAX_COARSE_ANGLES 24
#define MAX_CANDIDATES 64
#define HEADER_SIZE 324

static double nowMs(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec * 1000.0 + ts.tv_nsec / 1e6;
}

static double wrap180(double a)
{
    a = fmod(a + 180.0, 360.0);
    if (a < 0) a += 360.0;
    return a - 180.0;
}

/* ======================================================================= FTemplate */

static void freeTemplateData(VsStFTemplate *pt)
{
    free(pt->pbTemplate);
    free(pt->pbMask);
    free(pt->ptFPoint);
    free(pt->piUsedPoints);
    pt->pbTemplate = pt->pbMask = NULL;
    pt->ptFPoint = NULL;
    pt->piUsedPoints = NULL;
}

void vsDisposeFTemplate(void *ptObject)
{
    VsStFTemplate *pt = ptObject;
    freeTemplateData(pt);
}

static void templateDefaults(VsStFTemplate *pt)
{
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_FTEMPLATE;
    pt->iDepth = 4;
    pt->iPyramidType = PYRAMID_AVERAGE;
    pt->dMinScale[0] = pt->dMinScale[1] = pt->dMaxScale[0] = pt->dMaxScale[1] = 1.0;
    pt->yUniformScaling = -1;
    pt->dLoResMinScore = 0.4;
    pt->dHiResMinScore = 0.6;
    pt->iIgnoreValuesAbove = 255;
    pt->iCorrelationType = GAIN_OFFSET;
    pt->dGainFactor = 1.0;
    pt->iMinimumPyramidDepth = 1;
    pt->iMaxResultPoints = 1;
    for (int i = 0; i < 9; i++) pt->dPixelToMM[i] = (i % 4 == 0) ? 1.0 : 0.0;
}

static void takeCalibration(VsStFTemplate *pt, const VsImg *img)
{
    memcpy(pt->dPixelToMM, img->dPixelToMM, sizeof pt->dPixelToMM);
    pt->yCalibrated = 0;
    for (int i = 0; i < 9; i++)
        if (fabs(img->dPixelToMM[i] - ((i % 4 == 0) ? 1.0 : 0.0)) > 1e-12) pt->yCalibrated = -1;
    pt->dTargetAngle = img->ptState ? img->ptState->dTargetAngle : 0.0;
    pt->yOriginLL = img->ptState ? img->ptState->yOriginLL : 0;
}

VS_API int32_t vsCreateFTemplate(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iDepth, double dMinAngle,
                                 double dMaxAngle, const double *pdMinScale, const double *pdMaxScale, VsStFTemplate *pt)
{
    VsImg *img = vsImg(oCamImage);
    templateDefaults(pt);
    pt->oCamImage = oCamImage;
    if (ptToolRect) pt->tToolRect = *ptToolRect;
    pt->iDepth = iDepth;
    pt->dMinAngle = dMinAngle;
    pt->dMaxAngle = dMaxAngle;
    for (int i = 0; i < 2; i++) {
        pt->dMinScale[i] = pdMinScale ? pdMinScale[i] : 1.0;
        pt->dMaxScale[i] = pdMaxScale ? pdMaxScale[i] : 1.0;
    }
    uint32_t flags = 0;
    if (!img) flags |= FTEMPLATE_INVALID_CAM_IMAGE;
    if (iDepth < 1 || iDepth > MAX_LEVELS) flags |= FTEMPLATE_INVALID_DEPTH;
    if (!(dMinAngle <= dMaxAngle) || dMaxAngle - dMinAngle > 360.0 || !isfinite(dMinAngle) || !isfinite(dMaxAngle))
        flags |= FTEMPLATE_INVALID_ANGLES;
    for (int i = 0; i < 2; i++)
        if (!(pt->dMinScale[i] > 0.05) || !(pt->dMinScale[i] <= pt->dMaxScale[i]) || !(pt->dMaxScale[i] <= 20.0))
            flags |= FTEMPLATE_INVALID_SCALE_FACTORS;
    if (!ptToolRect) flags |= FTEMPLATE_TOOL_OUTSIDE_IMAGE;
    if (flags) { pt->iResultFlags = flags; return -1; }

    VsPixRect pr;
    vsToolRectToPix(img, ptToolRect, &pr);
    int x0, y0, x1, y1, clip = vsPixRectBounds(&pr, img, &x0, &y0, &x1, &y1);
    if (clip < 0) { pt->iResultFlags = FTEMPLATE_TOOL_OUTSIDE_IMAGE; return -1; }
    if (!(pr.w < 4096.5 && pr.h < 4096.5)) { pt->iResultFlags = FTEMPLATE_INVALID_TEMPLATE; return -1; }
    int W = (int)lround(pr.w), H = (int)lround(pr.h);
    if (W < 4 || H < 4) { pt->iResultFlags = FTEMPLATE_TOO_SMALL; return -1; }
    pt->pbTemplate = malloc((size_t)W * H);
    pt->pbMask = malloc((size_t)W * H);
    if (!pt->pbTemplate || !pt->pbMask) {
        freeTemplateData(pt);
        pt->iResultFlags = FTEMPLATE_ALLOC_FAILED;
        return -1;
    }
    /* the template grid: u along the rect's width, v = u turned +90 degrees in pixel space */
    double vx = -pr.uy, vy = pr.ux, sum = 0, sum2 = 0;
    int nIn = 0;
    for (int j = 0; j < H; j++)
        for (int i = 0; i < W; i++) {
            double s = i - (W - 1) * 0.5, t = j - (H - 1) * 0.5;
            double x = pr.cx + s * pr.ux + t * vx, y = pr.cy + s * pr.uy + t * vy;
            int in = x >= -1e-6 && y >= -1e-6 && x <= img->iWidth - 1 + 1e-6 && y <= img->iHeight - 1 + 1e-6;
            uint8_t v = in ? (uint8_t)lround(vsSample(img, x, y)) : 0;
            pt->pbTemplate[j * W + i] = v;
            pt->pbMask[j * W + i] = in ? 255 : 0;
            if (in) { nIn++; sum += v; sum2 += (double)v * v; }
        }
    pt->iWidth = W;
    pt->iHeight = H;
    pt->tPixelRect.dCenter[0] = pr.cx;
    pt->tPixelRect.dCenter[1] = pr.cy;
    pt->tPixelRect.dAngle = atan2(pr.uy, pr.ux) * 180.0 / M_PI;
    pt->tPixelRect.dWidth = W;
    pt->tPixelRect.dHeight = H;
    takeCalibration(pt, img);
    if (nIn < 16) flags |= FTEMPLATE_TOOL_OUTSIDE_IMAGE;
    else if (sum2 / nIn - (sum / nIn) * (sum / nIn) < 1.0) flags |= FTEMPLATE_UNIFORM_TEMPLATE;
    if (clip > 0 && nIn < W * H) flags |= FTEMPLATE_TOOL_CLIPPED_BY_IMAGE;
    pt->iResultFlags = flags;
    return (flags & 0xFFFFu) ? -1 : 0;
}

/* ------------------------------------------------------------------ file */

typedef struct Out { uint8_t *p; size_t n; } Out;
static void putI(Out *o, int32_t v) { for (int i = 0; i < 4; i++) o->p[o->n++] = (uint8_t)((uint32_t)v >> (8 * i)); }
static void putD(Out *o, double d)
{
    uint64_t u;
    memcpy(&u, &d, 8);
    for (int i = 0; i < 8; i++) o->p[o->n++] = (uint8_t)(u >> (8 * i));
}
static int32_t getI(const uint8_t *p, size_t *k)
{
    uint32_t v = 0;
    for (int i = 0; i < 4; i++) v |= (uint32_t)p[*k + i] << (8 * i);
    *k += 4;
    return (int32_t)v;
}
static double getD(const uint8_t *p, size_t *k)
{
    uint64_t u = 0;
    double d;
    for (int i = 0; i < 8; i++) u |= (uint64_t)p[*k + i] << (8 * i);
    *k += 8;
    memcpy(&d, &u, 8);
    return d;
}
static void putRect(Out *o, const VsStToolRect *r)
{
    putD(o, r->dCenter[0]); putD(o, r->dCenter[1]); putD(o, r->dAngle); putD(o, r->dWidth); putD(o, r->dHeight);
}
static void getRect(const uint8_t *p, size_t *k, VsStToolRect *r)
{
    r->dCenter[0] = getD(p, k); r->dCenter[1] = getD(p, k); r->dAngle = getD(p, k);
    r->dWidth = getD(p, k); r->dHeight = getD(p, k);
}

VS_API int32_t vsSaveFTemplate(VsStFTemplate *pt, const char *pcFileName)
{
    pt->iResultFlags = 0;
    if (!pt->pbTemplate || !pt->pbMask || pt->iWidth < 1 || pt->iHeight < 1) {
        pt->iResultFlags = FTEMPLATE_INVALID_TEMPLATE;
        return -1;
    }
    size_t np = (size_t)pt->iWidth * pt->iHeight;
    Out o = { malloc(HEADER_SIZE + 2 * np), 0 };
    if (!o.p) { pt->iResultFlags = FTEMPLATE_ALLOC_FAILED; return -1; }
    memcpy(o.p, "VSFT", 4);
    o.n = 4;
    putI(&o, 1); putI(&o, pt->iWidth); putI(&o, pt->iHeight);
    putRect(&o, &pt->tToolRect);
    putI(&o, pt->iDepth); putI(&o, pt->iPyramidType);
    putD(&o, pt->dMinAngle); putD(&o, pt->dMaxAngle);
    putD(&o, pt->dMinScale[0]); putD(&o, pt->dMinScale[1]); putD(&o, pt->dMaxScale[0]); putD(&o, pt->dMaxScale[1]);
    putI(&o, pt->yUniformScaling); putI(&o, pt->iSpeed); putI(&o, pt->iTemplateType); putI(&o, pt->yMultiLayerBuildup);
    putD(&o, pt->dLoResMinScore); putD(&o, pt->dHiResMinScore);
    putI(&o, pt->iAccuracy); putI(&o, pt->iIgnoreValuesAbove); putI(&o, pt->iIgnoreValuesBelow);
    putI(&o, pt->iCorrelationType);
    putD(&o, pt->dGainFactor);
    putI(&o, pt->iOffsetValue); putI(&o, pt->yAllowNegatives); putI(&o, pt->yAllowPyramidTypeChange);
    putI(&o, pt->yAllowCorrelationTypeChange); putI(&o, pt->iMinimumPyramidDepth); putI(&o, pt->iMaxResultPoints);
    putI(&o, pt->yComputeTrueNgcScore);
    putRect(&o, &pt->tPixelRect);
    for (int i = 0; i < 9; i++) putD(&o, pt->dPixelToMM[i]);
    putD(&o, pt->dTargetAngle);
    putI(&o, pt->yCalibrated); putI(&o, pt->yOriginLL);
    memcpy(o.p + o.n, pt->pbTemplate, np);
    memcpy(o.p + o.n + np, pt->pbMask, np);
    o.n += 2 * np;
    FILE *f = pcFileName ? fopen(pcFileName, "wb") : NULL;
    if (!f) { free(o.p); pt->iResultFlags = FTEMPLATE_OPEN_FAILED; return -1; }
    size_t wr = fwrite(o.p, 1, o.n, f);
    int closed = fclose(f);
    free(o.p);
    if (wr != o.n || closed != 0) { pt->iResultFlags = FTEMPLATE_IO_FAILED; return -1; }
    return 0;
}

/* Parses a template file into t (defaults for all else); returns 0 or the failure flag. */
static uint32_t readTemplateFile(const char *pcFileName, VsStFTemplate *t)
{
    FILE *f = pcFileName ? fopen(pcFileName, "rb") : NULL;
    if (!f) return FTEMPLATE_OPEN_FAILED;
    uint8_t hdr[HEADER_SIZE];
    size_t got = fread(hdr, 1, HEADER_SIZE, f), k = 4;
    if (got != HEADER_SIZE || memcmp(hdr, "VSFT", 4) != 0 || getI(hdr, &k) != 1) { fclose(f); return FTEMPLATE_INVALID_TEMPLATE; }
    int32_t W = getI(hdr, &k), H = getI(hdr, &k);
    if (W < 1 || H < 1 || W > 4096 || H > 4096) { fclose(f); return FTEMPLATE_INVALID_TEMPLATE; }
    getRect(hdr, &k, &t->tToolRect);
    t->iDepth = getI(hdr, &k); t->iPyramidType = getI(hdr, &k);
    t->dMinAngle = getD(hdr, &k); t->dMaxAngle = getD(hdr, &k);
    t->dMinScale[0] = getD(hdr, &k); t->dMinScale[1] = getD(hdr, &k);
    t->dMaxScale[0] = getD(hdr, &k); t->dMaxScale[1] = getD(hdr, &k);
    t->yUniformScaling = getI(hdr, &k); t->iSpeed = getI(hdr, &k); t->iTemplateType = getI(hdr, &k);
    t->yMultiLayerBuildup = getI(hdr, &k);
    t->dLoResMinScore = getD(hdr, &k); t->dHiResMinScore = getD(hdr, &k);
    t->iAccuracy = getI(hdr, &k); t->iIgnoreValuesAbove = getI(hdr, &k); t->iIgnoreValuesBelow = getI(hdr, &k);
    t->iCorrelationType = getI(hdr, &k);
    t->dGainFactor = getD(hdr, &k);
    t->iOffsetValue = getI(hdr, &k); t->yAllowNegatives = getI(hdr, &k); t->yAllowPyramidTypeChange = getI(hdr, &k);
    t->yAllowCorrelationTypeChange = getI(hdr, &k); t->iMinimumPyramidDepth = getI(hdr, &k);
    t->iMaxResultPoints = getI(hdr, &k); t->yComputeTrueNgcScore = getI(hdr, &k);
    getRect(hdr, &k, &t->tPixelRect);
    for (int i = 0; i < 9; i++) t->dPixelToMM[i] = getD(hdr, &k);
    t->dTargetAngle = getD(hdr, &k);
    t->yCalibrated = getI(hdr, &k); t->yOriginLL = getI(hdr, &k);
    size_t np = (size_t)W * H;
    t->pbTemplate = malloc(np);
    t->pbMask = malloc(np);
    if (!t->pbTemplate || !t->pbMask) { fclose(f); return FTEMPLATE_ALLOC_FAILED; }
    int extra;
    got = fread(t->pbTemplate, 1, np, f) + fread(t->pbMask, 1, np, f);
    extra = fgetc(f);
    fclose(f);
    t->iWidth = W;
    t->iHeight = H;
    if (got != 2 * np || extra != EOF) return FTEMPLATE_INVALID_TEMPLATE;
    size_t nMask = 0;
    for (size_t i = 0; i < np; i++) nMask += t->pbMask[i] != 0;
    int ok = nMask >= 16 && t->dMinAngle <= t->dMaxAngle && t->dMaxAngle - t->dMinAngle <= 360.0 &&
             t->iMaxResultPoints >= 1 && t->iMaxResultPoints <= 1000 && t->dLoResMinScore >= 0 &&
             t->dLoResMinScore <= 1 && t->dHiResMinScore >= 0 && t->dHiResMinScore <= 1 &&
             isfinite(t->tPixelRect.dAngle) && t->iDepth >= 1 && t->iDepth <= MAX_LEVELS;
    for (int i = 0; i < 2; i++) ok = ok && t->dMinScale[i] > 0.05 && t->dMinScale[i] <= t->dMaxScale[i] && t->dMaxScale[i] <= 20;
    for (int i = 0; i < 9; i++) ok = ok && isfinite(t->dPixelToMM[i]);
    return ok ? 0 : FTEMPLATE_INVALID_TEMPLATE;
}

VS_API int32_t vsLoadFTemplate(void *oCamImage, VsStFTemplate *pt, const char *pcFileName)
{
    /* the wrapper's file constructor passes a fresh (uninitialised) struct; LoadFTemplate a trained one */
    int existing = pt->iStructType == VS_ST_FTEMPLATE;
    VsStFTemplate t;
    templateDefaults(&t);
    uint32_t flags = readTemplateFile(pcFileName, &t);
    if (flags) {
        freeTemplateData(&t);
        if (!existing) templateDefaults(pt);
        pt->oCamImage = (vsHandle)(intptr_t)oCamImage;
        pt->iResultFlags = flags;
        return -1;
    }
    if (existing) freeTemplateData(pt);
    *pt = t;
    pt->oCamImage = (vsHandle)(intptr_t)oCamImage;
    return 0;
}

/* ------------------------------------------------------------------ used points (ShowFTemplate) */

typedef struct MagPt { float mag; int x, y; } MagPt;

static int byMagDesc(const void *a, const void *b)
{
    float d = ((const MagPt *)b)->mag - ((const MagPt *)a)->mag;
    return (d > 0) - (d < 0);
}

/* Strong-gradient pixels of the template reduced by f (block means); up to cap of them, in template pixels. */
static int usedPointsAtLevel(const VsStFTemplate *pt, int f, int cap, int *xy)
{
    int W = pt->iWidth / f, H = pt->iHeight / f, n = 0;
    if (W < 3 || H < 3) return 0;
    float *v = malloc(sizeof(float) * (size_t)W * H);
    uint8_t *m = malloc((size_t)W * H);
    MagPt *pts = malloc(sizeof(MagPt) * (size_t)W * H);
    if (!v || !m || !pts) { free(v); free(m); free(pts); return 0; }
    for (int y = 0; y < H; y++)
        for (int x = 0; x < W; x++) {
            int s = 0, ok = 1;
            for (int j = 0; j < f; j++)
                for (int i = 0; i < f; i++) {
                    size_t k = (size_t)(y * f + j) * pt->iWidth + x * f + i;
                    s += pt->pbTemplate[k];
                    ok &= pt->pbMask[k] != 0;
                }
            v[y * W + x] = (float)s / (f * f);
            m[y * W + x] = (uint8_t)ok;
        }
    float maxMag = 0;
    for (int y = 1; y < H - 1; y++)
        for (int x = 1; x < W - 1; x++) {
            int ok = 1;
            for (int j = -1; j <= 1; j++)
                for (int i = -1; i <= 1; i++) ok &= m[(y + j) * W + x + i];
            if (!ok) continue;
            const float *p = v + y * W + x;
            float gx = (p[-W + 1] + 2 * p[1] + p[W + 1]) - (p[-W - 1] + 2 * p[-1] + p[W - 1]);
            float gy = (p[W - 1] + 2 * p[W] + p[W + 1]) - (p[-W - 1] + 2 * p[-W] + p[-W + 1]);
            float mag = sqrtf(gx * gx + gy * gy) / 4;
            pts[n].mag = mag; pts[n].x = x; pts[n].y = y;
            n++;
            if (mag > maxMag) maxMag = mag;
        }
    qsort(pts, (size_t)n, sizeof *pts, byMagDesc);
    float limit = fmaxf(8.0f, 0.35f * maxMag);
    int k = 0;
    for (int i = 0; i < n && k < cap && pts[i].mag >= limit; i++, k++) {
        xy[2 * k] = pts[i].x * f + (f - 1) / 2;
        xy[2 * k + 1] = pts[i].y * f + (f - 1) / 2;
    }
    free(v); free(m); free(pts);
    return k;
}

VS_API int32_t vsShowFTemplate(VsStFTemplate *pt, vsHandle oCamImage)
{
    VsImg *img = vsImg(oCamImage);
    pt->iResultFlags = 0;
    if (!img) { pt->iResultFlags = FTEMPLATE_INVALID_CAM_IMAGE; return -1; }
    if (!pt->pbTemplate || !pt->pbMask || pt->iWidth < 1 || pt->iHeight < 1) {
        pt->iResultFlags = FTEMPLATE_INVALID_TEMPLATE;
        return -1;
    }
    static const int factor[3] = { 4, 2, 1 }, cap[3] = { 64, 192, 512 };
    int *xy = realloc(pt->piUsedPoints, sizeof(int) * 2 * (64 + 192 + 512));
    if (!xy) { pt->iResultFlags = FTEMPLATE_ALLOC_FAILED; return -1; }
    pt->piUsedPoints = xy;
    int total = 0;
    for (int l = 0; l < 3; l++) {
        total += usedPointsAtLevel(pt, factor[l], cap[l], xy + 2 * total);
        pt->iNPoints[l] = total;
    }
    /* draw at the best match when there is one, else where the template was trained */
    double cx = pt->tPixelRect.dCenter[0], cy = pt->tPixelRect.dCenter[1], ang = pt->tPixelRect.dAngle;
    double sx = 1, sy = 1;
    if (pt->iNumResultPoints > 0 && pt->ptFPoint) {
        const VsStFPoint *r = &pt->ptFPoint[0];
        vsToPixel(img, r->dLoc[0], r->dLoc[1], &cx, &cy);
        ang += r->dOrientation;
        sx = r->dScale[0];
        sy = r->dScale[1];
    }
    double c = cos(ang * M_PI / 180), s = sin(ang * M_PI / 180), hx = (pt->iWidth - 1) * 0.5, hy = (pt->iHeight - 1) * 0.5;
    static const int color[3] = { VS_OVL_RED, VS_OVL_YELLOW, VS_OVL_GREEN };
    for (int l = 0, i = 0; l < 3; l++)
        for (; i < pt->iNPoints[l]; i++) {
            double u = (xy[2 * i] - hx) * sx, v = (xy[2 * i + 1] - hy) * sy;
            vsOvlPoint(img, (int)lround(cx + u * c - v * s), (int)lround(cy + u * s + v * c), color[l]);
        }
    VsPixRect pr = { cx, cy, c, s, -s, c, pt->iWidth * sx, pt->iHeight * sy, ang };
    vsOvlRect(img, &pr, VS_OVL_BLUE);
    vsImgModified(img);
    return 0;
}

/* ======================================================================= image pyramid cache */

typedef struct Level { int w, h, span; const uint8_t *p; } Level;

typedef struct PyrEntry {
    const VsImg *img;
    const uint8_t *buf;
    int w, h, span, changes, type, nLevels;
    uint64_t sig;
    unsigned long stamp;
    uint8_t *data[MAX_LEVELS];
    Level lv[MAX_LEVELS];
} PyrEntry;

static PyrEntry gCache[4];
static unsigned long gStamp;
static pthread_mutex_t gFindLock = PTHREAD_MUTEX_INITIALIZER;   /* one find at a time: guards the cache */

/* A hash of all the pixels: with the image, its size and iChanges it keys the cache (an image freed and another
 * made at the same address starts its iChanges afresh). */
static uint64_t imageSignature(const VsImg *img)
{
    uint64_t h = 1469598103934665603ull;
    for (int y = 0; y < img->iHeight; y++) {
        const uint8_t *row = img->pbBuf + (size_t)y * img->iSpan;
        int x = 0;
        for (; x + 8 <= img->iWidth; x += 8) {
            uint64_t w;
            memcpy(&w, row + x, 8);
            h = (h ^ w) * 1099511628211ull;
            h ^= h >> 29;
        }
        for (; x < img->iWidth; x++) h = (h ^ row[x]) * 1099511628211ull;
    }
    return h;
}

static void reduce(const Level *src, uint8_t *dst, int type)
{
    int w = src->w / 2, h = src->h / 2;
    for (int y = 0; y < h; y++) {
        const uint8_t *a = src->p + (size_t)(2 * y) * src->span, *b = a + src->span;
        uint8_t *d = dst + (size_t)y * w;
        for (int x = 0; x < w; x++) {
            int p0 = a[2 * x], p1 = a[2 * x + 1], p2 = b[2 * x], p3 = b[2 * x + 1], v;
            if (type == PYRAMID_MIN) { v = p0 < p1 ? p0 : p1; v = v < p2 ? v : p2; v = v < p3 ? v : p3; }
            else if (type == PYRAMID_MAX) { v = p0 > p1 ? p0 : p1; v = v > p2 ? v : p2; v = v > p3 ? v : p3; }
            else v = (p0 + p1 + p2 + p3 + 2) >> 2;
            d[x] = (uint8_t)v;
        }
    }
}

static PyrEntry *getPyramid(const VsImg *img, int type, int nLevels)
{
    uint64_t sig = imageSignature(img);
    PyrEntry *e = NULL, *lru = &gCache[0];
    for (int i = 0; i < 4; i++) {
        PyrEntry *c = &gCache[i];
        if (c->img == img && c->buf == img->pbBuf && c->w == img->iWidth && c->h == img->iHeight &&
            c->span == img->iSpan && c->changes == img->iChanges && c->type == type && c->sig == sig) { e = c; break; }
        if (c->stamp < lru->stamp) lru = c;
    }
    if (!e) {
        e = lru;
        for (int l = 1; l < MAX_LEVELS; l++) { free(e->data[l]); e->data[l] = NULL; }
        e->img = img; e->buf = img->pbBuf; e->w = img->iWidth; e->h = img->iHeight; e->span = img->iSpan;
        e->changes = img->iChanges; e->type = type; e->sig = sig;
        e->nLevels = 1;
        e->lv[0].w = img->iWidth; e->lv[0].h = img->iHeight; e->lv[0].span = img->iSpan; e->lv[0].p = img->pbBuf;
    }
    while (e->nLevels < nLevels) {
        const Level *s = &e->lv[e->nLevels - 1];
        if (s->w < 2 || s->h < 2) break;
        uint8_t *d = malloc((size_t)(s->w / 2) * (s->h / 2));
        if (!d) break;
        reduce(s, d, type);
        e->data[e->nLevels] = d;
        e->lv[e->nLevels] = (Level){ s->w / 2, s->h / 2, s->w / 2, d };
        e->nLevels++;
    }
    e->stamp = ++gStamp;
    return e;
}

/* ======================================================================= search */

typedef struct TLevel { int w, h; float *v; uint8_t *m; double cx, cy; } TLevel;

typedef struct PList {
    int n, cap;
    int *off;
    float *t;                                   /* template values minus their mean */
    double meanT, st2;
    int x0, x1, y0, y1;                         /* extent of the offsets */
} PList;

typedef struct Cand { double X, Y, a, fx, fy, score, gain, offset; } Cand;

typedef struct Search {
    VsImg *img;
    const VsStFTemplate *tpl;
    PyrEntry *pyr;
    TLevel tl[MAX_LEVELS];
    int nLevels, corr, fullTurn;
    double pixAngle;                            /* the template's u axis in the training image, degrees */
    double aMin, aMax, sMin[2], sMax[2];
    int uniform;
    VsPixRect roi;
    int rx0, ry0, rx1, ry1;                     /* level-0 bounds of the search rect, clipped */
    PList pl;
    double t0, limitMs;
    VsStFinder *finder;
    uint32_t stop;                              /* FINDER_TIMED_OUT or FINDER_TRAINING_ABORTED once set */
} Search;

static void freeTLevels(Search *S)
{
    for (int l = 0; l < MAX_LEVELS; l++) { free(S->tl[l].v); free(S->tl[l].m); S->tl[l].v = NULL; S->tl[l].m = NULL; }
}

static int buildTLevels(Search *S, int nLevels, int type)
{
    const VsStFTemplate *t = S->tpl;
    for (int l = 0; l < nLevels; l++) {
        TLevel *L = &S->tl[l];
        L->w = l ? S->tl[l - 1].w / 2 : t->iWidth;
        L->h = l ? S->tl[l - 1].h / 2 : t->iHeight;
        double f = (double)(1 << l);
        L->cx = ((t->iWidth - 1) * 0.5 - (f - 1) * 0.5) / f;
        L->cy = ((t->iHeight - 1) * 0.5 - (f - 1) * 0.5) / f;
        L->v = malloc(sizeof(float) * (size_t)L->w * L->h);
        L->m = malloc((size_t)L->w * L->h);
        if (!L->v || !L->m) return -1;
        for (int y = 0; y < L->h; y++)
            for (int x = 0; x < L->w; x++) {
                size_t k = (size_t)y * L->w + x;
                if (!l) { L->v[k] = t->pbTemplate[k]; L->m[k] = t->pbMask[k] != 0; continue; }
                const TLevel *P = &S->tl[l - 1];
                size_t a = (size_t)(2 * y) * P->w + 2 * x, b = a + P->w;
                float p0 = P->v[a], p1 = P->v[a + 1], p2 = P->v[b], p3 = P->v[b + 1];
                L->m[k] = P->m[a] && P->m[a + 1] && P->m[b] && P->m[b + 1];
                if (type == PYRAMID_MIN) L->v[k] = fminf(fminf(p0, p1), fminf(p2, p3));
                else if (type == PYRAMID_MAX) L->v[k] = fmaxf(fmaxf(p0, p1), fmaxf(p2, p3));
                else L->v[k] = (float)(int)((p0 + p1 + p2 + p3 + 2) / 4);   /* as the image pyramid rounds */
            }
    }
    return 0;
}

/* Template of level l turned by ang degrees (relative) and scaled, as offsets from an anchor pixel whose
 * template centre lies at anchor + (dx0, dy0). */
static int buildList(Search *S, int l, double ang, double sx, double sy, double dx0, double dy0, int span)
{
    const TLevel *T = &S->tl[l];
    PList *L = &S->pl;
    double th = (S->pixAngle + ang) * M_PI / 180.0, c = cos(th), s = sin(th);
    double ex = 0, ey = 0;                       /* half extent of the turned template */
    for (int k = 0; k < 4; k++) {
        double u = ((k & 1) ? T->w - T->cx : -T->cx - 1) * sx, v = ((k & 2) ? T->h - T->cy : -T->cy - 1) * sy;
        ex = fmax(ex, fabs(u * c - v * s));
        ey = fmax(ey, fabs(u * s + v * c));
    }
    int bx0 = (int)floor(dx0 - ex), bx1 = (int)ceil(dx0 + ex), by0 = (int)floor(dy0 - ey), by1 = (int)ceil(dy0 + ey);
    size_t need = (size_t)(bx1 - bx0 + 1) * (by1 - by0 + 1);
    if ((size_t)L->cap < need) {
        int *no = realloc(L->off, sizeof(int) * need);
        if (!no) return -1;
        L->off = no;
        float *nt = realloc(L->t, sizeof(float) * need);
        if (!nt) return -1;
        L->t = nt;
        L->cap = (int)need;
    }
    L->n = 0;
    L->x0 = L->y0 = 1 << 30;
    L->x1 = L->y1 = -(1 << 30);
    double sum = 0;
    for (int dy = by0; dy <= by1; dy++)
        for (int dx = bx0; dx <= bx1; dx++) {
            double rx = dx - dx0, ry = dy - dy0;
            double tx = T->cx + (rx * c + ry * s) / sx, ty = T->cy + (-rx * s + ry * c) / sy;
            if (tx < -1e-9 || ty < -1e-9 || tx > T->w - 1 + 1e-9 || ty > T->h - 1 + 1e-9) continue;
            int ix = (int)floor(tx), iy = (int)floor(ty);
            if (ix > T->w - 2) ix = T->w - 2;
            if (iy > T->h - 2) iy = T->h - 2;
            if (ix < 0) ix = 0;
            if (iy < 0) iy = 0;
            double fx = tx - ix, fy = ty - iy;
            size_t k = (size_t)iy * T->w + ix;
            int w1 = T->w > 1, h1 = T->h > 1;
            if (!T->m[k] || (w1 && !T->m[k + 1]) || (h1 && !T->m[k + T->w]) || (w1 && h1 && !T->m[k + T->w + 1]))
                continue;
            double v00 = T->v[k], v10 = w1 ? T->v[k + 1] : v00, v01 = h1 ? T->v[k + T->w] : v00,
                   v11 = (w1 && h1) ? T->v[k + T->w + 1] : v00;
            double v = (v00 * (1 - fx) + v10 * fx) * (1 - fy) + (v01 * (1 - fx) + v11 * fx) * fy;
            L->off[L->n] = dy * span + dx;
            L->t[L->n] = (float)v;
            L->n++;
            sum += v;
            if (dx < L->x0) L->x0 = dx;
            if (dx > L->x1) L->x1 = dx;
            if (dy < L->y0) L->y0 = dy;
            if (dy > L->y1) L->y1 = dy;
        }
    if (L->n < 4) return -1;
    L->meanT = sum / L->n;
    double st2 = 0;
    for (int k = 0; k < L->n; k++) {
        L->t[k] = (float)(L->t[k] - L->meanT);
        st2 += (double)L->t[k] * L->t[k];
    }
    L->st2 = st2;
    return 0;
}

/* Correlation of the current list at an anchor; gain and offset when asked. */
static double scoreAt(const Search *S, const uint8_t *base, double *gain, double *offset)
{
    const PList *L = &S->pl;
    int64_t si = 0, sii = 0;
    double sti = 0;
    for (int k = 0; k < L->n; k++) {
        int I = base[L->off[k]];
        si += I;
        sii += I * I;
        sti += L->t[k] * I;
    }
    double n = L->n, r, g, o;
    if (S->corr == GAIN_OFFSET) {
        double varI = (double)sii - (double)si * si / n;
        r = (varI > 1e-6 && L->st2 > 1e-6) ? sti / sqrt(L->st2 * varI) : 0;
        g = L->st2 > 1e-6 ? sti / L->st2 : 0;
        o = si / n - g * L->meanT;
    } else {
        double tiRaw = sti + L->meanT * si, t2Raw = L->st2 + n * L->meanT * L->meanT;
        r = (sii > 0 && t2Raw > 1e-6) ? tiRaw / sqrt(t2Raw * (double)sii) : 0;
        g = t2Raw > 1e-6 ? tiRaw / t2Raw : 0;
        o = 0;
    }
    if (gain) *gain = g;
    if (offset) *offset = o;
    return r > 0 ? r : 0;
}

/* The same correlation in single precision, for the many anchors of the coarse search. */
static float scoreFast(const PList *L, const uint8_t *base, int corr)
{
    int si = 0, sii = 0;
    float sti = 0;
    for (int k = 0; k < L->n; k++) {
        int I = base[L->off[k]];
        si += I;
        sii += I * I;
        sti += L->t[k] * (float)I;
    }
    float n = (float)L->n, r;
    if (corr == GAIN_OFFSET) {
        float varI = (float)sii - (float)si * (float)si / n;
        r = (varI > 1e-3f && L->st2 > 1e-6) ? sti / sqrtf((float)L->st2 * varI) : 0;
    } else {
        float tiRaw = sti + (float)L->meanT * si, t2Raw = (float)(L->st2 + L->n * L->meanT * L->meanT);
        r = (sii > 0 && t2Raw > 1e-6f) ? tiRaw / sqrtf(t2Raw * (float)sii) : 0;
    }
    return r > 0 ? r : 0;
}

static int stopNow(Search *S)
{
    if (S->stop) return 1;
    if (*(volatile int32_t *)&S->finder->yAbort) S->stop = FINDER_TRAINING_ABORTED;
    else if (nowMs() - S->t0 > S->limitMs) S->stop = FINDER_TIMED_OUT;
    return S->stop != 0;
}

static double toLevel(double X0, int l) { double f = (double)(1 << l); return (X0 - (f - 1) * 0.5) / f; }
static double toLevel0(double x, int l) { double f = (double)(1 << l); return x * f + (f - 1) * 0.5; }

static void scaleOf(const Search *S, double fx, double fy, double *sx, double *sy)
{
    *sx = S->sMin[0] + fx * (S->sMax[0] - S->sMin[0]);
    *sy = S->sMin[1] + (S->uniform ? fx : fy) * (S->sMax[1] - S->sMin[1]);
}

/* Whether an anchor at level l keeps the list inside the image and its centre inside the search rect. */
static int anchorOk(const Search *S, int l, int x, int y, double dx0, double dy0)
{
    const Level *lv = &S->pyr->lv[l];
    const PList *L = &S->pl;
    if (x + L->x0 < 0 || y + L->y0 < 0 || x + L->x1 > lv->w - 1 || y + L->y1 > lv->h - 1) return 0;
    return vsPixRectContains(&S->roi, toLevel0(x + dx0, l), toLevel0(y + dy0, l));
}

/* One refinement pass at level l: angles a +/- da, scales +/- df, anchors +/- win around the candidate.
 * The final pass also places the match to a fraction of a pixel and of a degree, through parabolas. */
#define MAX_WIN 2
static void refine(Search *S, int l, Cand *c, double da, double df, int win, int final)
{
    const Level *lv = &S->pyr->lv[l];
    const TLevel *T = &S->tl[l];
    double dx0 = T->cx - floor(T->cx), dy0 = T->cy - floor(T->cy);
    int na = (S->aMax > S->aMin && da > 0) ? 3 : 1;
    int nfx = (S->sMax[0] > S->sMin[0] && df > 0) ? 3 : 1, nfy = (!S->uniform && S->sMax[1] > S->sMin[1] && df > 0) ? 3 : 1;
    int side = 2 * win + 1, nc = 0, bestC = -1, bestK = -1;
    double grid[27][(2 * MAX_WIN + 1) * (2 * MAX_WIN + 1)], ca[27], cfx[27], cfy[27];
    double bestS = -1, bestG = 0, bestO = 0;
    int cxl = (int)lround(toLevel(c->X, l) - dx0), cyl = (int)lround(toLevel(c->Y, l) - dy0);
    for (int ai = 0; ai < na; ai++)
        for (int i = 0; i < nfx; i++)
            for (int j = 0; j < nfy; j++) {
                int ci = nc++;
                double a = na == 3 ? c->a + (ai - 1) * da : c->a, sx, sy;
                if (!S->fullTurn) a = fmin(fmax(a, S->aMin), S->aMax);
                ca[ci] = a;
                cfx[ci] = nfx == 3 ? fmin(fmax(c->fx + (i - 1) * df, 0), 1) : c->fx;
                cfy[ci] = nfy == 3 ? fmin(fmax(c->fy + (j - 1) * df, 0), 1) : c->fy;
                for (int k = 0; k < side * side; k++) grid[ci][k] = -1;
                scaleOf(S, cfx[ci], cfy[ci], &sx, &sy);
                if (buildList(S, l, a, sx, sy, dx0, dy0, lv->span)) continue;
                for (int k = 0; k < side * side; k++) {
                    int x = cxl + k % side - win, y = cyl + k / side - win;
                    if (!anchorOk(S, l, x, y, dx0, dy0)) continue;
                    double g, o, sc = scoreAt(S, lv->p + (size_t)y * lv->span + x, &g, &o);
                    grid[ci][k] = sc;
                    if (sc > bestS) { bestS = sc; bestG = g; bestO = o; bestC = ci; bestK = k; }
                }
            }
    if (bestC < 0) { c->score = -1; return; }
    double px = cxl + bestK % side - win, py = cyl + bestK / side - win, a = ca[bestC];
    if (final) {
        const double *g = grid[bestC];
        int kx = bestK % side, ky = bestK / side, stride = nfx * nfy;
        if (kx > 0 && kx < side - 1 && g[bestK - 1] >= 0 && g[bestK + 1] >= 0) {
            double den = g[bestK - 1] - 2 * g[bestK] + g[bestK + 1];
            if (den < -1e-12) px += fmin(fmax(0.5 * (g[bestK - 1] - g[bestK + 1]) / den, -0.5), 0.5);
        }
        if (ky > 0 && ky < side - 1 && g[bestK - side] >= 0 && g[bestK + side] >= 0) {
            double den = g[bestK - side] - 2 * g[bestK] + g[bestK + side];
            if (den < -1e-12) py += fmin(fmax(0.5 * (g[bestK - side] - g[bestK + side]) / den, -0.5), 0.5);
        }
        if (na == 3 && bestC / stride == 1) {
            double s0 = grid[bestC - stride][bestK], s2 = grid[bestC + stride][bestK];
            double step0 = a - ca[bestC - stride], step2 = ca[bestC + stride] - a;
            if (s0 >= 0 && s2 >= 0 && fabs(step0 - da) < 1e-9 && fabs(step2 - da) < 1e-9) {
                double den = s0 - 2 * bestS + s2;
                if (den < -1e-12) a += da * fmin(fmax(0.5 * (s0 - s2) / den, -0.5), 0.5);
            }
        }
    }
    c->X = toLevel0(px + dx0, l);
    c->Y = toLevel0(py + dy0, l);
    c->a = a;
    c->fx = cfx[bestC];
    c->fy = cfy[bestC];
    c->score = bestS;
    c->gain = bestG;
    c->offset = bestO;
}

static int byScoreDesc(const void *a, const void *b)
{
    double d = ((const Cand *)b)->score - ((const Cand *)a)->score;
    return (d > 0) - (d < 0);
}

/* Coarse search at level L: fills cands (best first, spread apart); returns their number. */
static int coarseSearch(Search *S, int L, double *aStep, double *fStep, Cand *cands, int maxCands, double minScore)
{
    const Level *lv = &S->pyr->lv[L];
    const TLevel *T = &S->tl[L];
    double dx0 = T->cx - floor(T->cx), dy0 = T->cy - floor(T->cy);
    int size = T->w > T->h ? T->w : T->h;
    /* angles: steps of about atan(2 / size), at most MAX_COARSE_ANGLES */
    double range = S->aMax - S->aMin, step = atan2(2.0, size) * 180.0 / M_PI;
    int na = 1;
    if (range > 0) {
        na = (int)ceil(range / step) + (S->fullTurn ? 0 : 1);
        if (na > MAX_COARSE_ANGLES) na = MAX_COARSE_ANGLES;
        if (na < 2) na = 2;
    }
    *aStep = range > 0 ? range / (S->fullTurn ? na : na - 1) : 0;
    int ns = 1;
    for (int i = 0; i < 2; i++)
        if (S->sMax[i] > S->sMin[i]) {
            int k = (int)ceil((S->sMax[i] - S->sMin[i]) * size / 2.0) + 1;
            if (k > ns) ns = k > 5 ? 5 : k;
        }
    *fStep = ns > 1 ? 1.0 / (ns - 1) : 0;
    int nfx = S->sMax[0] > S->sMin[0] ? ns : 1, nfy = (!S->uniform && S->sMax[1] > S->sMin[1]) ? ns : 1;
    /* anchors whose centre can lie in the search rect */
    int gx0 = (int)floor(toLevel(S->rx0, L) - dx0) - 1, gx1 = (int)ceil(toLevel(S->rx1, L) - dx0) + 1;
    int gy0 = (int)floor(toLevel(S->ry0, L) - dy0) - 1, gy1 = (int)ceil(toLevel(S->ry1, L) - dy0) + 1;
    if (gx0 < 0) gx0 = 0;
    if (gy0 < 0) gy0 = 0;
    if (gx1 > lv->w - 1) gx1 = lv->w - 1;
    if (gy1 > lv->h - 1) gy1 = lv->h - 1;
    if (gx1 < gx0 || gy1 < gy0) return 0;
    int gw = gx1 - gx0 + 1, gh = gy1 - gy0 + 1;
    float *best = malloc(sizeof(float) * (size_t)gw * gh);
    int *bestC = malloc(sizeof(int) * (size_t)gw * gh);
    uint8_t *inRoi = malloc((size_t)gw * gh);
    if (!best || !bestC || !inRoi) { free(best); free(bestC); free(inRoi); return -1; }
    for (int y = 0; y < gh; y++)
        for (int x = 0; x < gw; x++) {
            best[y * gw + x] = -1;
            bestC[y * gw + x] = 0;
            inRoi[y * gw + x] = (uint8_t)vsPixRectContains(&S->roi, toLevel0(gx0 + x + dx0, L), toLevel0(gy0 + y + dy0, L));
        }
    int combos = na * nfx * nfy;
    for (int ci = 0; ci < combos && !stopNow(S); ci++) {
        int ai = ci % na, fi = (ci / na) % nfx, fj = ci / (na * nfx);
        double a = S->aMin + ai * *aStep, sx, sy;
        scaleOf(S, nfx > 1 ? fi * *fStep : 0, nfy > 1 ? fj * *fStep : 0, &sx, &sy);
        if (buildList(S, L, a, sx, sy, dx0, dy0, lv->span)) continue;
        const PList *P = &S->pl;
        int fast = P->n < 30000;                 /* sums of squares fit 32 bits */
        int ya = gy0 > -P->y0 ? gy0 : -P->y0, yb = gy1 < lv->h - 1 - P->y1 ? gy1 : lv->h - 1 - P->y1;
        int xa = gx0 > -P->x0 ? gx0 : -P->x0, xb = gx1 < lv->w - 1 - P->x1 ? gx1 : lv->w - 1 - P->x1;
        for (int y = ya; y <= yb; y++) {
            const uint8_t *row = lv->p + (size_t)y * lv->span;
            for (int x = xa; x <= xb; x++) {
                size_t k = (size_t)(y - gy0) * gw + (x - gx0);
                if (!inRoi[k]) continue;
                float s = fast ? scoreFast(P, row + x, S->corr) : (float)scoreAt(S, row + x, NULL, NULL);
                if (s > best[k]) { best[k] = s; bestC[k] = ci; }
            }
        }
    }
    /* local maxima, best first, kept apart by half the template size */
    int n = 0, cap = 4096;
    Cand *all = malloc(sizeof(Cand) * (size_t)cap);
    if (!all) { free(best); free(bestC); free(inRoi); return -1; }
    for (int y = 0; y < gh; y++)
        for (int x = 0; x < gw; x++) {
            float s = best[y * gw + x];
            if (s < minScore) continue;
            int isMax = 1;
            for (int j = -1; j <= 1 && isMax; j++)
                for (int i = -1; i <= 1 && isMax; i++) {
                    if ((!i && !j) || x + i < 0 || y + j < 0 || x + i >= gw || y + j >= gh) continue;
                    float o = best[(y + j) * gw + x + i];
                    if (o > s || (o == s && (j < 0 || (j == 0 && i < 0)))) isMax = 0;
                }
            if (!isMax) continue;
            if (n == cap) {
                Cand *na2 = realloc(all, sizeof(Cand) * (size_t)cap * 2);
                if (!na2) break;
                all = na2;
                cap *= 2;
            }
            int ci = bestC[y * gw + x], ai = ci % na, fi = (ci / na) % nfx, fj = ci / (na * nfx);
            all[n] = (Cand){ toLevel0(gx0 + x + dx0, L), toLevel0(gy0 + y + dy0, L), S->aMin + ai * *aStep,
                             nfx > 1 ? fi * *fStep : 0, nfy > 1 ? fj * *fStep : 0, s, 0, 0 };
            n++;
        }
    free(best); free(bestC); free(inRoi);
    qsort(all, (size_t)n, sizeof *all, byScoreDesc);
    double minDist = 0.5 * (1 << L) * (T->w < T->h ? T->w : T->h);
    int kept = 0;
    for (int i = 0; i < n && kept < maxCands; i++) {
        int far = 1;
        for (int j = 0; j < kept && far; j++) far = hypot(all[i].X - cands[j].X, all[i].Y - cands[j].Y) >= minDist;
        if (far) cands[kept++] = all[i];
    }
    free(all);
    return kept;
}

/* Finds one template; fills its results and returns their number (-1 on allocation failure). */
static int findTemplate(Search *S, VsStFTemplate *t)
{
    int maxRes = t->iMaxResultPoints > 0 ? (t->iMaxResultPoints > 1000 ? 1000 : t->iMaxResultPoints) : 1;
    VsStFPoint *res = realloc(t->ptFPoint, sizeof(VsStFPoint) * (size_t)maxRes);
    if (!res) return -1;
    t->ptFPoint = res;
    t->iNumResultPoints = 0;
    S->tpl = t;
    S->corr = t->iCorrelationType == GAIN_ONLY ? GAIN_ONLY : GAIN_OFFSET;
    S->pixAngle = t->tPixelRect.dAngle;
    S->aMin = t->dMinAngle;
    S->aMax = t->dMaxAngle;
    S->fullTurn = S->aMax - S->aMin >= 360.0 - 1e-9;
    for (int i = 0; i < 2; i++) { S->sMin[i] = t->dMinScale[i]; S->sMax[i] = t->dMaxScale[i]; }
    S->uniform = t->yUniformScaling != 0;
    /* pyramid depth: up to iDepth levels while the template keeps at least 6 pixels a side */
    int depth = t->iDepth < 1 ? 1 : (t->iDepth > MAX_LEVELS ? MAX_LEVELS : t->iDepth);
    double sMinAll = fmin(S->sMin[0], S->sMin[1]);
    int nLevels = 1;
    while (nLevels < depth && (t->iWidth >> nLevels) * sMinAll >= 6 && (t->iHeight >> nLevels) * sMinAll >= 6 &&
           (S->img->iWidth >> nLevels) >= (t->iWidth >> nLevels) && (S->img->iHeight >> nLevels) >= (t->iHeight >> nLevels))
        nLevels++;
    int type = (t->iPyramidType == PYRAMID_MIN || t->iPyramidType == PYRAMID_MAX) ? t->iPyramidType : PYRAMID_AVERAGE;
    S->pyr = getPyramid(S->img, type, nLevels);
    if (S->pyr->nLevels < nLevels) nLevels = S->pyr->nLevels;
    S->nLevels = nLevels;
    if (buildTLevels(S, nLevels, type)) { freeTLevels(S); return -1; }
    int L = nLevels - 1, nCand;
    double aStep, fStep;
    Cand cands[MAX_CANDIDATES];
    int want = maxRes + 3 < MAX_CANDIDATES ? maxRes + 3 : MAX_CANDIDATES;
    nCand = coarseSearch(S, L, &aStep, &fStep, cands, want, t->dLoResMinScore);
    if (nCand < 0) { freeTLevels(S); return -1; }
    /* refinement passes: one a level (anchors +/- 2, +/- 1 at full resolution), then full-resolution passes
     * until the angle step is below about a pixel at the template's edge; the last pass is the final one */
    double minAngStep = atan2(1.0, t->iWidth > t->iHeight ? t->iWidth : t->iHeight) * 180.0 / M_PI;
    int passLevel[MAX_LEVELS + 8], passWin[MAX_LEVELS + 8], nPass = 0;
    double da = aStep, df = fStep;
    for (int l = L - 1; l >= 0; l--, da *= 0.5, df *= 0.5) { passLevel[nPass] = l; passWin[nPass++] = l ? 2 : 1; }
    if (L == 0) { passLevel[nPass] = 0; passWin[nPass++] = 1; da *= 0.5; df *= 0.5; }
    for (int k = 0; k < 6 && (da > minAngStep || df > 0.02); k++, da *= 0.5, df *= 0.5) {
        passLevel[nPass] = 0;
        passWin[nPass++] = 1;
    }
    da = aStep;
    df = fStep;
    for (int p = 0; p < nPass && nCand > 0; p++) {
        da *= 0.5;
        df *= 0.5;
        int kept = 0;
        for (int i = 0; i < nCand && !stopNow(S); i++) {
            refine(S, passLevel[p], &cands[i], da, df, passWin[p], p == nPass - 1);
            if (cands[i].score >= 0) cands[kept++] = cands[i];
        }
        nCand = kept;
        qsort(cands, (size_t)nCand, sizeof *cands, byScoreDesc);
        if (p == 0 && nCand > maxRes + 1) nCand = maxRes + 1;   /* follow only the likeliest further */
    }
    int nRes = 0;
    for (int i = 0; i < nCand && nRes < maxRes; i++) {
        Cand c = cands[i];
        if (c.score < t->dHiResMinScore) break;
        if (S->fullTurn) c.a = S->aMin + fmod(fmod(c.a - S->aMin, 360.0) + 360.0, 360.0);
        double sx, sy;
        scaleOf(S, c.fx, c.fy, &sx, &sy);
        double minDist = 0.5 * fmin(t->iWidth * sx, t->iHeight * sy);
        int dup = 0;
        for (int j = 0; j < i && !dup; j++) dup = hypot(cands[j].X - c.X, cands[j].Y - c.Y) < minDist;
        if (dup) continue;
        VsStFPoint r;
        memset(&r, 0, sizeof r);
        vsToWorld(S->img, c.X, c.Y, &r.dLoc[0], &r.dLoc[1]);
        double th = (S->pixAngle + c.a) * M_PI / 180.0, X1, Y1;
        vsToWorld(S->img, c.X + cos(th), c.Y + sin(th), &X1, &Y1);
        double o = atan2(Y1 - r.dLoc[1], X1 - r.dLoc[0]) * 180.0 / M_PI - t->tToolRect.dAngle;
        r.dOrientation = c.a + wrap180(o - c.a);
        r.dScale[0] = sx;
        r.dScale[1] = sy;
        r.dScore = r.dNgcScore = c.score;
        r.dImageGain = c.gain;
        r.dImageOffset = c.offset;
        res[nRes++] = r;
    }
    freeTLevels(S);
    t->iNumResultPoints = nRes;
    return nRes;
}

/* ======================================================================= Finder */

static int templateUsable(const VsStFTemplate *t)
{
    return t && t->iStructType == VS_ST_FTEMPLATE && t->pbTemplate && t->pbMask && t->iWidth >= 4 && t->iHeight >= 4;
}

static int calibsDiffer(const VsStFTemplate *t, const VsImg *img)
{
    for (int i = 0; i < 9; i++)
        if (fabs(t->dPixelToMM[i] - img->dPixelToMM[i]) > 1e-9 * (1.0 + fabs(img->dPixelToMM[i]))) return 1;
    return 0;
}

/* Checks the image, templates and search rect; fills pr and the flags.  Returns 0 when a find can run. */
static int finderSetup(VsStFinder *pt, int32_t n, VsStFTemplate **tpl, VsImg **pimg, VsPixRect *pr, int *b)
{
    VsImg *img = vsImg(pt->oCamImage);
    *pimg = img;
    if (!img) { pt->iResultFlags |= FINDER_INVALID_CAM_IMAGE; return -1; }
    if (n < 1 || n > VS_MAX_FINDER_TEMPLATES || !tpl) { pt->iResultFlags |= FINDER_INVALID_NUMBER_OF_TEMPLATES; return -1; }
    for (int i = 0; i < n; i++)
        if (!templateUsable(tpl[i])) { pt->iResultFlags |= FINDER_INVALID_TEMPLATE; return -1; }
    for (int i = 0; i < n; i++)
        if (calibsDiffer(tpl[i], img)) pt->iResultFlags |= FINDER_TEMPLATE_IMAGE_CALIBS_DIFFERENT;
    vsToolRectToPix(img, &pt->tToolRect, pr);
    int clip = vsPixRectBounds(pr, img, &b[0], &b[1], &b[2], &b[3]);
    /* the share of the search rect outside the image, from a grid of points */
    int outside = 0;
    for (int j = 0; j < 16; j++)
        for (int i = 0; i < 16; i++) {
            double x, y;
            vsPixRectPoint(pr, (i + 0.5) / 16 * pr->w - pr->w / 2, (j + 0.5) / 16 * pr->h - pr->h / 2, &x, &y);
            outside += x < -0.5 || y < -0.5 || x > img->iWidth - 0.5 || y > img->iHeight - 0.5;
        }
    pt->iPercentClipped = (int)lround(outside * 100.0 / 256);
    if (clip < 0 || !(pr->w > 0 && pr->h > 0)) { pt->iResultFlags |= FINDER_TOOL_OUTSIDE_IMAGE; return -1; }
    if (clip > 0) pt->iResultFlags |= FINDER_TOOL_CLIPPED_BY_IMAGE;
    return 0;
}

VS_API int32_t vsPlanFinder(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iNumTemplates,
                            VsStFTemplate **pptTemplates, double dTimeout, VsStFinder *pt)
{
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_FINDER;
    pt->oCamImage = oCamImage;
    if (ptToolRect) pt->tToolRect = *ptToolRect;
    pt->yFirstTime = 1;
    pt->eDisplayMode = VS_DRAW_NO_GRAPHICS;
    pt->dTimeout = dTimeout;
    pt->iMatchesToFind = 1;
    pt->iNumTemplates = iNumTemplates;
    for (int i = 0; i < iNumTemplates && i < VS_MAX_FINDER_TEMPLATES && pptTemplates; i++)
        pt->ptTemplates[i] = pptTemplates[i];
    VsImg *img;
    VsPixRect pr;
    int b[4];
    if (!ptToolRect && vsImg(oCamImage)) { pt->iResultFlags = FINDER_TOOL_OUTSIDE_IMAGE; return -1; }
    return finderSetup(pt, iNumTemplates, pptTemplates, &img, &pr, b) ? -1 : 0;
}

VS_API int32_t vsFind(VsStFinder *pt, int32_t iNumTemplates, VsStFTemplate **pptTemplates)
{
    pthread_mutex_lock(&gFindLock);
    *(volatile int32_t *)&pt->yAbort = 0;
    *(volatile int32_t *)&pt->yObsessing = 1;
    double t0 = nowMs();
    pt->iResultFlags = 0;
    VsImg *img;
    VsPixRect pr;
    int b[4], total = 0, failed = 0;
    if (finderSetup(pt, iNumTemplates, pptTemplates, &img, &pr, b)) failed = 1;
    else {
        pt->iNumTemplates = iNumTemplates;
        for (int i = 0; i < iNumTemplates; i++) { pt->ptTemplates[i] = pptTemplates[i]; pptTemplates[i]->iNumResultPoints = 0; }
        Search S;
        memset(&S, 0, sizeof S);
        S.img = img;
        S.roi = pr;
        S.rx0 = b[0]; S.ry0 = b[1]; S.rx1 = b[2]; S.ry1 = b[3];
        S.finder = pt;
        S.t0 = t0;
        S.limitMs = pt->dTimeout > 0 ? pt->dTimeout * 1000.0 : 1e12;
        for (int i = 0; i < iNumTemplates && !failed; i++) {
            int n = findTemplate(&S, pptTemplates[i]);
            if (n < 0) { pt->iResultFlags |= FINDER_ALLOC_FAILED; failed = 1; }
            else total += n;
        }
        free(S.pl.off);
        free(S.pl.t);
        pt->iResultFlags |= S.stop;
        if (S.stop == FINDER_TRAINING_ABORTED) failed = 1;
        int color = vsGraphicsColor(pt->eDisplayMode, VS_OVL_GREEN);
        if (color && !failed) {
            int before = img->iChanges;
            if (pt->eDisplayMode == VS_DRAW_SHOW_ALL) vsOvlRect(img, &pr, VS_OVL_BLUE);
            for (int i = 0; i < iNumTemplates; i++) {
                const VsStFTemplate *t = pptTemplates[i];
                for (int k = 0; k < t->iNumResultPoints; k++) {
                    const VsStFPoint *r = &t->ptFPoint[k];
                    double x, y, X1, Y1, a0 = t->tToolRect.dAngle + r->dOrientation;
                    vsToPixel(img, r->dLoc[0], r->dLoc[1], &x, &y);
                    vsToPixel(img, r->dLoc[0] + cos(a0 * M_PI / 180), r->dLoc[1] + sin(a0 * M_PI / 180), &X1, &Y1);
                    double a = atan2(Y1 - y, X1 - x), c = cos(a), s = sin(a);
                    VsPixRect o = { x, y, c, s, -s, c, t->iWidth * r->dScale[0], t->iHeight * r->dScale[1],
                                    a * 180.0 / M_PI };
                    vsOvlRect(img, &o, color);
                    if (pt->yDisplayCross) vsOvlCross(img, x, y, (int)fmax(3, fmin(t->iWidth, t->iHeight) / 4), color);
                }
            }
            vsImgModified(img);
            /* only the overlay changed: keep the cached pyramid valid */
            for (int i = 0; i < 4; i++)
                if (gCache[i].img == img && gCache[i].changes == before) gCache[i].changes = img->iChanges;
        }
    }
    pt->dRecogTime = nowMs() - t0;
    if (!failed) pt->yFirstTime = 0;
    *(volatile int32_t *)&pt->yObsessing = 0;
    pthread_mutex_unlock(&gFindLock);
    return failed ? -1 : total;
}
