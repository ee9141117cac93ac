/*
 * camera.c - STAND-IN for the native vision library's camera drivers.  No camera hardware exists here: the
 * DirectShow hardware kind reports two fixed cameras with their resolutions and properties, and an acquire draws a
 * frame from the camera number, a frame counter and the camera's settings (a bright disc that moves across a
 * gradient; brightness, contrast, gain, offset, exposure, binning, capture AOI and the red/green/blue gains all act on
 * it).  The colour camera 0 has a light of four LED banks (set by lightcontrol.c) that lights its frames: each bank
 * adds a quarter of its LED brightness to them; the mono camera 1 has no light.  Live acquisition is a thread that
 * keeps acquiring into its image until it is stopped.  No other hardware kind reports cameras, and the cameras have
 * no trigger input, so a triggered acquire waits out its timeout.
 */
#include "vsEnv.h"
#include <stdio.h>
#include <time.h>
#include <unistd.h>

enum { P_BRIGHTNESS, P_CONTRAST, P_HUE, P_SATURATION, P_SHARPNESS, P_GAMMA, P_COLOR_ENABLE, P_WHITE_BALANCE, P_OFFSET,
       P_GAIN, P_EXPOSURE, P_PIXEL_CLOCK, P_COUNT };

static void setProp(VsStDSProperties *p, const char *name, int supported, int def, int min, int max, int delta)
{
    snprintf(p->PropertyName, sizeof p->PropertyName, "%s", name);
    p->ySupported = supported ? -1 : 0;
    p->lDefault = p->lCurrentValue = def;
    p->lMin = min;
    p->lMax = max;
    p->lDelta = delta;
}

static void setRes(VsStDSResolutions *r, int index, int minX, int minY, int maxX, int maxY, int gran, int bits, const char *sub)
{
    r->iResolution = index;
    r->yUsable = -1;
    r->iMinSizeX = minX;
    r->iMinSizeY = minY;
    r->iMaxSizeX = maxX;
    r->iMaxSizeY = maxY;
    r->iGranularityX = r->iGranularityY = gran;
    r->iMinFrameRate = 1;
    r->iMaxFrameRate = 60;
    r->iBitCount = bits;
    snprintf(r->SubType, sizeof r->SubType, "%s", sub);
}

void vsDiscoverCameras(VsEnv *env)
{
    VsStEnvironInfo *info = &env->tInfo;
    memset(info->DirectShowCameras, 0, sizeof info->DirectShowCameras);
    memset(env->tCam, 0, sizeof env->tCam);
    info->iNumDSCamsDetected = 0;
    info->iNumGenieCamsDetected = info->iNumUEyeCamsDetected = info->iNumPeakCamsDetected = 0;
    for (int i = 0; i < VS_MAX_DS_CAMS; i++)
        env->tCam[i].dGainRed = env->tCam[i].dGainGreen = env->tCam[i].dGainBlue = 1.0;
    if (info->eAcquireHardware != VS_ACQUIRE_DIRECT_SHOW)
        return;
    for (int c = 0; c < 2; c++) {
        VsStDSCamera *cam = &info->DirectShowCameras[c];
        int color = c == 0;
        snprintf(cam->DeviceName, sizeof cam->DeviceName, "Stand-in %s camera %d", color ? "colour" : "mono", c);
        cam->iVirtualCamNum = c;
        cam->iNumResolutions = 2;
        setRes(&cam->tResolutions[0], 0, 160, 120, 1920, 1080, 8, color ? 16 : 8, color ? "YUY2" : "Y800");
        setRes(&cam->tResolutions[1], 1, 640, 480, 2592, 1944, 8, color ? 24 : 8, color ? "RGB24" : "Y800");
        cam->iNumProperties = P_COUNT;
        setProp(&cam->tProperties[P_BRIGHTNESS], "Brightness", 1, 128, 0, 255, 1);
        setProp(&cam->tProperties[P_CONTRAST], "Contrast", 1, 50, 0, 100, 1);
        setProp(&cam->tProperties[P_HUE], "Hue", color, 0, -180, 180, 1);
        setProp(&cam->tProperties[P_SATURATION], "Saturation", color, 100, 0, 200, 1);
        setProp(&cam->tProperties[P_SHARPNESS], "Sharpness", 1, 5, 0, 10, 1);
        setProp(&cam->tProperties[P_GAMMA], "Gamma", 1, 100, 1, 500, 1);
        setProp(&cam->tProperties[P_COLOR_ENABLE], "ColorEnable", color, color ? 1 : 0, -1, 1, 1);
        setProp(&cam->tProperties[P_WHITE_BALANCE], "WhiteBalance", color, 4600, 2800, 6500, 100);
        setProp(&cam->tProperties[P_OFFSET], "Offset", 1, 0, -128, 128, 1);
        setProp(&cam->tProperties[P_GAIN], "Gain", 1, 0, 0, 100, 1);
        setProp(&cam->tProperties[P_EXPOSURE], "Exposure", 1, -6, -14, -1, 1);
        setProp(&cam->tProperties[P_PIXEL_CLOCK], "PixelClock", 1, 43, 5, 86, 1);
        cam->iSelectedResolution = 0;
        cam->iWidth = 640;
        cam->iHeight = 480;
        cam->iFrameRate = 30;
        cam->yColorCamera = color ? -1 : 0;
        cam->yEnabled = -1;
        env->tCam[c].iNumLedBanks = color ? VS_MAX_LED_BANKS : 0;
    }
    info->iNumDSCamsDetected = 2;
}

