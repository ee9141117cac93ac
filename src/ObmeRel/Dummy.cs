/*
 * Wraps a native image transform record. Transform allocates a 256-byte VsStTransform in unmanaged
 * memory and has vsCreateTransform fill it. It then copies the record's settings into public
 * managed fields. Each DoIt copies those fields back into the record, calls vsTransform and reads
 * the result flags. Only InitInputs and CopyInputs move settings between the two copies, so edits
 * to the public fields take effect at the next DoIt. The rest of the file declares sequential
 * layouts: fully described records whose field offsets are what native code reads through
 * pointers, opaque fixed-size blocks with a single alignment member, and public managed mirrors of
 * camera records that use strings and arrays where the native records use fixed buffers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
    /// <summary>
    /// Owns one unmanaged VsStTransform block for its whole life. The constructor creates the
    /// pointer and Dispose releases it. Every other member dereferences it, so none of them may run
    /// after Dispose has set it to null.
    /// </summary>
    public class Transform : IDisposable
    {
        /// <summary>
        /// Points at memory from Module1.malloc rather than the managed heap, so the garbage
        /// collector neither moves nor frees it; only DisposeNative and FreeNative release it.
        /// </summary>
        private unsafe VsStTransform* ptTransform;
        /// <summary>
        /// The managed enum here is a plain int in the native record. CopyInputs and InitInputs
        /// cast between the two without range checks, so any int the native record holds appears as
        /// an enum value even if it has no name.
        /// </summary>
        public DisplayMode eInDisplayMode;
        public DisplayMode eOutDisplayMode;
        /// <summary>
        /// Raw addresses of the input and output camera images, cast from the long arguments; the
        /// constructor also passes the same long values straight to vsCreateTransform.
        /// </summary>
        private unsafe void* _oInCamImage;
        private unsafe void* _oOutCamImage;
        /// <summary>
        /// Mirror of the native tToolRect; its dCenter array must hold at least two elements,
        /// because VsStToolRect.From and CopyTo index [0] and [1] without checks.
        /// </summary>
        public vbVsToolRect tToolRect;
        public vbVsToolRect tOutClipToolRect;
        /// <summary>
        /// 3x3 managed copy of the nine-double native dTrans, stored row-major: native index i maps
        /// to [i / 3, i % 3].
        /// </summary>
        public double[,] dTrans;
        /// <summary>
        /// Ints rather than bools, copied unchanged to and from the native record's int fields.
        /// </summary>
        public int yBilinear;
        public int yWorldSpace;
        /// <summary>
        /// Refreshed from the native record after each DoIt; the constructor sets every bit when
        /// creation fails.
        /// </summary>
        public ResultFlags iResultFlags;

        /// <summary>
        /// The parameters yBilinear and tToolRect hide the fields of the same name. The arguments
        /// go only to vsCreateTransform, and InitInputs then fills the fields from whatever the
        /// native call left in the record. oInCamImage and oOutCamImage are treated as addresses.
        /// </summary>
        public unsafe Transform(long oInCamImage, int yBilinear, vbVsToolRect tToolRect, long oOutCamImage)
        {
            // 256 bytes is the declared Size of VsStTransform. Its fields end at byte 192: 8 for
            // the header ints, 16 for the two longs, 8 for the modes, 80 for two 40-byte rects, 72
            // for dTrans and 8 for the last two ints.
            void* ptr = Module1.malloc(256uL);
            this.ptTransform = (VsStTransform*)ptr;
            this._oInCamImage = (void*)oInCamImage;
            this._oOutCamImage = (void*)oOutCamImage;
            // These arrays must exist before InitInputs, because VsStToolRect.CopyTo writes
            // dCenter[0] and [1] into them; with null arrays CopyTo would throw a
            // NullReferenceException.
            this.tToolRect.dCenter = new double[2];
            this.tOutClipToolRect.dCenter = new double[2];
            this.dTrans = new double[3, 3];
            // The native call takes a pointer to the VsStToolRect layout, so the managed rect is
            // converted into a stack local and its address is passed.
            VsStToolRect rect = VsStToolRect.From(tToolRect);
            int result = Module1.vsCreateTransform(oInCamImage, yBilinear, &rect, oOutCamImage, (VsStTransform*)ptr);
            // Runs whatever the result is, so the fields mirror the record even after a failed
            // create.
            this.InitInputs();
            // A nonzero create result sets the flags to -1, which has every bit set, so
            // (iResultFlags & X) != 0 holds for every member X. A zero result leaves the field at
            // its default OK (0).
            if (result != 0)
            {
                this.iResultFlags = (ResultFlags)(-1);
            }
        }

        /// <summary>
        /// Runs one transform: pushes the public fields into the record, calls vsTransform, then
        /// pulls the flags back. It returns vsTransform's own code, where 0 is treated as success
        /// by the (result == 0) test.
        /// </summary>
        public unsafe int DoIt()
        {
            // Must come first, so that edits made to the public fields since the last run reach
            // the native record before vsTransform reads it.
            this.CopyInputs();
            int result = Module1.vsTransform(this.ptTransform);
            this.CopyOutputs((result == 0) ? 1 : 0);
            return result;
        }

        /// <summary>
        /// Copies the same seven settings that CopyInputs writes, in the opposite direction.
        /// Neither method touches iStructType, iResultFlags or the image addresses in the record.
        /// </summary>
        private unsafe void InitInputs()
        {
            this.eInDisplayMode = (DisplayMode)this.ptTransform->eInDisplayMode;
            this.eOutDisplayMode = (DisplayMode)this.ptTransform->eOutDisplayMode;
            this.ptTransform->tToolRect.CopyTo(ref this.tToolRect);
            this.ptTransform->tOutClipToolRect.CopyTo(ref this.tOutClipToolRect);
            // Unpacks the nine doubles row by row: i = 5 gives 5 / 3 = 1 and 5 % 3 = 2, so native
            // dTrans[5] lands in this.dTrans[1, 2].
            for (int i = 0; i < 9; i++)
            {
                this.dTrans[i / 3, i % 3] = this.ptTransform->dTrans[i];
            }
            this.yBilinear = this.ptTransform->yBilinear;
            this.yWorldSpace = this.ptTransform->yWorldSpace;
            // Keeps this instance reachable until after the last dereference of ptTransform; the
            // same call closes each member that uses the pointer.
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Writes the seven managed settings into the native record; everything else in it stays as
        /// vsCreateTransform or vsTransform left it.
        /// </summary>
        private unsafe void CopyInputs()
        {
            this.ptTransform->eInDisplayMode = (int)this.eInDisplayMode;
            this.ptTransform->eOutDisplayMode = (int)this.eOutDisplayMode;
            // From builds a fresh VsStToolRect each time and the whole 40-byte struct is assigned,
            // so no part of the previous native rect survives.
            this.ptTransform->tToolRect = VsStToolRect.From(this.tToolRect);
            this.ptTransform->tOutClipToolRect = VsStToolRect.From(this.tOutClipToolRect);
            for (int i = 0; i < 9; i++)
            {
                // Packs the 3x3 array back row-major, the exact inverse of the loop in InitInputs.
                // Since dTrans is a public field, it must still be at least 3x3 here or the
                // indexing throws.
                this.ptTransform->dTrans[i] = this.dTrans[i / 3, i % 3];
            }
            this.ptTransform->yBilinear = this.yBilinear;
            this.ptTransform->yWorldSpace = this.yWorldSpace;
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Reads only the result flags back. The native uint is cast to the enum, so a pattern such
        /// as 0x10008 arrives as TRANSFORM_INPUT_RECT_CLIPPED combined with
        /// TRANSFORM_INVALID_INPUT_RECT.
        /// </summary>
        private unsafe void CopyOutputs(int yOk)
        {
            this.iResultFlags = (ResultFlags)this.ptTransform->iResultFlags;
            GC.KeepAlive(this);
        }

        /// <summary>
        /// The values are distinct powers of two, so several can be combined in one result. Bits
        /// 0x1 to 0x80 sit in the low byte, and the two clipped values sit apart at 0x10000 and
        /// 0x20000. OK, at zero, means no bit is set.
        /// </summary>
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

        /// <summary>
        /// Has the native library print the record's error. It then flushes the C runtime stream
        /// returned by __acrt_iob_func(2), stderr, so the text is written out before control
        /// returns.
        /// </summary>
        public unsafe void ErrorPrint()
        {
            Module1.vsErrorPrint(this.ptTransform);
            Module1.fflush(Module1.__acrt_iob_func(2));
            GC.KeepAlive(this);
        }

        /// <summary>
        /// vsErrorString returns a char pointer that is read as ANSI text and copied into a new
        /// managed string; a null pointer yields null rather than an empty string.
        /// </summary>
        public unsafe string ErrorString()
        {
            string str = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(this.ptTransform));
            GC.KeepAlive(this);
            return str;
        }

        /// <summary>
        /// Full release: vsDispose receives the pointer before free runs, so the block is still
        /// allocated during that call. The pointer is then cleared.
        /// </summary>
        private unsafe void DisposeNative()
        {
            Module1.vsDispose(this.ptTransform);
            Module1.free(this.ptTransform);
            this.ptTransform = null;
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Returns the block to free without calling vsDispose; unlike DisposeNative, it does not
        /// clear ptTransform.
        /// </summary>
        private unsafe void FreeNative()
        {
            Module1.free(this.ptTransform);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// disposing = true, the path taken from the public Dispose, runs the full native teardown;
        /// false frees only the memory block.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.DisposeNative();
            }
            else
            {
                this.FreeNative();
            }
        }

        /// <summary>
        /// Public teardown: full native release, then GC.SuppressFinalize so the runtime will not
        /// finalize this object later. Afterwards ptTransform is null.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }
    }
}

/// <summary>
/// Opaque block: it declares only a total Size and one private alignment member, so managed code
/// can reserve or point at storage of that length but can reach no field. Size fixes the byte count
/// (27 here), while the long member sets 8-byte alignment; the blocks up to NativeRecord47 follow
/// the same pattern.
/// </summary>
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

/// <summary>
/// Same opaque pattern with an int member, so 4-byte alignment. NativeIntBlockWide28 and
/// NativeIntBlock28 share 28 bytes, and NativeIntBlock12 and NativeIntBlockSmall12 share 12 bytes,
/// yet each pair stays as two distinct types.
/// </summary>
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

/// <summary>
/// Further opaque blocks, each known only by its size (for example 264 bytes for AFX_MODULE_STATE
/// and 376 for CWinApp), with no readable field.
/// </summary>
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

/// <summary>
/// Sixteen bytes with int alignment, the same size as VsStRect, but no fields are declared.
/// </summary>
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

/// <summary>
/// Four-byte opaque blocks with int alignment and no readable field.
/// </summary>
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

/// <summary>
/// Managed counterpart of VsStDSProperties: the same six property ints in the same order, with
/// PropertyName as a string instead of a 64-byte buffer and without iReserved.
/// </summary>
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

/// <summary>
/// The same eleven ints in the same order as VsStDSResolutions, then SubType as a string where the
/// native record has a 144-byte buffer.
/// </summary>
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

/// <summary>
/// Managed counterpart of VsStDSCamera. The native record embeds fixed byte buffers with room for
/// 16 resolution records and 16 property records. This struct holds them as arrays of the managed
/// mirrors, each next to its count field, and has no counterpart for the native iPad.
/// </summary>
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

/// <summary>
/// Mirrors VsStGenieCamera, with MACname as a string in place of its 32-byte buffer and without the
/// trailing iPad.
/// </summary>
public struct VsGenieCameras
{
    public string MACname;
    public int iVirtualCamNum;
    public int iWidth;
    public int iHeight;
    public int yColorCamera;
    public int yEnabled;
}

/// <summary>
/// Mirrors VsStIPortDevice, with strings where the native record has two 32-byte buffers.
/// </summary>
public struct VsIPortDevice
{
    public int iIPort2Connected;
    public int iIPort6Connected;
    public string MACname;
    public string IPname;
}

/// <summary>
/// Twelve ints, field for field the same as VsUEyeAOI.
/// </summary>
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

/// <summary>
/// Here tResolutions comes before iNumResolutions, unlike VsDirectShowCameras. The native
/// VsStPeakResolutions and VsStPeakProperties are opaque 92-byte blocks, so no field mapping to
/// them is declared.
/// </summary>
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

/// <summary>
/// The same fields as VsDSProperties, plus lSCFlag at the end.
/// </summary>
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

/// <summary>
/// Same fields as VsUEyeResolutions, with cFormatName as the only string.
/// </summary>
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

/// <summary>
/// Like most tool records below, it opens with iStructType and a uint iResultFlags, eight bytes in
/// all, so oCamImage starts 8-aligned. Its fields end at byte 176, and Size = 736 pads the struct
/// beyond that. iPad0 fills bytes 116 to 119, so dSigmaFilter starts at 120.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 736), NativeCppClass]
internal unsafe struct VsStArcFitter
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public fixed double dNominalCenter[2];
    public double dNominalRadius, dSearchRadiusRange, dSearchMinAngle, dSearchMaxAngle;
    public int sFindWhat, sUseWhichEdges, lDesiredAlg, eDrawEdgePoints;
    public int sGradDiffWidth, sBitPlane, sThresh, yBrightCircle;
    public int sMaxEdgePoints, eDisplayMode, yDrawOnly, yDrawFittedArc;
    public int sMaxIterations, iPad0;
    public double dSigmaFilter, dMinFilterDist;
    public double dFoundRadius;
    public fixed double dFoundCenter[2];
    public int sNumEdgesFound, sNumEdgesUsed;
    public double dRMS;
}

/// <summary>
/// Of the three images, only A has a full 40-byte VsStToolRect; B and the output get two-double
/// arrays instead.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 360), NativeCppClass]
internal unsafe struct VsStArithmetic
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImageA, oInCamImageB, oOutCamImage;
    public VsStToolRect tToolRectA;
    public fixed double dCenterB[2];
    public fixed double dOutCenter[2];
    public int iInMSB_A, iInMSB_B, iOutMSB, iOutShift, eOperation, iLUTNum, eInDisplayMode, eOutDisplayMode;
}

/// <summary>
/// bAvoidLow, bAvoidHigh, bPad0 and bPad1 form one four-byte group at offset 68, so yApply sits at
/// 72. iPad0 then puts dGain at byte 80, a multiple of 8.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 368), NativeCppClass]
internal unsafe struct VsStAutoGainOffset
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public VsStToolRect tToolRect;
    public int iMaxInMSB, lAllowedLowSaturate, lAllowedHighSaturate;
    public byte bAvoidLow, bAvoidHigh, bPad0, bPad1;
    public int yApply, iPad0;
    public double dGain, dOffset;
}

/// <summary>
/// ucMaps is a flat 4096-byte buffer declared as 8 * 512. Fixed buffers have a single dimension, so
/// any per-map offset has to be computed by hand.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 4360), NativeCppClass]
internal unsafe struct VsStBMorph
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImage, oOutCamImage;
    public VsStToolRect tToolRect;
    public fixed double dOutCenter[2];
    public int iInBitPlane, eOperation, iMapIndex, iOutBitPlane, yProtectBits, eInDisplayMode, eOutDisplayMode, iPad0;
    public fixed byte ucMaps[8 * 512];
}

/// <summary>
/// The fields end at byte 96, with iPad0 rounding the closing four ints to 16 bytes; Size pads the
/// struct to 144.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 144), NativeCppClass]
internal unsafe struct VsStBoxcar
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImage, oOutCamImage;
    public VsStToolRect tToolRect;
    public fixed double dOutCenter[2];
    public int iKernelRadius, eInDisplayMode, eOutDisplayMode, iPad0;
}

/// <summary>
/// A public type with internal fields: code outside the assembly can hold and pass it but cannot
/// read its members. pbPixels points to memory outside the struct.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 208), NativeCppClass]
public unsafe struct VsStCTemplate
{
    internal int iStructType;
    internal uint iResultFlags;
    internal long oCamImage;
    internal VsStToolRect tToolRect;
    internal VsStToolRect tPixelRect;
    internal int iDepth, iBuiltDepth, y1D, iWidth, iHeight, iTemplateSizeInPixels;
    internal byte* pbPixels;
    internal fixed double dUserCenter[2];
}

/// <summary>
/// Not a tool record: it opens with two shorts instead of iStructType, and sPad fills the two bytes
/// before yColorImage. dPixelToMM and dMMToPixel each hold nine doubles, the same count as
/// Transform's 3x3 dTrans.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 448), NativeCppClass]
internal unsafe struct VsStCamImageInfo
{
    public short sPhysCamNum, sPad;
    public int yColorImage;
    public double dTimeout;
    public int yAsyncTriggered, iPad0;
    public double dExposureTime, dGain, dOffset, dGainRed, dGainGreen, dGainBlue;
    public int yBinX, yBinY;
    public long obBuf, owBuf;
    public int iBufWidth, iBufSpan, iBufHeight, yOriginLL;
    public double dXPixelSize, dYPixelSize;
    public fixed double dPixelToMM[9];
    public fixed double dMMToPixel[9];
    public double dRmsInMM, dRmsInPixels, dMaxErrorMM, dMaxErrorPixels, dTargetAngle;
    public double dCoordXformOffsetX, dCoordXformOffsetY, dCoordXformAngle;
    public VsStToolRect tDisplayRect;
    public int yDisplayPixelUnits, yDisplayImageFitsWindow, yEnableCaptureAOI;
    public VsStRect tCaptureAOI;
    public int iHWTriggerEdgePolarity;
}

/// <summary>
/// pbMask, iMaskWidth and iMaskHeight describe a buffer that the struct points to but does not
/// contain.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 1312), NativeCppClass]
internal unsafe struct VsStClearGrip
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public byte* pbMask;
    public int iMaskWidth, iMaskHeight;
    public double dLowCenterY, dUpCenterY;
    public double dAngle, dCenterX, dCenterY;
    public int iEdgeThreshold, eDisplayMode, yShowBox, iFootPrintShow, iShowStage, iArea, iEdgeCount, iPad0;
}

/// <summary>
/// The four shorts, including sPad0, fill eight bytes. ptBlobs is untyped, so reading through it
/// needs a cast.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 240), NativeCppClass]
internal unsafe struct VsStConnectivityEnviron
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public int yFirstMoments, ySecondMoments, ySenseLineCount, yGrayscaleInput, yThreshold, yGPRLInput;
    public short sBackground, sBitPlane, sEncoderPerLine, sPad0;
    public int lWhiteToBlack, lBlackToWhite;
    public VsStToolRect tToolRect;
    public int lMinArea, lMaxArea, lMinHoleArea, eDisplayMode;
    public int yDrawBoundingBox, yDrawCentroid, yDrawBestEllipse, yDrawBoundary, yDrawRadii;
    public int yBlobDiscarded, iNumTopLevelBlobs, iNumTotalBlobs;
    public int iMaxBlobs, iMaxActiveBlobs, iMaxRunLengths, iCurrentBlob;
    public void* ptBlobs;
}

/// <summary>
/// iKernelWidth, iKernelHeight and psKernel are parallel eight-slot arrays; psKernel keeps each
/// address as a long, which needs a cast before use.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 1016), NativeCppClass]
internal unsafe struct VsStConvolve
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImage, oOutCamImage;
    public VsStToolRect tToolRect;
    public fixed double dOutCenter[2];
    public int yPreDefinedKernel, vbFilterType, iKernelRadius, iKernelIndex;
    public int iInMSB, yAbsoluteValue, iOutMSB, iOutShift;
    public int eInDisplayMode, eOutDisplayMode;
    public fixed int iKernelWidth[8];
    public fixed int iKernelHeight[8];
    public fixed long psKernel[8];
}

/// <summary>
/// Links other records by pointer: ptTemplate to a VsStCTemplate and ptCPoint to VsStCPoint entries
/// of 40 bytes each.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 216), NativeCppClass]
internal unsafe struct VsStCorrelate
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public VsStCTemplate* ptTemplate;
    public VsStToolRect tToolRect;
    public int iDepth, iMaxResultPoints, ySortResultPoints, eDisplayMode;
    public int iNumResultPoints, iMaximumScores, iBuiltDepth, y1D;
    public double dLoResMinScore, dHiResMinScore, dTimeout, dRecogTime;
    public VsStCPoint* ptCPoint;
}

/// <summary>
/// 64 + 6 * 4 + 4 = 92 bytes, matching Size and the 92-byte stride of VsStDSCamera.tProperties.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 92), NativeCppClass]
internal unsafe struct VsStDSProperties
{
    public fixed sbyte PropertyName[64];
    public int ySupported, lDefault, lCurrentValue, lMin, lMax, lDelta;
    public int iReserved;
}

/// <summary>
/// 11 * 4 + 144 = 188 bytes, matching Size and the stride of VsStDSCamera.tResolutions.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 188), NativeCppClass]
internal unsafe struct VsStDSResolutions
{
    public int iResolution, yUsable, iMinSizeX, iMinSizeY, iMaxSizeX, iMaxSizeY;
    public int iGranularityX, iGranularityY, iMinFrameRate, iMaxFrameRate, iBitCount;
    public fixed sbyte SubType[144];
}

/// <summary>
/// iPad0 puts the doubles at byte 16, and iPad1 rounds the next four ints so ucCustomLUT starts at
/// byte 48; 48 + 256 = 304, the declared Size.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 304), NativeCppClass]
internal unsafe struct VsStDisplayInfo
{
    public int yDeferred, eDisplayMode, yInvertDisplay, iPad0;
    public double dDisplayGain, dDisplayOffset;
    public int iBitPlane, iLowThreshold, iHighThreshold, iPad1;
    public fixed byte ucCustomLUT[256];
}

[StructLayout(LayoutKind.Sequential, Size = 296), NativeCppClass]
internal unsafe struct VsStEdgeFilter
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImage, oOutCamImage;
    public VsStToolRect tToolRect;
    public fixed double dOutCenter[2];
    public int eMethod, iInShift, iInMSB, yThreshold, iThreshold, iOutShift;
    public int iOutBitPlane, yProtectBits, eInDisplayMode, eOutDisplayMode;
}

[StructLayout(LayoutKind.Sequential, Size = 336), NativeCppClass]
internal unsafe struct VsStEdgeLocator
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public fixed double dStart[2];
    public double dLength, dAngle;
    public int sThresh, eDisplayMode, yPerspectiveAngle, iMaxEdges;
    public int sFilterWidth, iNumEdges;
    public double* pdEdgeCoords;
}

/// <summary>
/// DirectShowCameras reserves 8 * 4656 = 37248 bytes, room for eight VsStDSCamera records.
/// GenieCameras reserves 8 * 56 = 448 bytes for eight VsStGenieCamera records. Both are byte
/// buffers, so record k is read by casting the buffer address plus k times the record size.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 466336), NativeCppClass]
internal unsafe struct VsStEnvironInfo
{
    public int eAcquireHardware, eVDMDisplay;
    public fixed int iDefaultImageSize[2];
    public long oIM;
    public int lMaxDynamicStackUsed, iNumImagesToToss;
    /// <summary>
    /// Two VsStIPortDevice records of 72 bytes each, embedded by value.
    /// </summary>
    public VsStIPortDevice iPortDevice0, iPortDevice1;
    public int iNumDSCamsDetected, iPad0;
    public fixed byte DirectShowCameras[8 * 4656];
    public int iNumGenieCamsDetected, iPad1;
    public fixed byte GenieCameras[8 * 56];
    public int iNumUEyeCamsDetected, iNumPeakCamsDetected;
    public int yDetachAttachGenieIfAcquireFailure, iReAttachGenieCount, iMaxLiveFrameRate;
    public int iAcquiresQueued, iAcquiresDone, yDrawGraphics, yDisplayColorImages, eDisplayType;
    public int iXWindowAlign, iYWindowAlign, iHOutputTiles, iVOutputTiles, yDynamic;
}

/// <summary>
/// A public type with internal fields, like VsStCTemplate. iPad2 rounds the twelve bytes of
/// iNPoints to sixteen, so piUsedPoints stays 8-aligned.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 952), NativeCppClass]
public unsafe struct VsStFTemplate
{
    internal int iStructType;
    internal uint iResultFlags;
    internal long oCamImage;
    internal VsStToolRect tToolRect;
    internal int iDepth, iPyramidType;
    internal double dMinAngle, dMaxAngle;
    internal fixed double dMinScale[2];
    internal fixed double dMaxScale[2];
    internal int yUniformScaling, iSpeed, iTemplateType, yMultiLayerBuildup;
    internal double dLoResMinScore, dHiResMinScore;
    internal int iAccuracy, iIgnoreValuesAbove, iIgnoreValuesBelow, iCorrelationType;
    internal double dGainFactor;
    internal int iOffsetValue, yAllowNegatives, yAllowPyramidTypeChange, yAllowCorrelationTypeChange;
    internal int iMinimumPyramidDepth, iMaxResultPoints, yComputeTrueNgcScore, iPad0;
    internal VsStToolRect tPixelRect;
    internal int iWidth, iHeight;
    internal byte* pbTemplate;
    internal byte* pbMask;
    internal int iNumResultPoints, iPad1;
    internal VsStFPoint* ptFPoint;
    internal fixed int iNPoints[3];
    internal int iPad2;
    internal int* piUsedPoints;
    internal fixed double dPixelToMM[9];
    internal double dTargetAngle;
    internal int yCalibrated, yOriginLL;
}

/// <summary>
/// ptTemplates has sixteen 8-byte slots holding addresses as longs.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 920), NativeCppClass]
internal unsafe struct VsStFinder
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public VsStToolRect tToolRect;
    public int yFirstTime, eDisplayMode, yDisplayCross, yDisplayTemplatePts;
    public double dTimeout;
    public int iPercentClipped, iMatchesToFind;
    public double dRecogTime;
    public int yRetrain, iNumTemplates, yAbort, yObsessing;
    public fixed long ptTemplates[16];
}

[StructLayout(LayoutKind.Sequential, Size = 240), NativeCppClass]
internal unsafe struct VsStGMorph
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImage, oOutCamImage;
    public VsStToolRect tToolRect;
    public fixed double dOutCenter[2];
    public int iInMSB, eOperation, eInDisplayMode, eOutDisplayMode;
}

/// <summary>
/// plData points to int memory outside the struct.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 256), NativeCppClass]
internal unsafe struct VsStHistogram
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public VsStToolRect tToolRect;
    public int iInMSB, iNumBins;
    public int* plData;
}

[StructLayout(LayoutKind.Sequential, Size = 544), NativeCppClass]
internal unsafe struct VsStLineFitter
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public VsStToolRect tToolRect;
    public int sUseWhichEdges, sMaxEdgePoints, lDesiredAlg, sGradDiffWidth;
    public int sBitPlane, sThresh, eDisplayMode, yDrawOnly;
    public int yDrawFittedLineOnly, sMaxIterations, sBiasFilter, eDrawEdgePoints;
    public double dSigmaFilter, dMinFilterDist;
    public int iMinPercentEdges, iPad0;
    public double dAllowedAngularRange;
    public fixed double dFoundCenter[2];
    public double dFoundAngle, dRMS;
    public int sNumEdgesFound, sNumEdgesUsed;
}

/// <summary>
/// Opaque 92-byte block, the same size as VsStDSProperties but without fields, so nothing here can
/// read it.
/// </summary>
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
internal unsafe struct VsStPixCntRot
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public int eMode, yCircular, iEdgeThreshold, yCountWhitePixels, yComputeMinPixelExactly, eDisplayMode;
    public VsStToolRect tToolRect;
    public int iShowStage, iMaskPixelCount, iBinaryCount, iEdgeCount, iMinPixelVal, iMaxPixelVal;
    public fixed double dCentroid[2];
    public double dPixelSum, dPixelSumSqr, dMean, dStdDev;
}

[StructLayout(LayoutKind.Sequential, Size = 216), NativeCppClass]
internal unsafe struct VsStPixelCounter
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public int eMode, yCountWhitePixels, iBitPlane, eDisplayMode;
    public VsStToolRect tToolRect;
    public int iPixelCount, iMinPixelVal, iMaxPixelVal, iPad0;
    public double dArea, dPixelSum, dPixelSumSqr, dMean, dStdDev;
    public fixed double dCentroid[2];
}

/// <summary>
/// wXLevel and wYLevel fill bytes 84 to 87, so the two ushort pointers start at byte 88, 8-aligned.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 232), NativeCppClass]
internal unsafe struct VsStProjection
{
    public int iStructType;
    public uint iResultFlags;
    public long oCamImage;
    public VsStToolRect tToolRect;
    public int iShift, eDisplayMode, yDrawData, yDrawRectangle;
    public int yPositiveImage, iNumXData, iNumYData;
    public short wXLevel, wYLevel;
    public ushort* pwXProjData;
    public ushort* pwYProjData;
    public double dXProjMean, dYProjMean;
}

/// <summary>
/// Four ints, 16 bytes; VsStCamImageInfo embeds one as tCaptureAOI.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 16), NativeCppClass]
internal unsafe struct VsStRect
{
    public int lXMin, lYMin, lXMax, lYMax;
}

/// <summary>
/// tElements is 64 * 48 = 3072 bytes, room for 64 VsStInspectElement records of 48 bytes each, laid
/// end to end.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 10912), NativeCppClass]
internal unsafe struct VsStSelfInspectRegion
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImage, oOutCamImage;
    public int yEdgeProcessing, iEdgeThreshold, iBlackToWhite, iWhiteToBlack, iNumErosions, iShowStage;
    public int iNumElements, iDefectPixels;
    public fixed byte tElements[64 * 48];
}

[StructLayout(LayoutKind.Sequential, Size = 224), NativeCppClass]
internal unsafe struct VsStThreshold
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImage, oOutCamImage;
    public int iMaxInMSB, iMaxOutBitPlane;
    public VsStToolRect tToolRect;
    public fixed double dOutCenter[2];
    public int iInMSB, yProtectBits, iOutBitPlane, lBlackToWhite, lWhiteToBlack, eInDisplayMode, eOutDisplayMode, iPad0;
}

/// <summary>
/// Five doubles, 40 bytes: a two-double dCenter followed by dAngle, dWidth and dHeight. From and
/// CopyTo convert to and from the managed vbVsToolRect.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 40), NativeCppClass]
internal unsafe struct VsStToolRect
{
    public fixed double dCenter[2];
    public double dAngle;
    public double dWidth;
    public double dHeight;

    /// <summary>
    /// Starts from default, so every field is zero, then copies each value. An r.dCenter shorter
    /// than two elements throws IndexOutOfRangeException, and a null one throws
    /// NullReferenceException.
    /// </summary>
    internal static VsStToolRect From(ObmeRel.vbVsToolRect r)
    {
        VsStToolRect t = default(VsStToolRect);
        t.dCenter[0] = r.dCenter[0];
        t.dCenter[1] = r.dCenter[1];
        t.dAngle = r.dAngle;
        t.dWidth = r.dWidth;
        t.dHeight = r.dHeight;
        return t;
    }

    /// <summary>
    /// Writes into the caller's existing dCenter array rather than replacing it, so that array must
    /// already be allocated, as the Transform constructor does.
    /// </summary>
    internal void CopyTo(ref ObmeRel.vbVsToolRect r)
    {
        r.dCenter[0] = this.dCenter[0];
        r.dCenter[1] = this.dCenter[1];
        r.dAngle = this.dAngle;
        r.dWidth = this.dWidth;
        r.dHeight = this.dHeight;
    }
}

/// <summary>
/// The layout behind Transform.ptTransform: fields end at byte 192, and Size pads to the 256 bytes
/// that Transform passes to malloc.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 256), NativeCppClass]
internal unsafe struct VsStTransform
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImage, oOutCamImage;
    public int eInDisplayMode, eOutDisplayMode;
    public VsStToolRect tToolRect;
    public VsStToolRect tOutClipToolRect;
    public fixed double dTrans[9];
    public int yBilinear, yWorldSpace;
}

/// <summary>
/// Opaque 92-byte blocks with no readable fields.
/// </summary>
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

/// <summary>
/// Links to further VsStructCamImage records through ptParent, ptRed, ptGreen, ptBlue and
/// ptColorImage, and to byte memory outside it through pbBuf and pbOverlay.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 288), NativeCppClass]
internal unsafe struct VsStructCamImage
{
    public int iStructType;
    public uint iResultFlags;
    public void* ptEnv;
    public VsStructCamImage* ptParent;
    public byte* pbBuf;
    public byte* pbOverlay;
    public VsStructCamImage* ptRed, ptGreen, ptBlue;
    public VsStructCamImage* ptColorImage;
    public int iWidth, iHeight, iSpan, yColorImage;
    public int iBufType, iPixelSize, iChanges, yLive;
    public int iAcqNum, iLastAcqNum;
    public void* ptState;
    public fixed double dPixelToMM[9];
    public fixed double dMMToPixel[9];
    public fixed double dCoordXform[3];
}

/// <summary>
/// Twelve ints, field for field the same as VsPeakAOI.
/// </summary>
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

/// <summary>
/// The same shape as VsPeakCameras, using the UEye resolution, property and AOI types.
/// </summary>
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

/// <summary>
/// The same fields as VsPeakProperties.
/// </summary>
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

/// <summary>
/// Opaque 16-byte blocks with no readable fields.
/// </summary>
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

/// <summary>
/// iPad0 puts tToolRect at byte 32, keeping its doubles 8-aligned; iPad1 rounds the six closing
/// ints to 24 bytes, ending at 144 before Size pads the struct to 184.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 184), NativeCppClass]
internal unsafe struct _VsStCopy
{
    public int iStructType;
    public uint iResultFlags;
    public long oInCamImage, oOutCamImage;
    public int yWorldSpace, iPad0;
    public VsStToolRect tToolRect;
    public fixed double dOutCenter[2];
    public int iInMSB, iOutMSB, iBitDepth, yProtection;
    public double dXZoom, dYZoom;
    public int yPyramid, yMirrorH, yMirrorV, eInDisplayMode, eOutDisplayMode, iPad1;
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

/// <summary>
/// Has no Size attribute; its 72 bytes come from two ints and two 32-byte buffers.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct VsStIPortDevice
{
    public int iIPort2Connected, iIPort6Connected;
    public fixed sbyte MACname[32];
    public fixed sbyte IPname[32];
}

/// <summary>
/// Its length is the sum of its fields, 128 + 8 + 3008 + 8 + 1472 + 32 = 4656, the stride of
/// VsStEnvironInfo.DirectShowCameras. iPad brings the trailing ints to eight.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct VsStDSCamera
{
    public fixed sbyte DeviceName[128];
    public int iNumResolutions, iVirtualCamNum;
    public fixed byte tResolutions[16 * 188];
    public int iSelectedResolution, iNumProperties;
    public fixed byte tProperties[16 * 92];
    public int iWidth, iHeight, iFrameRate, yStreaming, yColorCamera, yReverseOrder, yEnabled, iPad;
}

/// <summary>
/// 32 + 6 * 4 = 56 bytes, the stride of VsStEnvironInfo.GenieCameras.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct VsStGenieCamera
{
    public fixed sbyte MACname[32];
    public int iVirtualCamNum, iWidth, iHeight, yColorCamera, yEnabled, iPad;
}

/// <summary>
/// 16 + 3 * 8 = 40 bytes per result point.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct VsStCPoint
{
    public fixed double dLoc[2];
    public double dScore, dImageGain, dImageOffset;
}

/// <summary>
/// 16 + 8 + 16 + 4 * 8 = 72 bytes per result point.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct VsStFPoint
{
    public fixed double dLoc[2];
    public double dOrientation;
    public fixed double dScale[2];
    public double dScore, dNgcScore, dImageGain, dImageOffset;
}

/// <summary>
/// iPad0 puts dCenter at byte 8, for 48 bytes in total.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct VsStInspectElement
{
    public int iKind, iPad0;
    public fixed double dCenter[2];
    public double dAngleOrRadius;
    public double dMinAngle, dMaxAngle;
}
