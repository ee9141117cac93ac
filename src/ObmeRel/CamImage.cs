/*
 * Wraps a native camera image handle. The constructor creates the image and records the handle
 * with its red, green and blue plane pointers. Acquisition, pixel, rectangle and coordinate
 * methods pass the handle to native calls, and Dispose releases it. The three acquisition methods
 * route through Result, which copies the flags stored in the native image into iResultFlags. The
 * nested AutoThreshold class runs a threshold search over a rectangle. The nested CamImageInfo
 * class reads the image's settings and writes them back as a read-modify-write pair. Handles
 * travel as long values and are cast to pointers, so every call relies on the image still being
 * alive.
 */
namespace ObmeRel
{
    using System;
    using System.Runtime.InteropServices;

    public partial class CamImage : IDisposable
    {
        /// <summary>
        /// Holds the inputs for one native threshold search and receives its thresholds. oCamImage
        /// and tToolRect must be set before DoIt.
        /// </summary>
        public class AutoThreshold
        {
            public enum ResultFlags
            {
                AUTOTHRESHOLD_INVALID_CAM_IMAGE = 1,
                AUTOTHRESHOLD_TOOL_OUTSIDE_IMAGE = 2,
                AUTOTHRESHOLD_INVALID_MAXINMSB = 4,
                AUTOTHRESHOLD_INVALID_NUMTHRESHOLDS = 8,
                AUTOTHRESHOLD_WAIT_ACQUIRE_FAILED = 0x10,
                AUTOTHRESHOLD_TOOL_TOO_SMALL = 0x20,
                AUTOTHRESHOLD_NO_LICENSE = 0x40,
                AUTOTHRESHOLD_ALLOC_FAILED = 0x80,
                AUTOTHRESHOLD_TOOL_CLIPPED_BY_IMAGE = 0x10000,
                OK = 0
            }

            /// <summary>
            /// Flag word written by the native call in DoIt, and read by ErrorPrint and
            /// ErrorString.
            /// </summary>
            public ResultFlags iResultFlags;

            public long oCamImage;

            public vbVsToolRect tToolRect;

            public int iMaxInMSB;

            public int yHalfRez;

            public int iNumThresholds;

            public int yBiModal;

            public int iMinArea;

            /// <summary>
            /// Output array the native call writes into. Its length also caps how many thresholds
            /// are requested.
            /// </summary>
            public int[] iThresholds;

            private unsafe int* piThresholds;

            /// <summary>
            /// The defaults ask for three thresholds, and iThresholds is sized to three to match.
            /// </summary>
            public AutoThreshold()
            {
                this.iMaxInMSB = 7;
                this.yHalfRez = 0;
                this.iNumThresholds = 3;
                this.yBiModal = 1;
                this.iMinArea = 640;
                this.tToolRect.dCenter = new double[2];
                this.iThresholds = new int[3];
            }

            public unsafe int DoIt()
            {
                // The rectangle is converted before pinning so its native copy can be passed by
                // address.
                VsStToolRect rect = VsStToolRect.From(this.tToolRect);
                uint flags;
                int result;
                // fixed pins the array so the garbage collector cannot move it while native code
                // writes the thresholds.
                fixed (int* thresholds = this.iThresholds)
                {
                    // The count passed is the smaller of iNumThresholds and the array length. For
                    // example, iNumThresholds 5 with a three-element array passes 3, so the native
                    // call is never told of more slots than the pinned array has.
                    result = Module1.vsAutoThreshold(this.oCamImage, &rect, this.iMaxInMSB, this.yHalfRez, Math.Min(this.iNumThresholds, this.iThresholds.Length), this.yBiModal, this.iMinArea, thresholds, &flags);
                }
                this.iResultFlags = (ResultFlags)flags;
                GC.KeepAlive(this);
                return result;
            }

            public unsafe void ErrorPrint()
            {
                // Formats the flags from the last DoIt. Before any run they are 0.
                Module1.vsErrorCPrint(572946576u, (int)this.iResultFlags);
                Module1.fflush(Module1.__acrt_iob_func(2u));
                GC.KeepAlive(this);
            }

            public unsafe string ErrorString()
            {
                string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorCString(572946576u, (int)this.iResultFlags));
                GC.KeepAlive(this);
                return result;
            }
        }

        /// <summary>
        /// Managed copy of one image's settings. Inq fills all fields, and Set writes back only the
        /// editable subset.
        /// </summary>
        public class CamImageInfo
        {
            private unsafe void* _oCamImage;

