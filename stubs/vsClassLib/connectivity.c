/*
 * connectivity.c - STAND-IN for the native vision library: Connectivity (blob analysis).
 *
 * The real tool is a one-pass run-length engine with many geometric features.  This stand-in
 * labels the rect's binary image plainly: runs of equal pixels per row, joined with union-find
 * (foreground 8-connected, background 4-connected), so that background regions not touching the
 * rect's border become holes, the child blobs of the blob around them.  It keeps the simple
 * features (area, centroid, bounding box, sums, hole counts, colour, family), the border profile of
 * a blob and the crack code of its outer boundary.
 */
#include "pixtools.h"
#include <limits.h>

enum {
    CONN_INVALID_PARAMETER = 0x1, CONN_ALLOC_ENV_FAILED = 0x4, CONN_INVALID_ENV = 0x8, CONN_NO_CURRENT_BLOB = 0x40,
    CONN_BLOB_SUPPLY_EXHAUSTED = 0x80, CONN_BLOB_TABLE_EXHAUSTED = 0x100, CONN_RUN_LENGTHS_EXHAUSTED = 0x200,
    CONN_TOOL_RECT_CLIPPED = 0x10000, CONN_INVALID_BITPLANE = 0x20000
};
enum { CONN_FIRST_BLOB = -1, CONN_NEXT_BLOB = -2, CONN_CHILD_BLOB = -3, CONN_PARENT_BLOB = -4 };
enum {
    CONN_BLOB_INDEX = 351000, CONN_CLIPPED_BY_BORDER = 351001, CONN_COLOR = 351002, CONN_WIDTH = 352003,
    CONN_LENGTH = 352004, CONN_BLOB_AREA = 352010, CONN_HOLE_COUNT = 351011, CONN_HOLE_AREA = 352012,
    CONN_X_MIN = 352013, CONN_Y_MIN = 352014, CONN_X_MAX = 352015, CONN_Y_MAX = 352016, CONN_BOX_AREA = 352017,
    CONN_HAS_PARENT = 351018, CONN_HAS_SIBLING = 351019, CONN_X_CENTROID = 352020, CONN_Y_CENTROID = 352021,
    CONN_SUM_X = 352032, CONN_SUM_Y = 352033, CONN_SUM_XX = 352034, CONN_SUM_YY = 352035, CONN_SUM_XY = 352036
};
enum { CONN_IMAGE_TOP, CONN_IMAGE_RIGHT, CONN_IMAGE_BOTTOM, CONN_IMAGE_LEFT };

typedef struct CRun { int y, x0, x1, color; } CRun;

/* A region of the labelled box: a blob (colour 1) or a hole (colour 0).  Coordinates are box-local. */
typedef struct CBlob {
    int color, parent, firstRun, fx, nruns, clipped, kept;   /* fx: x of the first pixel */
    int firstChild, nextSibling, nchildren, pos;
    int xmin, ymin, xmax, ymax;
    double area, sx, sy, sxx, syy, sxy, childArea;
} CBlob;

typedef struct ConnData {
    int W, H, bx0, by0;                 /* the labelled box and its place in the image */
    int32_t *label;                     /* W * H region index, -1 for the background around everything */
    int nreg;
    CBlob *reg;
    int nlist;
    int *list;                          /* kept regions, parents before their children */
    double H2W[9], areaScale;           /* pixel -> world of the image at the run */
} ConnData;

static void freeData(ConnData *d)
{
    if (!d)
        return;
    free(d->label);
    free(d->reg);
    free(d->list);
    free(d);
}

