/*
 * core.c - STAND-IN for the native vision library: environments, images (grey planes, colour planes, tool graphics
 * overlay, pixel <-> mm transform), coordinate conversions, pixel access and the helpers the tools share.
 */
#include "vsEnv.h"
#include <stdio.h>

static pthread_mutex_t gLock = PTHREAD_MUTEX_INITIALIZER;

/* ------------------------------------------------------------------ registry of live objects */

typedef struct VsRegistry {
    void **items;
    int n, cap;
} VsRegistry;

static VsRegistry gImages, gEnvs;

static void regAdd(VsRegistry *r, void *p)
{
    pthread_mutex_lock(&gLock);
    if (r->n == r->cap) {
        r->cap = r->cap ? 2 * r->cap : 64;
        r->items = realloc(r->items, sizeof(void *) * r->cap);
    }
    r->items[r->n++] = p;
    pthread_mutex_unlock(&gLock);
}

static int regFind(VsRegistry *r, const void *p)
{
    for (int i = r->n - 1; i >= 0; i--)
        if (r->items[i] == p)
            return i;
    return -1;
}

static int regHas(VsRegistry *r, const void *p)
{
    pthread_mutex_lock(&gLock);
    int found = regFind(r, p) >= 0;
    pthread_mutex_unlock(&gLock);
    return found;
}

static int regRemove(VsRegistry *r, const void *p)
{
    pthread_mutex_lock(&gLock);
    int i = regFind(r, p);
    if (i >= 0)
        r->items[i] = r->items[--r->n];
    pthread_mutex_unlock(&gLock);
    return i >= 0;
}

int vsIsImage(const void *p) { return p != NULL && regHas(&gImages, p); }

VsImg *vsImg(vsHandle h)
{
    VsImg *img = (VsImg *)(intptr_t)h;
    return vsIsImage(img) ? img : NULL;
}

VsEnv *vsEnv(vsHandle h)
{
    VsEnv *env = (VsEnv *)(intptr_t)h;
    return (env != NULL && regHas(&gEnvs, env)) ? env : NULL;
}

uint8_t *vsPix(VsImg *img, int x, int y) { return img->pbBuf + (size_t)y * img->iSpan + x; }

void vsImgModified(VsImg *img)
{
    __atomic_add_fetch(&img->iChanges, 1, __ATOMIC_RELAXED);
    if (img->ptColorImage)
        __atomic_add_fetch(&img->ptColorImage->iChanges, 1, __ATOMIC_RELAXED);
}

/* ------------------------------------------------------------------ library and environment */

static int gInitCount;

VS_API int32_t vsInitialize(void)
{
    pthread_mutex_lock(&gLock);
    gInitCount++;
    pthread_mutex_unlock(&gLock);
    return 0;
}

static void disposeEnv(VsEnv *env);

VS_API int32_t vsTerminate(void)
{
    pthread_mutex_lock(&gLock);
    int last = gInitCount > 0 && --gInitCount == 0;
    pthread_mutex_unlock(&gLock);
    if (!last)
        return 0;
    /* the last terminate releases what the program left behind */
    for (;;) {
        pthread_mutex_lock(&gLock);
        VsEnv *env = gEnvs.n ? gEnvs.items[gEnvs.n - 1] : NULL;
        pthread_mutex_unlock(&gLock);
        if (!env)
            break;
        disposeEnv(env);
    }
    return 0;
}

VS_API vsHandle vsCreateVisionEnviron(int32_t eAcquireHardware, const char *pcConfig, uint32_t *piResultFlags)
{
    VsEnv *env = calloc(1, sizeof(VsEnv));
    if (!env) {
        if (piResultFlags)
            *piResultFlags = 0x400; /* ACQUIRE_ALLOCATION_FAILED */
        return 0;
    }
    env->iStructType = VS_ST_ENVIRON;
    pthread_mutex_init(&env->tCamLock, NULL);
    env->tInfo.eAcquireHardware = eAcquireHardware;
    env->tInfo.iDefaultImageSize[0] = 640;
    env->tInfo.iDefaultImageSize[1] = 480;
    env->tInfo.iMaxLiveFrameRate = 10;
    env->tInfo.yDrawGraphics = 1;
    env->tInfo.iHOutputTiles = env->tInfo.iVOutputTiles = 1;
    env->tDisplay.dDisplayGain = 1.0;
    env->tDisplay.iBitPlane = 7;
    env->tDisplay.iLowThreshold = 128;
    env->tDisplay.iHighThreshold = 255;
    for (int i = 0; i < 256; i++)
        env->tDisplay.ucCustomLUT[i] = (uint8_t)i;
    vsDiscoverCameras(env);
    regAdd(&gEnvs, env);
    if (piResultFlags)
        *piResultFlags = 0;
    return (vsHandle)(intptr_t)env;
}

VS_API int32_t vsInqEnvironInfo(vsHandle oVisionEnv, VsStEnvironInfo *ptInfo)
{
    VsEnv *env = vsEnv(oVisionEnv);
    if (!env || !ptInfo)
        return -1;
    pthread_mutex_lock(&env->tCamLock);
    *ptInfo = env->tInfo;
    pthread_mutex_unlock(&env->tCamLock);
    return 0;
}

