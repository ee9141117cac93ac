/*
 * fitters.c - part of the STAND-IN for the native vision library: EdgeLocator, LineFitter, ArcFitter.
 *
 * The real tools locate sub-pixel edges with elaborate edge models.  The stand-in does the plain form:
 * it samples the grey profile along a line (bilinear, one sample per pixel), takes as gradient the
 * difference of the means of a few samples on each side, and calls a local extremum of |gradient| at or
 * above the threshold an edge, at the pixel boundary where it lies.  Lines are fitted by total least
 * squares and circles by least squares, each followed by rounds that drop outlying points.
 *
 * Line fitter: sMaxEdgePoints scans spread across the rect's width, each running along its height; per
 * scan one edge: NEAREST_DARK / NEAREST_LIGHT the one whose far side (away from the rect's centre line) is
 * dark / light nearest that line, NEAREST_NOMINAL the nearest, MAX_GRADIENTS the strongest, BlackToWhite
 * the strongest dark-to-light, MAX_CONCENTRATION the one on the line most scans agree on (a small Hough
 * search over tilts).
 *
 * Arc fitter edge choice: yBrightCircle == 0 means a dark disc on a light ground, so the wanted edges go
 * dark-to-light outwards (else light-to-dark).  MIDDLE/INNER/OUTER/bright keep only edges of that polarity
 * and take, per ray, the one nearest the nominal radius / the innermost / the outermost / the strongest;
 * MAX_GRADIENTS takes the strongest edge of either polarity.  FindWhat "smallest" fits centre and radius and
 * keeps, per ray, the edge nearest the centre.
 */
#include "vsInternal.h"

/* ResultFlags of ObmeRel.EdgeLocator */
#define EDGELOC_INVALID_CAM_IMAGE   0x1u
#define EDGELOC_INVALID_LENGTH      0x2u
#define EDGELOC_LINE_OUTSIDE_IMAGE  0x4u
#define EDGELOC_ALLOC_FAILED        0x8u
#define EDGELOC_LINE_CLIPPED        0x10000u
#define EDGELOC_TOO_MANY_EDGES      0x20000u

/* ResultFlags of ObmeRel.LineFitter */
#define FITLINE_UNREASONABLE_COORD     0x1u
#define FITLINE_NOMINAL_OUTSIDE_IMAGE  0x2u
#define FITLINE_TOO_FEW_POINTS_FOR_FIT 0x4u
#define FITLINE_INVALID_CAM_IMAGE      0x8u
#define FITLINE_WIDTH_TOO_SMALL        0x10u
#define FITLINE_ALLOC_FAILED           0x40u
#define FITLINE_RECT_CLIPPED           0x20000u

enum { FITLINE_NEAREST_DARK, FITLINE_NEAREST_NOMINAL, FITLINE_NEAREST_LIGHT, FITLINE_MAX_GRADIENTS,
       FITLINE_MAX_CONCENTRATION, FITLINE_BLACK_TO_WHITE };

/* ResultFlags of ObmeRel.ArcFitter */
#define FITARC_UNREASONABLE_COORD     0x1u
#define FITARC_TOO_FEW_POINTS_FOR_FIT 0x2u
#define FITARC_INVALID_CAM_IMAGE      0x10u
#define FITARC_ALLOC_FAILED           0x40u
#define FITARC_INCONSISTANT_ARGS      0x80u
#define FITARC_CLIPPED                0x10000u

enum { FITARC_FIND_CENTER, FITARC_FIND_RADIUS, FITARC_FIND_BOTH, FITARC_FIND_SMALLEST };
enum { FITARC_MIDDLE_EDGES, FITARC_INNER_EDGES, FITARC_OUTER_EDGES, FITARC_MAX_GRADIENTS, FITARC_BRIGHT };

/* DrawEdgePoints of both fitters */
enum { DRAW_NO_EDGE_POINTS, DRAW_USED_EDGE_POINTS, DRAW_ALL_EDGE_POINTS, DRAW_DIAMONDS };

#define MAX_SCAN_EDGES 64

static int32_t runResult(uint32_t flags) { return (flags & 0xFFFFu) ? -1 : 0; }

static int inImage(const VsImg *img, double x, double y)
{
    return x >= -1e-6 && y >= -1e-6 && x <= img->iWidth - 1 + 1e-6 && y <= img->iHeight - 1 + 1e-6;
}

/* Samples n points from (x0, y0) in steps (dx, dy); valid[i] = inside the image.  Returns the count inside. */
static int sampleLine(const VsImg *img, double x0, double y0, double dx, double dy, int n, double *p, uint8_t *valid)
{
    int inside = 0;
    for (int i = 0; i < n; i++) {
        double x = x0 + i * dx, y = y0 + i * dy;
        valid[i] = (uint8_t)inImage(img, x, y);
        p[i] = valid[i] ? vsSample(img, x, y) : 0.0;
        inside += valid[i];
    }
    return inside;
}

