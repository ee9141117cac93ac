/*
 * selfinspect.c - part of the STAND-IN for the native vision library: SelfInspectRegion.
 *
 * The region is bounded by the lines and arcs added, in order: consecutive elements are intersected to
 * give the corners (line-line; line-arc and arc-arc at the intersection nearest the arcs' spans, or where
 * they nearly touch; an arc runs from its minimum to its maximum angle), arcs are sampled between their
 * corners, and the closed polygon is filled.  Stages: 1 boundary, 2 flooded region, 3 region eroded
 * iNumErosions times (3 x 3), 4 edge image (Sobel gradient magnitude / 4 >= iEdgeThreshold), 5 thresholded
 * (iBlackToWhite <= v <= iWhiteToBlack), 6 eroded region AND (edges when yEdgeProcessing, else thresholded).
 * The "on" pixels of stage 6 are the defects.  iShowStage 1..6 writes that stage (255/0) into the output
 * image and paints it into the input image's overlay.
 */
#include "vsInternal.h"

/* ResultFlags of ObmeRel.SelfInspectRegion */
#define INSPECT_REGION_INVALID_CAM_IMAGE            0x1u
#define INSPECT_REGION_BAD_PART                     0x2u
#define INSPECT_REGION_INVALID_INPUT_RECT           0x8u
#define INSPECT_REGION_TOO_MANY_TOOLS_IN_SEQUENCE   0x40u
#define INSPECT_REGION_INTERSECTION_OF_TOOLS_FAILED 0x80u
#define INSPECT_REGION_ALLOC_FAILED                 0x100u

VS_API int32_t vsCreateSelfInspectRegion(vsHandle oInCamImage, vsHandle oOutCamImage, VsStSelfInspectRegion *pt)
{
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_SELFINSPECT;
    pt->oInCamImage = oInCamImage;
    pt->oOutCamImage = oOutCamImage;
    pt->yEdgeProcessing = 0;
    pt->iEdgeThreshold = 30;
    pt->iBlackToWhite = 128;
    pt->iWhiteToBlack = 255;
    pt->iNumErosions = 1;
    pt->iShowStage = 0;
    if (!vsImg(oInCamImage) || !vsImg(oOutCamImage)) {
        pt->iResultFlags = INSPECT_REGION_INVALID_CAM_IMAGE;
        return -1;
    }
    return 0;
}

VS_API int32_t vsResetSelfInspectSequence(VsStSelfInspectRegion *pt)
{
    pt->iResultFlags = 0;
    pt->iNumElements = 0;
    return 0;
}

static VsStInspectElement *newElement(VsStSelfInspectRegion *pt)
{
    pt->iResultFlags = 0;
    if (pt->iNumElements < 0) pt->iNumElements = 0;
    if (pt->iNumElements >= VS_MAX_INSPECT_ELEMENTS) {
        pt->iResultFlags = INSPECT_REGION_TOO_MANY_TOOLS_IN_SEQUENCE;
        return NULL;
    }
    VsStInspectElement *e = &pt->tElements[pt->iNumElements++];
    memset(e, 0, sizeof *e);
    return e;
}

VS_API int32_t vsAddLineToSelfInspect(VsStSelfInspectRegion *pt, const double *pdCenter, double dAngle)
{
    VsStInspectElement *e = newElement(pt);
    if (!e) return -1;
    e->iKind = VS_INSPECT_LINE;
    e->dCenter[0] = pdCenter[0];
    e->dCenter[1] = pdCenter[1];
    e->dAngleOrRadius = dAngle;
    return 0;
}

VS_API int32_t vsAddArcToSelfInspect(VsStSelfInspectRegion *pt, const double *pdCenter, double dRadius,
                                     double dMinAngle, double dMaxAngle)
{
    VsStInspectElement *e = newElement(pt);
    if (!e) return -1;
    e->iKind = VS_INSPECT_ARC;
    e->dCenter[0] = pdCenter[0];
    e->dCenter[1] = pdCenter[1];
    e->dAngleOrRadius = dRadius;
    e->dMinAngle = dMinAngle;
    e->dMaxAngle = dMaxAngle;
    return 0;
}

/* ------------------------------------------------------------------ geometry (world units) */

static double angDist(double a, double b)      /* degrees, 0..180 */
{
    double d = fmod(fabs(a - b), 360.0);
    return d > 180.0 ? 360.0 - d : d;
}

static double angleAt(const VsStInspectElement *e, double x, double y)
{
    return atan2(y - e->dCenter[1], x - e->dCenter[0]) * 180.0 / M_PI;
}

