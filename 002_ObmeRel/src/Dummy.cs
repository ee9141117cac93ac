using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
    public class Transform : IDisposable
    {
        private unsafe VsStTransform* ptTransform;
        public DisplayMode eInDisplayMode;
        public DisplayMode eOutDisplayMode;
        private unsafe void* _oInCamImage;
        private unsafe void* _oOutCamImage;
        public vbVsToolRect tToolRect;
        public vbVsToolRect tOutClipToolRect;
        public double[,] dTrans;
        public int yBilinear;
        public int yWorldSpace;
        public ResultFlags iResultFlags;

        public enum ResultFlags
        {
            TRANSFORM_INVALID_CAM_IMAGE = 1,
            TRANSFORM_ALLOC_FAILED = 2,
            TRANSFORM_INVALID_TRANSFORM = 4,
            TRANSFORM_INVALID_INPUT_RECT = 8,
            TRANSFORM_INVALID_CLIPPING_RECT = 0x10,
            TRANSFORM_INVALID_ACQUISITION = 0x20,
            TRANSFORM_INVALID_STRUCT = 0x40,
            TRANSFORM_NO_LICENSE = 0x80,
            TRANSFORM_INPUT_RECT_CLIPPED = 0x10000,
            TRANSFORM_CLIPPING_RECT_CLIPPED = 0x20000,
            OK = 0
        }

        public unsafe void ErrorPrint()
        {
            Module1.vsErrorPrint((void*)this.ptTransform);
            Module1.fflush(Module1.__acrt_iob_func(2));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            string str = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString((void*)this.ptTransform));
            GC.KeepAlive(this);
            return str;
        }

        private unsafe void DisposeNative()
        {
            Module1.vsDispose((void*)this.ptTransform);
            Module1.free((void*)this.ptTransform);
            GC.KeepAlive(this);
        }

        private unsafe void FreeNative()
        {
            Module1.free((void*)this.ptTransform);
            GC.KeepAlive(this);
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
        {
            if (A_0)
            {
                this.DisposeNative();
            }
            else
            {
                this.FreeNative();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }
    }
}

[StructLayout(LayoutKind.Sequential, Size = 27), NativeCppClass]
internal struct NativeRecord27
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 30), NativeCppClass]
internal struct NativeRecord30
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 33), NativeCppClass]
internal struct NativeRecord33
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 34), NativeCppClass]
internal struct NativeRecord34
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 35), NativeCppClass]
internal struct NativeRecord35
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 36), NativeCppClass]
internal struct NativeRecord36
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 38), NativeCppClass]
internal struct NativeRecord38
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 19), NativeCppClass]
internal struct NativeRecord19
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 47), NativeCppClass]
internal struct NativeRecord47
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 28), NativeCppClass]
internal struct NativeIntBlockWide28
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 12), NativeCppClass]
internal struct NativeIntBlock12
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 20), NativeCppClass]
internal struct NativeIntBlock20
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 28), NativeCppClass]
internal struct NativeIntBlock28
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 36), NativeCppClass]
internal struct NativeIntBlock36
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 44), NativeCppClass]
internal struct NativeIntBlock44
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 12), NativeCppClass]
internal struct NativeIntBlockSmall12
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct AFX_MAINTAIN_STATE2
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 264), NativeCppClass]
internal struct AFX_MODULE_STATE
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct AFX_MSGMAP
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 112), NativeCppClass]
internal struct CArchive
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 40), NativeCppClass]
internal struct CCreateContext
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 32), NativeCppClass]
internal struct CDC
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 24), NativeCppClass]
internal struct CDataExchange
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 344), NativeCppClass]
internal struct CDisplayWnd
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 272), NativeCppClass]
internal struct CDisplayWndBase
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct CDumpContext
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 232), NativeCppClass]
internal struct CMsgWnd
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
internal struct CObject
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 112), NativeCppClass]
internal struct CPaintDC
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct CRect
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 48), NativeCppClass]
internal struct CRuntimeClass
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 376), NativeCppClass]
internal struct CWinApp
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 232), NativeCppClass]
internal struct CWnd
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 64), NativeCppClass]
internal struct EHExceptionRecord
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 4), NativeCppClass]
internal struct HDC__
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 4), NativeCppClass]
internal struct HINSTANCE__
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 4), NativeCppClass]
internal struct HRGN__
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 4), NativeCppClass]
internal struct HWND__
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
internal struct ICLRRuntimeHost
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
internal struct ICorRuntimeHost
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
internal struct IUnknown
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct PostDllMain
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct UtRect
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 168), NativeCppClass]
internal struct VdmDisplayConfig
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 72), NativeCppClass]
internal struct VdmRenderCallbackInfo
{
    private long alignmentMember;
}

public struct VsDSProperties
{
    public string PropertyName;
    public int ySupported;
    public int lDefault;
    public int lCurrentValue;
    public int lMin;
    public int lMax;
    public int lDelta;
}

public struct VsDSResolutions
{
    public int iResolution;
    public int yUsable;
    public int iMinSizeX;
    public int iMinSizeY;
    public int iMaxSizeX;
    public int iMaxSizeY;
    public int iGranularityX;
    public int iGranularityY;
    public int iMinFrameRate;
    public int iMaxFrameRate;
    public int iBitCount;
    public string SubType;
}

public struct VsDirectShowCameras
{
    public string DeviceName;
    public int iNumResolutions;
    public int iVirtualCamNum;
    public VsDSResolutions[] tResolutions;
    public int iSelectedResolution;
    public int iNumProperties;
    public VsDSProperties[] tProperties;
    public int iWidth;
    public int iHeight;
    public int iFrameRate;
    public int yStreaming;
    public int yColorCamera;
    public int yReverseOrder;
    public int yEnabled;
}