VS_API int32_t vsCreateConnectivity(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t lMinArea, int32_t iMaxBlobs,
                                    int32_t iMaxActiveBlobs, int32_t iMaxRunLengths, VsStConnectivityEnviron *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_CONNECTIVITY;
    pt->oCamImage = oCamImage;
    pt->yFirstMoments = -1;
    pt->sBitPlane = 7;
    pt->lBlackToWhite = 128;
    pt->lWhiteToBlack = 255;
    if (ptToolRect)
        pt->tToolRect = *ptToolRect;
    pt->lMinArea = lMinArea;
    pt->lMaxArea = INT32_MAX;
    pt->yDrawBoundingBox = pt->yDrawCentroid = -1;
    pt->iMaxBlobs = iMaxBlobs;
    pt->iMaxActiveBlobs = iMaxActiveBlobs;
    pt->iMaxRunLengths = iMaxRunLengths;
    pt->iCurrentBlob = -1;
    if (iMaxBlobs < 1 || iMaxActiveBlobs < 1 || iMaxRunLengths < 1)
        pt->iResultFlags = CONN_INVALID_PARAMETER;
    if (!vsImg(oCamImage))
        pt->iResultFlags |= CONN_INVALID_PARAMETER;
    return pt->iResultFlags ? -1 : 0;
}

static int findRoot(int *p, int i)
{
    while (p[i] != i)
        i = p[i] = p[p[i]];
    return i;
}

static void unite(int *p, int a, int b)
{
    a = findRoot(p, a);
    b = findRoot(p, b);
    if (a != b)
        p[a > b ? a : b] = a < b ? a : b;   /* the earlier run becomes the root */
}

