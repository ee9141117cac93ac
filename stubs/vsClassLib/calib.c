/*
 * calib.c - STAND-IN for the native vision library: the pixel <-> mm calibration of an image (a projective fit to
 * point pairs, or to the dark squares of a calibration sheet), its files, and the automatic threshold.
 * The real square-target calibration models the lens; this one fits one 3x3 projective transform to the square
 * centres it finds, which is enough for a flat target seen at a tilt.
 */
#include "vsInternal.h"
#include <stdio.h>

/* Result flags of the classes that report through vsErrorCString. */
#define LOAD_CALIB_INVALID_FILENAME 1
#define LOAD_CALIB_INVALID_CAM_IMAGE 2
#define LOAD_CALIB_INVALID_FILE_TYPE 4
#define TCALIB_INVALID_CAM_IMAGE 1
#define TCALIB_NO_BLOB_FOUND 4
#define TCALIB_LOC_SQUARES_FAILED 0x20
#define TCALIB_ALLOC_FAILED 0x40
#define TCALIB_INVALID_PARAMETER 0x100
#define AUTOTHRESHOLD_INVALID_CAM_IMAGE 1
#define AUTOTHRESHOLD_TOOL_OUTSIDE_IMAGE 2
#define AUTOTHRESHOLD_INVALID_MAXINMSB 4
#define AUTOTHRESHOLD_INVALID_NUMTHRESHOLDS 8
#define AUTOTHRESHOLD_TOOL_TOO_SMALL 0x20
#define AUTOTHRESHOLD_TOOL_CLIPPED_BY_IMAGE 0x10000

/* Sets an image's transforms (its colour planes follow). */
static void setCalibration(VsImg *img, const double *pixelToMM, const double *mmToPixel)
{
    VsImg *all[4] = {img, img->ptRed, img->ptGreen, img->ptBlue};
    for (int i = 0; i < 4; i++)
        if (all[i]) {
            memcpy(all[i]->dPixelToMM, pixelToMM, 9 * sizeof(double));
            memcpy(all[i]->dMMToPixel, mmToPixel, 9 * sizeof(double));
        }
    vsImgModified(img);
}

/* Fits world = H * pixel, sets it, and reports the residuals in mm and in pixels. */
static int applyFit(VsImg *img, const double *pix, const double *world, int n, double *rms, double *maxErr)
{
    double H[9], Hi[9];
    if (vsFitHomography(pix, world, n, H) != 0 || !vsInvert3(H, Hi))
        return -1;
    double sum = 0, sumPix = 0, mx = 0, mxPix = 0;
    for (int i = 0; i < n; i++) {
        double X, Y, x, y;
        vsApplyH(H, pix[2 * i], pix[2 * i + 1], &X, &Y);
        vsApplyH(Hi, world[2 * i], world[2 * i + 1], &x, &y);
        double e = hypot(X - world[2 * i], Y - world[2 * i + 1]), ep = hypot(x - pix[2 * i], y - pix[2 * i + 1]);
        sum += e * e;
        sumPix += ep * ep;
        mx = fmax(mx, e);
        mxPix = fmax(mxPix, ep);
    }
    setCalibration(img, H, Hi);
    VsImageState *s = img->ptState;
    s->dRmsInMM = sqrt(sum / n);
    s->dRmsInPixels = sqrt(sumPix / n);
    s->dMaxErrorMM = mx;
    s->dMaxErrorPixels = mxPix;
    s->dTargetAngle = atan2(H[3], H[0]) * 180 / M_PI;
    *rms = s->dRmsInMM;
    *maxErr = mx;
    return 0;
}

static void eraseCalibration(VsImg *img)
{
    static const double id[9] = {1, 0, 0, 0, 1, 0, 0, 0, 1};
    setCalibration(img, id, id);
    VsImageState *s = img->ptState;
    s->dRmsInMM = s->dRmsInPixels = s->dMaxErrorMM = s->dMaxErrorPixels = s->dTargetAngle = 0;
}