            public short sPhysCamNum;

            public double dTimeout;

            public int yColorImage;

            public int yAsyncTriggered;

            public double dExposureTime;

            public double dGain;

            public double dOffset;

            public double dGainRed;

            public double dGainGreen;

            public double dGainBlue;

            public int yBinX;

            public int yBinY;

            public long obBuf;

            public long owBuf;

            public int iBufWidth;

            public int iBufSpan;

            public int iBufHeight;

            public int yOriginLL;

            public double dXPixelSize;

            public double dYPixelSize;

            public double[,] dPixelToMM;

            public double[,] dMMToPixel;

            public double dRmsInMM;

            public double dRmsInPixels;

            public double dMaxErrorMM;

            public double dMaxErrorPixels;

            public double dTargetAngle;

            public double dCoordXformOffsetX;

            public double dCoordXformOffsetY;

            public double dCoordXformAngle;

            public vbVsToolRect tDisplayRect;

            public int yDisplayPixelUnits;

            public int yDisplayImageFitsWindow;

            public int yEnableCaptureAOI;

            public vbVsStRect tCaptureAOI;

            public int iHWTriggerEdgePolarity;

            public unsafe CamImageInfo(long oCamImage)
            {
                this._oCamImage = (void*)oCamImage;
                // 3×3 matrices that Inq fills from native arrays of nine values stored row by row.
                this.dPixelToMM = new double[3, 3];
                this.dMMToPixel = new double[3, 3];
                this.tDisplayRect.dCenter = new double[2];
            }

            public unsafe int Inq()
            {
                // Local struct whose address is passed to the native inquiry. It is read only when
                // the call returns 0.
                VsStCamImageInfo info;
                int result = Module1.vsInqCamImageInfo((long)this._oCamImage, &info);
                // On failure the fields keep their previous values and only the code is returned.
                if (result == 0)
                {
                    this.sPhysCamNum = info.sPhysCamNum;
                    this.dTimeout = info.dTimeout;
                    this.yColorImage = info.yColorImage;
                    this.yAsyncTriggered = info.yAsyncTriggered;
                    this.dExposureTime = info.dExposureTime;
                    this.dGain = info.dGain;
                    this.dOffset = info.dOffset;
                    this.dGainRed = info.dGainRed;
                    this.dGainGreen = info.dGainGreen;
                    this.dGainBlue = info.dGainBlue;
                    this.yBinX = info.yBinX;
                    this.yBinY = info.yBinY;
                    this.obBuf = info.obBuf;
                    this.owBuf = info.owBuf;
                    this.iBufWidth = info.iBufWidth;
                    this.iBufSpan = info.iBufSpan;
                    this.iBufHeight = info.iBufHeight;
                    this.yOriginLL = info.yOriginLL;
                    this.dXPixelSize = info.dXPixelSize;
                    this.dYPixelSize = info.dYPixelSize;
                    // Index i is split row-major. For example, i = 5 fills row 1, column 2,
                    // because 5/3 = 1 and 5%3 = 2.
                    for (int i = 0; i < 9; i++)
                    {
                        this.dPixelToMM[i / 3, i % 3] = info.dPixelToMM[i];
                        this.dMMToPixel[i / 3, i % 3] = info.dMMToPixel[i];
                    }
                    this.dRmsInMM = info.dRmsInMM;
                    this.dRmsInPixels = info.dRmsInPixels;
                    this.dMaxErrorMM = info.dMaxErrorMM;
                    this.dMaxErrorPixels = info.dMaxErrorPixels;
                    this.dTargetAngle = info.dTargetAngle;
                    this.dCoordXformOffsetX = info.dCoordXformOffsetX;
                    this.dCoordXformOffsetY = info.dCoordXformOffsetY;
                    this.dCoordXformAngle = info.dCoordXformAngle;
                    // The display rectangle's native form is copied into the managed struct, whose
                    // dCenter the constructor allocated.
                    info.tDisplayRect.CopyTo(ref this.tDisplayRect);
                    this.yDisplayPixelUnits = info.yDisplayPixelUnits;
                    this.yDisplayImageFitsWindow = info.yDisplayImageFitsWindow;
                    this.yEnableCaptureAOI = info.yEnableCaptureAOI;
                    this.tCaptureAOI.lXMin = info.tCaptureAOI.lXMin;
                    this.tCaptureAOI.lYMin = info.tCaptureAOI.lYMin;
                    this.tCaptureAOI.lXMax = info.tCaptureAOI.lXMax;
                    this.tCaptureAOI.lYMax = info.tCaptureAOI.lYMax;
                    this.iHWTriggerEdgePolarity = info.iHWTriggerEdgePolarity;
                }
                GC.KeepAlive(this);
                return result;
            }