/* Labels the rect of the image into d; returns the error flags (0 when done). */
static uint32_t label(VsStConnectivityEnviron *pt, VsImg *img, ConnData *d, uint32_t *warn)
{
    VsPixRect pr;
    PxArea a;
    vsToolRectToPix(img, &pt->tToolRect, &pr);
    if (pxArea(img, &pr, &a) < 0)
        return CONN_INVALID_PARAMETER;
    if (a.clipped)
        *warn |= CONN_TOOL_RECT_CLIPPED;
    int W = d->W = a.x1 - a.x0 + 1, H = d->H = a.y1 - a.y0 + 1;
    d->bx0 = a.x0;
    d->by0 = a.y0;
    memcpy(d->H2W, img->dPixelToMM, sizeof d->H2W);
    d->areaScale = pxAreaScale(img, pr.cx, pr.cy);
    int gray = pt->yGrayscaleInput != 0, bit = pt->sBitPlane, lo = pt->lBlackToWhite, hi = pt->lWhiteToBlack;

    /* runs of equal pixels, each row covered from x = 0 to W - 1 */
    int cap = 4 * (W + H) + 64, n = 0, *rowStart = malloc(sizeof(int) * (H + 1));
    CRun *runs = malloc(sizeof(CRun) * cap);
    if (!runs || !rowStart) {
        free(runs), free(rowStart);
        return CONN_ALLOC_ENV_FAILED;
    }
    for (int y = 0; y < H; y++) {
        const uint8_t *row = vsPix(img, a.x0, a.y0 + y);
        rowStart[y] = n;
        for (int x = 0; x < W; x++) {
            int v = row[x], fg = pxInside(&a, a.x0 + x, a.y0 + y) && (gray ? (v >= lo && v <= hi) : ((v >> bit) & 1));
            if (x && runs[n - 1].color == fg) {
                runs[n - 1].x1 = x;
                continue;
            }
            if (n == cap) {
                CRun *r = realloc(runs, sizeof(CRun) * (cap *= 2));
                if (!r) {
                    free(runs), free(rowStart);
                    return CONN_ALLOC_ENV_FAILED;
                }
                runs = r;
            }
            runs[n++] = (CRun){y, x, x, fg};
        }
    }
    rowStart[H] = n;

    /* union-find over the runs; node n is the background around the rect */
    int *par = malloc(sizeof(int) * (n + 1)), *reg = malloc(sizeof(int) * n);
    if (!par || !reg) {
        free(runs), free(rowStart), free(par), free(reg);
        return CONN_ALLOC_ENV_FAILED;
    }
    for (int i = 0; i <= n; i++)
        par[i] = i;
    for (int y = 0; y < H; y++) {
        int q = y ? rowStart[y - 1] : 0, qe = y ? rowStart[y] : 0;
        for (int i = rowStart[y]; i < rowStart[y + 1]; i++) {
            CRun *r = &runs[i];
            if (!r->color && (y == 0 || y == H - 1 || r->x0 == 0 || r->x1 == W - 1))
                unite(par, i, n);
            while (q < qe && runs[q].x1 < r->x0 - 1)
                q++;
            for (int k = q; k < qe && runs[k].x0 <= r->x1 + 1; k++)
                if (runs[k].color == r->color && (r->color || (runs[k].x0 <= r->x1 && runs[k].x1 >= r->x0)))
                    unite(par, i, k);
        }
    }
    /* regions numbered in raster order of their first pixel */
    int outside = findRoot(par, n), nreg = 0;
    int *idOf = malloc(sizeof(int) * (n + 1));
    if (!idOf) {
        free(runs), free(rowStart), free(par), free(reg);
        return CONN_ALLOC_ENV_FAILED;
    }
    for (int i = 0; i <= n; i++)
        idOf[i] = -2;
    for (int i = 0; i < n; i++) {
        int r = findRoot(par, i);
        if (r == outside)
            reg[i] = -1;
        else {
            if (idOf[r] == -2)
                idOf[r] = nreg++;
            reg[i] = idOf[r];
        }
    }
    free(idOf);
    free(par);
    uint32_t fl = 0;
    if (nreg > pt->iMaxBlobs)
        fl |= CONN_BLOB_SUPPLY_EXHAUSTED;
    d->nreg = nreg;
    d->reg = calloc(nreg ? nreg : 1, sizeof(CBlob));
    d->label = malloc(sizeof(int32_t) * (size_t)W * H);
    int *seen = malloc(sizeof(int) * (nreg ? nreg : 1));
    if (fl || !d->reg || !d->label || !seen) {
        free(runs), free(rowStart), free(reg), free(seen);
        return fl ? fl : CONN_ALLOC_ENV_FAILED;
    }
    for (int k = 0; k < nreg; k++) {
        d->reg[k].firstRun = -1;
        d->reg[k].xmin = W, d->reg[k].ymin = H, d->reg[k].xmax = d->reg[k].ymax = -1;
        d->reg[k].firstChild = d->reg[k].nextSibling = d->reg[k].pos = -1;
        seen[k] = -1;
    }
    for (int y = 0; y < H; y++) {
        int active = 0;
        for (int i = rowStart[y]; i < rowStart[y + 1]; i++) {
            CRun *r = &runs[i];
            for (int x = r->x0; x <= r->x1; x++)
                d->label[(size_t)y * W + x] = reg[i];
            if (reg[i] < 0)
                continue;
            CBlob *b = &d->reg[reg[i]];
            if (seen[reg[i]] != y)
                seen[reg[i]] = y, active++;
            if (b->firstRun < 0) {
                b->firstRun = i;
                b->fx = r->x0;
                b->color = r->color;
                /* the region left of a region's first pixel is the one around it */
                b->parent = i == rowStart[y] ? -1 : reg[i - 1];
            }
            double len = r->x1 - r->x0 + 1, gx0 = a.x0 + r->x0, gx1 = a.x0 + r->x1, gy = a.y0 + y;
            b->nruns++;
            b->area += len;
            b->sx += (gx0 + gx1) * len / 2;
            b->sy += gy * len;
            b->sxx += (gx1 * (gx1 + 1) * (2 * gx1 + 1) - (gx0 - 1) * gx0 * (2 * gx0 - 1)) / 6;
            b->syy += gy * gy * len;
            b->sxy += gy * (gx0 + gx1) * len / 2;
            if (r->x0 < b->xmin) b->xmin = r->x0;
            if (r->x1 > b->xmax) b->xmax = r->x1;
            if (y < b->ymin) b->ymin = y;
            if (y > b->ymax) b->ymax = y;
            if (r->x0 == 0 || r->x1 == W - 1 || y == 0 || y == H - 1)
                b->clipped = 1;
        }
        if (active > pt->iMaxActiveBlobs)
            fl |= CONN_BLOB_TABLE_EXHAUSTED;
    }
    for (int k = 0; k < nreg; k++)
        if (d->reg[k].nruns > pt->iMaxRunLengths)
            fl |= CONN_RUN_LENGTHS_EXHAUSTED;
    free(runs), free(rowStart), free(reg), free(seen);
    return fl;
}