/* iNumPts 0 erases the calibration (mm == pixels); 2 or more pairs set a fitted one. */
VS_API int32_t vsCalibrate(vsHandle oCamImage, int32_t iNumPts, const double *pdImagePts, const double *pdWorldPts,
                           double *pdRMS, double *pdMaxError)
{
    VsImg *img = vsImg(oCamImage);
    if (!img || iNumPts < 0 || iNumPts == 1)
        return -1;
    double rms = 0, mx = 0;
    if (iNumPts == 0)
        eraseCalibration(img);
    else if (applyFit(img, pdImagePts, pdWorldPts, iNumPts, &rms, &mx) != 0)
        return -1;
    if (pdRMS)
        *pdRMS = rms;
    if (pdMaxError)
        *pdMaxError = mx;
    return 0;
}

/* ------------------------------------------------------------------ square target */

typedef struct Blob {
    double area, sx, sy;
    int touches;
} Blob;

/* Labels the pixels in [x0,x1]x[y0,y1] that are "square" pixels (dark below the threshold, or light at/above it)
 * with 4-connected flood fill; returns the blobs (caller frees) and their number. */
static Blob *findBlobs(VsImg *img, const VsPixRect *pr, int x0, int y0, int x1, int y1, int thr, int dark, int *count)
{
    int W = x1 - x0 + 1, H = y1 - y0 + 1, cap = 64, n = 0;
    uint8_t *seen = calloc((size_t)W * H, 1);
    int *stack = malloc(sizeof(int) * (size_t)W * H);
    Blob *blobs = malloc(sizeof(Blob) * cap);
    if (!seen || !stack || !blobs) {
        free(seen);
        free(stack);
        free(blobs);
        *count = -1;
        return NULL;
    }
    for (int j = 0; j < H; j++)
        for (int i = 0; i < W; i++) {
            int v = *vsPix(img, x0 + i, y0 + j);
            int on = dark ? v < thr : v >= thr;
            if (!on || !vsPixRectContains(pr, x0 + i, y0 + j))
                seen[(size_t)j * W + i] = 1;
        }
    for (int start = 0; start < W * H; start++) {
        if (seen[start])
            continue;
        if (n == cap) {
            cap *= 2;
            Blob *nb = realloc(blobs, sizeof(Blob) * cap);
            if (!nb)
                break;
            blobs = nb;
        }
        Blob b = {0, 0, 0, 0};
        int sp = 0;
        stack[sp++] = start;
        seen[start] = 1;
        while (sp) {
            int k = stack[--sp], i = k % W, j = k / W;
            b.area++;
            b.sx += x0 + i;
            b.sy += y0 + j;
            if (i == 0 || j == 0 || i == W - 1 || j == H - 1)
                b.touches = 1;
            int nbr[4] = {i > 0 ? k - 1 : -1, i < W - 1 ? k + 1 : -1, j > 0 ? k - W : -1, j < H - 1 ? k + W : -1};
            for (int q = 0; q < 4; q++)
                if (nbr[q] >= 0 && !seen[nbr[q]]) {
                    seen[nbr[q]] = 1;
                    stack[sp++] = nbr[q];
                }
        }
        blobs[n++] = b;
    }
    free(seen);
    free(stack);
    *count = n;
    return blobs;
}

static int cmpDouble(const void *a, const void *b)
{
    double x = *(const double *)a, y = *(const double *)b;
    return x < y ? -1 : x > y;
}