VS_API int32_t vsSetEnvironInfo(vsHandle oVisionEnv, VsStEnvironInfo *ptInfo)
{
    VsEnv *env = vsEnv(oVisionEnv);
    if (!env || !ptInfo)
        return -1;
    int flags = vsApplyEnvironInfo(env, ptInfo);
    env->iResultFlags = (uint32_t)flags;
    return flags ? -1 : 0;
}

VS_API int32_t vsInqDisplayInfo(vsHandle oVisionEnv, VsStDisplayInfo *ptInfo)
{
    VsEnv *env = vsEnv(oVisionEnv);
    if (!env || !ptInfo)
        return -1;
    *ptInfo = env->tDisplay;
    return 0;
}

VS_API int32_t vsSetDisplayInfo(vsHandle oVisionEnv, VsStDisplayInfo *ptInfo)
{
    VsEnv *env = vsEnv(oVisionEnv);
    if (!env || !ptInfo || ptInfo->eDisplayMode < 0 || ptInfo->eDisplayMode > 5 || ptInfo->iBitPlane < 0 ||
        ptInfo->iBitPlane > 7)
        return -1;
    env->tDisplay = *ptInfo;
    return 0;
}

static __thread int tAttached;

VS_API int32_t vsAttachThread(void)
{
    tAttached++;
    return 0;
}

VS_API int32_t vsDetachThread(int64_t lReserved)
{
    if (tAttached <= 0)
        return -1;
    tAttached--;
    return 0;
}

VS_API int32_t vsImageChanges(vsHandle oVisionEnv, vsHandle oCamImage)
{
    VsImg *img = vsImg(oCamImage);
    if (!img || (oVisionEnv && img->ptEnv != (void *)(intptr_t)oVisionEnv))
        return -1;
    return __atomic_load_n(&img->iChanges, __ATOMIC_RELAXED) & 0x7fffffff;
}

/* ------------------------------------------------------------------ images */

static const double kIdentity[9] = {1, 0, 0, 0, 1, 0, 0, 0, 1};

static VsImg *newImage(VsEnv *env, int w, int h, VsImageState *state)
{
    VsImg *img = calloc(1, sizeof(VsImg));
    if (!img)
        return NULL;
    img->pbBuf = calloc((size_t)w * h, 1);
    if (!img->pbBuf) {
        free(img);
        return NULL;
    }
    img->iStructType = VS_ST_CAMIMAGE;
    img->ptEnv = env;
    img->iWidth = w;
    img->iHeight = h;
    img->iSpan = w;
    img->ptState = state;
    memcpy(img->dPixelToMM, kIdentity, sizeof kIdentity);
    memcpy(img->dMMToPixel, kIdentity, sizeof kIdentity);
    return img;
}

static void freeImage(VsImg *img)
{
    free(img->pbBuf);
    free(img->pbOverlay);
    free(img);
}

VS_API vsHandle vsCreateCamImage(vsHandle oVisionEnv, vsHandle oParent, vsHandle oParent2, int32_t iWidth, int32_t iHeight,
                                 int32_t iBufType, int32_t iPixelSize, int32_t iFlags)
{
    VsEnv *env = vsEnv(oVisionEnv);
    VsImg *parent = vsImg(oParent ? oParent : oParent2);
    if (!env || iWidth <= 0 || iHeight <= 0 || ((oParent || oParent2) && !parent))
        return 0;
    VsImageState *state = calloc(1, sizeof(VsImageState));
    if (!state)
        return 0;
    if (parent) {
        *state = *parent->ptState;      /* a child image shares its parent's camera and calibration settings */
        state->ptLive = NULL;
    } else {
        state->dTimeout = 1.0;
        state->dGain = 1.0;
    }
    VsImg *img = newImage(env, iWidth, iHeight, state);
    if (!img) {
        free(state);
        return 0;
    }
    img->ptParent = parent;
    img->iBufType = iBufType;
    img->iPixelSize = iPixelSize;
    if (parent) {
        memcpy(img->dPixelToMM, parent->dPixelToMM, sizeof img->dPixelToMM);
        memcpy(img->dMMToPixel, parent->dMMToPixel, sizeof img->dMMToPixel);
    }
    /* COLOR_BUFFER (3), ly32OverlayImageBuf (4) and 24-bit pixels (0x30000) make a colour image */
    img->yColorImage = (iBufType == 3 || iBufType == 4 || iPixelSize == 0x30000) ? 1 : 0;
    if (img->yColorImage) {
        VsImg **planes[3] = {&img->ptRed, &img->ptGreen, &img->ptBlue};
        for (int i = 0; i < 3; i++) {
            VsImg *p = newImage(env, iWidth, iHeight, state);
            if (!p) {
                for (int j = 0; j < i; j++)
                    freeImage(*planes[j]);
                freeImage(img);
                free(state);
                return 0;
            }
            p->ptColorImage = img;
            p->iBufType = 1;
            p->iPixelSize = 0x10000;
            memcpy(p->dPixelToMM, img->dPixelToMM, sizeof p->dPixelToMM);
            memcpy(p->dMMToPixel, img->dMMToPixel, sizeof p->dMMToPixel);
            *planes[i] = p;
            regAdd(&gImages, p);
        }
    }
    regAdd(&gImages, img);
    return (vsHandle)(intptr_t)img;
}