/* Area filter (a discarded region takes its contents with it), family links and the list order. */
static void buildList(VsStConnectivityEnviron *pt, ConnData *d)
{
    int *last = malloc(sizeof(int) * (d->nreg + 1)), top = -1, lastTop = -1;
    d->list = malloc(sizeof(int) * (d->nreg ? d->nreg : 1));
    if (!last || !d->list) {
        free(last);
        d->nlist = 0;
        return;
    }
    pt->yBlobDiscarded = 0;
    pt->iNumTopLevelBlobs = 0;
    for (int k = 0; k < d->nreg; k++) {
        CBlob *b = &d->reg[k];
        double area = b->area * d->areaScale;
        int ok = b->color ? (area >= pt->lMinArea && area <= pt->lMaxArea) : area >= pt->lMinHoleArea;
        if (!ok)
            pt->yBlobDiscarded = 1;
        b->kept = ok && (b->parent < 0 || d->reg[b->parent].kept);
        last[k] = -1;
        if (!b->kept)
            continue;
        if (b->parent < 0) {
            if (lastTop < 0)
                top = k;
            else
                d->reg[lastTop].nextSibling = k;
            lastTop = k;
            pt->iNumTopLevelBlobs++;
        } else {
            CBlob *p = &d->reg[b->parent];
            if (last[b->parent] < 0)
                p->firstChild = k;
            else
                d->reg[last[b->parent]].nextSibling = k;
            last[b->parent] = k;
            p->nchildren++;
            p->childArea += area;
        }
    }
    /* preorder: a blob, then its children's families, then its next sibling */
    d->nlist = 0;
    for (int k = top; k >= 0;) {
        d->reg[k].pos = d->nlist;
        d->list[d->nlist++] = k;
        if (d->reg[k].firstChild >= 0) {
            k = d->reg[k].firstChild;
            continue;
        }
        while (k >= 0 && d->reg[k].nextSibling < 0)
            k = d->reg[k].parent;
        if (k >= 0)
            k = d->reg[k].nextSibling;
    }
    free(last);
    pt->iNumTotalBlobs = d->nlist;
}

static void drawBlobs(VsStConnectivityEnviron *pt, VsImg *img, ConnData *d)
{
    int c = vsGraphicsColor(pt->eDisplayMode, VS_OVL_GREEN);
    if (!c)
        return;
    for (int n = 0; n < d->nlist; n++) {
        int k = d->list[n];
        CBlob *b = &d->reg[k];
        double x0 = d->bx0 + b->xmin - 0.5, y0 = d->by0 + b->ymin - 0.5, x1 = d->bx0 + b->xmax + 0.5, y1 = d->by0 + b->ymax + 0.5;
        if (pt->yDrawBoundingBox) {
            vsOvlLine(img, x0, y0, x1, y0, c);
            vsOvlLine(img, x1, y0, x1, y1, c);
            vsOvlLine(img, x1, y1, x0, y1, c);
            vsOvlLine(img, x0, y1, x0, y0, c);
        }
        if (pt->yDrawCentroid)
            vsOvlCross(img, b->sx / b->area, b->sy / b->area, 3, c);
        if (pt->yDrawBoundary)
            for (int y = b->ymin; y <= b->ymax; y++)
                for (int x = b->xmin; x <= b->xmax; x++) {
                    const int32_t *l = d->label + (size_t)y * d->W + x;
                    if (*l == k && (x == 0 || y == 0 || x == d->W - 1 || y == d->H - 1 || l[-1] != k || l[1] != k ||
                                    l[-d->W] != k || l[d->W] != k))
                        vsOvlPoint(img, d->bx0 + x, d->by0 + y, c);
                }
    }
    vsImgModified(img);
}