VS_API int32_t vsSquaresCalibrate(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iThreshold, int32_t yDarkSquares,
                                  int32_t iMinBlobArea, double dSquareSize, double dSquareSpacing, double dFilterDistFraction,
                                  int32_t yDrawGraphics, double *pdRMS, double *pdMaxError, int32_t *piNumCornersFound,
                                  int32_t *piNumCornersUsed, uint32_t *piResultFlags)
{
    VsImg *img = vsImg(oCamImage);
    uint32_t flags = 0;
    *piNumCornersFound = *piNumCornersUsed = 0;
    if (!img) {
        *piResultFlags = TCALIB_INVALID_CAM_IMAGE;
        return -1;
    }
    if (!ptToolRect || dSquareSpacing <= 0 || dSquareSize <= 0 || dSquareSize >= dSquareSpacing || dFilterDistFraction <= 0) {
        *piResultFlags = TCALIB_INVALID_PARAMETER;
        return -1;
    }
    /* the squares are found in pixels, so the search ignores any calibration already set */
    VsPixRect pr;
    int x0, y0, x1, y1, n;
    vsToolRectAsPix(ptToolRect, &pr);
    if (vsPixRectBounds(&pr, img, &x0, &y0, &x1, &y1) < 0) {
        *piResultFlags = TCALIB_NO_BLOB_FOUND;
        return -1;
    }
    Blob *blobs = findBlobs(img, &pr, x0, y0, x1, y1, iThreshold, yDarkSquares != 0, &n);
    if (n < 0) {
        *piResultFlags = TCALIB_ALLOC_FAILED;
        return -1;
    }
    /* squares: big enough, inside the rect, and of the common size (the median area) */
    double *areas = malloc(sizeof(double) * (n + 1)), *cx = malloc(sizeof(double) * (n + 1)), *cy = malloc(sizeof(double) * (n + 1));
    int m = 0;
    for (int i = 0; i < n; i++)
        if (!blobs[i].touches && blobs[i].area >= iMinBlobArea)
            areas[m++] = blobs[i].area;
    qsort(areas, m, sizeof(double), cmpDouble);
    double med = m ? areas[m / 2] : 0;
    int k = 0;
    for (int i = 0; i < n; i++)
        if (!blobs[i].touches && blobs[i].area >= iMinBlobArea && blobs[i].area > 0.5 * med && blobs[i].area < 2 * med) {
            cx[k] = blobs[i].sx / blobs[i].area;
            cy[k] = blobs[i].sy / blobs[i].area;
            k++;
        }
    free(blobs);
    free(areas);
    *piNumCornersFound = k;
    int rc = -1;
    double *pix = malloc(sizeof(double) * 2 * (k + 1)), *world = malloc(sizeof(double) * 2 * (k + 1));
    if (k < 4) {
        flags = k == 0 ? TCALIB_NO_BLOB_FOUND : TCALIB_LOC_SQUARES_FAILED;
        goto done;
    }
    /* the grid: origin at the square nearest the centre, axes from its nearest neighbours */
    double mcx = 0, mcy = 0;
    for (int i = 0; i < k; i++) {
        mcx += cx[i];
        mcy += cy[i];
    }
    mcx /= k;
    mcy /= k;
    int o = 0;
    for (int i = 1; i < k; i++)
        if (hypot(cx[i] - mcx, cy[i] - mcy) < hypot(cx[o] - mcx, cy[o] - mcy))
            o = i;
    int nb = -1;
    for (int i = 0; i < k; i++)
        if (i != o && (nb < 0 || hypot(cx[i] - cx[o], cy[i] - cy[o]) < hypot(cx[nb] - cx[o], cy[nb] - cy[o])))
            nb = i;
    double pitch = hypot(cx[nb] - cx[o], cy[nb] - cy[o]);
    /* u: the neighbour direction nearest the +x image axis; v: u turned a quarter towards +y */
    double ux = 1, uy = 0, best = -1e300;
    for (int i = 0; i < k; i++) {
        double dx = cx[i] - cx[o], dy = cy[i] - cy[o], d = hypot(dx, dy);
        if (i == o || d > 1.5 * pitch)
            continue;
        if (dx / d > best) {
            best = dx / d;
            ux = dx / d;
            uy = dy / d;
        }
    }
    double vx = -uy, vy = ux;
    int used = 0;
    for (int i = 0; i < k; i++) {
        double dx = cx[i] - cx[o], dy = cy[i] - cy[o];
        double gi = floor((dx * ux + dy * uy) / pitch + 0.5), gj = floor((dx * vx + dy * vy) / pitch + 0.5);
        pix[2 * used] = cx[i];
        pix[2 * used + 1] = cy[i];
        world[2 * used] = gi * dSquareSpacing;
        world[2 * used + 1] = -gj * dSquareSpacing;    /* mm y runs up the sheet */
        used++;
    }
    double rms, mx, H[9];
    if (vsFitHomography(pix, world, used, H) != 0) {
        flags = TCALIB_LOC_SQUARES_FAILED;
        goto done;
    }
    /* drop the centres that sit off their grid place, then fit again */
    int keep = 0;
    for (int i = 0; i < used; i++) {
        double X, Y;
        vsApplyH(H, pix[2 * i], pix[2 * i + 1], &X, &Y);
        if (hypot(X - world[2 * i], Y - world[2 * i + 1]) <= dFilterDistFraction * dSquareSpacing) {
            pix[2 * keep] = pix[2 * i];
            pix[2 * keep + 1] = pix[2 * i + 1];
            world[2 * keep] = world[2 * i];
            world[2 * keep + 1] = world[2 * i + 1];
            keep++;
        }
    }
    if (keep < 4 || applyFit(img, pix, world, keep, &rms, &mx) != 0) {
        flags = TCALIB_LOC_SQUARES_FAILED;
        goto done;
    }
    *piNumCornersUsed = keep;
    *pdRMS = rms;
    *pdMaxError = mx;
    if (yDrawGraphics)
        for (int i = 0; i < keep; i++)
            vsOvlCross(img, pix[2 * i], pix[2 * i + 1], 5, VS_OVL_GREEN);
    rc = 0;
done:
    free(cx);
    free(cy);
    free(pix);
    free(world);
    *piResultFlags = flags;
    return rc;
}