/* How far a line or arc may miss an arc and still meet it (edges that run into a rounded corner touch it). */
#define NEAR_MISS(r) fmax(1.0, 0.1 * fabs(r))

/* Intersections of two elements; returns their number (0..2). */
static int intersect(const VsStInspectElement *a, const VsStInspectElement *b, double *px, double *py)
{
    if (a->iKind == VS_INSPECT_ARC && b->iKind == VS_INSPECT_LINE) return intersect(b, a, px, py);
    double ax = a->dCenter[0], ay = a->dCenter[1], bx = b->dCenter[0], by = b->dCenter[1];
    if (a->iKind == VS_INSPECT_LINE) {
        double dax = cos(a->dAngleOrRadius * M_PI / 180), day = sin(a->dAngleOrRadius * M_PI / 180);
        if (b->iKind == VS_INSPECT_LINE) {
            double dbx = cos(b->dAngleOrRadius * M_PI / 180), dby = sin(b->dAngleOrRadius * M_PI / 180);
            double den = dax * dby - day * dbx;
            if (fabs(den) < 1e-9) return 0;
            double t = ((bx - ax) * dby - (by - ay) * dbx) / den;
            px[0] = ax + t * dax;
            py[0] = ay + t * day;
            return 1;
        }
        /* line through (ax, ay) along (dax, day) and the circle of b */
        double r = b->dAngleOrRadius, fx = ax - bx, fy = ay - by;
        double pb = fx * dax + fy * day, c = fx * fx + fy * fy - r * r, disc = pb * pb - c;
        if (disc < 0) {                         /* a near miss (a tangent edge): the line's point nearest the arc */
            if (sqrt(c - pb * pb) - r > NEAR_MISS(r)) return 0;
            disc = 0;
        }
        double s = sqrt(disc);
        px[0] = ax + (-pb - s) * dax; py[0] = ay + (-pb - s) * day;
        px[1] = ax + (-pb + s) * dax; py[1] = ay + (-pb + s) * day;
        return 2;
    }
    /* two circles */
    double ra = a->dAngleOrRadius, rb = b->dAngleOrRadius, d = hypot(bx - ax, by - ay);
    if (d < 1e-12 || d < fabs(ra - rb)) return 0;
    if (d > ra + rb) {                          /* a near miss: the point between the two circles */
        if (d - ra - rb > NEAR_MISS(fmin(ra, rb))) return 0;
        px[0] = ax + (bx - ax) / d * (ra + 0.5 * (d - ra - rb));
        py[0] = ay + (by - ay) / d * (ra + 0.5 * (d - ra - rb));
        return 1;
    }
    double l = (ra * ra - rb * rb + d * d) / (2 * d), hh = ra * ra - l * l, h = hh > 0 ? sqrt(hh) : 0;
    double ux = (bx - ax) / d, uy = (by - ay) / d, mx = ax + l * ux, my = ay + l * uy;
    px[0] = mx - h * uy; py[0] = my + h * ux;
    px[1] = mx + h * uy; py[1] = my - h * ux;
    return 2;
}

/* The corner between element a (its end) and element b (its start). */
static int corner(const VsStInspectElement *a, const VsStInspectElement *b, double *x, double *y)
{
    double px[2], py[2];
    int n = intersect(a, b, px, py), best = -1;
    double bestScore = 0;
    for (int i = 0; i < n; i++) {
        double score = 0;
        if (a->iKind == VS_INSPECT_ARC) score += angDist(angleAt(a, px[i], py[i]), a->dMaxAngle);
        if (b->iKind == VS_INSPECT_ARC) score += angDist(angleAt(b, px[i], py[i]), b->dMinAngle);
        if (best < 0 || score < bestScore) { best = i; bestScore = score; }
    }
    if (best < 0) return -1;
    *x = px[best];
    *y = py[best];
    return 0;
}

/* Appends a pixel-space vertex. */
static int addVertex(const VsImg *img, double X, double Y, double **vx, double **vy, int *n, int *cap)
{
    if (*n >= *cap) {
        int nc = *cap ? *cap * 2 : 256;
        double *nx = realloc(*vx, sizeof(double) * (size_t)nc), *ny;
        if (!nx) return -1;
        *vx = nx;
        ny = realloc(*vy, sizeof(double) * (size_t)nc);
        if (!ny) return -1;
        *vy = ny;
        *cap = nc;
    }
    vsToPixel(img, X, Y, &(*vx)[*n], &(*vy)[*n]);
    (*n)++;
    return 0;
}