            /// <summary>
            /// Reads the current native settings first, so fields not copied below keep their
            /// native values. These are the colour flag, buffers, sizes, pixel sizes, calibration
            /// matrices and errors, and the coordinate transform. It then overwrites the editable
            /// fields and writes the whole struct back. If the read fails, its code is returned and
            /// nothing is written.
            /// </summary>
            public unsafe int Set()
            {
                VsStCamImageInfo info;
                int result = Module1.vsInqCamImageInfo((long)this._oCamImage, &info);
                if (result == 0)
                {
                    info.sPhysCamNum = this.sPhysCamNum;
                    info.dTimeout = this.dTimeout;
                    info.yAsyncTriggered = this.yAsyncTriggered;
                    info.dExposureTime = this.dExposureTime;
                    info.dGain = this.dGain;
                    info.dOffset = this.dOffset;
                    info.dGainRed = this.dGainRed;
                    info.dGainGreen = this.dGainGreen;
                    info.dGainBlue = this.dGainBlue;
                    info.yBinX = this.yBinX;
                    info.yBinY = this.yBinY;
                    info.yOriginLL = this.yOriginLL;
                    // The managed display rectangle is converted to its native layout before being
                    // placed in the struct.
                    info.tDisplayRect = VsStToolRect.From(this.tDisplayRect);
                    info.yDisplayPixelUnits = this.yDisplayPixelUnits;
                    info.yDisplayImageFitsWindow = this.yDisplayImageFitsWindow;
                    info.yEnableCaptureAOI = this.yEnableCaptureAOI;
                    info.tCaptureAOI.lXMin = this.tCaptureAOI.lXMin;
                    info.tCaptureAOI.lYMin = this.tCaptureAOI.lYMin;
                    info.tCaptureAOI.lXMax = this.tCaptureAOI.lXMax;
                    info.tCaptureAOI.lYMax = this.tCaptureAOI.lYMax;
                    info.iHWTriggerEdgePolarity = this.iHWTriggerEdgePolarity;
                    result = Module1.vsSetCamImageInfo((long)this._oCamImage, &info);
                }
                GC.KeepAlive(this);
                return result;
            }
        }

        /// <summary>
        /// Direction for ConvertRect. Values start at 1, and VSRECT_TO_IMRECT is the only direction
        /// that converts tToolRect as input.
        /// </summary>
        public enum ConvType
        {
            VSRECT_TO_IMRECT = 1,
            IMRECT_TO_VSRECT
        }

        public enum ImageBufType
        {
            SINGLE_BUFFER = 1,
            DOUBLE_BUFFER,
            COLOR_BUFFER,
            ly32OverlayImageBuf
        }

        /// <summary>
        /// The non-default sizes occupy bits above 16 and are passed unchanged as an int to the
        /// create call.
        /// </summary>
        public enum ImagePixelSize
        {
            BUFFER_HOST_BYTE = 65536,
            BUFFER_HOST_WORD = 131072,
            BpP24 = 196608,
            DEFAULT_FORMAT = 0
        }

        /// <summary>
        /// Single-bit flags that can be combined. They are filled by Result after each acquisition
        /// call.
        /// </summary>
        public enum ResultFlags
        {
            ACQUIRE_INVALID_CAM_IMAGE = 1,
            ACQUIRE_DEVICE_NOT_SUPPORTED = 2,
            ACQUIRE_STOP_LIVE_FAILED = 4,
            ACQUIRE_INVALID_ACQ_OBJECT = 8,
            ACQUIRE_INVALID_WAIT = 0x10,
            ACQUIRE_TIMED_OUT = 0x40,
            ACQUIRE_NOT_ASYNC_TRIGGER = 0x80,
            ACQUIRE_INVALID_VISION_OBJECT = 0x100,
            ACQUIRE_WAIT_FOR_LIVE = 0x200,
            ACQUIRE_ALLOCATION_FAILED = 0x400,
            ACQUIRE_INCOMPATIBLE_CAM_IMAGES = 0x800,
            ACQUIRE_INVALID_INPUT_CHANNELS = 0x1000,
            ACQUIRE_TRIGGER_WHILE_ACTIVE = 0x2000,
            ACQUIRE_IPORT_STRUCT_INVALID = 0x4000,
            ACQUIRE_NO_CAMERA = 0x8000,
            ACQUIRE_REALLOCATION = 0x20000,
            ACQUIRE_NEVER_ACQUIRED = 0x40000,
            ACQUIRE_CLIPPED = 0x80000,
            ACQUIRE_LIVE_RUNNING = 0x100000,
            OK = 0
        }