static void disposeImage(VsImg *img)
{
    if (!regRemove(&gImages, img))
        return;
    vsStopLive(img);
    VsImg *planes[3] = {img->ptRed, img->ptGreen, img->ptBlue};
    for (int i = 0; i < 3; i++)
        if (planes[i] && regRemove(&gImages, planes[i]))
            freeImage(planes[i]);
    /* children made from this image lose their parent */
    pthread_mutex_lock(&gLock);
    for (int i = 0; i < gImages.n; i++) {
        VsImg *o = gImages.items[i];
        if (o->ptParent == img)
            o->ptParent = NULL;
    }
    pthread_mutex_unlock(&gLock);
    free(img->ptState);
    freeImage(img);
}

static void disposeEnv(VsEnv *env)
{
    if (!regRemove(&gEnvs, env))
        return;
    for (;;) {
        VsImg *victim = NULL;
        pthread_mutex_lock(&gLock);
        for (int i = 0; i < gImages.n && !victim; i++) {
            VsImg *o = gImages.items[i];
            if (o->ptEnv == env && !o->ptColorImage)
                victim = o;
        }
        pthread_mutex_unlock(&gLock);
        if (!victim)
            break;
        disposeImage(victim);
    }
    pthread_mutex_destroy(&env->tCamLock);
    free(env);
}

/* Tools free what their structs point to; each tool file defines its own (weak here, so a tool without
 * allocations needs none). */
#define VS_DISPOSER(T) void vsDispose##T(void *pt) __attribute__((weak));
VS_DISPOSER(LineFitter) VS_DISPOSER(ArcFitter) VS_DISPOSER(EdgeLocator) VS_DISPOSER(Copy) VS_DISPOSER(Threshold)
VS_DISPOSER(Convolve) VS_DISPOSER(EdgeFilter) VS_DISPOSER(BMorph) VS_DISPOSER(GMorph) VS_DISPOSER(Boxcar)
VS_DISPOSER(Arithmetic) VS_DISPOSER(Histogram) VS_DISPOSER(Projection) VS_DISPOSER(PixelCounter)
VS_DISPOSER(PixCntRot) VS_DISPOSER(ClearGrip) VS_DISPOSER(ConnectivityEnviron) VS_DISPOSER(Transform)
VS_DISPOSER(AutoGainOffset) VS_DISPOSER(CTemplate) VS_DISPOSER(Correlate) VS_DISPOSER(FTemplate)
VS_DISPOSER(Finder) VS_DISPOSER(SelfInspectRegion)

VS_API void vsDispose(void *ptObject)
{
    if (!ptObject)
        return;
    if (vsIsImage(ptObject)) {
        VsImg *img = ptObject;
        if (!img->ptColorImage)         /* planes go with their colour image */
            disposeImage(img);
        return;
    }
    if (regHas(&gEnvs, ptObject)) {
        disposeEnv(ptObject);
        return;
    }
    void (*fn)(void *) = NULL;
    switch (*(int32_t *)ptObject) {
    case VS_ST_LINEFITTER: fn = vsDisposeLineFitter; break;
    case VS_ST_ARCFITTER: fn = vsDisposeArcFitter; break;
    case VS_ST_EDGELOCATOR: fn = vsDisposeEdgeLocator; break;
    case VS_ST_COPY: fn = vsDisposeCopy; break;
    case VS_ST_THRESHOLD: fn = vsDisposeThreshold; break;
    case VS_ST_CONVOLVE: fn = vsDisposeConvolve; break;
    case VS_ST_EDGEFILTER: fn = vsDisposeEdgeFilter; break;
    case VS_ST_BMORPH: fn = vsDisposeBMorph; break;
    case VS_ST_GMORPH: fn = vsDisposeGMorph; break;
    case VS_ST_BOXCAR: fn = vsDisposeBoxcar; break;
    case VS_ST_ARITHMETIC: fn = vsDisposeArithmetic; break;
    case VS_ST_HISTOGRAM: fn = vsDisposeHistogram; break;
    case VS_ST_PROJECTION: fn = vsDisposeProjection; break;
    case VS_ST_PIXELCOUNTER: fn = vsDisposePixelCounter; break;
    case VS_ST_PIXCNTROT: fn = vsDisposePixCntRot; break;
    case VS_ST_CLEARGRIP: fn = vsDisposeClearGrip; break;
    case VS_ST_CONNECTIVITY: fn = vsDisposeConnectivityEnviron; break;
    case VS_ST_TRANSFORM: fn = vsDisposeTransform; break;
    case VS_ST_AUTOGAIN: fn = vsDisposeAutoGainOffset; break;
    case VS_ST_CTEMPLATE: fn = vsDisposeCTemplate; break;
    case VS_ST_CORRELATE: fn = vsDisposeCorrelate; break;
    case VS_ST_FTEMPLATE: fn = vsDisposeFTemplate; break;
    case VS_ST_FINDER: fn = vsDisposeFinder; break;
    case VS_ST_SELFINSPECT: fn = vsDisposeSelfInspectRegion; break;
    default: return;
    }
    if (fn)
        fn(ptObject);
    ((int32_t *)ptObject)[0] = 0;       /* a disposed struct is no longer a tool */
}

/* ------------------------------------------------------------------ image information */

static void pixelSizes(const VsImg *img, double *xs, double *ys);

