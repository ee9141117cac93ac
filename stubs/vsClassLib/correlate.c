/*
 * correlate.c - STAND-IN for the native vision library: correlation templates (2-D and 1-D) and Correlate.
 *
 * A template is the trained rect's pixels, copied.  Correlate searches the search rect for it by
 * normalised cross-correlation (translation only, no rotation or scale), coarse to fine: every
 * position on the coarsest level of an image pyramid (2x2 averages; 1-D: pairs along the row), the
 * best local peaks refined level by level in a small window, then a parabolic sub-pixel step.  The
 * score is the correlation coefficient (0..1) and gain/offset are the linear fit image = gain *
 * template + offset at the match.  The template file is a small binary of the stand-in's own design.
 */
#include "pixtools.h"
#include <stdio.h>

enum {
    CTEMPLATE_INVALID_CAM_IMAGE = 1, CTEMPLATE_ALLOC_FAILED = 2, CTEMPLATE_INVALID_DEPTH = 4,
    CTEMPLATE_TOOL_OUTSIDE_IMAGE = 8, CTEMPLATE_UNIFORM_TEMPLATE = 16, CTEMPLATE_TOO_SMALL_2D = 32,
    CTEMPLATE_TOO_SMALL_1D = 64, CTEMPLATE_INVALID_TEMPLATE = 512, CTEMPLATE_OPEN_FAILED = 1024,
    CTEMPLATE_IO_FAILED = 2048, CTEMPLATE_INVALID_TEMPLATE_FILE = 8192, CTEMPLATE_OFF_AXIS_ANGLE = 65536,
    CTEMPLATE_TOOL_CLIPPED_BY_IMAGE = 131072
};
enum {
    CORRELATE_INVALID_CAM_IMAGE = 1, CORRELATE_INVALID_TEMPLATE = 2, CORRELATE_ALLOC_FAILED = 4,
    CORRELATE_INVALID_OBJECT = 32, CORRELATE_INVALID_DEPTH = 256, CORRELATE_TOOL_OUTSIDE_IMAGE = 1024,
    CORRELATE_INVALID_MINSCORE = 2048, CORRELATE_OFF_AXIS_ANGLE = 65536, CORRELATE_TOOL_CLIPPED_BY_IMAGE = 131072
};
#define VS_MAX_DEPTH 8
static const char kMagic[8] = {'V', 'S', 'C', 'T', 'M', 'P', 'L', '1'};

static int offAxis(double angle) { return fabs(remainder(angle, 360.0)) > 1e-9; }