/* Appends the points of an arc from world angle a0 over sweep degrees (a0 itself excluded). */
static int addArc(const VsImg *img, const VsStInspectElement *e, double a0, double sweep, double **vx, double **vy,
                  int *n, int *cap)
{
    double r = e->dAngleOrRadius;
    int steps = (int)ceil(fabs(sweep) * M_PI / 180.0 * fabs(r) / 1.0);   /* about a point per unit length */
    if (steps < 2) steps = 2;
    if (steps > 20000) steps = 20000;
    for (int k = 1; k <= steps; k++) {
        double a = (a0 + sweep * k / steps) * M_PI / 180.0;
        if (addVertex(img, e->dCenter[0] + r * cos(a), e->dCenter[1] + r * sin(a), vx, vy, n, cap)) return -1;
    }
    return 0;
}

/* Builds the closed boundary polygon in pixel space; returns the vertex count, -1 on alloc failure, -2 when
 * two consecutive elements do not intersect. */
static int buildPolygon(const VsImg *img, const VsStSelfInspectRegion *pt, double **vx, double **vy)
{
    int n = pt->iNumElements, nv = 0, cap = 0;
    *vx = *vy = NULL;
    if (n == 1 && pt->tElements[0].iKind == VS_INSPECT_ARC)
        return addArc(img, &pt->tElements[0], 0.0, 360.0, vx, vy, &nv, &cap) ? -1 : nv;
    double cx[VS_MAX_INSPECT_ELEMENTS], cy[VS_MAX_INSPECT_ELEMENTS];   /* corner i: end of element i */
    for (int i = 0; i < n; i++)
        if (n < 2 || corner(&pt->tElements[i], &pt->tElements[(i + 1) % n], &cx[i], &cy[i])) return -2;
    for (int i = 0; i < n; i++) {
        const VsStInspectElement *e = &pt->tElements[i];
        double sx = cx[(i + n - 1) % n], sy = cy[(i + n - 1) % n];
        if (e->iKind == VS_INSPECT_ARC) {
            double a0 = angleAt(e, sx, sy), a1 = angleAt(e, cx[i], cy[i]);
            double span = fmod(e->dMaxAngle - e->dMinAngle, 360.0);
            if (span <= 0) span += 360.0;
            double sweep = fmod(a1 - a0, 360.0), best = sweep;
            for (int k = -1; k <= 1; k++)       /* the sweep nearest the arc's own span */
                if (fabs(sweep + 360.0 * k - span) < fabs(best - span)) best = sweep + 360.0 * k;
            if (addArc(img, e, a0, best, vx, vy, &nv, &cap)) return -1;
        } else if (addVertex(img, cx[i], cy[i], vx, vy, &nv, &cap)) return -1;
    }
    return nv;
}

/* ------------------------------------------------------------------ raster stages */

static void plotLine(uint8_t *m, int w, int h, double x0, double y0, double x1, double y1)
{
    int steps = (int)ceil(fmax(fabs(x1 - x0), fabs(y1 - y0)) * 2) + 1;
    for (int k = 0; k <= steps; k++) {
        int x = (int)lround(x0 + (x1 - x0) * k / steps), y = (int)lround(y0 + (y1 - y0) * k / steps);
        if (x >= 0 && y >= 0 && x < w && y < h) m[(size_t)y * w + x] = 1;
    }
}

/* Even-odd fill of the pixels whose centres lie inside the polygon. */
static int fillPolygon(uint8_t *m, int w, int h, const double *vx, const double *vy, int nv)
{
    double *xs = malloc(sizeof(double) * (size_t)nv);
    if (!xs) return -1;
    for (int y = 0; y < h; y++) {
        int k = 0;
        for (int i = 0; i < nv; i++) {
            double ax = vx[i], ay = vy[i], bx = vx[(i + 1) % nv], by = vy[(i + 1) % nv];
            if ((ay <= y && by > y) || (by <= y && ay > y)) xs[k++] = ax + (y - ay) * (bx - ax) / (by - ay);
        }
        for (int i = 1; i < k; i++)             /* insertion sort: few crossings per row */
            for (int j = i; j > 0 && xs[j - 1] > xs[j]; j--) { double t = xs[j]; xs[j] = xs[j - 1]; xs[j - 1] = t; }
        for (int i = 0; i + 1 < k; i += 2) {
            int x0 = (int)ceil(xs[i]), x1 = (int)ceil(xs[i + 1]) - 1;
            if (x0 < 0) x0 = 0;
            if (x1 > w - 1) x1 = w - 1;
            for (int x = x0; x <= x1; x++) m[(size_t)y * w + x] = 1;
        }
    }
    free(xs);
    return 0;
}