/* Applies the changes of an EnvironInfo to the environment and its cameras. */
int vsApplyEnvironInfo(VsEnv *env, const VsStEnvironInfo *in)
{
    VsStEnvironInfo *info = &env->tInfo;
    pthread_mutex_lock(&env->tCamLock);
    if (in->eAcquireHardware != info->eAcquireHardware) {
        info->eAcquireHardware = in->eAcquireHardware;
        vsDiscoverCameras(env);         /* a new hardware kind: its cameras are discovered afresh */
        pthread_mutex_unlock(&env->tCamLock);
        return 0;
    }
    int flags = 0;
    for (int c = 0; c < info->iNumDSCamsDetected; c++) {
        VsStDSCamera *cam = &info->DirectShowCameras[c];
        const VsStDSCamera *req = &in->DirectShowCameras[c];
        if (req->iSelectedResolution < 0 || req->iSelectedResolution >= cam->iNumResolutions) {
            flags = VS_ACQ_DS_BAD_SELECTED_RESOLUTION;
            continue;
        }
        const VsStDSResolutions *r = &cam->tResolutions[req->iSelectedResolution];
        int w = req->iWidth, h = req->iHeight;
        w = w < r->iMinSizeX ? r->iMinSizeX : w > r->iMaxSizeX ? r->iMaxSizeX : w;
        h = h < r->iMinSizeY ? r->iMinSizeY : h > r->iMaxSizeY ? r->iMaxSizeY : h;
        cam->iSelectedResolution = req->iSelectedResolution;
        cam->iWidth = w - w % r->iGranularityX;
        cam->iHeight = h - h % r->iGranularityY;
        cam->iFrameRate = req->iFrameRate < r->iMinFrameRate ? r->iMinFrameRate
                          : req->iFrameRate > r->iMaxFrameRate ? r->iMaxFrameRate : req->iFrameRate;
        cam->yStreaming = req->yStreaming;
        cam->yReverseOrder = req->yReverseOrder;
        cam->yEnabled = req->yEnabled ? -1 : 0;
        for (int p = 0; p < cam->iNumProperties; p++) {
            VsStDSProperties *prop = &cam->tProperties[p];
            int v = req->tProperties[p].lCurrentValue;
            if (v == prop->lCurrentValue)
                continue;
            if (!prop->ySupported || v < prop->lMin || v > prop->lMax)
                flags = VS_ACQ_DS_SET_PROPERTY_FAILED;
            else
                prop->lCurrentValue = v;
        }
    }
    info->iNumImagesToToss = in->iNumImagesToToss;
    info->iMaxLiveFrameRate = in->iMaxLiveFrameRate > 0 ? in->iMaxLiveFrameRate : info->iMaxLiveFrameRate;
    info->yDrawGraphics = in->yDrawGraphics;
    info->yDisplayColorImages = in->yDisplayColorImages;
    info->eDisplayType = in->eDisplayType;
    info->iXWindowAlign = in->iXWindowAlign;
    info->iYWindowAlign = in->iYWindowAlign;
    info->iHOutputTiles = in->iHOutputTiles;
    info->iVOutputTiles = in->iVOutputTiles;
    info->yDynamic = in->yDynamic;
    info->yDetachAttachGenieIfAcquireFailure = in->yDetachAttachGenieIfAcquireFailure;
    pthread_mutex_unlock(&env->tCamLock);
    return flags;
}