VS_API int32_t vsInqCamImageInfo(vsHandle oCamImage, VsStCamImageInfo *p)
{
    VsImg *img = vsImg(oCamImage);
    if (!img || !p)
        return -1;
    VsImageState *s = img->ptState;
    VsEnv *env = img->ptEnv;
    memset(p, 0, sizeof *p);
    p->sPhysCamNum = (int16_t)s->sPhysCamNum;
    p->yColorImage = img->yColorImage;
    p->dTimeout = s->dTimeout;
    p->yAsyncTriggered = s->yAsyncTriggered;
    p->dExposureTime = s->dExposureTime;
    p->dGain = s->dGain;
    p->dOffset = s->dOffset;
    if (s->sPhysCamNum >= 0 && s->sPhysCamNum < VS_MAX_DS_CAMS) {
        pthread_mutex_lock(&env->tCamLock);
        VsCamState *c = &env->tCam[s->sPhysCamNum];
        p->dGainRed = c->dGainRed;
        p->dGainGreen = c->dGainGreen;
        p->dGainBlue = c->dGainBlue;
        p->yBinX = c->yBinX;
        p->yBinY = c->yBinY;
        pthread_mutex_unlock(&env->tCamLock);
    }
    p->obBuf = (int64_t)(intptr_t)img->pbBuf;
    p->iBufWidth = img->iWidth;
    p->iBufSpan = img->iSpan;
    p->iBufHeight = img->iHeight;
    p->yOriginLL = s->yOriginLL;
    pixelSizes(img, &p->dXPixelSize, &p->dYPixelSize);
    memcpy(p->dPixelToMM, img->dPixelToMM, sizeof p->dPixelToMM);
    memcpy(p->dMMToPixel, img->dMMToPixel, sizeof p->dMMToPixel);
    p->dRmsInMM = s->dRmsInMM;
    p->dRmsInPixels = s->dRmsInPixels;
    p->dMaxErrorMM = s->dMaxErrorMM;
    p->dMaxErrorPixels = s->dMaxErrorPixels;
    p->dTargetAngle = s->dTargetAngle;
    p->dCoordXformOffsetX = img->dCoordXform[0];
    p->dCoordXformOffsetY = img->dCoordXform[1];
    p->dCoordXformAngle = img->dCoordXform[2];
    p->tDisplayRect = s->tDisplayRect;
    p->yDisplayPixelUnits = s->yDisplayPixelUnits;
    p->yDisplayImageFitsWindow = s->yDisplayImageFitsWindow;
    p->yEnableCaptureAOI = s->yEnableCaptureAOI;
    p->tCaptureAOI = s->tCaptureAOI;
    p->iHWTriggerEdgePolarity = s->iHWTriggerEdgePolarity;
    return 0;
}

VS_API int32_t vsSetCamImageInfo(vsHandle oCamImage, VsStCamImageInfo *p)
{
    VsImg *img = vsImg(oCamImage);
    if (!img || !p)
        return -1;
    VsImageState *s = img->ptState;
    VsEnv *env = img->ptEnv;
    if (p->sPhysCamNum < 0 || p->sPhysCamNum >= VS_MAX_DS_CAMS || p->dTimeout < 0) {
        img->iResultFlags = VS_ACQ_INVALID_CAM_IMAGE;
        return -1;
    }
    s->sPhysCamNum = p->sPhysCamNum;
    s->dTimeout = p->dTimeout;
    s->yAsyncTriggered = p->yAsyncTriggered;
    s->dExposureTime = p->dExposureTime;
    s->dGain = p->dGain;
    s->dOffset = p->dOffset;
    pthread_mutex_lock(&env->tCamLock);
    VsCamState *c = &env->tCam[p->sPhysCamNum];
    c->dGainRed = p->dGainRed;
    c->dGainGreen = p->dGainGreen;
    c->dGainBlue = p->dGainBlue;
    c->yBinX = p->yBinX != 0;
    c->yBinY = p->yBinY != 0;
    pthread_mutex_unlock(&env->tCamLock);
    s->yOriginLL = p->yOriginLL;
    s->tDisplayRect = p->tDisplayRect;
    s->yDisplayPixelUnits = p->yDisplayPixelUnits;
    s->yDisplayImageFitsWindow = p->yDisplayImageFitsWindow;
    s->yEnableCaptureAOI = p->yEnableCaptureAOI != 0;
    s->tCaptureAOI = p->tCaptureAOI;
    s->iHWTriggerEdgePolarity = p->iHWTriggerEdgePolarity;
    return 0;
}

/* ------------------------------------------------------------------ coordinates */

void vsApplyH(const double *H, double x, double y, double *ox, double *oy)
{
    double w = H[6] * x + H[7] * y + H[8];
    if (fabs(w) < 1e-12)
        w = 1e-12;
    *ox = (H[0] * x + H[1] * y + H[2]) / w;
    *oy = (H[3] * x + H[4] * y + H[5]) / w;
}

int vsInvert3(const double *m, double *inv)
{
    double a = m[4] * m[8] - m[5] * m[7], b = m[5] * m[6] - m[3] * m[8], c = m[3] * m[7] - m[4] * m[6];
    double det = m[0] * a + m[1] * b + m[2] * c;
    if (fabs(det) < 1e-15)
        return 0;
    double r[9] = {a, m[2] * m[7] - m[1] * m[8], m[1] * m[5] - m[2] * m[4],
                   b, m[0] * m[8] - m[2] * m[6], m[2] * m[3] - m[0] * m[5],
                   c, m[1] * m[6] - m[0] * m[7], m[0] * m[4] - m[1] * m[3]};
    for (int i = 0; i < 9; i++)
        inv[i] = r[i] / det;
    return 1;
}

