/*
 * vsEnv.h - STAND-IN for the native vision library: the environment object and the camera stand-in's state,
 * shared by core.c and camera.c only.
 */
#ifndef VSENV_H
#define VSENV_H

#include "vsInternal.h"
#include <pthread.h>

#define VS_ACQUIRE_DIRECT_SHOW 3008

/* Acquire result flags (CamImage.ResultFlags). */
#define VS_ACQ_INVALID_CAM_IMAGE 0x1
#define VS_ACQ_INVALID_WAIT 0x10
#define VS_ACQ_TIMED_OUT 0x40
#define VS_ACQ_NO_CAMERA 0x8000
#define VS_ACQ_NEVER_ACQUIRED 0x40000
#define VS_ACQ_CLIPPED 0x80000
#define VS_ACQ_LIVE_RUNNING 0x100000
#define VS_ACQ_DS_SET_PROPERTY_FAILED 40
#define VS_ACQ_DS_BAD_SELECTED_RESOLUTION 37

#define VS_MAX_LED_BANKS 4
#define VS_MAX_LED_BRIGHTNESS 255

/* What the camera stand-in keeps per camera beyond its DirectShow description. */
typedef struct VsCamState {
    double dGainRed, dGainGreen, dGainBlue;
    int32_t yBinX, yBinY;
    int32_t iFrame;                     /* frames delivered so far */
    int32_t iNumLedBanks;               /* banks of its built-in light, 0 when it has none */
    int32_t iLedBrightness[VS_MAX_LED_BANKS];
} VsCamState;

typedef struct VsStVisionEnviron {
    VS_HEADER;
    VsStEnvironInfo tInfo;
    VsStDisplayInfo tDisplay;
    VsCamState tCam[VS_MAX_DS_CAMS];
    pthread_mutex_t tCamLock;
} VsEnv;

VsEnv *vsEnv(vsHandle h);               /* NULL when h is not a live environment */

/* camera.c */
void vsDiscoverCameras(VsEnv *env);     /* fills tInfo's camera list for its hardware kind */
int vsApplyEnvironInfo(VsEnv *env, const VsStEnvironInfo *in);   /* returns the acquire flags of a failure, 0 if ok */
void vsStopLive(VsImg *img);
int vsGrabFrame(VsImg *img);            /* one frame from the image's camera into the image; returns flags, 0 if ok */

#endif