/* ------------------------------------------------------------------ frames */

static uint8_t clip8(double v) { return v <= 0 ? 0 : v >= 255 ? 255 : (uint8_t)(v + 0.5); }

int vsGrabFrame(VsImg *img)
{
    VsEnv *env = img->ptEnv;
    VsImageState *s = img->ptState;
    int c = s->sPhysCamNum;
    pthread_mutex_lock(&env->tCamLock);
    if (c < 0 || c >= env->tInfo.iNumDSCamsDetected || !env->tInfo.DirectShowCameras[c].yEnabled) {
        pthread_mutex_unlock(&env->tCamLock);
        return VS_ACQ_NO_CAMERA;
    }
    VsStDSCamera cam = env->tInfo.DirectShowCameras[c];
    VsCamState st = env->tCam[c];
    int frame = env->tCam[c].iFrame++;
    pthread_mutex_unlock(&env->tCamLock);

    /* the sensor window: the camera resolution, binned, then cut to the capture AOI */
    int fw = cam.iWidth >> (st.yBinX ? 1 : 0), fh = cam.iHeight >> (st.yBinY ? 1 : 0), ax = 0, ay = 0;
    int flags = 0;
    if (s->yEnableCaptureAOI) {
        VsStRect a = s->tCaptureAOI;
        ax = a.lXMin < 0 ? 0 : a.lXMin;
        ay = a.lYMin < 0 ? 0 : a.lYMin;
        int bx = a.lXMax >= fw ? fw - 1 : a.lXMax, by = a.lYMax >= fh ? fh - 1 : a.lYMax;
        if (bx < ax || by < ay)
            return VS_ACQ_CLIPPED | 0x8;        /* ACQUIRE_INVALID_ACQ_OBJECT: an empty AOI */
        fw = bx - ax + 1;
        fh = by - ay + 1;
    }
    int w = fw < img->iWidth ? fw : img->iWidth, h = fh < img->iHeight ? fh : img->iHeight;
    if (w < fw || h < fh)
        flags |= VS_ACQ_CLIPPED;

    /* exposure: the image's own time (ms when > 0, log2 seconds when < 0) or the camera property */
    double expo = s->dExposureTime > 0 ? log2(s->dExposureTime / 1000.0) : s->dExposureTime < 0 ? s->dExposureTime
                                                                              : cam.tProperties[P_EXPOSURE].lCurrentValue;
    double gain = pow(2.0, (expo + 6) / 4) * pow(10.0, cam.tProperties[P_GAIN].lCurrentValue / 40.0) *
                  cam.tProperties[P_CONTRAST].lCurrentValue / 50.0 * s->dGain;
    double offset = cam.tProperties[P_BRIGHTNESS].lCurrentValue - 128 + cam.tProperties[P_OFFSET].lCurrentValue + s->dOffset;
    for (int b = 0; b < st.iNumLedBanks; b++)
        offset += st.iLedBrightness[b] / 4.0;
    /* scene in full-resolution sensor pixels: a gradient and a disc moving with the frame counter */
    double sx = st.yBinX ? 2 : 1, sy = st.yBinY ? 2 : 1;
    double dr = cam.iHeight / 8.0, dxc = fmod(60 + frame * 23.0 + c * 300.0, cam.iWidth);
    double dyc = cam.iHeight * (0.4 + 0.25 * sin(frame * 0.3 + c));
    static const double discRGB[2][3] = {{255, 170, 60}, {200, 200, 200}};
    int color = cam.yColorCamera != 0 && cam.tProperties[P_COLOR_ENABLE].lCurrentValue != 0;
    double gains[3] = {st.dGainRed, st.dGainGreen, st.dGainBlue};
    VsImg *planes[3] = {img->ptRed, img->ptGreen, img->ptBlue};
    /* the ground's grey level (quarter steps) -> the pixel values it gives, per plane; index 3 is the grey plane */
    enum { LEVELS = 4 * 256 };
    uint8_t *lut = malloc(4 * LEVELS);
    double *gx = malloc(sizeof(double) * (size_t)w);
    uint16_t *qrow = malloc(sizeof(uint16_t) * (size_t)w);
    if (!lut || !gx || !qrow) {
        free(lut);
        free(gx);
        free(qrow);
        return 0x400;   /* ACQUIRE_ALLOCATION_FAILED */
    }
    uint8_t disc[4];
    for (int q = 0; q <= LEVELS; q++) {
        int isDisc = q == LEVELS;
        double rgb[3];
        for (int k = 0; k < 3; k++) {
            double v = isDisc ? discRGB[color ? c : 1][k] : q / 4.0 * (color && k == 2 ? 1.1 : 1.0);
            v = (v - 128) * gain + 128 + offset;
            rgb[k] = color ? v * gains[k] : v;
            (isDisc ? disc : lut + k * LEVELS)[isDisc ? k : q] = clip8(rgb[k]);
        }
        (isDisc ? disc : lut + 3 * LEVELS)[isDisc ? 3 : q] = clip8(0.299 * rgb[0] + 0.587 * rgb[1] + 0.114 * rgb[2]);
    }
    for (int x = 0; x < w; x++)
        gx[x] = 40 + 120 * ((ax + x) * sx + (sx - 1) / 2) / cam.iWidth;
    for (int y = 0; y < h; y++) {
        double Y = (ay + y) * sy + (sy - 1) / 2;
        double rowBase = 40 * Y / cam.iHeight, dy = Y - dyc, half = dy * dy < dr * dr ? sqrt(dr * dr - dy * dy) : -1;
        int d0 = w, d1 = -1;            /* the disc's span on this row, in buffer columns */
        if (half >= 0) {
            d0 = (int)ceil(((dxc - half) - (sx - 1) / 2) / sx) - ax;
            d1 = (int)floor(((dxc + half) - (sx - 1) / 2) / sx) - ax;
            d0 = d0 < 0 ? 0 : d0;
            d1 = d1 >= w ? w - 1 : d1;
        }
        uint8_t *rows[4] = {planes[0] ? vsPix(planes[0], 0, y) : NULL, planes[1] ? vsPix(planes[1], 0, y) : NULL,
                            planes[2] ? vsPix(planes[2], 0, y) : NULL, vsPix(img, 0, y)};
        for (int x = 0; x < w; x++) {
            int q = (int)((gx[x] + rowBase) * 4);
            qrow[x] = (uint16_t)(q < 0 ? 0 : q >= LEVELS ? LEVELS - 1 : q);
        }
        for (int k = 0; k < 4; k++) {
            if (!rows[k])
                continue;
            const uint8_t *t = lut + k * LEVELS;
            for (int x = 0; x < w; x++)
                rows[k][x] = t[qrow[x]];
            if (d1 >= d0)
                memset(rows[k] + d0, disc[k], d1 - d0 + 1);
        }
    }
    free(lut);
    free(gx);
    free(qrow);
    img->iAcqNum++;
    img->iLastAcqNum = img->iAcqNum;
    vsImgModified(img);
    return flags;
}