/* ------------------------------------------------------------------ calibration files */

/* Text file:  VSCALIB 1 / PixelToMM: 9 numbers / MMToPixel: 9 numbers / RMS mm, RMS pixels, max mm, max pixels,
 * target angle. */
VS_API int32_t vsSaveCalib(vsHandle oCamImage, const char *pcFileName, uint32_t *piResultFlags)
{
    VsImg *img = vsImg(oCamImage);
    if (!img) {
        *piResultFlags = LOAD_CALIB_INVALID_CAM_IMAGE;
        return -1;
    }
    FILE *f = pcFileName ? fopen(pcFileName, "w") : NULL;
    if (!f) {
        *piResultFlags = LOAD_CALIB_INVALID_FILENAME;
        return -1;
    }
    VsImageState *s = img->ptState;
    fprintf(f, "VSCALIB 1\nPixelToMM");
    for (int i = 0; i < 9; i++)
        fprintf(f, " %.17g", img->dPixelToMM[i]);
    fprintf(f, "\nMMToPixel");
    for (int i = 0; i < 9; i++)
        fprintf(f, " %.17g", img->dMMToPixel[i]);
    fprintf(f, "\nErrors %.17g %.17g %.17g %.17g %.17g\n", s->dRmsInMM, s->dRmsInPixels, s->dMaxErrorMM, s->dMaxErrorPixels,
            s->dTargetAngle);
    int bad = fclose(f) != 0;
    *piResultFlags = bad ? LOAD_CALIB_INVALID_FILENAME : 0;
    return bad ? -1 : 0;
}

VS_API int32_t vsLoadCalib(vsHandle oCamImage, const char *pcFileName, uint32_t *piResultFlags)
{
    VsImg *img = vsImg(oCamImage);
    if (!img) {
        *piResultFlags = LOAD_CALIB_INVALID_CAM_IMAGE;
        return -1;
    }
    FILE *f = pcFileName ? fopen(pcFileName, "r") : NULL;
    if (!f) {
        *piResultFlags = LOAD_CALIB_INVALID_FILENAME;
        return -1;
    }
    double p2m[9], m2p[9], e[5], check[9];
    int version = 0, ok = fscanf(f, " VSCALIB %d PixelToMM", &version) == 1 && version == 1;
    for (int i = 0; ok && i < 9; i++)
        ok = fscanf(f, "%lf", &p2m[i]) == 1;
    ok = ok && fscanf(f, " MMToPixel") == 0;
    for (int i = 0; ok && i < 9; i++)
        ok = fscanf(f, "%lf", &m2p[i]) == 1;
    ok = ok && fscanf(f, " Errors %lf %lf %lf %lf %lf", &e[0], &e[1], &e[2], &e[3], &e[4]) == 5;
    fclose(f);
    if (!ok || !vsInvert3(p2m, check)) {
        *piResultFlags = LOAD_CALIB_INVALID_FILE_TYPE;
        return -1;
    }
    setCalibration(img, p2m, m2p);
    VsImageState *s = img->ptState;
    s->dRmsInMM = e[0];
    s->dRmsInPixels = e[1];
    s->dMaxErrorMM = e[2];
    s->dMaxErrorPixels = e[3];
    s->dTargetAngle = e[4];
    *piResultFlags = 0;
    return 0;
}