/*
 * Edges of the profile p[0..n-1]: the gradient at boundary i (between samples i-1 and i) is the mean of the
 * w samples from i on minus the mean of the w samples before i.  An edge is a local extremum of |gradient|
 * >= thresh (the middle of a flat top).  Fills pos[] (in samples: boundary i lies at i - 0.5) and grad[]
 * (positive: dark to light along the profile).  Returns the number of edges found (all of them; at most
 * maxOut are stored).
 */
static int profileEdges(const double *p, const uint8_t *valid, int n, int w, double thresh,
                        double *pos, double *grad, int maxOut)
{
    if (w < 1) w = 1;
    if (thresh < 1e-9) thresh = 1e-9;
    if (n < 2 * w) return 0;
    double *g = malloc(sizeof(double) * (size_t)(n + 1));
    uint8_t *ok = calloc((size_t)n + 1, 1);
    if (!g || !ok) { free(g); free(ok); return 0; }
    for (int i = w; i <= n - w; i++) {
        double a = 0, b = 0;
        int good = 1;
        for (int k = 0; k < w; k++) {
            a += p[i + k];
            b += p[i - 1 - k];
            good &= valid[i + k] & valid[i - 1 - k];
        }
        g[i] = (a - b) / w;
        ok[i] = (uint8_t)good;
    }
    int found = 0;
    for (int i = w; i <= n - w; i++) {
        if (!ok[i]) continue;
        double m = fabs(g[i]);
        if (m < thresh) continue;
        if (i > w && ok[i - 1] && fabs(g[i - 1]) >= m && g[i - 1] * g[i] > 0) continue;
        int j = i;                              /* end of a flat top */
        while (j + 1 <= n - w && ok[j + 1] && fabs(g[j + 1]) == m && g[j + 1] * g[i] > 0) j++;
        if (j + 1 <= n - w && ok[j + 1] && fabs(g[j + 1]) > m && g[j + 1] * g[i] > 0) { i = j; continue; }
        if (found < maxOut) {
            pos[found] = 0.5 * (i + j) - 0.5;
            grad[found] = g[i];
        }
        found++;
        i = j;
    }
    free(g);
    free(ok);
    return found;
}

/* ======================================================================= EdgeLocator */

void vsDisposeEdgeLocator(void *ptObject)
{
    VsStEdgeLocator *pt = ptObject;
    free(pt->pdEdgeCoords);
    pt->pdEdgeCoords = NULL;
}

VS_API int32_t vsCreateEdgeLocator(vsHandle oCamImage, int32_t iMaxEdges, int32_t sFilterWidth, VsStEdgeLocator *pt)
{
    VsImg *img = vsImg(oCamImage);
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_EDGELOCATOR;
    pt->oCamImage = oCamImage;
    pt->iMaxEdges = iMaxEdges > 0 ? iMaxEdges : 1;
    pt->sFilterWidth = sFilterWidth > 0 ? sFilterWidth : 1;
    pt->dLength = 100.0;
    pt->dAngle = 0.0;
    pt->sThresh = 30;
    pt->eDisplayMode = VS_DRAW_NO_GRAPHICS;
    pt->pdEdgeCoords = calloc((size_t)pt->iMaxEdges * 2, sizeof(double));
    if (!pt->pdEdgeCoords) {
        pt->iResultFlags = EDGELOC_ALLOC_FAILED;
        return -1;
    }
    if (!img) {
        pt->iResultFlags = EDGELOC_INVALID_CAM_IMAGE;
        return -1;
    }
    vsToWorld(img, (img->iWidth - 1) * 0.5, (img->iHeight - 1) * 0.5, &pt->dStart[0], &pt->dStart[1]);
    return 0;
}