static int createTemplate(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iDepth, VsStCTemplate *pt, int oneD)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_CTEMPLATE;
    pt->oCamImage = oCamImage;
    pt->iDepth = iDepth;
    pt->y1D = oneD;
    if (ptToolRect)
        pt->tToolRect = *ptToolRect;
    pt->dUserCenter[0] = pt->tToolRect.dCenter[0];
    pt->dUserCenter[1] = pt->tToolRect.dCenter[1];
    VsImg *img = vsImg(oCamImage);
    uint32_t fl = 0;
    if (!img)
        return pt->iResultFlags = CTEMPLATE_INVALID_CAM_IMAGE, -1;
    if (iDepth < 1 || iDepth > VS_MAX_DEPTH)
        return pt->iResultFlags = CTEMPLATE_INVALID_DEPTH, -1;
    VsPixRect pr;
    PxArea a;
    vsToolRectToPix(img, &pt->tToolRect, &pr);
    int W = (int)floor(pr.w + 0.5), H = oneD ? 1 : (int)floor(pr.h + 0.5);
    if (W < 3 || H < (oneD ? 1 : 3))
        return pt->iResultFlags = oneD ? CTEMPLATE_TOO_SMALL_1D : CTEMPLATE_TOO_SMALL_2D, -1;
    if (pxArea(img, &pr, &a) < 0)
        return pt->iResultFlags = CTEMPLATE_TOOL_OUTSIDE_IMAGE, -1;
    if (a.clipped)
        fl |= CTEMPLATE_TOOL_CLIPPED_BY_IMAGE;
    if (offAxis(pt->tToolRect.dAngle))
        fl |= CTEMPLATE_OFF_AXIS_ANGLE;
    if (!(pt->pbPixels = malloc((size_t)W * H)))
        return pt->iResultFlags = fl | CTEMPLATE_ALLOC_FAILED, -1;
    int mn = 255, mx = 0;
    double sx = 0, sy = 0;
    for (int j = 0; j < H; j++)
        for (int i = 0; i < W; i++) {
            double x, y;
            vsPixRectPoint(&pr, -pr.w / 2 + (i + 0.5) * pr.w / W, oneD ? 0 : -pr.h / 2 + (j + 0.5) * pr.h / H, &x, &y);
            int xi = pxNearest(x), yi = pxNearest(y), v = 0;
            sx += xi, sy += yi;
            if (xi >= 0 && yi >= 0 && xi < img->iWidth && yi < img->iHeight)
                v = *vsPix(img, xi, yi);
            pt->pbPixels[(size_t)j * W + i] = (uint8_t)v;
            if (v < mn) mn = v;
            if (v > mx) mx = v;
        }
    pt->iWidth = W;
    pt->iHeight = H;
    pt->iTemplateSizeInPixels = W * H;
    /* tPixelRect: the pixels taken (their centre can sit half a pixel off the rect's centre) */
    pt->tPixelRect = (VsStToolRect){{sx / ((double)W * H), sy / ((double)W * H)}, pr.dAngle, W, H};
    /* pyramid levels the template keeps at least 4 pixels across */
    int L = 1;
    while (L < iDepth && (W >> L) >= 4 && (oneD || (H >> L) >= 4))
        L++;
    pt->iBuiltDepth = L;
    if (mn == mx)
        fl |= CTEMPLATE_UNIFORM_TEMPLATE;
    pt->iResultFlags = fl;
    return pxFail(fl);
}

VS_API int32_t vsCreate2DTemplate(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iDepth, int32_t iFlags,
                                  VsStCTemplate *pt)
{
    (void)iFlags;                       /* template options: the stand-in's templates have none */
    return createTemplate(oCamImage, ptToolRect, iDepth, pt, 0);
}

VS_API int32_t vsCreate1DTemplate(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iDepth, int32_t iFlags,
                                  VsStCTemplate *pt)
{
    (void)iFlags;
    return createTemplate(oCamImage, ptToolRect, iDepth, pt, 1);
}

/* File: magic, then int32 y1D, width, height, depth, built depth; doubles of the tool rect, pixel rect and
 * user centre; then width * height pixels. */
typedef struct TplHeader {
    char magic[8];
    int32_t y1D, iWidth, iHeight, iDepth, iBuiltDepth, iPad;
    VsStToolRect tToolRect, tPixelRect;
    double dUserCenter[2];
} TplHeader;

VS_API int32_t vsSaveTemplate(VsStCTemplate *pt, const char *pcFileName)
{
    if (!pt)
        return -1;
    if (pt->iStructType != VS_ST_CTEMPLATE || !pt->pbPixels || pt->iWidth < 1 || pt->iHeight < 1)
        return pt->iResultFlags = CTEMPLATE_INVALID_TEMPLATE, -1;
    FILE *f = pcFileName ? fopen(pcFileName, "wb") : NULL;
    if (!f)
        return pt->iResultFlags = CTEMPLATE_OPEN_FAILED, -1;
    TplHeader h;
    memset(&h, 0, sizeof h);
    memcpy(h.magic, kMagic, sizeof kMagic);
    h.y1D = pt->y1D;
    h.iWidth = pt->iWidth;
    h.iHeight = pt->iHeight;
    h.iDepth = pt->iDepth;
    h.iBuiltDepth = pt->iBuiltDepth;
    h.tToolRect = pt->tToolRect;
    h.tPixelRect = pt->tPixelRect;
    h.dUserCenter[0] = pt->dUserCenter[0];
    h.dUserCenter[1] = pt->dUserCenter[1];
    size_t n = (size_t)pt->iWidth * pt->iHeight;
    int ok = fwrite(&h, sizeof h, 1, f) == 1 && fwrite(pt->pbPixels, 1, n, f) == n;
    ok = (fclose(f) == 0) && ok;
    pt->iResultFlags = ok ? 0 : CTEMPLATE_IO_FAILED;
    return ok ? 0 : -1;
}