VS_API int32_t vsConnectivity(VsStConnectivityEnviron *pt)
{
    if (!pt)
        return -1;
    freeData(pt->ptBlobs);
    pt->ptBlobs = NULL;
    pt->iCurrentBlob = -1;
    pt->iNumTopLevelBlobs = pt->iNumTotalBlobs = pt->yBlobDiscarded = 0;
    VsImg *img = vsImg(pt->oCamImage);
    if (!img)
        return pt->iResultFlags = CONN_INVALID_PARAMETER, -1;
    if (pt->iMaxBlobs < 1 || pt->iMaxActiveBlobs < 1 || pt->iMaxRunLengths < 1)
        return pt->iResultFlags = CONN_INVALID_PARAMETER, -1;
    if (!pt->yGrayscaleInput && (pt->sBitPlane < 0 || pt->sBitPlane > 7))
        return pt->iResultFlags = CONN_INVALID_BITPLANE, -1;
    ConnData *d = calloc(1, sizeof *d);
    if (!d)
        return pt->iResultFlags = CONN_ALLOC_ENV_FAILED, -1;
    uint32_t warn = 0, fl = label(pt, img, d, &warn);
    if (fl) {
        freeData(d);
        return pt->iResultFlags = fl | warn, -1;
    }
    buildList(pt, d);
    pt->ptBlobs = d;
    drawBlobs(pt, img, d);
    pt->iResultFlags = warn;
    return 0;
}

static CBlob *current(VsStConnectivityEnviron *pt, ConnData **pd)
{
    ConnData *d = pt->ptBlobs;
    *pd = d;
    if (!d || pt->iCurrentBlob < 0 || pt->iCurrentBlob >= d->nlist) {
        pt->iResultFlags = CONN_NO_CURRENT_BLOB;
        return NULL;
    }
    return &d->reg[d->list[pt->iCurrentBlob]];
}

VS_API int32_t vsFindConnectivityBlob(VsStConnectivityEnviron *pt, int32_t iRelation)
{
    if (!pt)
        return -1;
    ConnData *d = pt->ptBlobs;
    int pos = -1;
    CBlob *b = NULL;
    if (d && pt->iCurrentBlob >= 0 && pt->iCurrentBlob < d->nlist)
        b = &d->reg[d->list[pt->iCurrentBlob]];
    switch (iRelation) {
    case CONN_FIRST_BLOB: pos = d && d->nlist ? 0 : -1; break;
    case CONN_NEXT_BLOB: pos = b && pt->iCurrentBlob + 1 < d->nlist ? pt->iCurrentBlob + 1 : -1; break;
    case CONN_CHILD_BLOB: pos = b && b->firstChild >= 0 ? d->reg[b->firstChild].pos : -1; break;
    case CONN_PARENT_BLOB: pos = b && b->parent >= 0 ? d->reg[b->parent].pos : -1; break;
    default: return pt->iResultFlags = CONN_INVALID_PARAMETER, -1;
    }
    if (pos < 0)
        return pt->iResultFlags = CONN_NO_CURRENT_BLOB, -1;
    pt->iCurrentBlob = pos;
    pt->iResultFlags = 0;
    return 0;
}

VS_API int32_t vsFindConnectivityBlobAtLoc(VsStConnectivityEnviron *pt, double dXLoc, double dYLoc)
{
    if (!pt)
        return -1;
    ConnData *d = pt->ptBlobs;
    double inv[9], px, py;
    if (!d || !vsInvert3(d->H2W, inv))
        return pt->iResultFlags = CONN_NO_CURRENT_BLOB, -1;
    vsApplyH(inv, dXLoc, dYLoc, &px, &py);
    int x = pxNearest(px) - d->bx0, y = pxNearest(py) - d->by0, k;
    if (x < 0 || y < 0 || x >= d->W || y >= d->H || (k = d->label[(size_t)y * d->W + x]) < 0 || !d->reg[k].kept)
        return pt->iResultFlags = CONN_NO_CURRENT_BLOB, -1;
    pt->iCurrentBlob = d->reg[k].pos;
    pt->iResultFlags = 0;
    return 0;
}