/* ------------------------------------------------------------------ automatic threshold (Otsu) */

/* Fills piThresholds: [0] the threshold between the two classes of the rect's histogram, then (when asked for)
 * the mean grey of the dark class and of the light class.  Returns the number of thresholds found (> 0). */
VS_API int32_t vsAutoThreshold(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iMaxInMSB, int32_t yHalfRez,
                               int32_t iNumThresholds, int32_t yBiModal, int32_t iMinArea, int32_t *piThresholds,
                               uint32_t *piResultFlags)
{
    VsImg *img = vsImg(oCamImage);
    *piResultFlags = 0;
    if (!img) {
        *piResultFlags = AUTOTHRESHOLD_INVALID_CAM_IMAGE;
        return -1;
    }
    if (iMaxInMSB < 0 || iMaxInMSB > 7) {
        *piResultFlags = AUTOTHRESHOLD_INVALID_MAXINMSB;
        return -1;
    }
    if (iNumThresholds < 1 || iNumThresholds > 3) {
        *piResultFlags = AUTOTHRESHOLD_INVALID_NUMTHRESHOLDS;
        return -1;
    }
    VsPixRect pr;
    int x0, y0, x1, y1;
    vsToolRectToPix(img, ptToolRect, &pr);
    int clip = vsPixRectBounds(&pr, img, &x0, &y0, &x1, &y1);
    if (clip < 0) {
        *piResultFlags = AUTOTHRESHOLD_TOOL_OUTSIDE_IMAGE;
        return -1;
    }
    int shift = 7 - iMaxInMSB, step = yHalfRez ? 2 : 1, levels = 256 >> shift;
    double hist[256] = {0}, total = 0;
    for (int y = y0; y <= y1; y += step)
        for (int x = x0; x <= x1; x += step)
            if (vsPixRectContains(&pr, x, y)) {
                hist[*vsPix(img, x, y) >> shift]++;
                total++;
            }
    if (total < iMinArea || total < 2) {
        *piResultFlags = AUTOTHRESHOLD_TOOL_TOO_SMALL;
        return -1;
    }
    double sumAll = 0;
    for (int i = 0; i < levels; i++)
        sumAll += i * hist[i];
    int t = (int)floor(sumAll / total + 0.5);       /* one class: the mean */
    if (yBiModal) {
        double wB = 0, sumB = 0, bestVar = -1;
        for (int i = 0; i < levels - 1; i++) {
            wB += hist[i];
            sumB += i * hist[i];
            double wF = total - wB;
            if (wB == 0 || wF == 0)
                continue;
            double mB = sumB / wB, mF = (sumAll - sumB) / wF, var = wB * wF * (mB - mF) * (mB - mF);
            if (var > bestVar) {
                bestVar = var;
                t = i + 1;              /* pixels >= t form the light class */
            }
        }
    }
    double wD = 0, sD = 0;
    for (int i = 0; i < t && i < levels; i++) {
        wD += hist[i];
        sD += i * hist[i];
    }
    piThresholds[0] = t << shift;
    if (iNumThresholds > 1)
        piThresholds[1] = wD > 0 ? (int)floor(sD / wD + 0.5) << shift : 0;
    if (iNumThresholds > 2)
        piThresholds[2] = total - wD > 0 ? (int)floor((sumAll - sD) / (total - wD) + 0.5) << shift : 0;
    if (clip > 0)
        *piResultFlags = AUTOTHRESHOLD_TOOL_CLIPPED_BY_IMAGE;
    return iNumThresholds;
}