VS_API int32_t vsLoadTemplate(int64_t lHandle, const char *pcFileName, int32_t iArg2, int32_t iArg3, int32_t iArg4,
                              int32_t yReUseTemplate, VsStCTemplate *pt)
{
    (void)iArg3, (void)iArg4, (void)yReUseTemplate;   /* iArg2 != 0: a 1-D template; the struct is always reused */
    if (!pt)
        return -1;
    if (pt->iStructType != VS_ST_CTEMPLATE) {
        memset(pt, 0, sizeof *pt);
        pt->iStructType = VS_ST_CTEMPLATE;
    }
    FILE *f = pcFileName ? fopen(pcFileName, "rb") : NULL;
    if (!f)
        return pt->iResultFlags = CTEMPLATE_OPEN_FAILED, -1;
    TplHeader h;
    uint8_t *px = NULL;
    int ok = fread(&h, sizeof h, 1, f) == 1 && !memcmp(h.magic, kMagic, sizeof kMagic) && h.y1D == (iArg2 != 0) &&
             h.iWidth > 0 && h.iHeight > 0 && h.iWidth <= 65536 && h.iHeight <= 65536 &&
             (int64_t)h.iWidth * h.iHeight <= (1 << 26) && h.iBuiltDepth >= 1 && h.iBuiltDepth <= VS_MAX_DEPTH;
    if (ok) {
        size_t n = (size_t)h.iWidth * h.iHeight;
        ok = (px = malloc(n)) != NULL && fread(px, 1, n, f) == n;
    }
    fclose(f);
    if (!ok) {
        free(px);
        return pt->iResultFlags = CTEMPLATE_INVALID_TEMPLATE_FILE, -1;
    }
    free(pt->pbPixels);
    pt->pbPixels = px;
    if (lHandle)
        pt->oCamImage = lHandle;
    pt->y1D = h.y1D;
    pt->iWidth = h.iWidth;
    pt->iHeight = h.iHeight;
    pt->iTemplateSizeInPixels = h.iWidth * h.iHeight;
    pt->iDepth = h.iDepth;
    pt->iBuiltDepth = h.iBuiltDepth;
    pt->tToolRect = h.tToolRect;
    pt->tPixelRect = h.tPixelRect;
    pt->dUserCenter[0] = h.dUserCenter[0];
    pt->dUserCenter[1] = h.dUserCenter[1];
    pt->iResultFlags = 0;
    return 0;
}

void vsDisposeCTemplate(void *p)
{
    VsStCTemplate *pt = p;
    free(pt->pbPixels);
    pt->pbPixels = NULL;
}

/* ------------------------------------------------------------------ Correlate */

static int templateOk(const VsStCTemplate *t)
{
    return t && t->iStructType == VS_ST_CTEMPLATE && t->pbPixels && t->iWidth > 0 && t->iHeight > 0;
}