VS_API int32_t vsLocateEdges(VsStEdgeLocator *pt)
{
    VsImg *img = vsImg(pt->oCamImage);
    uint32_t flags = 0;
    pt->iResultFlags = 0;
    pt->iNumEdges = 0;
    if (!img) { pt->iResultFlags = EDGELOC_INVALID_CAM_IMAGE; return -1; }
    if (!pt->pdEdgeCoords) { pt->iResultFlags = EDGELOC_ALLOC_FAILED; return -1; }
    if (!(pt->dLength > 0) || !isfinite(pt->dLength) || !isfinite(pt->dStart[0]) || !isfinite(pt->dStart[1]) ||
        !isfinite(pt->dAngle)) {
        pt->iResultFlags = EDGELOC_INVALID_LENGTH;
        return -1;
    }
    double x0, y0, dx, dy, lenPix, a = pt->dAngle * M_PI / 180.0;
    vsToPixel(img, pt->dStart[0], pt->dStart[1], &x0, &y0);
    if (pt->yPerspectiveAngle) {                /* the angle is in world space */
        double x1, y1;
        vsToPixel(img, pt->dStart[0] + pt->dLength * cos(a), pt->dStart[1] + pt->dLength * sin(a), &x1, &y1);
        lenPix = hypot(x1 - x0, y1 - y0);
        dx = lenPix > 0 ? (x1 - x0) / lenPix : 1.0;
        dy = lenPix > 0 ? (y1 - y0) / lenPix : 0.0;
    } else {                                    /* the angle is in pixel space; the length stays in world units */
        double X0, Y0, X1, Y1;
        dx = cos(a);
        dy = sin(a);
        vsToWorld(img, x0, y0, &X0, &Y0);
        vsToWorld(img, x0 + dx, y0 + dy, &X1, &Y1);
        double mmPerPixel = hypot(X1 - X0, Y1 - Y0);
        lenPix = mmPerPixel > 0 ? pt->dLength / mmPerPixel : 0;
    }
    if (!(lenPix < 1e6)) { pt->iResultFlags = EDGELOC_INVALID_LENGTH; return -1; }
    int n = (int)floor(lenPix) + 1;
    double *p = malloc(sizeof(double) * (size_t)n * 3);
    uint8_t *valid = malloc((size_t)n);
    if (!p || !valid) { free(p); free(valid); pt->iResultFlags = EDGELOC_ALLOC_FAILED; return -1; }
    int inside = sampleLine(img, x0, y0, dx, dy, n, p, valid);
    if (inside == 0) {
        free(p); free(valid);
        pt->iResultFlags = EDGELOC_LINE_OUTSIDE_IMAGE;
        return -1;
    }
    if (inside < n) flags |= EDGELOC_LINE_CLIPPED;
    double *pos = p + n, *grad = p + 2 * n;
    int found = profileEdges(p, valid, n, pt->sFilterWidth, pt->sThresh, pos, grad, n);
    if (found > pt->iMaxEdges) { flags |= EDGELOC_TOO_MANY_EDGES; found = pt->iMaxEdges; }
    int color = vsGraphicsColor(pt->eDisplayMode, VS_OVL_GREEN);
    for (int i = 0; i < found; i++) {
        double x = x0 + pos[i] * dx, y = y0 + pos[i] * dy;
        vsToWorld(img, x, y, &pt->pdEdgeCoords[2 * i], &pt->pdEdgeCoords[2 * i + 1]);
        if (color) vsOvlCross(img, x, y, 4, color);
    }
    if (color) {
        vsOvlLine(img, x0, y0, x0 + (n - 1) * dx, y0 + (n - 1) * dy, color);
        vsImgModified(img);
    }
    pt->iNumEdges = found;
    pt->iResultFlags = flags;
    free(p);
    free(valid);
    return found;
}

/* ======================================================================= shared fitting */

/* Marks as unused the points farther than max(sigma * rms, minDist) from the model, up to maxIter rounds,
 * refitting after each.  fit() refits on the used points and returns nonzero when it cannot; dist() gives
 * a point's distance from the model.  Returns the number of used points, or -1 when a fit failed. */
typedef struct FitModel {
    double a, b, c, d;                           /* line: point (a, b), direction (c, d); circle: centre (a, b), radius c */
    int kind, fixed;                             /* kind 0 line, 1 circle; fixed: circle fit keeps radius (1) or centre (2) */
} FitModel;

static double modelDist(const FitModel *m, double x, double y)
{
    if (m->kind == 0) return fabs((x - m->a) * m->d - (y - m->b) * m->c);
    return fabs(hypot(x - m->a, y - m->b) - m->c);
}

static int modelFit(FitModel *m, const double *x, const double *y, const uint8_t *used, int n, double *wx, double *wy)
{
    int k = 0;
    for (int i = 0; i < n; i++)
        if (used[i]) { wx[k] = x[i]; wy[k] = y[i]; k++; }
    if (m->kind == 0) {
        double px, py, ang;
        if (k < 2 || vsFitLinePts(wx, wy, k, &px, &py, &ang) != 0) return -1;
        m->a = px; m->b = py; m->c = cos(ang * M_PI / 180.0); m->d = sin(ang * M_PI / 180.0);
        return 0;
    }
    if (m->fixed == 2) {                         /* centre kept: the radius is the mean distance */
        if (k < 1) return -1;
        double s = 0;
        for (int i = 0; i < k; i++) s += hypot(wx[i] - m->a, wy[i] - m->b);
        m->c = s / k;
        return 0;
    }
    if (m->fixed == 1) {                         /* radius kept: move the centre until the points sit at radius c */
        if (k < 2) return -1;
        for (int it = 0; it < 100; it++) {
            double sx = 0, sy = 0;
            for (int i = 0; i < k; i++) {
                double ddx = wx[i] - m->a, ddy = wy[i] - m->b, r = hypot(ddx, ddy);
                if (r < 1e-12) { sx += wx[i]; sy += wy[i]; continue; }
                sx += wx[i] - m->c * ddx / r;
                sy += wy[i] - m->c * ddy / r;
            }
            double na = sx / k, nb = sy / k, moved = hypot(na - m->a, nb - m->b);
            m->a = na; m->b = nb;
            if (moved < 1e-9) break;
        }
        return 0;
    }
    double cx, cy, r;
    if (k < 3 || vsFitCircle(wx, wy, k, &cx, &cy, &r) != 0) return -1;
    m->a = cx; m->b = cy; m->c = r;
    return 0;
}