/* ------------------------------------------------------------------ acquire */

static int acquireNow(VsImg *img, int eWait)
{
    VsImageState *s = img->ptState;
    if (eWait < 0 || eWait > 4) {
        img->iResultFlags = VS_ACQ_INVALID_WAIT;
        return -1;
    }
    if (s->yAsyncTriggered) {
        /* no trigger input: wait out the timeout */
        struct timespec ts = {(time_t)s->dTimeout, (long)((s->dTimeout - (time_t)s->dTimeout) * 1e9)};
        nanosleep(&ts, NULL);
        img->iResultFlags = VS_ACQ_TIMED_OUT;
        return -1;
    }
    int flags = vsGrabFrame(img);
    img->iResultFlags = (uint32_t)flags;
    return (flags & 0xFFFF) ? -1 : img->iAcqNum;
}

VS_API int32_t vsAcquire(vsHandle oCamImage, int32_t eWait)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    if (img->yLive) {
        img->iResultFlags = VS_ACQ_LIVE_RUNNING;
        return img->iAcqNum;
    }
    return acquireNow(img, eWait);
}

VS_API int32_t vsWaitAcquire(vsHandle oCamImage, int32_t iAcqNum, int32_t eWait)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    if (eWait < 0 || eWait > 4) {
        img->iResultFlags = VS_ACQ_INVALID_WAIT;
        return -1;
    }
    if (img->iLastAcqNum == 0) {
        img->iResultFlags = VS_ACQ_NEVER_ACQUIRED;
        return -1;
    }
    /* acquires complete as they are made: a number up to the last one is done */
    img->iResultFlags = iAcqNum > img->iLastAcqNum ? VS_ACQ_TIMED_OUT : 0;
    return iAcqNum > img->iLastAcqNum ? -1 : 0;
}