VS_API int32_t vsCreateCorrelate(vsHandle oCamImage, const VsStToolRect *ptToolRect, VsStCTemplate *ptTemplate, VsStCorrelate *pt)
{
    if (!pt)
        return -1;
    memset(pt, 0, sizeof *pt);
    pt->iStructType = VS_ST_CORRELATE;
    pt->oCamImage = oCamImage;
    pt->ptTemplate = ptTemplate;
    if (ptToolRect)
        pt->tToolRect = *ptToolRect;
    pt->iMaxResultPoints = 1;
    pt->ySortResultPoints = -1;
    pt->dLoResMinScore = 0.4;
    pt->dHiResMinScore = 0.6;
    pt->ptCPoint = calloc(1, sizeof(VsStCPoint));
    if (templateOk(ptTemplate)) {
        pt->iDepth = ptTemplate->iBuiltDepth;
        pt->y1D = ptTemplate->y1D;
    } else {
        pt->iDepth = 1;
        pt->iResultFlags |= CORRELATE_INVALID_TEMPLATE;
    }
    if (!vsImg(oCamImage))
        pt->iResultFlags |= CORRELATE_INVALID_CAM_IMAGE;
    if (!pt->ptCPoint)
        pt->iResultFlags |= CORRELATE_ALLOC_FAILED;
    return pt->iResultFlags ? -1 : 0;
}

/* One pyramid level of the search region or of the template, with running sums for the region. */
typedef struct Level {
    int w, h;
    float *p;
    double *S, *S2;                     /* (w + 1) * (h + 1) integrals of p and p * p (search levels) */
    double norm;                        /* template levels: sqrt(sum (t - mean)^2) */
} Level;

static void freeLevels(Level *lv, int n)
{
    for (int k = 0; k < n; k++) {
        free(lv[k].p);
        free(lv[k].S);
        free(lv[k].S2);
    }
}

/* Halves level a into b (2x2 averages; pairs along x only when oneD). */
static int reduce(const Level *a, Level *b, int oneD)
{
    int fy = oneD ? 1 : 2;
    b->w = a->w / 2;
    b->h = a->h / fy;
    if (b->w < 1 || b->h < 1 || !(b->p = malloc(sizeof(float) * b->w * b->h)))
        return -1;
    for (int y = 0; y < b->h; y++)
        for (int x = 0; x < b->w; x++) {
            const float *r = a->p + (size_t)y * fy * a->w + 2 * x;
            b->p[(size_t)y * b->w + x] = oneD ? (r[0] + r[1]) / 2 : (r[0] + r[1] + r[a->w] + r[a->w + 1]) / 4;
        }
    return 0;
}

static int integrals(Level *l)
{
    size_t n = (size_t)(l->w + 1) * (l->h + 1);
    if (!(l->S = calloc(n, sizeof(double))) || !(l->S2 = calloc(n, sizeof(double))))
        return -1;
    for (int y = 0; y < l->h; y++) {
        double r = 0, r2 = 0;
        for (int x = 0; x < l->w; x++) {
            double v = l->p[(size_t)y * l->w + x];
            r += v, r2 += v * v;
            l->S[(size_t)(y + 1) * (l->w + 1) + x + 1] = l->S[(size_t)y * (l->w + 1) + x + 1] + r;
            l->S2[(size_t)(y + 1) * (l->w + 1) + x + 1] = l->S2[(size_t)y * (l->w + 1) + x + 1] + r2;
        }
    }
    return 0;
}

/* Centres the template level on its mean; returns its norm (0 when uniform). */
static double centre(Level *t)
{
    double m = 0, s = 0;
    int n = t->w * t->h;
    for (int i = 0; i < n; i++)
        m += t->p[i];
    m /= n;
    for (int i = 0; i < n; i++)
        t->p[i] -= (float)m, s += (double)t->p[i] * t->p[i];
    return t->norm = sqrt(s);
}

/* Correlation coefficient of the (centred) template at (x, y) of the search level; gain/offset of the fit. */
static double ncc(const Level *I, const Level *T, double tmean, int x, int y, double *gain, double *offset)
{
    int n = T->w * T->h, W1 = I->w + 1;
    size_t a = (size_t)y * W1 + x, b = a + T->w, c = a + (size_t)T->h * W1, d = c + T->w;
    double S = I->S[d] - I->S[b] - I->S[c] + I->S[a], S2 = I->S2[d] - I->S2[b] - I->S2[c] + I->S2[a];
    double var = S2 - S * S / n;
    double cov = 0;
    for (int j = 0; j < T->h; j++) {
        const float *ip = I->p + (size_t)(y + j) * I->w + x, *tp = T->p + (size_t)j * T->w;
        float acc = 0;
        for (int i = 0; i < T->w; i++)
            acc += tp[i] * ip[i];
        cov += acc;
    }
    if (gain) {
        *gain = T->norm > 0 ? cov / (T->norm * T->norm) : 0;
        *offset = (S - *gain * tmean * n) / n;
    }
    if (var <= 1e-6 * n || T->norm <= 0)
        return 0;
    return cov / (T->norm * sqrt(var));
}