static int robustFit(FitModel *m, const double *x, const double *y, uint8_t *used, int n, int need, int maxIter,
                     double sigma, double minDist, double *rms)
{
    double *wx = malloc(sizeof(double) * (size_t)(n > 0 ? n : 1) * 2);
    if (!wx) return -1;
    double *wy = wx + n;
    int count = 0;
    for (int i = 0; i < n; i++) count += used[i] != 0;
    for (int iter = 0;; iter++) {
        if (count < need || modelFit(m, x, y, used, n, wx, wy) != 0) { free(wx); return -1; }
        double s = 0;
        for (int i = 0; i < n; i++)
            if (used[i]) { double d = modelDist(m, x[i], y[i]); s += d * d; }
        *rms = sqrt(s / count);
        if (iter >= maxIter) break;
        double limit = fmax(sigma * *rms, minDist);
        int dropped = 0;
        for (int i = 0; i < n; i++)
            if (used[i] && modelDist(m, x[i], y[i]) > limit) { used[i] = 0; dropped++; }
        if (!dropped) break;
        count -= dropped;
    }
    free(wx);
    return count;
}

/* Draws edge points (pixel coordinates) as the DrawEdgePoints mode asks. */
static void drawEdgePoints(VsImg *img, int mode, const double *px, const double *py, const uint8_t *used, int n,
                           int color)
{
    for (int i = 0; i < n; i++) {
        if (mode == DRAW_DIAMONDS && used[i]) vsOvlDiamond(img, px[i], py[i], 3, color);
        else if ((mode == DRAW_USED_EDGE_POINTS || mode == DRAW_ALL_EDGE_POINTS) && used[i])
            vsOvlCross(img, px[i], py[i], 2, color);
        else if (mode == DRAW_ALL_EDGE_POINTS) vsOvlCross(img, px[i], py[i], 2, VS_OVL_RED);
    }
}

/* ======================================================================= LineFitter */

VS_API int32_t vsCreateLineFitter(vsHandle oCamImage, VsStLineFitter *pt)
{
    VsImg *img = vsImg(oCamImage);
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_LINEFITTER;
    pt->oCamImage = oCamImage;
    pt->tToolRect.dWidth = 100.0;
    pt->tToolRect.dHeight = 50.0;
    pt->sUseWhichEdges = FITLINE_MAX_GRADIENTS;
    pt->sMaxEdgePoints = 50;
    pt->lDesiredAlg = 2;                         /* grey-level gradient edges: all the stand-in does */
    pt->sGradDiffWidth = 2;
    pt->sBitPlane = 7;
    pt->sThresh = 20;
    pt->eDisplayMode = VS_DRAW_NO_GRAPHICS;
    pt->sMaxIterations = 3;
    pt->eDrawEdgePoints = DRAW_USED_EDGE_POINTS;
    pt->dSigmaFilter = 2.0;
    pt->dMinFilterDist = 1.0;
    pt->iMinPercentEdges = 20;
    pt->dAllowedAngularRange = 180.0;
    if (!img) {
        pt->iResultFlags = FITLINE_INVALID_CAM_IMAGE;
        return -1;
    }
    vsToWorld(img, (img->iWidth - 1) * 0.5, (img->iHeight - 1) * 0.5, &pt->tToolRect.dCenter[0],
              &pt->tToolRect.dCenter[1]);
    return 0;
}

/* Picks, for MAX_CONCENTRATION, the line in (s, t) that most scans' edges agree with: a small Hough
 * search over tilts within the rect.  Returns the chosen candidate index per scan in pick[] (-1: none). */