void vsMul3(const double *a, const double *b, double *out)
{
    double r[9];
    for (int i = 0; i < 3; i++)
        for (int j = 0; j < 3; j++)
            r[3 * i + j] = a[3 * i] * b[j] + a[3 * i + 1] * b[3 + j] + a[3 * i + 2] * b[6 + j];
    memcpy(out, r, sizeof r);
}

void vsToPixel(const VsImg *img, double X, double Y, double *px, double *py) { vsApplyH(img->dMMToPixel, X, Y, px, py); }
void vsToWorld(const VsImg *img, double px, double py, double *X, double *Y) { vsApplyH(img->dPixelToMM, px, py, X, Y); }

/* Jacobian of a projective map at (x, y): j = {dX/dx, dX/dy, dY/dx, dY/dy}. */
static void jacobian(const double *H, double x, double y, double *j)
{
    double w = H[6] * x + H[7] * y + H[8], ox, oy;
    vsApplyH(H, x, y, &ox, &oy);
    if (fabs(w) < 1e-12)
        w = 1e-12;
    j[0] = (H[0] - ox * H[6]) / w;
    j[1] = (H[1] - ox * H[7]) / w;
    j[2] = (H[3] - oy * H[6]) / w;
    j[3] = (H[4] - oy * H[7]) / w;
}

/* Signed scale along each axis: the length of the mapped unit step, with the sign of its own-axis component. */
static void axisScales(const double *H, double x, double y, double *s)
{
    double j[4];
    jacobian(H, x, y, j);
    double lx = hypot(j[0], j[2]), ly = hypot(j[1], j[3]);
    s[0] = j[0] < 0 ? -lx : lx;
    s[1] = j[3] < 0 ? -ly : ly;
}

static void pixelSizes(const VsImg *img, double *xs, double *ys)
{
    double s[2];
    axisScales(img->dPixelToMM, (img->iWidth - 1) * 0.5, (img->iHeight - 1) * 0.5, s);
    *xs = fabs(s[0]);
    *ys = fabs(s[1]);
}

VS_API int32_t vsPixelToMM(vsHandle oCamImage, const double *pdPixel, double *pdMM)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    vsToWorld(img, pdPixel[0], pdPixel[1], &pdMM[0], &pdMM[1]);
    return 0;
}

VS_API int32_t vsMMToPixel(vsHandle oCamImage, const double *pdMM, double *pdPixel)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    vsToPixel(img, pdMM[0], pdMM[1], &pdPixel[0], &pdPixel[1]);
    return 0;
}

VS_API int32_t vsPixelPerMM(vsHandle oCamImage, const double *pdMM, double *pdScale)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    axisScales(img->dMMToPixel, pdMM[0], pdMM[1], pdScale);
    return 0;
}

VS_API int32_t vsMMPerPixel(vsHandle oCamImage, const double *pdPixel, double *pdScale)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    axisScales(img->dPixelToMM, pdPixel[0], pdPixel[1], pdScale);
    return 0;
}

VS_API int32_t vsSetCoordXform(void *oCamImage, double dXOffset, double dYOffset, double dRotationAngle)
{
    VsImg *img = vsImg((vsHandle)(intptr_t)oCamImage);
    if (!img)
        return -1;
    img->dCoordXform[0] = dXOffset;
    img->dCoordXform[1] = dYOffset;
    img->dCoordXform[2] = dRotationAngle;
    return 0;
}

/* global = R(angle) * local + offset */
VS_API int32_t vsLocalToGlobal(vsHandle oCamImage, const double *pdLocal, double *pdGlobal)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    double a = img->dCoordXform[2] * M_PI / 180, c = cos(a), s = sin(a), x = pdLocal[0], y = pdLocal[1];
    pdGlobal[0] = c * x - s * y + img->dCoordXform[0];
    pdGlobal[1] = s * x + c * y + img->dCoordXform[1];
    return 0;
}

VS_API int32_t vsGlobalToLocal(vsHandle oCamImage, const double *pdGlobal, double *pdLocal)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    double a = img->dCoordXform[2] * M_PI / 180, c = cos(a), s = sin(a);
    double x = pdGlobal[0] - img->dCoordXform[0], y = pdGlobal[1] - img->dCoordXform[1];
    pdLocal[0] = c * x + s * y;
    pdLocal[1] = -s * x + c * y;
    return 0;
}

/* ------------------------------------------------------------------ rectangles */

void vsToolRectAsPix(const VsStToolRect *r, VsPixRect *pr)
{
    double a = r->dAngle * M_PI / 180;
    pr->cx = r->dCenter[0];
    pr->cy = r->dCenter[1];
    pr->ux = cos(a);
    pr->uy = sin(a);
    pr->vx = -pr->uy;
    pr->vy = pr->ux;
    pr->w = r->dWidth;
    pr->h = r->dHeight;
    pr->dAngle = r->dAngle;
}