/* A feature of the current blob; *ok = 0 when the feature is not one the stand-in keeps. */
static double feature(VsStConnectivityEnviron *pt, int32_t f, int *ok)
{
    ConnData *d;
    CBlob *b = current(pt, &d);
    *ok = 1;
    if (!b)
        return 0;
    double lin = sqrt(d->areaScale), wx, wy, wx1, wy1;
    pt->iResultFlags = 0;
    switch (f) {
    case CONN_BLOB_INDEX: return pt->iCurrentBlob;
    case CONN_CLIPPED_BY_BORDER: return b->clipped;
    case CONN_COLOR: return b->color;
    case CONN_WIDTH: return (b->xmax - b->xmin + 1) * lin;
    case CONN_LENGTH: return (b->ymax - b->ymin + 1) * lin;
    case CONN_BLOB_AREA: return b->area * d->areaScale;
    case CONN_HOLE_COUNT: return b->color ? b->nchildren : 0;
    case CONN_HOLE_AREA: return b->color ? b->childArea : 0;
    case CONN_BOX_AREA: return (b->xmax - b->xmin + 1) * (b->ymax - b->ymin + 1) * d->areaScale;
    case CONN_HAS_PARENT: return b->parent >= 0;
    case CONN_HAS_SIBLING: return b->nextSibling >= 0 || (b->parent >= 0 ? d->reg[b->parent].firstChild != d->list[pt->iCurrentBlob]
                                                                           : pt->iCurrentBlob != 0);
    case CONN_SUM_X: return b->sx;
    case CONN_SUM_Y: return b->sy;
    case CONN_SUM_XX: return b->sxx;
    case CONN_SUM_YY: return b->syy;
    case CONN_SUM_XY: return b->sxy;
    case CONN_X_CENTROID: case CONN_Y_CENTROID:
        vsApplyH(d->H2W, b->sx / b->area, b->sy / b->area, &wx, &wy);
        return f == CONN_X_CENTROID ? wx : wy;
    case CONN_X_MIN: case CONN_Y_MIN: case CONN_X_MAX: case CONN_Y_MAX:
        vsApplyH(d->H2W, d->bx0 + b->xmin, d->by0 + b->ymin, &wx, &wy);
        vsApplyH(d->H2W, d->bx0 + b->xmax, d->by0 + b->ymax, &wx1, &wy1);
        return f == CONN_X_MIN ? fmin(wx, wx1) : f == CONN_Y_MIN ? fmin(wy, wy1) : f == CONN_X_MAX ? fmax(wx, wx1) : fmax(wy, wy1);
    default:
        *ok = 0;
        pt->iResultFlags = CONN_INVALID_PARAMETER;
        return 0;
    }
}

VS_API double vsGetConnectivityDoubleFeature(VsStConnectivityEnviron *pt, int32_t iFeature)
{
    int ok;
    return pt ? feature(pt, iFeature, &ok) : 0;
}

VS_API int32_t vsGetConnectivityLongFeature(VsStConnectivityEnviron *pt, int32_t iFeature)
{
    int ok;
    return pt ? (int32_t)floor(feature(pt, iFeature, &ok) + 0.5) : 0;
}