static void concentrationPick(const double *cs, const double *ct, const int *cnt, int nScans, double w, double h,
                              int *pick)
{
    double maxTilt = atan2(h, w > 1 ? w : 1);
    if (maxTilt > M_PI / 4) maxTilt = M_PI / 4;
    int nTilt = 1 + 2 * (int)fmin(45.0, ceil(maxTilt / fmax(atan2(1.0, w), 0.5 * M_PI / 180.0)));
    double binW = 2.0, range = hypot(w, h) / 2 + 2;
    int nBins = (int)ceil(2 * range / binW) + 1;
    int *hist = malloc(sizeof(int) * (size_t)nBins);
    if (!hist) { for (int j = 0; j < nScans; j++) pick[j] = -1; return; }
    int bestCount = -1;
    double bestTilt = 0, bestOff = 0;
    for (int k = 0; k < nTilt; k++) {
        double th = nTilt > 1 ? -maxTilt + 2 * maxTilt * k / (nTilt - 1) : 0, c = cos(th), s = sin(th);
        memset(hist, 0, sizeof(int) * (size_t)nBins);
        for (int j = 0; j < nScans; j++)
            for (int e = 0; e < cnt[j]; e++) {
                double off = ct[j * MAX_SCAN_EDGES + e] * c - cs[j] * s;
                int b = (int)floor((off + range) / binW);
                if (b < 0 || b >= nBins) continue;
                hist[b]++;
                if (hist[b] > bestCount) { bestCount = hist[b]; bestTilt = th; bestOff = -range + (b + 0.5) * binW; }
            }
    }
    free(hist);
    double c = cos(bestTilt), s = sin(bestTilt);
    for (int j = 0; j < nScans; j++) {
        pick[j] = -1;
        double bestD = binW;
        for (int e = 0; e < cnt[j]; e++) {
            double d = fabs(ct[j * MAX_SCAN_EDGES + e] * c - cs[j] * s - bestOff);
            if (d <= bestD) { bestD = d; pick[j] = e; }
        }
    }
}

