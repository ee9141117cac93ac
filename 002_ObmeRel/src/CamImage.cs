namespace ObmeRel
{
    using System;
    using System.Runtime.InteropServices;

    public partial class CamImage : IDisposable
    {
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

            public ResultFlags iResultFlags;

            public long oCamImage;

            public vbVsToolRect tToolRect;

            public int iMaxInMSB;

            public int yHalfRez;

            public int iNumThresholds;

            public int yBiModal;

            public int iMinArea;

            public int[] iThresholds;

            private unsafe int* piThresholds;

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

            public unsafe void ErrorPrint()
            {
                Module1.vsErrorCPrint(572946576u, (int)this.iResultFlags);
                Module1.fflush(Module1.__acrt_iob_func(2u));
                GC.KeepAlive(this);
            }

            public unsafe string ErrorString()
            {
                string result = Marshal.PtrToStringAnsi(checked((IntPtr)((void*)Module1.vsErrorCString(572946576u, (int)this.iResultFlags))));
                GC.KeepAlive(this);
                return result;
            }
        }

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
        }

        public enum ConvType
        {
            VSRECT_TO_IMRECT = 1,
            IMRECT_TO_VSRECT
        }

        public enum ImageBufType
        {
            SINGLE_BUFFER = 1,
            DOUBLE_BUFFER,
            COLOR_BUFFER
        }

        public enum ImagePixelSize
        {
            BUFFER_HOST_BYTE = 65536,
            BUFFER_HOST_WORD = 131072
        }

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

        public enum iBitMask
        {
            ACQUIRE_IDLE = 0,
            ACQUIRE_LIVE = 1,
            ACQUIRE_PENDING = 2,
            ACQUIRE_ACTIVE = 4
        }

        private unsafe void* _oCamImage;

        public long oCamImage;

        public long oRedImage;

        public long oGreenImage;

        public long oBlueImage;

        public ResultFlags iResultFlags;

        public unsafe int SetCoordXform(double dXOffset, double dYOffset, double dRotationAngle)
        {
            int result = Module1.vsSetCoordXform(this._oCamImage, dXOffset, dYOffset, dRotationAngle);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe void EraseToolGraphics(long oObject)
        {
            Module1.vsEraseToolGraphics(oObject);
            GC.KeepAlive(this);
        }

        public unsafe int ReadColorPoint(long oColorImage, int iX, int iY)
        {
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
            return this.ReadColorRect(this.oCamImage, tToolRect, iDepth, ref xDstBuf);
        }

        public int WriteRect(vbVsToolRect tToolRect, byte[] xSrcBuf)
        {
            return this.WriteColorRect(this.oCamImage, tToolRect, xSrcBuf);
        }

        public unsafe int FillColor(long oColorImage, int uValue)
        {
            int result = Module1.vsFill(oColorImage, (uint)uValue);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int Fill(int uValue)
        {
            int result = Module1.vsFill(this._oCamImage, (uint)uValue);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe void ErrorPrint()
        {
            Module1.vsErrorCPrint(572527156u, (int)iResultFlags);
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            string result = Marshal.PtrToStringAnsi(checked((IntPtr)((void*)Module1.vsErrorCString(572527156u, (int)iResultFlags))));
            GC.KeepAlive(this);
            return result;
        }

        public int DrawRectangle(ValueType ptToolRect, int iForegroundColor, int iBackgroundColor, int yEraseBackground, int yBlend)
        {
            return this.DrawColorRectangle(this.oCamImage, ptToolRect, iForegroundColor, iBackgroundColor, yEraseBackground, yBlend);
        }

        private unsafe void ReleaseImage()
        {
            Module1.vsDispose(_oCamImage);
            GC.KeepAlive(this);
        }

        protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                Module1.vsDispose(_oCamImage);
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
