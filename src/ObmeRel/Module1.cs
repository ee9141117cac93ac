/*
 * Declares the P/Invoke bindings that the wrapper classes use to call vsClassLib.dll and the
 * Universal C Runtime. Every binding is cdecl with ExactSpelling, so the loader looks for the
 * export under exactly the given name and the caller pops the arguments. Native objects are passed
 * either as long handles or as raw pointers to structs. No marshalling touches those structs, so
 * each managed struct layout must match the native one byte for byte. A wrapper such as Threshold
 * mallocs a struct, fills it with a vsCreate... call, runs the matching operation on it, reads
 * errors through vsErrorString or vsErrorPrint, and releases it with vsDispose followed by free.
 */
using System.Runtime.InteropServices;

namespace ObmeRel
{
/// <summary>
/// The native entry points that the wrapper's classes call: vsClassLib.dll and the C runtime (ucrtbase.dll).
/// </summary>
internal static class Module1
{
  /// <summary>
  /// ulong stands in for size_t, which is 8 bytes in a 64-bit process. Memory from this call lives
  /// on the native heap, the garbage collector does not see it, and it goes back only through free
  /// below.
  /// </summary>
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static void* malloc ( ulong size );
  /// <summary>
  /// Threshold calls this right after vsDispose. Whatever the native side attached to the struct is
  /// released first, and only then is the block itself returned to the heap.
  /// </summary>
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static void free ( void* memblock );
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int fflush ( void* stream );
  /// <summary>
  /// The Universal CRT exposes its standard streams through this function: index 0 is stdin, 1 is
  /// stdout and 2 is stderr. The FILE pointer it returns is what fflush above expects.
  /// </summary>
  [ DllImport ( "ucrtbase.dll"   , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static void* __acrt_iob_func ( uint index );
  /// <summary>
  /// The parameter is untyped, so this one export can take any Vs struct. Threshold passes the
  /// block that vsCreateThreshold filled and frees that block itself immediately afterwards.
  /// </summary>
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static void vsDispose ( void* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static void vsErrorPrint ( void* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static sbyte* vsErrorString ( void* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static void vsErrorCPrint ( uint uClass, int iFlags );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static sbyte* vsErrorCString ( uint uClass, int iFlags );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsInitialize (  );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsTerminate (  );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static long vsCreateVisionEnviron ( int eAcquireHardware, sbyte* pcConfig, uint* piResultFlags );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsInqEnvironInfo ( long oVisionEnv, VsStEnvironInfo* ptInfo );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsSetEnvironInfo ( long oVisionEnv, VsStEnvironInfo* ptInfo );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsInqDisplayInfo ( long oVisionEnv, VsStDisplayInfo* ptInfo );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsSetDisplayInfo ( long oVisionEnv, VsStDisplayInfo* ptInfo );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsAttachThread (  );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsDetachThread ( long lReserved );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsImageChanges ( long oVisionEnv, long oCamImage );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static void RedoDisplayWnd ( CDisplayWndBase* ptDisplayWnd );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static long vsCreateCamImage ( long oVisionEnv, long oParent, long oParent2, int iWidth, int iHeight, int iBufType, int iPixelSize, int iFlags );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsInqCamImageInfo ( long oCamImage, VsStCamImageInfo* ptInfo );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsSetCamImageInfo ( long oCamImage, VsStCamImageInfo* ptInfo );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsAcquire ( long oCamImage, int eWait );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLiveAcquire ( long oCamImage, int yLive );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsWaitAcquire ( long oCamImage, int iAcqNum, int eWait );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsSetCoordXform ( void* oCamImage, double dXOffset, double dYOffset, double dRotationAngle );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLocalToGlobal ( long oCamImage, double* pdLocal, double* pdGlobal );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsGlobalToLocal ( long oCamImage, double* pdGlobal, double* pdLocal );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsPixelToMM ( long oCamImage, double* pdPixel, double* pdMM );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsMMToPixel ( long oCamImage, double* pdMM, double* pdPixel );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsPixelPerMM ( long oCamImage, double* pdMM, double* pdScale );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsMMPerPixel ( long oCamImage, double* pdPixel, double* pdScale );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsConvertRect ( long oCamImage, int eConvType, VsStToolRect* ptToolRect, VsStRect* ptImRect );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static void vsEraseToolGraphics ( long oObject );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsReadPoint ( long oCamImage, int iX, int iY );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsWritePoint ( long oCamImage, int iX, int iY, int iPixelValue );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsFill ( long oCamImage, uint uValue );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsFill ( void* oCamImage, uint uValue );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsReadRect ( long oCamImage, VsStToolRect* ptToolRect, int iDepth, byte* pbDst, int iDstLen );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsWriteRect ( long oCamImage, VsStToolRect* ptToolRect, byte* pbSrc, int iSrcLen );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsDrawRectangle ( long oCamImage, VsStToolRect* ptToolRect, int iForegroundColor, int iBackgroundColor, int yEraseBackground, int yBlend );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCalibrate ( long oCamImage, int iNumPts, double* pdImagePts, double* pdWorldPts, double* pdRMS, double* pdMaxError );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsSquaresCalibrate ( long oCamImage, VsStToolRect* ptToolRect, int iThreshold, int yDarkSquares, int iMinBlobArea, double dSquareSize, double dSquareSpacing, double dFilterDistFraction, int yDrawGraphics, double* pdRMS, double* pdMaxError, int* piNumCornersFound, int* piNumCornersUsed, uint* piResultFlags );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsSaveCalib ( long oCamImage, sbyte* pcFileName, uint* piResultFlags );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLoadCalib ( long oCamImage, sbyte* pcFileName, uint* piResultFlags );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsAutoThreshold ( long oCamImage, VsStToolRect* ptToolRect, int iMaxInMSB, int yHalfRez, int iNumThresholds, int yBiModal, int iMinArea, int* piThresholds, uint* piResultFlags );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static double vsStandardDeviation ( double dSum, double dSumSq, int iNumSamples );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static double vsPointPointDist ( double* pdA, double* pdB );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsPointLine ( double* pdPoint, double* pdLine, double* pdResult );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLineLineIntersect ( double* pdLineA, double* pdLineB, double* pdResult );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsThreeDLineLineIntersect ( double* pdLineA, double* pdLineB, double* pdResult );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsEquiDistTo3Points ( double* pdA, double* pdB, double* pdC, double* pdResult );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLineCircleIntersect ( double* pdLine, double* pdCenter, double dRadius, double* pdResult );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCircleCircleIntersect ( double* pdCenterA, double dRadiusA, double* pdCenterB, double dRadiusB, double* pdResult );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateLineFitter ( long oCamImage, VsStLineFitter* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsFitLine ( VsStLineFitter* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateArcFitter ( long oCamImage, VsStArcFitter* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsFitArc ( VsStArcFitter* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateEdgeLocator ( long oCamImage, int iMaxEdges, int sFilterWidth, VsStEdgeLocator* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLocateEdges ( VsStEdgeLocator* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateFTemplate ( long oCamImage, VsStToolRect* ptToolRect, int iDepth, double dMinAngle, double dMaxAngle, double* pdMinScale, double* pdMaxScale, VsStFTemplate* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLoadFTemplate ( void* oCamImage, VsStFTemplate* ptStruct, sbyte* pcFileName );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsSaveFTemplate ( VsStFTemplate* ptStruct, sbyte* pcFileName );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsShowFTemplate ( VsStFTemplate* ptStruct, long oCamImage );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsPlanFinder ( long oCamImage, VsStToolRect* ptToolRect, int iNumTemplates, VsStFTemplate** pptTemplates, double dTimeout, VsStFinder* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsFind ( VsStFinder* ptStruct, int iNumTemplates, VsStFTemplate** pptTemplates );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateSelfInspectRegion ( long oInCamImage, long oOutCamImage, VsStSelfInspectRegion* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsResetSelfInspectSequence ( VsStSelfInspectRegion* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsAddLineToSelfInspect ( VsStSelfInspectRegion* ptStruct, double* pdCenter, double dAngle );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsAddArcToSelfInspect ( VsStSelfInspectRegion* ptStruct, double* pdCenter, double dRadius, double dMinAngle, double dMaxAngle );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsSelfInspectRegion ( VsStSelfInspectRegion* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLightControlSupported ( long oCamImage );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLightControl ( long oCamImage, int iBankSelect, int iLedBrightness, uint* piResultFlags );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateThreshold ( long oInCamImage, int iInMSB, int lBlackToWhite, int lWhiteToBlack, VsStToolRect* ptToolRect, long oOutCamImage, int iOutBitPlane, int yProtectBits, VsStThreshold* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsThreshold ( VsStThreshold* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateEdgeFilter ( long oInCamImage, int iInMSB, VsStToolRect* ptToolRect, int eMethod, int yThreshold, long oOutCamImage, int iOutBitPlane, int yProtectBits, VsStEdgeFilter* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsEdgeFilter ( VsStEdgeFilter* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateGMorph ( long oInCamImage, int iInMSB, VsStToolRect* ptToolRect, int eOperation, long oOutCamImage, VsStGMorph* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsGMorph ( VsStGMorph* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateArithmetic ( long oInCamImageA, long oInCamImageB, VsStToolRect* ptToolRect, int eOperation, long oOutCamImage, VsStArithmetic* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsArithmetic ( VsStArithmetic* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateTransform ( long oInCamImage, int yBilinear, VsStToolRect* ptToolRect, long oOutCamImage, VsStTransform* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsTransform ( VsStTransform* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateHistogram ( long oCamImage, int iInMSB, VsStToolRect* ptToolRect, VsStHistogram* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsHistogram ( VsStHistogram* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateProjection ( long oCamImage, VsStToolRect* ptToolRect, int iShift, VsStProjection* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsProjection ( VsStProjection* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreatePixelCounter ( long oCamImage, int eMode, int iBitPlane, VsStToolRect* ptToolRect, int yCountWhitePixels, VsStPixelCounter* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCountPixels ( VsStPixelCounter* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreatePixRotCnt ( long oCamImage, VsStPixCntRot* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCountRotPixels ( VsStPixCntRot* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreate2DTemplate ( long oCamImage, VsStToolRect* ptToolRect, int iDepth, int iFlags, VsStCTemplate* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsSaveTemplate ( VsStCTemplate* ptStruct, sbyte* pcFileName );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsLoadTemplate ( long lHandle, sbyte* pcFileName, int iArg2, int iArg3, int iArg4, int yReUseTemplate, VsStCTemplate* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCreateCorrelate ( long oCamImage, VsStToolRect* ptToolRect, VsStCTemplate* ptTemplate, VsStCorrelate* ptStruct );
  [ DllImport ( "vsClassLib.dll" , CallingConvention=CallingConvention.Cdecl, ExactSpelling=true ) ]
  internal unsafe extern static int vsCorrelate ( VsStCorrelate* ptStruct );
} // End Class Module1
}