VS_API int32_t vsFitLine(VsStLineFitter *pt)
{
    VsImg *img = vsImg(pt->oCamImage);
    uint32_t flags = 0;
    pt->iResultFlags = 0;
    pt->sNumEdgesFound = pt->sNumEdgesUsed = 0;
    if (!img) { pt->iResultFlags = FITLINE_INVALID_CAM_IMAGE; return -1; }
    const VsStToolRect *r = &pt->tToolRect;
    if (!isfinite(r->dCenter[0]) || !isfinite(r->dCenter[1]) || !isfinite(r->dAngle) || !isfinite(r->dWidth) ||
        !isfinite(r->dHeight) || fabs(r->dCenter[0]) > 1e7 || fabs(r->dCenter[1]) > 1e7) {
        pt->iResultFlags = FITLINE_UNREASONABLE_COORD;
        return -1;
    }
    VsPixRect pr;
    vsToolRectToPix(img, r, &pr);
    int gw = pt->sGradDiffWidth > 0 ? pt->sGradDiffWidth : 1;
    int m = (int)floor(pr.h);                   /* samples per scan, along the height */
    if (pr.w < 1 || m < 2 * gw + 1 || pr.w > 1e5 || pr.h > 1e5) {
        pt->iResultFlags = FITLINE_WIDTH_TOO_SMALL;
        return -1;
    }
    int bx0, by0, bx1, by1, clip = vsPixRectBounds(&pr, img, &bx0, &by0, &bx1, &by1);
    if (clip < 0) { pt->iResultFlags = FITLINE_NOMINAL_OUTSIDE_IMAGE; return -1; }
    if (clip > 0) flags |= FITLINE_RECT_CLIPPED;
    int color = vsGraphicsColor(pt->eDisplayMode, VS_OVL_GREEN);
    if (pt->yDrawOnly) {
        if (color) { vsOvlRect(img, &pr, color); vsImgModified(img); }
        pt->iResultFlags = flags;
        return 0;
    }

    int nScans = pt->sMaxEdgePoints < 2 ? 2 : (pt->sMaxEdgePoints > 10000 ? 10000 : pt->sMaxEdgePoints);
    size_t nd = (size_t)nScans * (2 * MAX_SCAN_EDGES + 5) + (size_t)m * 3;
    double *buf = malloc(sizeof(double) * nd);
    int *cnt = malloc(sizeof(int) * (size_t)nScans * 2);
    uint8_t *bytes = malloc((size_t)m + (size_t)nScans);
    if (!buf || !cnt || !bytes) {
        free(buf); free(cnt); free(bytes);
        pt->iResultFlags = FITLINE_ALLOC_FAILED;
        return -1;
    }
    double *ct = buf, *cg = ct + (size_t)nScans * MAX_SCAN_EDGES, *cs = cg + (size_t)nScans * MAX_SCAN_EDGES;
    double *ex = cs + nScans, *ey = ex + nScans, *wx = ey + nScans, *wy = wx + nScans;
    double *prof = wy + nScans, *pos = prof + m, *grad = pos + m;
    int *pick = cnt + nScans;
    uint8_t *valid = bytes, *used = bytes + m;

    /* scans across the width, each running along the height axis (+v) */
    double t0 = -(m - 1) * 0.5;
    for (int j = 0; j < nScans; j++) {
        cs[j] = -pr.w * 0.5 + (j + 0.5) * pr.w / nScans;
        double sx, sy;
        vsPixRectPoint(&pr, cs[j], t0, &sx, &sy);
        sampleLine(img, sx, sy, pr.vx, pr.vy, m, prof, valid);
        int k = profileEdges(prof, valid, m, gw, pt->sThresh, pos, grad, MAX_SCAN_EDGES);
        cnt[j] = k < MAX_SCAN_EDGES ? k : MAX_SCAN_EDGES;
        for (int e = 0; e < cnt[j]; e++) {
            ct[j * MAX_SCAN_EDGES + e] = t0 + pos[e];
            cg[j * MAX_SCAN_EDGES + e] = grad[e];
        }
    }
    if (pt->sUseWhichEdges == FITLINE_MAX_CONCENTRATION) concentrationPick(cs, ct, cnt, nScans, pr.w, pr.h, pick);
    else
        for (int j = 0; j < nScans; j++) {
            pick[j] = -1;
            double best = 0;
            for (int e = 0; e < cnt[j]; e++) {
                double t = ct[j * MAX_SCAN_EDGES + e], g = cg[j * MAX_SCAN_EDGES + e], score;
                switch (pt->sUseWhichEdges) {
                case FITLINE_NEAREST_DARK:      /* far side (away from the centre line) dark */
                    if (g * t > 0) continue;
                    score = -fabs(t);
                    break;
                case FITLINE_NEAREST_LIGHT:     /* far side light */
                    if (g * t < 0) continue;
                    score = -fabs(t);
                    break;
                case FITLINE_NEAREST_NOMINAL: score = -fabs(t); break;
                case FITLINE_BLACK_TO_WHITE:
                    if (g <= 0) continue;
                    score = g;
                    break;
                default: score = fabs(g); break;
                }
                if (pick[j] < 0 || score > best) { pick[j] = e; best = score; }
            }
        }

    int nPts = 0;
    for (int j = 0; j < nScans; j++) {
        if (pick[j] < 0) continue;
        double x, y;
        vsPixRectPoint(&pr, cs[j], ct[j * MAX_SCAN_EDGES + pick[j]], &x, &y);
        ex[nPts] = x; ey[nPts] = y;
        vsToWorld(img, x, y, &wx[nPts], &wy[nPts]);
        used[nPts] = 1;
        nPts++;
    }
    pt->sNumEdgesFound = nPts;
    int need = (int)ceil(pt->iMinPercentEdges * 0.01 * nScans);
    if (need < 2) need = 2;
    FitModel fm = { 0, 0, 0, 0, 0, 0 };
    double rms = 0;
    int nUsed = nPts >= need ? robustFit(&fm, wx, wy, used, nPts, need, pt->sMaxIterations, pt->dSigmaFilter,
                                         pt->dMinFilterDist, &rms) : -1;
    if (nUsed < 0) {
        flags |= FITLINE_TOO_FEW_POINTS_FOR_FIT;
        for (int i = 0; i < nPts; i++) used[i] = 1;
    } else {
        /* the point of the line nearest the rect centre, and its angle in the direction nearest the rect's */
        double u = (r->dCenter[0] - fm.a) * fm.c + (r->dCenter[1] - fm.b) * fm.d;
        pt->dFoundCenter[0] = fm.a + u * fm.c;
        pt->dFoundCenter[1] = fm.b + u * fm.d;
        double ang = atan2(fm.d, fm.c) * 180.0 / M_PI;
        ang += 180.0 * round((r->dAngle - ang) / 180.0);
        pt->dFoundAngle = ang;
        pt->dRMS = rms;
        pt->sNumEdgesUsed = nUsed;
    }
    if (color) {
        if (!pt->yDrawFittedLineOnly) {
            vsOvlRect(img, &pr, color);
            drawEdgePoints(img, pt->eDrawEdgePoints, ex, ey, used, nPts, color);
        }
        if (nUsed >= 0) {
            double a = pt->dFoundAngle * M_PI / 180.0, hw = r->dWidth * 0.5, x0, y0, x1, y1;
            vsToPixel(img, pt->dFoundCenter[0] - hw * cos(a), pt->dFoundCenter[1] - hw * sin(a), &x0, &y0);
            vsToPixel(img, pt->dFoundCenter[0] + hw * cos(a), pt->dFoundCenter[1] + hw * sin(a), &x1, &y1);
            vsOvlLine(img, x0, y0, x1, y1, color);
        }
        vsImgModified(img);
    }
    free(buf); free(cnt); free(bytes);
    pt->iResultFlags = flags;
    return runResult(flags);
}

/* ======================================================================= ArcFitter */