void vsToolRectToPix(const VsImg *img, const VsStToolRect *r, VsPixRect *pr)
{
    double a = r->dAngle * M_PI / 180, j[4];
    vsToPixel(img, r->dCenter[0], r->dCenter[1], &pr->cx, &pr->cy);
    jacobian(img->dMMToPixel, r->dCenter[0], r->dCenter[1], j);
    double ux = j[0] * cos(a) + j[1] * sin(a), uy = j[2] * cos(a) + j[3] * sin(a);
    double vx = -j[0] * sin(a) + j[1] * cos(a), vy = -j[2] * sin(a) + j[3] * cos(a);
    double lu = hypot(ux, uy), lv = hypot(vx, vy);
    if (lu < 1e-12 || lv < 1e-12) {
        vsToolRectAsPix(r, pr);
        return;
    }
    pr->ux = ux / lu;
    pr->uy = uy / lu;
    /* keep v perpendicular to u, on the side the calibration maps it to */
    double side = (ux * vy - uy * vx) < 0 ? -1 : 1;
    pr->vx = -pr->uy * side;
    pr->vy = pr->ux * side;
    pr->w = r->dWidth * lu;
    pr->h = r->dHeight * lv;
    pr->dAngle = atan2(pr->uy, pr->ux) * 180 / M_PI;
}

void vsPixRectPoint(const VsPixRect *pr, double s, double t, double *x, double *y)
{
    *x = pr->cx + s * pr->ux + t * pr->vx;
    *y = pr->cy + s * pr->uy + t * pr->vy;
}

int vsPixRectContains(const VsPixRect *pr, double x, double y)
{
    double dx = x - pr->cx, dy = y - pr->cy;
    double s = dx * pr->ux + dy * pr->uy, t = dx * pr->vx + dy * pr->vy;
    return s >= -pr->w / 2 && s < pr->w / 2 && t >= -pr->h / 2 && t < pr->h / 2;
}

int vsPixRectBounds(const VsPixRect *pr, const VsImg *img, int *x0, int *y0, int *x1, int *y1)
{
    double minx = 1e300, miny = 1e300, maxx = -1e300, maxy = -1e300;
    for (int k = 0; k < 4; k++) {
        double x, y;
        vsPixRectPoint(pr, (k & 1 ? 0.5 : -0.5) * pr->w, (k & 2 ? 0.5 : -0.5) * pr->h, &x, &y);
        minx = fmin(minx, x);
        maxx = fmax(maxx, x);
        miny = fmin(miny, y);
        maxy = fmax(maxy, y);
    }
    /* pixel centres at integers: a pixel belongs when its centre lies in [min, max) */
    int ax0 = (int)ceil(minx - 1e-9), ay0 = (int)ceil(miny - 1e-9);
    int ax1 = (int)ceil(maxx - 1e-9) - 1, ay1 = (int)ceil(maxy - 1e-9) - 1;
    int clipped = 0;
    if (ax0 < 0) { ax0 = 0; clipped = 1; }
    if (ay0 < 0) { ay0 = 0; clipped = 1; }
    if (ax1 > img->iWidth - 1) { ax1 = img->iWidth - 1; clipped = 1; }
    if (ay1 > img->iHeight - 1) { ay1 = img->iHeight - 1; clipped = 1; }
    *x0 = ax0;
    *y0 = ay0;
    *x1 = ax1;
    *y1 = ay1;
    if (ax0 > ax1 || ay0 > ay1)
        return -1;
    return clipped;
}

double vsSample(const VsImg *img, double x, double y)
{
    int ix = (int)floor(x), iy = (int)floor(y);
    double fx = x - ix, fy = y - iy, v = 0;
    for (int k = 0; k < 4; k++) {
        int px = ix + (k & 1), py = iy + (k >> 1);
        double wgt = ((k & 1) ? fx : 1 - fx) * ((k >> 1) ? fy : 1 - fy);
        if (wgt > 0 && px >= 0 && py >= 0 && px < img->iWidth && py < img->iHeight)
            v += wgt * img->pbBuf[(size_t)py * img->iSpan + px];
    }
    return v;
}

uint8_t *vsCopyPlane(const VsImg *img)
{
    uint8_t *copy = malloc((size_t)img->iWidth * img->iHeight);
    if (copy)
        for (int y = 0; y < img->iHeight; y++)
            memcpy(copy + (size_t)y * img->iWidth, img->pbBuf + (size_t)y * img->iSpan, img->iWidth);
    return copy;
}

/* ConvType 1: tool rect (world) -> bounding image rect (pixels, inclusive bounds); 2: image rect -> tool rect (world). */
VS_API int32_t vsConvertRect(vsHandle oCamImage, int32_t eConvType, VsStToolRect *ptToolRect, VsStRect *ptImRect)
{
    VsImg *img = vsImg(oCamImage);
    if (!img || !ptToolRect || !ptImRect)
        return -1;
    if (eConvType == 1) {
        VsPixRect pr;
        vsToolRectToPix(img, ptToolRect, &pr);
        double minx = 1e300, miny = 1e300, maxx = -1e300, maxy = -1e300;
        for (int k = 0; k < 4; k++) {
            double x, y;
            vsPixRectPoint(&pr, (k & 1 ? 0.5 : -0.5) * pr.w, (k & 2 ? 0.5 : -0.5) * pr.h, &x, &y);
            minx = fmin(minx, x);
            maxx = fmax(maxx, x);
            miny = fmin(miny, y);
            maxy = fmax(maxy, y);
        }
        /* the pixels whose centres lie in [min, max), inclusive bounds */
        ptImRect->lXMin = (int32_t)ceil(minx - 1e-9);
        ptImRect->lYMin = (int32_t)ceil(miny - 1e-9);
        ptImRect->lXMax = (int32_t)ceil(maxx - 1e-9) - 1;
        ptImRect->lYMax = (int32_t)ceil(maxy - 1e-9) - 1;
        return 0;
    }
    if (eConvType == 2) {
        double w = ptImRect->lXMax - ptImRect->lXMin + 1, h = ptImRect->lYMax - ptImRect->lYMin + 1;
        if (w <= 0 || h <= 0)
            return -1;
        double cx = ptImRect->lXMin + (w - 1) * 0.5, cy = ptImRect->lYMin + (h - 1) * 0.5, s[2], j[4];
        vsToWorld(img, cx, cy, &ptToolRect->dCenter[0], &ptToolRect->dCenter[1]);
        jacobian(img->dPixelToMM, cx, cy, j);
        s[0] = hypot(j[0], j[2]);
        s[1] = hypot(j[1], j[3]);
        ptToolRect->dAngle = atan2(j[2], j[0]) * 180 / M_PI;
        ptToolRect->dWidth = w * s[0];
        ptToolRect->dHeight = h * s[1];
        return 0;
    }
    return -1;
}