/* ------------------------------------------------------------------ live acquisition */

typedef struct VsLive {
    pthread_t thread;
    volatile int stop;
} VsLive;

static void *liveLoop(void *arg)
{
    VsImg *img = arg;
    VsLive *live = img->ptState->ptLive;
    while (!live->stop) {
        VsEnv *env = img->ptEnv;
        int fps = env->tInfo.iMaxLiveFrameRate > 0 ? env->tInfo.iMaxLiveFrameRate : 10;
        img->iResultFlags = (uint32_t)vsGrabFrame(img);
        for (int waited = 0; waited < 1000 / fps && !live->stop; waited += 5)
            usleep(5000);
    }
    return NULL;
}

void vsStopLive(VsImg *img)
{
    VsLive *live = img->ptState ? img->ptState->ptLive : NULL;
    if (!live)
        return;
    live->stop = 1;
    pthread_join(live->thread, NULL);
    free(live);
    img->ptState->ptLive = NULL;
    img->yLive = 0;
}

VS_API int32_t vsLiveAcquire(vsHandle oCamImage, int32_t yLive)
{
    VsImg *img = vsImg(oCamImage);
    if (!img)
        return -1;
    if (!yLive) {
        if (!img->yLive) {
            img->iResultFlags = 0x4;    /* ACQUIRE_STOP_LIVE_FAILED: it was not running */
            return -1;
        }
        vsStopLive(img);
        img->iResultFlags = 0;
        return 0;
    }
    if (img->yLive)
        return 0;
    VsLive *live = calloc(1, sizeof(VsLive));
    if (!live)
        return -1;
    img->ptState->ptLive = live;
    img->yLive = 1;
    if (pthread_create(&live->thread, NULL, liveLoop, img) != 0) {
        free(live);
        img->ptState->ptLive = NULL;
        img->yLive = 0;
        return -1;
    }
    img->iResultFlags = 0;
    return 0;
}