VS_API int32_t vsCreateArcFitter(vsHandle oCamImage, VsStArcFitter *pt)
{
    VsImg *img = vsImg(oCamImage);
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_ARCFITTER;
    pt->oCamImage = oCamImage;
    pt->dNominalRadius = 50.0;
    pt->dSearchRadiusRange = 40.0;
    pt->sFindWhat = FITARC_FIND_BOTH;
    pt->sUseWhichEdges = FITARC_MAX_GRADIENTS;
    pt->lDesiredAlg = 2;                         /* EDGE_GRAYTHRESH: grey-level gradient edges */
    pt->eDrawEdgePoints = DRAW_USED_EDGE_POINTS;
    pt->sGradDiffWidth = 2;
    pt->sBitPlane = 7;
    pt->sThresh = 20;
    pt->sMaxEdgePoints = 64;
    pt->eDisplayMode = VS_DRAW_NO_GRAPHICS;
    pt->yDrawFittedArc = -1;
    pt->sMaxIterations = 3;
    pt->dSigmaFilter = 2.0;
    pt->dMinFilterDist = 1.0;
    if (!img) {
        pt->iResultFlags = FITARC_INVALID_CAM_IMAGE;
        return -1;
    }
    vsToWorld(img, (img->iWidth - 1) * 0.5, (img->iHeight - 1) * 0.5, &pt->dNominalCenter[0], &pt->dNominalCenter[1]);
    return 0;
}

/* Draws the arc of a world circle from world angle a0 to a1 (degrees; equal: the whole circle). */
static void drawWorldArc(VsImg *img, double cx, double cy, double r, double a0, double a1, int color)
{
    double px, py, qx, qy;
    vsToPixel(img, cx, cy, &px, &py);
    vsToPixel(img, cx + r, cy, &qx, &qy);
    double rp = hypot(qx - px, qy - py);
    if (a0 == a1) { vsOvlCircle(img, px, py, rp, color); return; }
    double span = a1 - a0;
    if (span < 0) span += 360.0;
    vsToPixel(img, cx + r * cos(a0 * M_PI / 180), cy + r * sin(a0 * M_PI / 180), &qx, &qy);
    double p0 = atan2(qy - py, qx - px) * 180 / M_PI;
    vsToPixel(img, cx + r * cos(a1 * M_PI / 180), cy + r * sin(a1 * M_PI / 180), &qx, &qy);
    double p1 = atan2(qy - py, qx - px) * 180 / M_PI;
    while (p1 < p0) p1 += 360.0;
    if (span > 180.0 && p1 - p0 < 180.0) p1 += 360.0;
    vsOvlArc(img, px, py, rp, p0, p1, color);
}