/* ------------------------------------------------------------------ pixels */

VS_API int32_t vsReadPoint(vsHandle oCamImage, int32_t iX, int32_t iY)
{
    VsImg *img = vsImg(oCamImage);
    if (!img || iX < 0 || iY < 0 || iX >= img->iWidth || iY >= img->iHeight)
        return -1;
    return *vsPix(img, iX, iY);
}

VS_API int32_t vsWritePoint(vsHandle oCamImage, int32_t iX, int32_t iY, int32_t iPixelValue)
{
    VsImg *img = vsImg(oCamImage);
    if (!img || iX < 0 || iY < 0 || iX >= img->iWidth || iY >= img->iHeight)
        return -1;
    *vsPix(img, iX, iY) = (uint8_t)(iPixelValue < 0 ? 0 : iPixelValue > 255 ? 255 : iPixelValue);
    vsImgModified(img);
    return 0;
}

VS_API int32_t vsFill(vsHandle oCamImage, uint32_t uValue)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    for (int y = 0; y < img->iHeight; y++)
        memset(vsPix(img, 0, y), (int)(uValue > 255 ? 255 : uValue), img->iWidth);
    vsImgModified(img);
    return 0;
}

/* The rect's pixels row by row along its own axes: pixel (i, j) sits at s = i - (W-1)/2, t = j - (H-1)/2. */
static int rectWalk(VsImg *img, const VsStToolRect *r, int *W, int *H, VsPixRect *pr)
{
    vsToolRectToPix(img, r, pr);
    *W = (int)floor(r->dWidth + 0.5);
    *H = (int)floor(r->dHeight + 0.5);
    return *W > 0 && *H > 0;
}

static int rectPixel(VsImg *img, const VsPixRect *pr, int W, int H, double i, double j)
{
    double x, y;
    vsPixRectPoint(pr, (i - (W - 1) * 0.5) * pr->w / W, (j - (H - 1) * 0.5) * pr->h / H, &x, &y);
    int px = (int)ceil(x - 0.5), py = (int)ceil(y - 0.5);   /* halves go down, as in vsPixRectBounds */
    return (px >= 0 && py >= 0 && px < img->iWidth && py < img->iHeight) ? *vsPix(img, px, py) : 0;
}

/* iDepth is the pyramid level: 1 reads every pixel, 2 the means of 2 x 2 blocks (a rect of half the size), ... */
VS_API int32_t vsReadRect(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iDepth, uint8_t *pbDst, int32_t iDstLen)
{
    VsImg *img = vsImg(oCamImage);
    VsPixRect pr;
    int W, H;
    if (!img || !ptToolRect || !pbDst || iDepth < 1 || iDepth > 8 || !rectWalk(img, ptToolRect, &W, &H, &pr))
        return -1;
    int step = 1 << (iDepth - 1), OW = W / step, OH = H / step;
    if (OW < 1 || OH < 1 || (int64_t)OW * OH > iDstLen)
        return -1;
    for (int j = 0; j < OH; j++)
        for (int i = 0; i < OW; i++) {
            int sum = 0;
            for (int b = 0; b < step; b++)
                for (int a = 0; a < step; a++)
                    sum += rectPixel(img, &pr, W, H, i * step + a, j * step + b);
            pbDst[(size_t)j * OW + i] = (uint8_t)((sum + step * step / 2) / (step * step));
        }
    return 0;
}

VS_API int32_t vsWriteRect(vsHandle oCamImage, const VsStToolRect *ptToolRect, const uint8_t *pbSrc, int32_t iSrcLen)
{
    VsImg *img = vsImg(oCamImage);
    VsPixRect pr;
    int W, H;
    if (!img || !ptToolRect || !pbSrc || !rectWalk(img, ptToolRect, &W, &H, &pr) || (int64_t)W * H > iSrcLen)
        return -1;
    for (int j = 0; j < H; j++)
        for (int i = 0; i < W; i++) {
            double x, y;
            vsPixRectPoint(&pr, (i - (W - 1) * 0.5) * pr.w / W, (j - (H - 1) * 0.5) * pr.h / H, &x, &y);
            int px = (int)ceil(x - 0.5), py = (int)ceil(y - 0.5);   /* halves go down, as in vsPixRectBounds */
            if (px >= 0 && py >= 0 && px < img->iWidth && py < img->iHeight)
                *vsPix(img, px, py) = pbSrc[(size_t)j * W + i];
        }
    vsImgModified(img);
    return 0;
}

