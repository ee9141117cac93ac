/*
 * vsInternal.h - STAND-IN for the native vision library: helpers shared by the stand-in's files.
 * Not exported; the wrapper never sees these.
 */
#ifndef VSINTERNAL_H
#define VSINTERNAL_H

#include "vsClassLib.h"
#include <math.h>
#include <stdlib.h>
#include <string.h>

#ifndef M_PI
#define M_PI 3.14159265358979323846
#endif

typedef VsStructCamImage VsImg;

/* Per-image state the wrapper does not see (camera binding, acquisition and calibration data). */
typedef struct VsStImageState {
    int32_t sPhysCamNum;
    int32_t yAsyncTriggered;
    double dTimeout;
    double dExposureTime, dGain, dOffset;
    int32_t yEnableCaptureAOI, iHWTriggerEdgePolarity;
    VsStRect tCaptureAOI;
    int32_t yOriginLL, yDisplayPixelUnits, yDisplayImageFitsWindow, iPad0;
    double dRmsInMM, dRmsInPixels, dMaxErrorMM, dMaxErrorPixels, dTargetAngle;
    VsStToolRect tDisplayRect;
    void *ptLive;                       /* live acquisition thread, see camera.c */
} VsImageState;

/* ---------------------------------------------------------------- objects */
VsImg *vsImg(vsHandle h);               /* the image behind a handle, or NULL when it is not a live image */
int vsIsImage(const void *p);
uint8_t *vsPix(VsImg *img, int x, int y);   /* address of a grey pixel (no bounds check) */
void vsImgModified(VsImg *img);        /* call after writing pixels or graphics of an image */

/* ---------------------------------------------------------------- coordinates */
void vsApplyH(const double *H, double x, double y, double *ox, double *oy);   /* 3x3 projective */
int vsInvert3(const double *m, double *inv);                                  /* 0 when singular */
void vsMul3(const double *a, const double *b, double *out);
void vsToPixel(const VsImg *img, double X, double Y, double *px, double *py); /* world (mm) -> pixel */
void vsToWorld(const VsImg *img, double px, double py, double *X, double *Y); /* pixel -> world (mm) */

/* A tool rectangle mapped into pixel space: centre, unit axes and size in pixels.
 * Local (s, t) with s along the width axis u and t along the height axis v, both measured from the centre. */
typedef struct VsPixRect {
    double cx, cy;      /* centre in pixels */
    double ux, uy;      /* unit vector along the width */
    double vx, vy;      /* unit vector along the height */
    double w, h;        /* size in pixels */
    double dAngle;      /* angle of u in degrees, pixel space */
} VsPixRect;

/* World-space tool rect -> pixel rect (through the image's calibration at the centre). */
void vsToolRectToPix(const VsImg *img, const VsStToolRect *r, VsPixRect *pr);
/* Pixel-space rect with the same meaning of the fields (no calibration applied). */
void vsToolRectAsPix(const VsStToolRect *r, VsPixRect *pr);
void vsPixRectPoint(const VsPixRect *pr, double s, double t, double *x, double *y);
int vsPixRectContains(const VsPixRect *pr, double x, double y);
/* Clipped integer bounding box of a pixel rect; returns 1 when the rect was clipped by the image,
 * -1 when nothing of it lies in the image, else 0. */
int vsPixRectBounds(const VsPixRect *pr, const VsImg *img, int *x0, int *y0, int *x1, int *y1);
double vsSample(const VsImg *img, double x, double y);   /* bilinear, 0 outside the image */

/* ---------------------------------------------------------------- graphics overlay */
int vsGraphicsColor(int32_t eDisplayMode, int defaultColor);  /* 0 when the mode draws nothing */
void vsOvlPoint(VsImg *img, int x, int y, int color);
void vsOvlLine(VsImg *img, double x0, double y0, double x1, double y1, int color);
void vsOvlCircle(VsImg *img, double cx, double cy, double r, int color);
void vsOvlArc(VsImg *img, double cx, double cy, double r, double a0deg, double a1deg, int color);
void vsOvlCross(VsImg *img, double x, double y, int size, int color);
void vsOvlDiamond(VsImg *img, double x, double y, int size, int color);
void vsOvlRect(VsImg *img, const VsPixRect *pr, int color);

/* ---------------------------------------------------------------- working copies */
/* Copies the image's grey pixels into a new malloc'd width*height buffer (for in-place tools). */
uint8_t *vsCopyPlane(const VsImg *img);

/* ---------------------------------------------------------------- numerics shared by tools */
/* Least-squares circle through n points (x[i], y[i]); returns 0 on success. */
int vsFitCircle(const double *x, const double *y, int n, double *cx, double *cy, double *r);
/* Total least-squares line; returns 0 on success; angle in degrees of the line direction. */
int vsFitLinePts(const double *x, const double *y, int n, double *px, double *py, double *angleDeg);
/* Projective fit of world = H * pixel from n >= 4 point pairs (n == 3: affine, n == 2: similarity).
 * Fills H (3x3) and returns 0 on success. */
int vsFitHomography(const double *src, const double *dst, int n, double *H);

/* ---------------------------------------------------------------- errors */
typedef struct VsFlagName {
    uint32_t uFlag;
    const char *pcName;
} VsFlagName;
/* Builds a readable message for the flags that are set, into a per-thread buffer. */
char *vsFlagsMessage(const char *pcTool, const VsFlagName *names, uint32_t flags);

#endif