VS_API int32_t vsGetConnectivityBlobImageBorder(VsStConnectivityEnviron *pt, int32_t eSide, uint8_t *pbData, int32_t iDataLen,
                                                int32_t *piRange)
{
    if (!pt)
        return -1;
    ConnData *d;
    CBlob *b = current(pt, &d);
    if (!b)
        return -1;
    if (eSide < CONN_IMAGE_TOP || eSide > CONN_IMAGE_LEFT || !pbData)
        return pt->iResultFlags = CONN_INVALID_PARAMETER, -1;
    int k = d->list[pt->iCurrentBlob], rows = eSide == CONN_IMAGE_RIGHT || eSide == CONN_IMAGE_LEFT;
    int first = rows ? b->ymin : b->xmin, lastIdx = rows ? b->ymax : b->xmax, n = 0;
    /* per row (column) of the bounding box: pixels from the box side to the blob's outermost pixel */
    for (int i = first; i <= lastIdx && n < iDataLen; i++, n++) {
        int dist = 255;
        int len = rows ? b->xmax - b->xmin + 1 : b->ymax - b->ymin + 1;
        for (int s = 0; s < len && s < 255; s++) {
            int x, y;
            switch (eSide) {
            case CONN_IMAGE_RIGHT: x = b->xmax - s, y = i; break;
            case CONN_IMAGE_LEFT: x = b->xmin + s, y = i; break;
            case CONN_IMAGE_TOP: x = i, y = b->ymin + s; break;
            default: x = i, y = b->ymax - s; break;
            }
            if (d->label[(size_t)y * d->W + x] == k) {
                dist = s;
                break;
            }
        }
        pbData[n] = (uint8_t)dist;
    }
    if (piRange) {
        piRange[0] = first + (rows ? d->by0 : d->bx0);
        piRange[1] = lastIdx + (rows ? d->by0 : d->bx0);
    }
    pt->iResultFlags = 0;
    return n;
}

VS_API int32_t vsGetConnectivityBorderChain(VsStConnectivityEnviron *pt, int32_t *piChain, int32_t iChainLen, double *pdStart)
{
    if (!pt)
        return -1;
    ConnData *d;
    CBlob *b = current(pt, &d);
    if (!b)
        return -1;
    if (!piChain || iChainLen < 0)
        return pt->iResultFlags = CONN_INVALID_PARAMETER, -1;
    int k = d->list[pt->iCurrentBlob], eight = b->color;
    int sx = b->fx, sy = b->ymin;   /* top-left corner of the blob's first pixel (vertex coords) */
    if (pdStart) {
        pdStart[0] = d->bx0 + sx - 0.5;
        pdStart[1] = d->by0 + sy - 0.5;
    }
    /* crack following with the blob on the right: 1 right, 2 down, 3 left, 4 up */
    static const int DX[5] = {0, 1, 0, -1, 0}, DY[5] = {0, 0, 1, 0, -1};
#define IN(px, py) ((px) >= 0 && (py) >= 0 && (px) < d->W && (py) < d->H && d->label[(size_t)(py) * d->W + (px)] == k)
    int x = sx + 1, y = sy, dir = 1, n = 0;
    if (n < iChainLen)
        piChain[n] = 1;
    n++;
    for (long guard = 4L * d->W * d->H + 8; guard > 0; guard--) {
        int dx = DX[dir], dy = DY[dir], nx = -dy, ny = dx;    /* (nx, ny): the right-hand side */
        /* the pixels ahead on the left and on the right of vertex (x, y) */
        double alx = x + 0.5 * dx - 0.5 * nx, aly = y + 0.5 * dy - 0.5 * ny;
        double arx = x + 0.5 * dx + 0.5 * nx, ary = y + 0.5 * dy + 0.5 * ny;
        int al = IN((int)floor(alx), (int)floor(aly)), ar = IN((int)floor(arx), (int)floor(ary));
        int left = dir == 1 ? 4 : dir - 1, right = dir == 4 ? 1 : dir + 1;
        if (eight ? al : (al && ar))
            dir = left;
        else if (!ar)
            dir = right;
        if (x == sx && y == sy && dir == 1)
            break;
        if (n < iChainLen)
            piChain[n] = dir;
        n++;
        x += DX[dir];
        y += DY[dir];
    }
#undef IN
    pt->iResultFlags = 0;
    return n < iChainLen ? n : iChainLen;
}

void vsDisposeConnectivityEnviron(void *p)
{
    VsStConnectivityEnviron *pt = p;
    freeData(pt->ptBlobs);
    pt->ptBlobs = NULL;
}