VS_API int32_t vsFitArc(VsStArcFitter *pt)
{
    VsImg *img = vsImg(pt->oCamImage);
    uint32_t flags = 0;
    pt->iResultFlags = 0;
    pt->sNumEdgesFound = pt->sNumEdgesUsed = 0;
    if (!img) { pt->iResultFlags = FITARC_INVALID_CAM_IMAGE; return -1; }
    double cx = pt->dNominalCenter[0], cy = pt->dNominalCenter[1], R = pt->dNominalRadius;
    if (!isfinite(cx) || !isfinite(cy) || !isfinite(R) || !isfinite(pt->dSearchRadiusRange) ||
        !isfinite(pt->dSearchMinAngle) || !isfinite(pt->dSearchMaxAngle) || fabs(cx) > 1e7 || fabs(cy) > 1e7 ||
        fabs(R) > 1e7 || fabs(pt->dSearchRadiusRange) > 1e7) {
        pt->iResultFlags = FITARC_UNREASONABLE_COORD;
        return -1;
    }
    double rMin = R - pt->dSearchRadiusRange * 0.5, rMax = R + pt->dSearchRadiusRange * 0.5;
    if (rMin < 0) rMin = 0;
    if (!(rMax > rMin) || pt->sMaxEdgePoints < 1) { pt->iResultFlags = FITARC_INCONSISTANT_ARGS; return -1; }
    int color = vsGraphicsColor(pt->eDisplayMode, VS_OVL_GREEN);
    if (pt->yDrawOnly) {
        if (color) {
            drawWorldArc(img, cx, cy, rMin, pt->dSearchMinAngle, pt->dSearchMaxAngle, color);
            drawWorldArc(img, cx, cy, rMax, pt->dSearchMinAngle, pt->dSearchMaxAngle, color);
            vsImgModified(img);
        }
        return 0;
    }
    int nRays = pt->sMaxEdgePoints > 10000 ? 10000 : pt->sMaxEdgePoints;
    double a0 = pt->dSearchMinAngle, span = pt->dSearchMaxAngle - pt->dSearchMinAngle;
    int full = span == 0;
    if (span < 0) span += 360.0 * ceil(-span / 360.0);

    /* samples along a ray: about one per pixel */
    double px0, py0, px1, py1;
    vsToPixel(img, cx + rMin, cy, &px0, &py0);
    vsToPixel(img, cx + rMax, cy, &px1, &py1);
    double L0 = hypot(px1 - px0, py1 - py0);
    vsToPixel(img, cx, cy + rMin, &px0, &py0);
    vsToPixel(img, cx, cy + rMax, &px1, &py1);
    double L = fmax(L0, hypot(px1 - px0, py1 - py0));
    if (!(L < 1e5)) { pt->iResultFlags = FITARC_UNREASONABLE_COORD; return -1; }
    int m = (int)ceil(L) + 1;
    if (m < 2) m = 2;
    double *buf = malloc(sizeof(double) * ((size_t)m * 3 + (size_t)nRays * 6));
    uint8_t *bytes = malloc((size_t)m + (size_t)nRays);
    if (!buf || !bytes) { free(buf); free(bytes); pt->iResultFlags = FITARC_ALLOC_FAILED; return -1; }
    double *prof = buf, *pos = prof + m, *grad = pos + m;
    double *wx = grad + m, *wy = wx + nRays, *ex = wy + nRays, *ey = ex + nRays;
    uint8_t *valid = bytes, *used = bytes + m;
    double dr = (rMax - rMin) / (m - 1);
    int wantSign = pt->yBrightCircle == 0 ? 1 : -1;
    int nPts = 0;
    for (int j = 0; j < nRays; j++) {
        double a = (full ? a0 + 360.0 * j / nRays : (nRays > 1 ? a0 + span * j / (nRays - 1) : a0 + span / 2)) *
                   M_PI / 180.0;
        double ux = cos(a), uy = sin(a);
        int inside = 0;
        for (int k = 0; k < m; k++) {
            double x, y, rr = rMin + k * dr;
            vsToPixel(img, cx + rr * ux, cy + rr * uy, &x, &y);
            valid[k] = (uint8_t)inImage(img, x, y);
            prof[k] = valid[k] ? vsSample(img, x, y) : 0.0;
            inside += valid[k];
        }
        if (inside < m) flags |= FITARC_CLIPPED;
        int n = profileEdges(prof, valid, m, pt->sGradDiffWidth, pt->sThresh, pos, grad, m);
        int best = -1;
        double bestScore = 0;
        for (int e = 0; e < n && e < m; e++) {
            double rr = rMin + pos[e] * dr, score;
            if (pt->sUseWhichEdges != FITARC_MAX_GRADIENTS && grad[e] * wantSign <= 0) continue;
            if (pt->sFindWhat == FITARC_FIND_SMALLEST) score = -rr;
            else switch (pt->sUseWhichEdges) {
            case FITARC_MIDDLE_EDGES: score = -fabs(rr - R); break;
            case FITARC_INNER_EDGES: score = -rr; break;
            case FITARC_OUTER_EDGES: score = rr; break;
            default: score = fabs(grad[e]); break;
            }
            if (best < 0 || score > bestScore) { best = e; bestScore = score; }
        }
        if (best < 0) continue;
        double rr = rMin + pos[best] * dr;
        wx[nPts] = cx + rr * ux;
        wy[nPts] = cy + rr * uy;
        vsToPixel(img, wx[nPts], wy[nPts], &ex[nPts], &ey[nPts]);
        used[nPts] = 1;
        nPts++;
    }
    pt->sNumEdgesFound = nPts;
    FitModel fm = { cx, cy, R, 0, 1, 0 };
    if (pt->sFindWhat == FITARC_FIND_CENTER) fm.fixed = 1;
    else if (pt->sFindWhat == FITARC_FIND_RADIUS) fm.fixed = 2;
    double rms = 0;
    int nUsed = robustFit(&fm, wx, wy, used, nPts, 3, pt->sMaxIterations, pt->dSigmaFilter, pt->dMinFilterDist, &rms);
    if (nUsed < 0) {
        flags |= FITARC_TOO_FEW_POINTS_FOR_FIT;
        for (int i = 0; i < nPts; i++) used[i] = 1;
    } else {
        pt->dFoundCenter[0] = fm.a;
        pt->dFoundCenter[1] = fm.b;
        pt->dFoundRadius = fm.c;
        pt->dRMS = rms;
        pt->sNumEdgesUsed = nUsed;
    }
    if (color) {
        if (nUsed >= 0 && pt->yDrawFittedArc)
            drawWorldArc(img, fm.a, fm.b, fm.c, full ? 0 : a0, full ? 0 : a0 + span, color);
        else if (nUsed < 0) drawWorldArc(img, cx, cy, R, full ? 0 : a0, full ? 0 : a0 + span, color);
        drawEdgePoints(img, pt->eDrawEdgePoints, ex, ey, used, nPts, color);
        vsImgModified(img);
    }
    free(buf);
    free(bytes);
    pt->iResultFlags = flags;
    return runResult(flags);
}