VS_API int32_t vsDrawRectangle(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iForegroundColor,
                               int32_t iBackgroundColor, int32_t yEraseBackground, int32_t yBlend)
{
    VsImg *img = vsImg(oCamImage);
    if (!img || !ptToolRect)
        return -1;
    VsPixRect pr;
    vsToolRectToPix(img, ptToolRect, &pr);
    uint8_t fg = (uint8_t)(iForegroundColor & 0xff), bg = (uint8_t)(iBackgroundColor & 0xff);
    for (int y = 0; y < img->iHeight; y++) {
        uint8_t *row = vsPix(img, 0, y);
        for (int x = 0; x < img->iWidth; x++) {
            if (vsPixRectContains(&pr, x, y))
                row[x] = yBlend ? (uint8_t)((row[x] + fg + 1) / 2) : fg;
            else if (yEraseBackground)
                row[x] = bg;
        }
    }
    vsImgModified(img);
    return 0;
}

/* ------------------------------------------------------------------ graphics overlay */

int vsGraphicsColor(int32_t eDisplayMode, int defaultColor)
{
    switch (eDisplayMode) {
    case VS_DRAW_NO_GRAPHICS: return 0;
    case VS_DRAW_GREEN: return VS_OVL_GREEN;
    case VS_DRAW_OVRL_VIS2: return VS_OVL_CYAN;
    default: return eDisplayMode >= VS_DRAW_GRAPHICS ? defaultColor : 0;
    }
}

void vsOvlPoint(VsImg *img, int x, int y, int color)
{
    if (x < 0 || y < 0 || x >= img->iWidth || y >= img->iHeight)
        return;
    if (!img->pbOverlay) {
        uint8_t *ovl = calloc((size_t)img->iWidth * img->iHeight, 1);
        if (!ovl)
            return;
        if (!__atomic_compare_exchange_n(&img->pbOverlay, &(uint8_t *){NULL}, ovl, 0, __ATOMIC_SEQ_CST, __ATOMIC_SEQ_CST))
            free(ovl);
    }
    img->pbOverlay[(size_t)y * img->iWidth + x] = (uint8_t)color;
}

void vsOvlLine(VsImg *img, double x0, double y0, double x1, double y1, int color)
{
    double len = fmax(fabs(x1 - x0), fabs(y1 - y0));
    if (len > 20000)
        return;
    int n = (int)ceil(len);
    for (int i = 0; i <= n; i++) {
        double t = n ? (double)i / n : 0;
        vsOvlPoint(img, (int)floor(x0 + t * (x1 - x0) + 0.5), (int)floor(y0 + t * (y1 - y0) + 0.5), color);
    }
    vsImgModified(img);
}

void vsOvlArc(VsImg *img, double cx, double cy, double r, double a0deg, double a1deg, int color)
{
    if (r <= 0 || r > 20000)
        return;
    double a0 = a0deg * M_PI / 180, a1 = a1deg * M_PI / 180;
    int n = (int)ceil(fabs(a1 - a0) * r) + 1;
    double px = cx + r * cos(a0), py = cy + r * sin(a0);
    for (int i = 1; i <= n; i++) {
        double a = a0 + (a1 - a0) * i / n, x = cx + r * cos(a), y = cy + r * sin(a);
        vsOvlLine(img, px, py, x, y, color);
        px = x;
        py = y;
    }
}

void vsOvlCircle(VsImg *img, double cx, double cy, double r, int color) { vsOvlArc(img, cx, cy, r, 0, 360, color); }

void vsOvlCross(VsImg *img, double x, double y, int size, int color)
{
    vsOvlLine(img, x - size, y, x + size, y, color);
    vsOvlLine(img, x, y - size, x, y + size, color);
}

void vsOvlDiamond(VsImg *img, double x, double y, int size, int color)
{
    vsOvlLine(img, x - size, y, x, y - size, color);
    vsOvlLine(img, x, y - size, x + size, y, color);
    vsOvlLine(img, x + size, y, x, y + size, color);
    vsOvlLine(img, x, y + size, x - size, y, color);
}

void vsOvlRect(VsImg *img, const VsPixRect *pr, int color)
{
    double x[4], y[4];
    vsPixRectPoint(pr, -pr->w / 2, -pr->h / 2, &x[0], &y[0]);
    vsPixRectPoint(pr, pr->w / 2, -pr->h / 2, &x[1], &y[1]);
    vsPixRectPoint(pr, pr->w / 2, pr->h / 2, &x[2], &y[2]);
    vsPixRectPoint(pr, -pr->w / 2, pr->h / 2, &x[3], &y[3]);
    for (int k = 0; k < 4; k++)
        vsOvlLine(img, x[k], y[k], x[(k + 1) & 3], y[(k + 1) & 3], color);
}

VS_API void vsEraseToolGraphics(vsHandle oObject)
{
    VsImg *img = vsImg(oObject);
    if (!img || !img->pbOverlay)
        return;
    memset(img->pbOverlay, 0, (size_t)img->iWidth * img->iHeight);
    vsImgModified(img);
}

/* ------------------------------------------------------------------ C runtime streams */

VS_API FILE *__acrt_iob_func(uint32_t index)
{
    return index == 0 ? stdin : index == 1 ? stdout : stderr;
}