public struct VsGenieCameras
{
    public string MACname;
    public int iVirtualCamNum;
    public int iWidth;
    public int iHeight;
    public int yColorCamera;
    public int yEnabled;
}

public struct VsIPortDevice
{
    public int iIPort2Connected;
    public int iIPort6Connected;
    public string MACname;
    public string IPname;
}

public struct VsPeakAOI
{
    public int iMinX;
    public int iMinY;
    public int iMaxX;
    public int iMaxY;
    public int iIncX;
    public int iIncY;
    public int iMinW;
    public int iMinH;
    public int iMaxW;
    public int iMaxH;
    public int iIncW;
    public int iIncH;
}

public struct VsPeakCameras
{
    public string cameraID;
    public int iVirtualCamNum;
    public VsPeakResolutions[] tResolutions;
    public int iNumResolutions;
    public int iSelectedResolution;
    public int iNumProperties;
    public VsPeakProperties[] tProperties;
    public VsPeakAOI tAOI;
    public int iWidth;
    public int iHeight;
    public int yColorCamera;
    public int yEnabled;
}

public struct VsPeakProperties
{
    public string PropertyName;
    public int ySupported;
    public int lDefault;
    public int lCurrentValue;
    public int lMin;
    public int lMax;
    public int lDelta;
    public int lSCFlag;
}

public struct VsPeakResolutions
{
    public int iFormatID;
    public int iWidth;
    public int iHeight;
    public int iStartX;
    public int iStartY;
    public int iBinningMode;
    public int iSubsamplingMode;
    public string cFormatName;
}

[StructLayout(LayoutKind.Sequential, Size = 736), NativeCppClass]
internal struct VsStArcFitter
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 360), NativeCppClass]
internal struct VsStArithmetic
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 368), NativeCppClass]
internal struct VsStAutoGainOffset
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 4360), NativeCppClass]
internal struct VsStBMorph
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 144), NativeCppClass]
internal struct VsStBoxcar
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 208), NativeCppClass]
public struct VsStCTemplate
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 448), NativeCppClass]
internal struct VsStCamImageInfo
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 1312), NativeCppClass]
internal struct VsStClearGrip
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 240), NativeCppClass]
internal struct VsStConnectivityEnviron
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 1016), NativeCppClass]
internal struct VsStConvolve
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 216), NativeCppClass]
internal struct VsStCorrelate
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 92), NativeCppClass]
internal struct VsStDSProperties
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 188), NativeCppClass]
internal struct VsStDSResolutions
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 304), NativeCppClass]
internal struct VsStDisplayInfo
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 296), NativeCppClass]
internal struct VsStEdgeFilter
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 336), NativeCppClass]
internal struct VsStEdgeLocator
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 466336), NativeCppClass]
internal struct VsStEnvironInfo
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 952), NativeCppClass]
public struct VsStFTemplate
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 920), NativeCppClass]
internal struct VsStFinder
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 240), NativeCppClass]
internal struct VsStGMorph
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 256), NativeCppClass]
internal struct VsStHistogram
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 544), NativeCppClass]
internal struct VsStLineFitter
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 92), NativeCppClass]
internal struct VsStPeakProperties
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 92), NativeCppClass]
internal struct VsStPeakResolutions
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 2824), NativeCppClass]
internal struct VsStPixCntRot
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 216), NativeCppClass]
internal struct VsStPixelCounter
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 232), NativeCppClass]
internal struct VsStProjection
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct VsStRect
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 10912), NativeCppClass]
internal struct VsStSelfInspectRegion
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 224), NativeCppClass]
internal struct VsStThreshold
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 40), NativeCppClass]
internal struct VsStToolRect
{
    private double alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 256), NativeCppClass]
internal struct VsStTransform
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 92), NativeCppClass]
internal struct VsStUEyeProperties
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 92), NativeCppClass]
internal struct VsStUEyeResolutions
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 288), NativeCppClass]
internal struct VsStructCamImage
{
    private long alignmentMember;
}

public struct VsUEyeAOI
{
    public int iMinX;
    public int iMinY;
    public int iMaxX;
    public int iMaxY;
    public int iIncX;
    public int iIncY;
    public int iMinW;
    public int iMinH;
    public int iMaxW;
    public int iMaxH;
    public int iIncW;
    public int iIncH;
}

public struct VsUEyeCameras
{
    public string cameraID;
    public int iVirtualCamNum;
    public VsUEyeResolutions[] tResolutions;
    public int iNumResolutions;
    public int iSelectedResolution;
    public int iNumProperties;
    public VsUEyeProperties[] tProperties;
    public VsUEyeAOI tAOI;
    public int iWidth;
    public int iHeight;
    public int yColorCamera;
    public int yEnabled;
}

public struct VsUEyeProperties
{
    public string PropertyName;
    public int ySupported;
    public int lDefault;
    public int lCurrentValue;
    public int lMin;
    public int lMax;
    public int lDelta;
    public int lSCFlag;
}

public struct VsUEyeResolutions
{
    public int iFormatID;
    public int iWidth;
    public int iHeight;
    public int iStartX;
    public int iStartY;
    public int iBinningMode;
    public int iSubsamplingMode;
    public string cFormatName;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal struct _EXCEPTION_POINTERS
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), UnsafeValueType, NativeCppClass]
internal struct _GUID
{
    private int alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 64), NativeCppClass]
internal struct _IMAGE_DOS_HEADER
{
    private short alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 40), NativeCppClass]
internal struct _RTL_CRITICAL_SECTION
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 184), NativeCppClass]
internal struct _VsStCopy
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 40), NativeCppClass]
internal struct _VsStructFileIOControl
{
    private long alignmentMember;
}

[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass, UnsafeValueType]
internal struct __s_GUID
{
    private int alignmentMember;
}