        public enum Wait
        {
            ACQUIRE_NOWAIT = 0,
            ACQUIRE_WAIT_TRIGGER,
            ACQUIRE_WAIT_START,
            ACQUIRE_WAIT_COMPLETE,
            ACQUIRE_WAIT_END_OF_LOCKOUT
        }

        /// <summary>
        /// Bit values. ACQUIRE_IDLE is 0, meaning none of the other bits is set.
        /// </summary>
        public enum iBitMask
        {
            ACQUIRE_IDLE = 0,
            ACQUIRE_LIVE = 1,
            ACQUIRE_PENDING = 2,
            ACQUIRE_ACTIVE = 4
        }

        /// <summary>
        /// Same handle as oCamImage, kept as a pointer for calls that take one. Dispose clears
        /// both.
        /// </summary>
        private unsafe void* _oCamImage;

        public long oCamImage;

        /// <summary>
        /// Handles of the three colour planes, read from the native image struct at construction.
        /// They stay 0 when creation fails.
        /// </summary>
        public long oRedImage;

        public long oGreenImage;

        public long oBlueImage;

        public ResultFlags iResultFlags;

        /// <summary>
        /// The parameters go straight to the native create call. The returned handle is stored in
        /// both the pointer and the long form.
        /// </summary>
        public unsafe CamImage(long oVisionEnv, long oParent, long oParent2, int iWidth, int iHeight, ImageBufType eBufType, ImagePixelSize ePixelSize, int iFlags)
        {
            long handle = Module1.vsCreateCamImage(oVisionEnv, oParent, oParent2, iWidth, iHeight, (int)eBufType, (int)ePixelSize, iFlags);
            this._oCamImage = (void*)handle;
            this.oCamImage = handle;
            // A zero handle marks failed creation. The flags are set to ACQUIRE_ALLOCATION_FAILED,
            // and the plane handles stay 0.
            if (handle == 0L)
            {
                this.iResultFlags = ResultFlags.ACQUIRE_ALLOCATION_FAILED;
                return;
            }
            // The handle is the address of the native image struct, which is read here for its
            // colour plane pointers.
            VsStructCamImage* image = (VsStructCamImage*)handle;
            this.oRedImage = (long)image->ptRed;
            this.oGreenImage = (long)image->ptGreen;
            this.oBlueImage = (long)image->ptBlue;
        }