static void erode(uint8_t *m, uint8_t *tmp, int w, int h)
{
    memcpy(tmp, m, (size_t)w * h);
    for (int y = 0; y < h; y++)
        for (int x = 0; x < w; x++) {
            if (!tmp[(size_t)y * w + x]) continue;
            int on = x > 0 && y > 0 && x < w - 1 && y < h - 1;
            for (int dy = -1; on && dy <= 1; dy++)
                for (int dx = -1; on && dx <= 1; dx++) on = tmp[(size_t)(y + dy) * w + x + dx] != 0;
            m[(size_t)y * w + x] = (uint8_t)on;
        }
}

VS_API int32_t vsSelfInspectRegion(VsStSelfInspectRegion *pt)
{
    VsImg *in = vsImg(pt->oInCamImage), *out = vsImg(pt->oOutCamImage);
    pt->iResultFlags = 0;
    pt->iDefectPixels = 0;
    if (!in || !out) { pt->iResultFlags = INSPECT_REGION_INVALID_CAM_IMAGE; return -1; }
    if (pt->iNumElements < 1 || pt->iNumElements > VS_MAX_INSPECT_ELEMENTS) {
        pt->iResultFlags = INSPECT_REGION_INVALID_INPUT_RECT;
        return -1;
    }
    double *vx, *vy;
    int nv = buildPolygon(in, pt, &vx, &vy);
    if (nv < 0) {
        free(vx); free(vy);
        pt->iResultFlags = nv == -2 ? INSPECT_REGION_INTERSECTION_OF_TOOLS_FAILED : INSPECT_REGION_ALLOC_FAILED;
        return -1;
    }
    int w = in->iWidth, h = in->iHeight;
    size_t np = (size_t)w * h;
    uint8_t *grey = vsCopyPlane(in), *st = calloc(np, 7);   /* stages 1..6 and a scratch plane */
    if (!grey || !st) {
        free(vx); free(vy); free(grey); free(st);
        pt->iResultFlags = INSPECT_REGION_ALLOC_FAILED;
        return -1;
    }
    uint8_t *boundary = st, *flooded = st + np, *eroded = st + 2 * np, *edges = st + 3 * np;
    uint8_t *thresh = st + 4 * np, *anded = st + 5 * np, *tmp = st + 6 * np;
    for (int i = 0; i < nv; i++) plotLine(boundary, w, h, vx[i], vy[i], vx[(i + 1) % nv], vy[(i + 1) % nv]);
    int rc = fillPolygon(flooded, w, h, vx, vy, nv);
    free(vx); free(vy);
    if (rc) { free(grey); free(st); pt->iResultFlags = INSPECT_REGION_ALLOC_FAILED; return -1; }
    memcpy(eroded, flooded, np);
    for (int k = 0; k < pt->iNumErosions; k++) erode(eroded, tmp, w, h);
    for (int y = 1; y < h - 1; y++)
        for (int x = 1; x < w - 1; x++) {
            const uint8_t *p = grey + (size_t)y * w + x;
            int gx = (p[-w + 1] + 2 * p[1] + p[w + 1]) - (p[-w - 1] + 2 * p[-1] + p[w - 1]);
            int gy = (p[w - 1] + 2 * p[w] + p[w + 1]) - (p[-w - 1] + 2 * p[-w] + p[-w + 1]);
            edges[(size_t)y * w + x] = sqrt((double)gx * gx + (double)gy * gy) / 4.0 >= pt->iEdgeThreshold;
        }
    int defects = 0;
    for (size_t i = 0; i < np; i++) {
        thresh[i] = grey[i] >= pt->iBlackToWhite && grey[i] <= pt->iWhiteToBlack;
        anded[i] = eroded[i] && (pt->yEdgeProcessing ? edges[i] : thresh[i]);
        defects += anded[i];
    }
    pt->iDefectPixels = defects;
    if (defects) pt->iResultFlags |= INSPECT_REGION_BAD_PART;   /* a result, not a failure */
    if (pt->iShowStage >= 1 && pt->iShowStage <= 6) {
        const uint8_t *show = st + (size_t)(pt->iShowStage - 1) * np;
        int color = pt->iShowStage == 6 ? VS_OVL_RED : VS_OVL_GREEN;
        for (int y = 0; y < h; y++)
            for (int x = 0; x < w; x++) {
                int on = show[(size_t)y * w + x] != 0;
                if (x < out->iWidth && y < out->iHeight) *vsPix(out, x, y) = on ? 255 : 0;
                if (on) vsOvlPoint(in, x, y, color);
            }
        vsImgModified(out);
        if (out != in) vsImgModified(in);
    }
    free(grey);
    free(st);
    return 0;
}
