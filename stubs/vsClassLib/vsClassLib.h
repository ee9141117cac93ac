/*
 * vsClassLib.h - STAND-IN for the native vision library vsClassLib.dll.
 *
 * The real library (the maker's vision engine with its camera drivers) cannot be had.
 * This plain C stand-in builds libvsClassLib.so with the entry points the ObmeRel wrapper
 * calls.  Every struct here has the same fields, in the same order, as its twin in
 * src/ObmeRel/Dummy.cs, and fits in the Size given there.
 */
#ifndef VSCLASSLIB_H
#define VSCLASSLIB_H

#include <stdint.h>
#include <stdio.h>

#ifdef __cplusplus
extern "C" {
#endif

#define VS_API __attribute__((visibility("default")))

/* An object handle as the wrapper passes it (a C# long). */
typedef int64_t vsHandle;

/* Every object the wrapper hands to vsErrorString / vsDispose starts with this header. */
#define VS_HEADER int32_t iStructType; uint32_t iResultFlags

enum VsStructType {
    VS_ST_ENVIRON = 0x5653001,
    VS_ST_CAMIMAGE,
    VS_ST_ARCFITTER,
    VS_ST_ARITHMETIC,
    VS_ST_AUTOGAIN,
    VS_ST_BMORPH,
    VS_ST_BOXCAR,
    VS_ST_CTEMPLATE,
    VS_ST_CLEARGRIP,
    VS_ST_CONNECTIVITY,
    VS_ST_CONVOLVE,
    VS_ST_CORRELATE,
    VS_ST_EDGEFILTER,
    VS_ST_EDGELOCATOR,
    VS_ST_FTEMPLATE,
    VS_ST_FINDER,
    VS_ST_GMORPH,
    VS_ST_HISTOGRAM,
    VS_ST_LINEFITTER,
    VS_ST_PIXCNTROT,
    VS_ST_PIXELCOUNTER,
    VS_ST_PROJECTION,
    VS_ST_SELFINSPECT,
    VS_ST_THRESHOLD,
    VS_ST_TRANSFORM,
    VS_ST_COPY
};

/* Class numbers that vsErrorCString / vsErrorCPrint take. */
#define VS_CLASS_AUTOTHRESHOLD   572946576u
#define VS_CLASS_ACQUIRE         572527156u
#define VS_CLASS_CALIBLOADSTORE  572666966u
#define VS_CLASS_TARGETCALIBRATE 572876681u
#define VS_CLASS_FILEIO          286540577u

/* Display modes (ObmeRel.DisplayMode): 0 draws nothing, the others draw tool graphics. */
#define VS_DRAW_NO_GRAPHICS   0
#define VS_DRAW_GRAPHICS      100
#define VS_DRAW_NEW_GRAPHICS  101
#define VS_DRAW_OVRL_VIS1     102
#define VS_DRAW_OVRL_VIS2     103
#define VS_DRAW_GREEN         104
#define VS_DRAW_SHOW_ALL      105
#define VS_DRAW_PERMANENT     106
#define VS_DRAW_EDGE_GRAPHIC  107

/* Overlay colour indices (0 = transparent). */
enum { VS_OVL_NONE = 0, VS_OVL_RED, VS_OVL_GREEN, VS_OVL_BLUE, VS_OVL_YELLOW, VS_OVL_CYAN, VS_OVL_MAGENTA, VS_OVL_WHITE };

/* ------------------------------------------------------------------ basic shapes */

typedef struct VsStToolRect {           /* Size 40 */
    double dCenter[2];
    double dAngle;
    double dWidth;
    double dHeight;
} VsStToolRect;

typedef struct VsStRect {               /* Size 16 */
    int32_t lXMin, lYMin, lXMax, lYMax;
} VsStRect;

/* ------------------------------------------------------------------ images */

struct VsStVisionEnviron;
struct VsStImageState;

typedef struct VsStructCamImage {       /* Size 288 */
    VS_HEADER;
    struct VsStVisionEnviron *ptEnv;
    struct VsStructCamImage *ptParent;
    uint8_t *pbBuf;                     /* grey plane, iSpan * iHeight bytes */
    uint8_t *pbOverlay;                 /* tool graphics, one colour index per pixel; NULL until drawn */
    struct VsStructCamImage *ptRed, *ptGreen, *ptBlue;  /* planes of a colour image, else NULL */
    struct VsStructCamImage *ptColorImage;              /* for a plane: the colour image it belongs to */
    int32_t iWidth, iHeight, iSpan, yColorImage;
    int32_t iBufType, iPixelSize, iChanges, yLive;
    int32_t iAcqNum, iLastAcqNum;
    struct VsStImageState *ptState;
    double dPixelToMM[9];               /* 3x3 projective, row major */
    double dMMToPixel[9];
    double dCoordXform[3];              /* local->global: x offset, y offset, angle (degrees) */
} VsStructCamImage;

typedef struct VsStCamImageInfo {       /* Size 448 */
    int16_t sPhysCamNum, sPad;
    int32_t yColorImage;
    double dTimeout;
    int32_t yAsyncTriggered, iPad0;
    double dExposureTime, dGain, dOffset, dGainRed, dGainGreen, dGainBlue;
    int32_t yBinX, yBinY;
    int64_t obBuf, owBuf;
    int32_t iBufWidth, iBufSpan, iBufHeight, yOriginLL;
    double dXPixelSize, dYPixelSize;
    double dPixelToMM[9];
    double dMMToPixel[9];
    double dRmsInMM, dRmsInPixels, dMaxErrorMM, dMaxErrorPixels, dTargetAngle;
    double dCoordXformOffsetX, dCoordXformOffsetY, dCoordXformAngle;
    VsStToolRect tDisplayRect;
    int32_t yDisplayPixelUnits, yDisplayImageFitsWindow, yEnableCaptureAOI;
    VsStRect tCaptureAOI;
    int32_t iHWTriggerEdgePolarity;
} VsStCamImageInfo;

/* ------------------------------------------------------------------ environment */

#define VS_MAX_DS_CAMS 8
#define VS_MAX_DS_RESOLUTIONS 16
#define VS_MAX_DS_PROPERTIES 16
#define VS_MAX_GENIE_CAMS 8
#define VS_MAX_IPORT_DEVICES 2

typedef struct VsStDSProperties {       /* Size 92 */
    char PropertyName[64];
    int32_t ySupported, lDefault, lCurrentValue, lMin, lMax, lDelta;
    int32_t iReserved;
} VsStDSProperties;

typedef struct VsStDSResolutions {      /* Size 188 */
    int32_t iResolution, yUsable, iMinSizeX, iMinSizeY, iMaxSizeX, iMaxSizeY;
    int32_t iGranularityX, iGranularityY, iMinFrameRate, iMaxFrameRate, iBitCount;
    char SubType[144];
} VsStDSResolutions;

typedef struct VsStDSCamera {
    char DeviceName[128];
    int32_t iNumResolutions, iVirtualCamNum;
    VsStDSResolutions tResolutions[VS_MAX_DS_RESOLUTIONS];
    int32_t iSelectedResolution, iNumProperties;
    VsStDSProperties tProperties[VS_MAX_DS_PROPERTIES];
    int32_t iWidth, iHeight, iFrameRate, yStreaming, yColorCamera, yReverseOrder, yEnabled, iPad;
} VsStDSCamera;

typedef struct VsStGenieCamera {
    char MACname[32];
    int32_t iVirtualCamNum, iWidth, iHeight, yColorCamera, yEnabled, iPad;
} VsStGenieCamera;

typedef struct VsStIPortDevice {
    int32_t iIPort2Connected, iIPort6Connected;
    char MACname[32];
    char IPname[32];
} VsStIPortDevice;

typedef struct VsStEnvironInfo {        /* Size 466336 */
    int32_t eAcquireHardware, eVDMDisplay;
    int32_t iDefaultImageSize[2];
    int64_t oIM;
    int32_t lMaxDynamicStackUsed, iNumImagesToToss;
    VsStIPortDevice iPortDevice[VS_MAX_IPORT_DEVICES];
    int32_t iNumDSCamsDetected, iPad0;
    VsStDSCamera DirectShowCameras[VS_MAX_DS_CAMS];
    int32_t iNumGenieCamsDetected, iPad1;
    VsStGenieCamera GenieCameras[VS_MAX_GENIE_CAMS];
    int32_t iNumUEyeCamsDetected, iNumPeakCamsDetected;
    int32_t yDetachAttachGenieIfAcquireFailure, iReAttachGenieCount, iMaxLiveFrameRate;
    int32_t iAcquiresQueued, iAcquiresDone, yDrawGraphics, yDisplayColorImages, eDisplayType;
    int32_t iXWindowAlign, iYWindowAlign, iHOutputTiles, iVOutputTiles, yDynamic;
} VsStEnvironInfo;

typedef struct VsStDisplayInfo {        /* Size 304 */
    int32_t yDeferred, eDisplayMode, yInvertDisplay, iPad0;
    double dDisplayGain, dDisplayOffset;
    int32_t iBitPlane, iLowThreshold, iHighThreshold, iPad1;
    uint8_t ucCustomLUT[256];
} VsStDisplayInfo;

/* ------------------------------------------------------------------ tools */

typedef struct VsStLineFitter {         /* Size 544 */
    VS_HEADER;
    vsHandle oCamImage;
    VsStToolRect tToolRect;
    int32_t sUseWhichEdges, sMaxEdgePoints, lDesiredAlg, sGradDiffWidth;
    int32_t sBitPlane, sThresh, eDisplayMode, yDrawOnly;
    int32_t yDrawFittedLineOnly, sMaxIterations, sBiasFilter, eDrawEdgePoints;
    double dSigmaFilter, dMinFilterDist;
    int32_t iMinPercentEdges, iPad0;
    double dAllowedAngularRange;
    double dFoundCenter[2];
    double dFoundAngle, dRMS;
    int32_t sNumEdgesFound, sNumEdgesUsed;
} VsStLineFitter;

typedef struct VsStArcFitter {          /* Size 736 */
    VS_HEADER;
    vsHandle oCamImage;
    double dNominalCenter[2];
    double dNominalRadius, dSearchRadiusRange, dSearchMinAngle, dSearchMaxAngle;
    int32_t sFindWhat, sUseWhichEdges, lDesiredAlg, eDrawEdgePoints;
    int32_t sGradDiffWidth, sBitPlane, sThresh, yBrightCircle;
    int32_t sMaxEdgePoints, eDisplayMode, yDrawOnly, yDrawFittedArc;
    int32_t sMaxIterations, iPad0;
    double dSigmaFilter, dMinFilterDist;
    double dFoundRadius;
    double dFoundCenter[2];
    int32_t sNumEdgesFound, sNumEdgesUsed;
    double dRMS;
} VsStArcFitter;

typedef struct VsStEdgeLocator {        /* Size 336 */
    VS_HEADER;
    vsHandle oCamImage;
    double dStart[2];
    double dLength, dAngle;
    int32_t sThresh, eDisplayMode, yPerspectiveAngle, iMaxEdges;
    int32_t sFilterWidth, iNumEdges;
    double *pdEdgeCoords;               /* 2 * iMaxEdges: x0, y0, x1, y1, ... (world units) */
} VsStEdgeLocator;

typedef struct VsStCopy {               /* _VsStCopy, Size 184 */
    VS_HEADER;
    vsHandle oInCamImage, oOutCamImage;
    int32_t yWorldSpace, iPad0;
    VsStToolRect tToolRect;
    double dOutCenter[2];
    int32_t iInMSB, iOutMSB, iBitDepth, yProtection;
    double dXZoom, dYZoom;
    int32_t yPyramid, yMirrorH, yMirrorV, eInDisplayMode, eOutDisplayMode, iPad1;
} VsStCopy;

typedef struct VsStThreshold {          /* Size 224 */
    VS_HEADER;
    vsHandle oInCamImage, oOutCamImage;
    int32_t iMaxInMSB, iMaxOutBitPlane;
    VsStToolRect tToolRect;
    double dOutCenter[2];
    int32_t iInMSB, yProtectBits, iOutBitPlane, lBlackToWhite, lWhiteToBlack, eInDisplayMode, eOutDisplayMode, iPad0;
} VsStThreshold;

#define VS_MAX_CONV_KERNELS 8

typedef struct VsStConvolve {           /* Size 1016 */
    VS_HEADER;
    vsHandle oInCamImage, oOutCamImage;
    VsStToolRect tToolRect;
    double dOutCenter[2];
    int32_t yPreDefinedKernel, vbFilterType, iKernelRadius, iKernelIndex;
    int32_t iInMSB, yAbsoluteValue, iOutMSB, iOutShift;
    int32_t eInDisplayMode, eOutDisplayMode;
    int32_t iKernelWidth[VS_MAX_CONV_KERNELS], iKernelHeight[VS_MAX_CONV_KERNELS];
    int16_t *psKernel[VS_MAX_CONV_KERNELS];   /* user kernels from vsDefineConvolveKernel */
} VsStConvolve;

typedef struct VsStEdgeFilter {         /* Size 296 */
    VS_HEADER;
    vsHandle oInCamImage, oOutCamImage;
    VsStToolRect tToolRect;
    double dOutCenter[2];
    int32_t eMethod, iInShift, iInMSB, yThreshold, iThreshold, iOutShift;
    int32_t iOutBitPlane, yProtectBits, eInDisplayMode, eOutDisplayMode;
} VsStEdgeFilter;

#define VS_MAX_BMORPH_MAPS 8

typedef struct VsStBMorph {             /* Size 4360 */
    VS_HEADER;
    vsHandle oInCamImage, oOutCamImage;
    VsStToolRect tToolRect;
    double dOutCenter[2];
    int32_t iInBitPlane, eOperation, iMapIndex, iOutBitPlane, yProtectBits, eInDisplayMode, eOutDisplayMode, iPad0;
    uint8_t ucMaps[VS_MAX_BMORPH_MAPS][512];  /* user tables from vsDefineBMorph */
} VsStBMorph;

typedef struct VsStGMorph {             /* Size 240 */
    VS_HEADER;
    vsHandle oInCamImage, oOutCamImage;
    VsStToolRect tToolRect;
    double dOutCenter[2];
    int32_t iInMSB, eOperation, eInDisplayMode, eOutDisplayMode;
} VsStGMorph;

typedef struct VsStBoxcar {             /* Size 144 */
    VS_HEADER;
    vsHandle oInCamImage, oOutCamImage;
    VsStToolRect tToolRect;
    double dOutCenter[2];
    int32_t iKernelRadius, eInDisplayMode, eOutDisplayMode, iPad0;
} VsStBoxcar;

typedef struct VsStArithmetic {         /* Size 360 */
    VS_HEADER;
    vsHandle oInCamImageA, oInCamImageB, oOutCamImage;
    VsStToolRect tToolRectA;
    double dCenterB[2];
    double dOutCenter[2];
    int32_t iInMSB_A, iInMSB_B, iOutMSB, iOutShift, eOperation, iLUTNum, eInDisplayMode, eOutDisplayMode;
} VsStArithmetic;

typedef struct VsStHistogram {          /* Size 256 */
    VS_HEADER;
    vsHandle oCamImage;
    VsStToolRect tToolRect;
    int32_t iInMSB, iNumBins;
    int32_t *plData;                    /* iNumBins counts, allocated by vsCreateHistogram */
} VsStHistogram;

typedef struct VsStProjection {         /* Size 232 */
    VS_HEADER;
    vsHandle oCamImage;
    VsStToolRect tToolRect;
    int32_t iShift, eDisplayMode, yDrawData, yDrawRectangle;
    int32_t yPositiveImage, iNumXData, iNumYData;
    int16_t wXLevel, wYLevel;
    uint16_t *pwXProjData, *pwYProjData;  /* allocated by the tool */
    double dXProjMean, dYProjMean;
} VsStProjection;

typedef struct VsStPixelCounter {       /* Size 216 */
    VS_HEADER;
    vsHandle oCamImage;
    int32_t eMode, yCountWhitePixels, iBitPlane, eDisplayMode;
    VsStToolRect tToolRect;
    int32_t iPixelCount, iMinPixelVal, iMaxPixelVal, iPad0;
    double dArea, dPixelSum, dPixelSumSqr, dMean, dStdDev;
    double dCentroid[2];
} VsStPixelCounter;

typedef struct VsStPixCntRot {          /* Size 2824 */
    VS_HEADER;
    vsHandle oCamImage;
    int32_t eMode, yCircular, iEdgeThreshold, yCountWhitePixels, yComputeMinPixelExactly, eDisplayMode;
    VsStToolRect tToolRect;
    int32_t iShowStage, iMaskPixelCount, iBinaryCount, iEdgeCount, iMinPixelVal, iMaxPixelVal;
    double dCentroid[2];
    double dPixelSum, dPixelSumSqr, dMean, dStdDev;
} VsStPixCntRot;

typedef struct VsStClearGrip {          /* Size 1312 */
    VS_HEADER;
    vsHandle oCamImage;
    uint8_t *pbMask;                    /* footprint mask, iMaskWidth * iMaskHeight, copied at creation */
    int32_t iMaskWidth, iMaskHeight;
    double dLowCenterY, dUpCenterY;
    double dAngle, dCenterX, dCenterY;
    int32_t iEdgeThreshold, eDisplayMode, yShowBox, iFootPrintShow, iShowStage, iArea, iEdgeCount, iPad0;
} VsStClearGrip;

typedef struct VsStConnectivityEnviron { /* Size 240 */
    VS_HEADER;
    vsHandle oCamImage;
    int32_t yFirstMoments, ySecondMoments, ySenseLineCount, yGrayscaleInput, yThreshold, yGPRLInput;
    int16_t sBackground, sBitPlane, sEncoderPerLine, sPad0;
    int32_t lWhiteToBlack, lBlackToWhite;
    VsStToolRect tToolRect;
    int32_t lMinArea, lMaxArea, lMinHoleArea, eDisplayMode;
    int32_t yDrawBoundingBox, yDrawCentroid, yDrawBestEllipse, yDrawBoundary, yDrawRadii;
    int32_t yBlobDiscarded, iNumTopLevelBlobs, iNumTotalBlobs;
    int32_t iMaxBlobs, iMaxActiveBlobs, iMaxRunLengths, iCurrentBlob;
    void *ptBlobs;                      /* the blobs found by the last vsConnectivity */
} VsStConnectivityEnviron;

typedef struct VsStTransform {          /* Size 256 */
    VS_HEADER;
    vsHandle oInCamImage, oOutCamImage;
    int32_t eInDisplayMode, eOutDisplayMode;
    VsStToolRect tToolRect;
    VsStToolRect tOutClipToolRect;
    double dTrans[9];                   /* input -> output, 3x3 projective, row major */
    int32_t yBilinear, yWorldSpace;
} VsStTransform;

typedef struct VsStAutoGainOffset {     /* Size 368 */
    VS_HEADER;
    vsHandle oCamImage;
    VsStToolRect tToolRect;
    int32_t iMaxInMSB, lAllowedLowSaturate, lAllowedHighSaturate;
    uint8_t bAvoidLow, bAvoidHigh, bPad0, bPad1;
    int32_t yApply, iPad0;
    double dGain, dOffset;
} VsStAutoGainOffset;

typedef struct VsStCTemplate {          /* Size 208: a 2-D or 1-D correlation template */
    VS_HEADER;
    vsHandle oCamImage;
    VsStToolRect tToolRect;
    VsStToolRect tPixelRect;
    int32_t iDepth, iBuiltDepth, y1D, iWidth, iHeight, iTemplateSizeInPixels;
    uint8_t *pbPixels;                  /* iWidth * iHeight trained pixels */
    double dUserCenter[2];
} VsStCTemplate;

typedef struct VsStCPoint {
    double dLoc[2];
    double dScore, dImageGain, dImageOffset;
} VsStCPoint;

typedef struct VsStCorrelate {          /* Size 216 */
    VS_HEADER;
    vsHandle oCamImage;
    VsStCTemplate *ptTemplate;
    VsStToolRect tToolRect;
    int32_t iDepth, iMaxResultPoints, ySortResultPoints, eDisplayMode;
    int32_t iNumResultPoints, iMaximumScores, iBuiltDepth, y1D;
    double dLoResMinScore, dHiResMinScore, dTimeout, dRecogTime;
    VsStCPoint *ptCPoint;               /* iMaxResultPoints results, allocated by the tool */
} VsStCorrelate;

typedef struct VsStFPoint {
    double dLoc[2];
    double dOrientation;
    double dScale[2];
    double dScore, dNgcScore, dImageGain, dImageOffset;
} VsStFPoint;

typedef struct VsStFTemplate {          /* Size 952 */
    VS_HEADER;
    vsHandle oCamImage;
    VsStToolRect tToolRect;
    int32_t iDepth, iPyramidType;
    double dMinAngle, dMaxAngle;
    double dMinScale[2], dMaxScale[2];
    int32_t yUniformScaling, iSpeed, iTemplateType, yMultiLayerBuildup;
    double dLoResMinScore, dHiResMinScore;
    int32_t iAccuracy, iIgnoreValuesAbove, iIgnoreValuesBelow, iCorrelationType;
    double dGainFactor;
    int32_t iOffsetValue, yAllowNegatives, yAllowPyramidTypeChange, yAllowCorrelationTypeChange;
    int32_t iMinimumPyramidDepth, iMaxResultPoints, yComputeTrueNgcScore, iPad0;
    VsStToolRect tPixelRect;
    int32_t iWidth, iHeight;            /* trained template size in pixels */
    uint8_t *pbTemplate, *pbMask;       /* iWidth * iHeight */
    int32_t iNumResultPoints, iPad1;
    VsStFPoint *ptFPoint;               /* iMaxResultPoints results, allocated by the tool */
    int32_t iNPoints[3], iPad2;         /* running totals of the used points, coarse level first */
    int32_t *piUsedPoints;              /* iNPoints[2] (x, y) pairs in template pixels */
    double dPixelToMM[9];
    double dTargetAngle;
    int32_t yCalibrated, yOriginLL;
} VsStFTemplate;

#define VS_MAX_FINDER_TEMPLATES 16

typedef struct VsStFinder {             /* Size 920 */
    VS_HEADER;
    vsHandle oCamImage;
    VsStToolRect tToolRect;
    int32_t yFirstTime, eDisplayMode, yDisplayCross, yDisplayTemplatePts;
    double dTimeout;
    int32_t iPercentClipped, iMatchesToFind;
    double dRecogTime;
    int32_t yRetrain, iNumTemplates, yAbort, yObsessing;
    VsStFTemplate *ptTemplates[VS_MAX_FINDER_TEMPLATES];
} VsStFinder;

#define VS_MAX_INSPECT_ELEMENTS 64
enum { VS_INSPECT_LINE = 1, VS_INSPECT_ARC = 2 };

typedef struct VsStInspectElement {
    int32_t iKind, iPad0;
    double dCenter[2];                  /* line: a point on it; arc: the centre (world units) */
    double dAngleOrRadius;              /* line: its angle in degrees; arc: its radius */
    double dMinAngle, dMaxAngle;        /* arc span in degrees */
} VsStInspectElement;

typedef struct VsStSelfInspectRegion {  /* Size 10912 */
    VS_HEADER;
    vsHandle oInCamImage, oOutCamImage;
    int32_t yEdgeProcessing, iEdgeThreshold, iBlackToWhite, iWhiteToBlack, iNumErosions, iShowStage;
    int32_t iNumElements, iDefectPixels;
    VsStInspectElement tElements[VS_MAX_INSPECT_ELEMENTS];
} VsStSelfInspectRegion;

/* ------------------------------------------------------------------ entry points */

/* errors and objects */
VS_API void vsDispose(void *ptObject);
VS_API void vsErrorPrint(void *ptObject);
VS_API char *vsErrorString(void *ptObject);
VS_API void vsErrorCPrint(uint32_t uClass, int32_t iFlags);
VS_API char *vsErrorCString(uint32_t uClass, int32_t iFlags);
VS_API FILE *__acrt_iob_func(uint32_t index);

/* environment */
VS_API int32_t vsInitialize(void);
VS_API int32_t vsTerminate(void);
VS_API vsHandle vsCreateVisionEnviron(int32_t eAcquireHardware, const char *pcConfig, uint32_t *piResultFlags);
VS_API int32_t vsInqEnvironInfo(vsHandle oVisionEnv, VsStEnvironInfo *ptInfo);
VS_API int32_t vsSetEnvironInfo(vsHandle oVisionEnv, VsStEnvironInfo *ptInfo);
VS_API int32_t vsInqDisplayInfo(vsHandle oVisionEnv, VsStDisplayInfo *ptInfo);
VS_API int32_t vsSetDisplayInfo(vsHandle oVisionEnv, VsStDisplayInfo *ptInfo);
VS_API int32_t vsAttachThread(void);
VS_API int32_t vsDetachThread(int64_t lReserved);
VS_API int32_t vsImageChanges(vsHandle oVisionEnv, vsHandle oCamImage);

/* images */
VS_API vsHandle vsCreateCamImage(vsHandle oVisionEnv, vsHandle oParent, vsHandle oParent2, int32_t iWidth, int32_t iHeight,
                                 int32_t iBufType, int32_t iPixelSize, int32_t iFlags);
VS_API int32_t vsInqCamImageInfo(vsHandle oCamImage, VsStCamImageInfo *ptInfo);
VS_API int32_t vsSetCamImageInfo(vsHandle oCamImage, VsStCamImageInfo *ptInfo);
VS_API int32_t vsAcquire(vsHandle oCamImage, int32_t eWait);
VS_API int32_t vsLiveAcquire(vsHandle oCamImage, int32_t yLive);
VS_API int32_t vsWaitAcquire(vsHandle oCamImage, int32_t iAcqNum, int32_t eWait);
VS_API int32_t vsSetCoordXform(void *oCamImage, double dXOffset, double dYOffset, double dRotationAngle);
VS_API int32_t vsLocalToGlobal(vsHandle oCamImage, const double *pdLocal, double *pdGlobal);
VS_API int32_t vsGlobalToLocal(vsHandle oCamImage, const double *pdGlobal, double *pdLocal);
VS_API int32_t vsPixelToMM(vsHandle oCamImage, const double *pdPixel, double *pdMM);
VS_API int32_t vsMMToPixel(vsHandle oCamImage, const double *pdMM, double *pdPixel);
VS_API int32_t vsPixelPerMM(vsHandle oCamImage, const double *pdMM, double *pdScale);
VS_API int32_t vsMMPerPixel(vsHandle oCamImage, const double *pdPixel, double *pdScale);
VS_API int32_t vsConvertRect(vsHandle oCamImage, int32_t eConvType, VsStToolRect *ptToolRect, VsStRect *ptImRect);
VS_API void vsEraseToolGraphics(vsHandle oObject);
VS_API int32_t vsReadPoint(vsHandle oCamImage, int32_t iX, int32_t iY);
VS_API int32_t vsWritePoint(vsHandle oCamImage, int32_t iX, int32_t iY, int32_t iPixelValue);
VS_API int32_t vsFill(vsHandle oCamImage, uint32_t uValue);
VS_API int32_t vsReadRect(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iDepth, uint8_t *pbDst, int32_t iDstLen);
VS_API int32_t vsWriteRect(vsHandle oCamImage, const VsStToolRect *ptToolRect, const uint8_t *pbSrc, int32_t iSrcLen);
VS_API int32_t vsDrawRectangle(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iForegroundColor,
                               int32_t iBackgroundColor, int32_t yEraseBackground, int32_t yBlend);

/* calibration */
VS_API int32_t vsCalibrate(vsHandle oCamImage, int32_t iNumPts, const double *pdImagePts, const double *pdWorldPts,
                           double *pdRMS, double *pdMaxError);
VS_API int32_t vsSquaresCalibrate(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iThreshold, int32_t yDarkSquares,
                                  int32_t iMinBlobArea, double dSquareSize, double dSquareSpacing, double dFilterDistFraction,
                                  int32_t yDrawGraphics, double *pdRMS, double *pdMaxError, int32_t *piNumCornersFound,
                                  int32_t *piNumCornersUsed, uint32_t *piResultFlags);
VS_API int32_t vsSaveCalib(vsHandle oCamImage, const char *pcFileName, uint32_t *piResultFlags);
VS_API int32_t vsLoadCalib(vsHandle oCamImage, const char *pcFileName, uint32_t *piResultFlags);
VS_API int32_t vsAutoThreshold(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iMaxInMSB, int32_t yHalfRez,
                               int32_t iNumThresholds, int32_t yBiModal, int32_t iMinArea, int32_t *piThresholds,
                               uint32_t *piResultFlags);

/* geometry */
VS_API double vsStandardDeviation(double dSum, double dSumSq, int32_t iNumSamples);
VS_API double vsPointPointDist(const double *pdA, const double *pdB);
VS_API int32_t vsPointLine(const double *pdPoint, const double *pdLine, double *pdResult);
VS_API int32_t vsLineLineIntersect(const double *pdLineA, const double *pdLineB, double *pdResult);
VS_API int32_t vsThreeDLineLineIntersect(const double *pdLineA, const double *pdLineB, double *pdResult);
VS_API int32_t vsEquiDistTo3Points(const double *pdA, const double *pdB, const double *pdC, double *pdResult);
VS_API int32_t vsLineCircleIntersect(const double *pdLine, const double *pdCenter, double dRadius, double *pdResult);
VS_API int32_t vsCircleCircleIntersect(const double *pdCenterA, double dRadiusA, const double *pdCenterB, double dRadiusB,
                                       double *pdResult);

/* measuring tools */
VS_API int32_t vsCreateLineFitter(vsHandle oCamImage, VsStLineFitter *pt);
VS_API int32_t vsFitLine(VsStLineFitter *pt);
VS_API int32_t vsCreateArcFitter(vsHandle oCamImage, VsStArcFitter *pt);
VS_API int32_t vsFitArc(VsStArcFitter *pt);
VS_API int32_t vsCreateEdgeLocator(vsHandle oCamImage, int32_t iMaxEdges, int32_t sFilterWidth, VsStEdgeLocator *pt);
VS_API int32_t vsLocateEdges(VsStEdgeLocator *pt);
VS_API int32_t vsCreateFTemplate(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iDepth, double dMinAngle,
                                 double dMaxAngle, const double *pdMinScale, const double *pdMaxScale, VsStFTemplate *pt);
VS_API int32_t vsLoadFTemplate(void *oCamImage, VsStFTemplate *pt, const char *pcFileName);
VS_API int32_t vsSaveFTemplate(VsStFTemplate *pt, const char *pcFileName);
VS_API int32_t vsShowFTemplate(VsStFTemplate *pt, vsHandle oCamImage);
VS_API int32_t vsPlanFinder(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iNumTemplates,
                            VsStFTemplate **pptTemplates, double dTimeout, VsStFinder *pt);
VS_API int32_t vsFind(VsStFinder *pt, int32_t iNumTemplates, VsStFTemplate **pptTemplates);
VS_API int32_t vsCreateSelfInspectRegion(vsHandle oInCamImage, vsHandle oOutCamImage, VsStSelfInspectRegion *pt);
VS_API int32_t vsResetSelfInspectSequence(VsStSelfInspectRegion *pt);
VS_API int32_t vsAddLineToSelfInspect(VsStSelfInspectRegion *pt, const double *pdCenter, double dAngle);
VS_API int32_t vsAddArcToSelfInspect(VsStSelfInspectRegion *pt, const double *pdCenter, double dRadius, double dMinAngle,
                                     double dMaxAngle);
VS_API int32_t vsSelfInspectRegion(VsStSelfInspectRegion *pt);
VS_API int32_t vsLightControlSupported(vsHandle oCamImage);
VS_API int32_t vsLightControl(vsHandle oCamImage, int32_t iBankSelect, int32_t iLedBrightness, uint32_t *piResultFlags);

/* pixel tools */
VS_API int32_t vsCreateCopy(vsHandle oInCamImage, int32_t yWorldSpace, const VsStToolRect *ptToolRect, int32_t yProtection,
                            vsHandle oOutCamImage, VsStCopy *pt);
VS_API int32_t vsCopy(VsStCopy *pt);
VS_API int32_t vsCreateThreshold(vsHandle oInCamImage, int32_t iInMSB, int32_t lBlackToWhite, int32_t lWhiteToBlack,
                                 const VsStToolRect *ptToolRect, vsHandle oOutCamImage, int32_t iOutBitPlane,
                                 int32_t yProtectBits, VsStThreshold *pt);
VS_API int32_t vsThreshold(VsStThreshold *pt);
VS_API int32_t vsCreateConvolve(vsHandle oInCamImage, int32_t iInMSB, const VsStToolRect *ptToolRect, vsHandle oOutCamImage,
                                VsStConvolve *pt);
VS_API int32_t vsDefineConvolveKernel(VsStConvolve *pt, int32_t iKernelIndex, int32_t iWidth, int32_t iHeight,
                                      const int16_t *psKernel);
VS_API int32_t vsConvolve(VsStConvolve *pt);
VS_API int32_t vsCreateEdgeFilter(vsHandle oInCamImage, int32_t iInMSB, const VsStToolRect *ptToolRect, int32_t eMethod,
                                  int32_t yThreshold, vsHandle oOutCamImage, int32_t iOutBitPlane, int32_t yProtectBits,
                                  VsStEdgeFilter *pt);
VS_API int32_t vsEdgeFilter(VsStEdgeFilter *pt);
VS_API int32_t vsCreateBMorph(vsHandle oInCamImage, int32_t iInBitPlane, const VsStToolRect *ptToolRect, int32_t eOperation,
                              vsHandle oOutCamImage, int32_t iOutBitPlane, int32_t yProtectBits, VsStBMorph *pt);
VS_API int32_t vsDefineBMorph(VsStBMorph *pt, int32_t iMapIndex, const uint8_t *pbMap);
VS_API int32_t vsBMorph(VsStBMorph *pt);
VS_API int32_t vsCreateGMorph(vsHandle oInCamImage, int32_t iInMSB, const VsStToolRect *ptToolRect, int32_t eOperation,
                              vsHandle oOutCamImage, VsStGMorph *pt);
VS_API int32_t vsGMorph(VsStGMorph *pt);
VS_API int32_t vsCreateBoxcar(vsHandle oInCamImage, const VsStToolRect *ptToolRect, vsHandle oOutCamImage, VsStBoxcar *pt);
VS_API int32_t vsBoxcar(VsStBoxcar *pt);
VS_API int32_t vsCreateArithmetic(vsHandle oInCamImageA, vsHandle oInCamImageB, const VsStToolRect *ptToolRect,
                                  int32_t eOperation, vsHandle oOutCamImage, VsStArithmetic *pt);
VS_API int32_t vsArithmetic(VsStArithmetic *pt);
VS_API int32_t vsCreateTransform(vsHandle oInCamImage, int32_t yBilinear, const VsStToolRect *ptToolRect, vsHandle oOutCamImage,
                                 VsStTransform *pt);
VS_API int32_t vsTransform(VsStTransform *pt);
VS_API int32_t vsCreateHistogram(vsHandle oCamImage, int32_t iInMSB, const VsStToolRect *ptToolRect, VsStHistogram *pt);
VS_API int32_t vsHistogram(VsStHistogram *pt);
VS_API int32_t vsCreateProjection(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iShift, VsStProjection *pt);
VS_API int32_t vsProjection(VsStProjection *pt);
VS_API int32_t vsCreatePixelCounter(vsHandle oCamImage, int32_t eMode, int32_t iBitPlane, const VsStToolRect *ptToolRect,
                                    int32_t yCountWhitePixels, VsStPixelCounter *pt);
VS_API int32_t vsCountPixels(VsStPixelCounter *pt);
VS_API int32_t vsCreatePixRotCnt(vsHandle oCamImage, VsStPixCntRot *pt);
VS_API int32_t vsCountRotPixels(VsStPixCntRot *pt);
VS_API int32_t vsCreateAutoGainOffset(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iMaxInMSB,
                                      int32_t lAllowedLowSaturate, int32_t lAllowedHighSaturate, int32_t yApply,
                                      VsStAutoGainOffset *pt);
VS_API int32_t vsAutoGainOffset(VsStAutoGainOffset *pt);
VS_API int32_t vsCreateClearGrip(vsHandle oCamImage, const uint8_t *pbMask, int32_t iMaskLen, double dLowCenterY,
                                 double dUpCenterY, VsStClearGrip *pt);
VS_API int32_t vsClearGrip(VsStClearGrip *pt);
VS_API int32_t vsCreateConnectivity(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t lMinArea, int32_t iMaxBlobs,
                                    int32_t iMaxActiveBlobs, int32_t iMaxRunLengths, VsStConnectivityEnviron *pt);
VS_API int32_t vsConnectivity(VsStConnectivityEnviron *pt);
VS_API int32_t vsFindConnectivityBlob(VsStConnectivityEnviron *pt, int32_t iRelation);
VS_API int32_t vsFindConnectivityBlobAtLoc(VsStConnectivityEnviron *pt, double dXLoc, double dYLoc);
VS_API double vsGetConnectivityDoubleFeature(VsStConnectivityEnviron *pt, int32_t iFeature);
VS_API int32_t vsGetConnectivityLongFeature(VsStConnectivityEnviron *pt, int32_t iFeature);
VS_API int32_t vsGetConnectivityBlobImageBorder(VsStConnectivityEnviron *pt, int32_t eSide, uint8_t *pbData, int32_t iDataLen,
                                                int32_t *piRange);
VS_API int32_t vsGetConnectivityBorderChain(VsStConnectivityEnviron *pt, int32_t *piChain, int32_t iChainLen, double *pdStart);
VS_API int32_t vsCreate2DTemplate(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iDepth, int32_t iFlags,
                                  VsStCTemplate *pt);
VS_API int32_t vsCreate1DTemplate(vsHandle oCamImage, const VsStToolRect *ptToolRect, int32_t iDepth, int32_t iFlags,
                                  VsStCTemplate *pt);
VS_API int32_t vsSaveTemplate(VsStCTemplate *pt, const char *pcFileName);
VS_API int32_t vsLoadTemplate(int64_t lHandle, const char *pcFileName, int32_t iArg2, int32_t iArg3, int32_t iArg4,
                              int32_t yReUseTemplate, VsStCTemplate *pt);
VS_API int32_t vsCreateCorrelate(vsHandle oCamImage, const VsStToolRect *ptToolRect, VsStCTemplate *ptTemplate, VsStCorrelate *pt);
VS_API int32_t vsCorrelate(VsStCorrelate *pt);

#ifdef __cplusplus
}
#endif

#endif
