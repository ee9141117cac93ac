/*
 * lightcontrol.c - part of the STAND-IN for the native vision library: LightControl.
 * The colour camera 0 has a light of VS_MAX_LED_BANKS LED banks (0 to 3), each with a brightness from 0 to
 * VS_MAX_LED_BRIGHTNESS; the mono camera 1 has none.  The brightness a bank keeps lights the camera's next frames
 * (camera.c).
 */
#include "vsEnv.h"

/* ResultFlags of ObmeRel.LightControl */
#define LIGHTCONTROL_NOT_SUPPORTED     0x1u
#define LIGHTCONTROL_INVALID_CAM_IMAGE 0x2u

/* The state of the camera behind an image when that camera has a light, else NULL. */
static VsCamState *litCamera(VsImg *img)
{
    VsEnv *env = img->ptEnv;
    int c = img->ptState->sPhysCamNum;
    if (c < 0 || c >= env->tInfo.iNumDSCamsDetected || env->tCam[c].iNumLedBanks == 0)
        return NULL;
    return &env->tCam[c];
}

VS_API int32_t vsLightControlSupported(vsHandle oCamImage)
{
    VsImg *img = vsImg(oCamImage);
    return img && litCamera(img) ? 1 : 0;
}

VS_API int32_t vsLightControl(vsHandle oCamImage, int32_t iBankSelect, int32_t iLedBrightness, uint32_t *piResultFlags)
{
    VsImg *img = vsImg(oCamImage);
    if (!img) {
        if (piResultFlags) *piResultFlags = LIGHTCONTROL_INVALID_CAM_IMAGE;
        return -1;
    }
    VsEnv *env = img->ptEnv;
    pthread_mutex_lock(&env->tCamLock);
    VsCamState *cam = litCamera(img);
    int ok = cam && iBankSelect >= 0 && iBankSelect < cam->iNumLedBanks && iLedBrightness >= 0 &&
             iLedBrightness <= VS_MAX_LED_BRIGHTNESS;
    if (ok)
        cam->iLedBrightness[iBankSelect] = iLedBrightness;
    pthread_mutex_unlock(&env->tCamLock);
    if (piResultFlags) *piResultFlags = ok ? 0 : LIGHTCONTROL_NOT_SUPPORTED;
    return ok ? 0 : -1;
}