typedef struct Cand { int x, y; double score; } Cand;

static int byScore(const void *a, const void *b)
{
    double d = ((const Cand *)b)->score - ((const Cand *)a)->score;
    return d > 0 ? 1 : d < 0 ? -1 : 0;
}

VS_API int32_t vsCorrelate(VsStCorrelate *pt)
{
    if (!pt)
        return -1;
    double t0 = pxMsNow();
    VsImg *img = vsImg(pt->oCamImage);
    VsStCTemplate *tp = pt->ptTemplate;
    uint32_t fl = 0;
    pt->iNumResultPoints = 0;
    if (!img)
        return pt->iResultFlags = CORRELATE_INVALID_CAM_IMAGE, -1;
    if (!templateOk(tp))
        return pt->iResultFlags = CORRELATE_INVALID_TEMPLATE, -1;
    int oneD = tp->y1D != 0;
    if (pt->iMaxResultPoints < 1 || pt->iMaxResultPoints > 10000)
        return pt->iResultFlags = CORRELATE_INVALID_OBJECT, -1;
    if (!(pt->dHiResMinScore >= 0 && pt->dHiResMinScore <= 1 && pt->dLoResMinScore >= 0 && pt->dLoResMinScore <= 1))
        return pt->iResultFlags = oneD ? CORRELATE_INVALID_OBJECT : CORRELATE_INVALID_MINSCORE, -1;
    if (pt->iDepth < 1 || pt->iDepth > VS_MAX_DEPTH)
        return pt->iResultFlags = CORRELATE_INVALID_DEPTH, -1;
    VsStCPoint *cp = realloc(pt->ptCPoint, sizeof(VsStCPoint) * pt->iMaxResultPoints);
    if (!cp)
        return pt->iResultFlags = CORRELATE_ALLOC_FAILED, -1;
    pt->ptCPoint = cp;
    memset(cp, 0, sizeof(VsStCPoint) * pt->iMaxResultPoints);
    VsPixRect pr;
    PxArea a;
    vsToolRectToPix(img, &pt->tToolRect, &pr);
    if (pxArea(img, &pr, &a) < 0)
        return pt->iResultFlags = CORRELATE_TOOL_OUTSIDE_IMAGE, -1;
    if (a.clipped)
        fl |= CORRELATE_TOOL_CLIPPED_BY_IMAGE;
    if (offAxis(pt->tToolRect.dAngle))
        fl |= oneD ? CORRELATE_TOOL_CLIPPED_BY_IMAGE : CORRELATE_OFF_AXIS_ANGLE;
    int W = a.x1 - a.x0 + 1, H = a.y1 - a.y0 + 1, tw = tp->iWidth, th = tp->iHeight;
    if (W < tw || H < th)
        return pt->iResultFlags = fl | CORRELATE_TOOL_OUTSIDE_IMAGE, -1;

    /* pyramids of the search region and of the template */
    Level I[VS_MAX_DEPTH], T[VS_MAX_DEPTH];
    double tmean[VS_MAX_DEPTH];
    memset(I, 0, sizeof I);
    memset(T, 0, sizeof T);
    int L = pt->iDepth < tp->iBuiltDepth ? pt->iDepth : tp->iBuiltDepth, built = 0, err = 0;
    I[0].w = W, I[0].h = H, T[0].w = tw, T[0].h = th;
    I[0].p = malloc(sizeof(float) * W * H);
    T[0].p = malloc(sizeof(float) * tw * th);
    if (I[0].p && T[0].p) {
        for (int y = 0; y < H; y++)
            for (int x = 0; x < W; x++)
                I[0].p[(size_t)y * W + x] = *vsPix(img, a.x0 + x, a.y0 + y);
        for (int i = 0; i < tw * th; i++)
            T[0].p[i] = tp->pbPixels[i];
        built = 1;
        while (built < L && reduce(&I[built - 1], &I[built], oneD) == 0 && reduce(&T[built - 1], &T[built], oneD) == 0 &&
               I[built].w >= T[built].w && I[built].h >= T[built].h)
            built++;
        for (int k = 0; k < built && !err; k++) {
            double m = 0;
            for (int i = 0; i < T[k].w * T[k].h; i++)
                m += T[k].p[i];
            tmean[k] = m / (T[k].w * T[k].h);
            if (centre(&T[k]) <= 0 && k > 0) {
                built = k;                  /* a level where the template turns flat is not used */
                break;
            }
            err = integrals(&I[k]);
        }
    }
    if (!built || err) {
        freeLevels(I, VS_MAX_DEPTH);
        freeLevels(T, VS_MAX_DEPTH);
        return pt->iResultFlags = fl | CORRELATE_ALLOC_FAILED, -1;
    }
    if (T[0].norm <= 0) {
        freeLevels(I, VS_MAX_DEPTH);
        freeLevels(T, VS_MAX_DEPTH);
        return pt->iResultFlags = fl | CORRELATE_INVALID_TEMPLATE, -1;
    }

    /* every position of the coarsest level; its local peaks above the low-resolution score */
    int top = built - 1, nx = I[top].w - T[top].w + 1, ny = I[top].h - T[top].h + 1;
    int maxCand = pt->iMaxResultPoints * 4 + 28, ncand = 0, npeaks = 0;
    double *map = malloc(sizeof(double) * nx * ny);
    Cand *cand = malloc(sizeof(Cand) * (maxCand + 1));
    if (!map || !cand) {
        free(map), free(cand);
        freeLevels(I, VS_MAX_DEPTH);
        freeLevels(T, VS_MAX_DEPTH);
        return pt->iResultFlags = fl | CORRELATE_ALLOC_FAILED, -1;
    }
    for (int y = 0; y < ny; y++)
        for (int x = 0; x < nx; x++)
            map[(size_t)y * nx + x] = ncc(&I[top], &T[top], tmean[top], x, y, NULL, NULL);
    for (int y = 0; y < ny; y++)
        for (int x = 0; x < nx; x++) {
            double s = map[(size_t)y * nx + x];
            if (s < pt->dLoResMinScore)
                continue;
            int peak = 1;
            for (int j = -1; j <= 1 && peak; j++)
                for (int i = -1; i <= 1 && peak; i++) {
                    int xx = x + i, yy = y + j;
                    if ((i || j) && xx >= 0 && yy >= 0 && xx < nx && yy < ny) {
                        double o = map[(size_t)yy * nx + xx];
                        peak = o < s || (o == s && (j > 0 || (j == 0 && i > 0)));
                    }
                }
            if (!peak)
                continue;
            npeaks++;
            /* keep the best maxCand peaks, best first */
            int k = ncand;
            if (ncand < maxCand)
                ncand++;
            else if (cand[--k].score >= s)
                continue;
            cand[k] = (Cand){x, y, s};
            for (; k > 0 && cand[k - 1].score < cand[k].score; k--) {
                Cand tmp = cand[k];
                cand[k] = cand[k - 1];
                cand[k - 1] = tmp;
            }
        }
    free(map);

    /* refine each peak down the pyramid in a +-2 window */
    for (int c = 0; c < ncand; c++) {
        for (int k = top - 1; k >= 0; k--) {
            int cx = cand[c].x * 2, cy = oneD ? cand[c].y : cand[c].y * 2, bx = cx, by = cy;
            int mx = I[k].w - T[k].w, my = I[k].h - T[k].h;
            double best = -2;
            for (int j = -2; j <= 2; j++)
                for (int i = -2; i <= 2; i++) {
                    int x = cx + i, y = cy + j;
                    if (x < 0 || y < 0 || x > mx || y > my)
                        continue;
                    double s = ncc(&I[k], &T[k], tmean[k], x, y, NULL, NULL);
                    if (s > best)
                        best = s, bx = x, by = y;
                }
            cand[c] = (Cand){bx, by, best};
        }
    }
    qsort(cand, ncand, sizeof(Cand), byScore);

    /* distinct matches, best first; a match reports where the template's user centre lands */
    double ux, uy;
    vsToWorld(img, tp->tPixelRect.dCenter[0], tp->tPixelRect.dCenter[1], &ux, &uy);
    ux = tp->dUserCenter[0] - ux;
    uy = tp->dUserCenter[1] - uy;
    int nres = 0, mx0 = I[0].w - tw, my0 = I[0].h - th;
    int dc = pxClampI(vsGraphicsColor(pt->eDisplayMode, VS_OVL_GREEN), 0, 255);
    for (int c = 0; c < ncand && nres < pt->iMaxResultPoints; c++) {
        if (cand[c].score < pt->dHiResMinScore)
            break;
        int dup = 0;
        for (int r = 0; r < c && !dup; r++)
            dup = cand[r].score >= pt->dHiResMinScore && abs(cand[r].x - cand[c].x) < (tw + 1) / 2 &&
                  abs(cand[r].y - cand[c].y) < (th + 1) / 2;
        if (dup) {
            cand[c].score = -1;             /* not a match, and no longer blocks others */
            continue;
        }
        int x = cand[c].x, y = cand[c].y;
        double g, o, subx = 0, suby = 0;
        double s = ncc(&I[0], &T[0], tmean[0], x, y, &g, &o);
        if (x > 0 && x < mx0) {
            double l = ncc(&I[0], &T[0], tmean[0], x - 1, y, NULL, NULL), r = ncc(&I[0], &T[0], tmean[0], x + 1, y, NULL, NULL);
            double den = l - 2 * s + r;
            if (den < 0)
                subx = fmax(-0.5, fmin(0.5, (l - r) / (2 * den)));
        }
        if (y > 0 && y < my0) {
            double u = ncc(&I[0], &T[0], tmean[0], x, y - 1, NULL, NULL), dn = ncc(&I[0], &T[0], tmean[0], x, y + 1, NULL, NULL);
            double den = u - 2 * s + dn;
            if (den < 0)
                suby = fmax(-0.5, fmin(0.5, (u - dn) / (2 * den)));
        }
        double px = a.x0 + x + (tw - 1) / 2.0 + subx, py = a.y0 + y + (th - 1) / 2.0 + suby;
        VsStCPoint *p = &pt->ptCPoint[nres++];
        vsToWorld(img, px, py, &p->dLoc[0], &p->dLoc[1]);
        p->dLoc[0] += ux;
        p->dLoc[1] += uy;
        p->dScore = fmax(0, fmin(1, s));
        p->dImageGain = g;
        p->dImageOffset = o;
        if (dc)
            vsOvlCross(img, px, py, 5, dc);
    }
    free(cand);
    freeLevels(I, VS_MAX_DEPTH);
    freeLevels(T, VS_MAX_DEPTH);
    if (dc)
        vsOvlRect(img, &pr, dc);
    pt->iNumResultPoints = nres;
    pt->iMaximumScores = npeaks;
    pt->iBuiltDepth = built;
    pt->y1D = oneD;
    pt->dRecogTime = pxMsNow() - t0;
    pt->iResultFlags = fl;
    return pxFail(fl);
}

void vsDisposeCorrelate(void *p)
{
    VsStCorrelate *pt = p;
    free(pt->ptCPoint);
    pt->ptCPoint = NULL;
}