        /// <summary>
        /// Passes the native return code through unchanged. It refreshes iResultFlags from the
        /// image struct, or sets ACQUIRE_INVALID_CAM_IMAGE when the handle is 0, so the flags
        /// describe the latest acquisition call.
        /// </summary>
        private unsafe int Result(int result)
        {
            this.iResultFlags = (this.oCamImage == 0L) ? ResultFlags.ACQUIRE_INVALID_CAM_IMAGE : (ResultFlags)((VsStructCamImage*)this._oCamImage)->iResultFlags;
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int Acquire(Wait eWait)
        {
            // eWait is passed as its integer value, so ACQUIRE_NOWAIT goes as 0.
            return this.Result(Module1.vsAcquire(this.oCamImage, (int)eWait));
        }

        public unsafe int LiveAcquire(int yLiveVideo)
        {
            return this.Result(Module1.vsLiveAcquire(this.oCamImage, yLiveVideo));
        }

        public unsafe int WaitAcquire(int iAcqNum, Wait eWait)
        {
            // iAcqNum is passed through unchanged alongside the wait mode.
            return this.Result(Module1.vsWaitAcquire(this.oCamImage, iAcqNum, (int)eWait));
        }

        /// <summary>
        /// Both arrays are pinned for the duration of the call and passed in the order given. Their
        /// lengths are left to the caller and the native function.
        /// </summary>
        public unsafe int MMToPixel(double[] dMM, double[] dPixel)
        {
            int result;
            fixed (double* mm = dMM, pixel = dPixel)
            {
                result = Module1.vsMMToPixel(this.oCamImage, mm, pixel);
            }
            GC.KeepAlive(this);
            return result;
        }

        /// <summary>
        /// Same pinning pattern as MMToPixel, with the arrays passed in the order given. The four
        /// methods after this one follow it too.
        /// </summary>
        public unsafe int PixelToMM(double[] dPixel, double[] dMM)
        {
            int result;
            fixed (double* pixel = dPixel, mm = dMM)
            {
                result = Module1.vsPixelToMM(this.oCamImage, pixel, mm);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int PixelPerMM(double[] dMM, double[] dScale)
        {
            int result;
            fixed (double* mm = dMM, scale = dScale)
            {
                result = Module1.vsPixelPerMM(this.oCamImage, mm, scale);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int MMPerPixel(double[] dPixel, double[] dScale)
        {
            int result;
            fixed (double* pixel = dPixel, scale = dScale)
            {
                result = Module1.vsMMPerPixel(this.oCamImage, pixel, scale);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int LocalToGlobal(double[] dLocal, double[] dGlobal)
        {
            int result;
            fixed (double* local = dLocal, global = dGlobal)
            {
                result = Module1.vsLocalToGlobal(this.oCamImage, local, global);
            }
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int GlobalToLocal(double[] dGlobal, double[] dLocal)
        {
            int result;
            fixed (double* global = dGlobal, local = dLocal)
            {
                result = Module1.vsGlobalToLocal(this.oCamImage, global, local);
            }
            GC.KeepAlive(this);
            return result;
        }

        /// <summary>
        /// The image rectangle is converted to inclusive corners before the call, whatever the
        /// direction. For example, iX 10 with iWidth 4 gives lXMin 10 and lXMax 13.
        /// </summary>
        public unsafe int ConvertRect(ConvType eConvType, ref vbVsToolRect tToolRect, ref vbVsImRect tImRect)
        {
            VsStToolRect rect = default(VsStToolRect);
            VsStRect imRect;
            imRect.lXMin = tImRect.iX;
            imRect.lYMin = tImRect.iY;
            imRect.lXMax = tImRect.iX + tImRect.iWidth - 1;
            imRect.lYMax = tImRect.iY + tImRect.iHeight - 1;
            // Only in this direction is the tool rectangle used as input. For the other direction,
            // rect stays zeroed and is read back afterwards.
            if (eConvType == ConvType.VSRECT_TO_IMRECT)
            {
                rect = VsStToolRect.From(tToolRect);
            }
            int result = Module1.vsConvertRect(this.oCamImage, (int)eConvType, &rect, &imRect);
            // On success, the output side is written back. Inclusive corners become width = lXMax
            // − lXMin + 1, so 10..13 gives 4 again. On a non-zero result, neither ref argument is
            // changed.
            if (result == 0 && eConvType == ConvType.VSRECT_TO_IMRECT)
            {
                tImRect.iX = imRect.lXMin;
                tImRect.iY = imRect.lYMin;
                tImRect.iWidth = imRect.lXMax - imRect.lXMin + 1;
                tImRect.iHeight = imRect.lYMax - imRect.lYMin + 1;
            }
            else if (result == 0)
            {
                // tToolRect may arrive with a null dCenter. It gets a two-element array before the
                // converted rectangle is copied into it.
                if (tToolRect.dCenter == null)
                {
                    tToolRect.dCenter = new double[2];
                }
                rect.CopyTo(ref tToolRect);
            }
            GC.KeepAlive(this);
            return result;
        }

        /// <summary>
        /// Pins the caller's buffer and passes its length as the buffer size. iDepth goes through
        /// unchanged.
        /// </summary>
        public unsafe int ReadColorRect(long oColorImage, vbVsToolRect tToolRect, int iDepth, ref byte[] xDstBuf)
        {
            VsStToolRect rect = VsStToolRect.From(tToolRect);
            int result;
            fixed (byte* dst = xDstBuf)
            {
                result = Module1.vsReadRect(oColorImage, &rect, iDepth, dst, xDstBuf.Length);
            }
            GC.KeepAlive(this);
            return result;
        }

        /// <summary>
        /// The source buffer is pinned, and its full length is passed as the amount available to
        /// write from.
        /// </summary>
        public unsafe int WriteColorRect(long oColorImage, vbVsToolRect tToolRect, byte[] xSrcBuf)
        {
            VsStToolRect rect = VsStToolRect.From(tToolRect);
            int result;
            fixed (byte* src = xSrcBuf)
            {
                result = Module1.vsWriteRect(oColorImage, &rect, src, xSrcBuf.Length);
            }
            GC.KeepAlive(this);
            return result;
        }

        /// <summary>
        /// ptToolRect is boxed as ValueType and must hold a vbVsToolRect, or the unboxing cast
        /// throws InvalidCastException.
        /// </summary>
        public unsafe int DrawColorRectangle(long oColorImage, ValueType ptToolRect, int iForegroundColor, int iBackgroundColor, int yEraseBackground, int yBlend)
        {
            VsStToolRect rect = VsStToolRect.From((vbVsToolRect)ptToolRect);
            int result = Module1.vsDrawRectangle(oColorImage, &rect, iForegroundColor, iBackgroundColor, yEraseBackground, yBlend);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int SetCoordXform(double dXOffset, double dYOffset, double dRotationAngle)
        {
            // Uses the pointer form of the handle rather than the long. After Dispose, that
            // pointer is null.
            int result = Module1.vsSetCoordXform(this._oCamImage, dXOffset, dYOffset, dRotationAngle);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe void EraseToolGraphics(long oObject)
        {
            // oObject is passed as given rather than this image's handle, so any object's graphics
            // can be erased.
            Module1.vsEraseToolGraphics(oObject);
            GC.KeepAlive(this);
        }

        public unsafe int ReadColorPoint(long oColorImage, int iX, int iY)
        {
            // The native value is returned unchanged, with no translation of error codes.
            int result = Module1.vsReadPoint(oColorImage, iX, iY);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int WriteColorPoint(long oColorImage, int iX, int iY, int iPixelValue)
        {
            int result = Module1.vsWritePoint(oColorImage, iX, iY, iPixelValue);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int ReadPoint(int iX, int iY)
        {
            // Same as ReadColorPoint, applied to this image's own handle.
            int result = Module1.vsReadPoint(this.oCamImage, iX, iY);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int WritePoint(int iX, int iY, int iPixelValue)
        {
            int result = Module1.vsWritePoint(this.oCamImage, iX, iY, iPixelValue);
            GC.KeepAlive(this);
            return result;
        }

        public int ReadRect(vbVsToolRect tToolRect, int iDepth, ref byte[] xDstBuf)
        {
            // Forwards to the colour variant with this image's own handle.
            return this.ReadColorRect(this.oCamImage, tToolRect, iDepth, ref xDstBuf);
        }

        public int WriteRect(vbVsToolRect tToolRect, byte[] xSrcBuf)
        {
            // Forwards to the colour variant with this image's own handle.
            return this.WriteColorRect(this.oCamImage, tToolRect, xSrcBuf);
        }

        public unsafe int FillColor(long oColorImage, int uValue)
        {
            // The int is reinterpreted as uint, so -1 passes all 32 bits set.
            int result = Module1.vsFill(oColorImage, (uint)uValue);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int Fill(int uValue)
        {
            // Uses the pointer form of the handle, unlike FillColor, which takes the handle as a
            // long.
            int result = Module1.vsFill(this._oCamImage, (uint)uValue);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe void ErrorPrint()
        {
            // Reports the flags from the latest acquisition call through Result, or from the
            // constructor if none has run.
            Module1.vsErrorCPrint(572527156u, (int)iResultFlags);
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorCString(572527156u, (int)iResultFlags));
            GC.KeepAlive(this);
            return result;
        }

        public int DrawRectangle(ValueType ptToolRect, int iForegroundColor, int iBackgroundColor, int yEraseBackground, int yBlend)
        {
            // Forwards to DrawColorRectangle with this image's handle. The same unboxing rule
            // applies to ptToolRect.
            return this.DrawColorRectangle(this.oCamImage, ptToolRect, iForegroundColor, iBackgroundColor, yEraseBackground, yBlend);
        }

        private unsafe void ReleaseImage()
        {
            Module1.vsDispose(_oCamImage);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Only explicit disposal releases the image. Afterwards both handle fields are zero, so a
        /// later acquisition call sets ACQUIRE_INVALID_CAM_IMAGE through Result.
        /// </summary>
        protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                Module1.vsDispose(_oCamImage);
                _oCamImage = null;
                this.oCamImage = 0L;
                GC.KeepAlive(this);
            }
        }

        public void Dispose()
        {
            this.Dispose(disposing: true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }
    }
}
