/*
 * lightcontrol.c - part of the STAND-IN for the native vision library: LightControl.
 * The real call sets the LED banks of cameras with built-in lights; the stand-in's cameras have none.
 */
#include "vsInternal.h"

/* ResultFlags of ObmeRel.LightControl */
#define LIGHTCONTROL_NOT_SUPPORTED     0x1u
#define LIGHTCONTROL_INVALID_CAM_IMAGE 0x2u

VS_API int32_t vsLightControlSupported(vsHandle oCamImage)
{
    (void)oCamImage;
    return 0;
}

VS_API int32_t vsLightControl(vsHandle oCamImage, int32_t iBankSelect, int32_t iLedBrightness, uint32_t *piResultFlags)
{
    (void)iBankSelect;
    (void)iLedBrightness;
    if (piResultFlags) *piResultFlags = vsImg(oCamImage) ? LIGHTCONTROL_NOT_SUPPORTED : LIGHTCONTROL_INVALID_CAM_IMAGE;
    return -1;
}
