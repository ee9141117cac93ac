namespace ObmeRel
{
    using System;
    using System.Runtime.InteropServices;

    public partial class VisionEnviron : IDisposable
    {
        public class EnvironInfo
        {
            public enum AcquireHardware
            {
                ACQUIRE_IPORT = 3005,
                ACQUIRE_TAG,
                ACQUIRE_GENIE,
                ACQUIRE_DIRECT_SHOW,
                ACQUIRE_UEYE,
                ACQUIRE_NONE = 3100
            }

            public enum DisplayType
            {
                DISPLAY_RS170 = 0,
                DISPLAY_RS170NI,
                DISPLAY_CCIR,
                DISPLAY_VGA_800X600,
                DISPLAY_VGA_1024X768,
                DISPLAY_VGA_1024X1024,
                DISPLAY_GRAYSCALE = 0,
                DISPLAY_BINARY,
                DISPLAY_DYNAMIC_BINARY,
                DISPLAY_SATURATED,
                DISPLAY_ZERO,
                DISPLAY_CUSTOM_LUT
            }

            private unsafe void* _oVisionEnv;

            public static int iVersionMajor;

            public static int iVersionMinor;

            public static int iVersionTick;

            public int lMaxDynamicStackUsed;

            public AcquireHardware eAcquireHardware;

            public int eVDMDisplay;

            public int[] iDefaultImageSize;

            public long oIM;

            public VsIPortDevice[] iPortDevice;

            public int iNumImagesToToss;

            public int iNumDSCamsDetected;

            public VsDirectShowCameras[] DirectShowCameras;

            public VsDSResolutions[] tResolutions;

            public VsDSProperties[] tProperties;

            public int iNumGenieCamsDetected;

            public VsGenieCameras[] GenieCameras;

            public int iNumUEyeCamsDetected;

            public VsUEyeCameras[] UEyeCameras;

            public VsUEyeResolutions[] ueyeResolutions;

            public VsUEyeProperties[] ueyeProperties;

            public VsUEyeAOI ueyeAOI;

            public int iNumPeakCamsDetected;

            public VsPeakCameras[] PeakCameras;

            public VsPeakResolutions[] PeakResolutions;

            public VsPeakProperties[] PeakProperties;

            public VsPeakAOI PeakAOI;

            public int yDetachAttachGenieIfAcquireFailure;

            public int iReAttachGenieCount;

            public int iMaxLiveFrameRate;

            public int iAcquiresQueued;

            public int iAcquiresDone;

            public int yDrawGraphics;

            public int yDisplayColorImages;

            public DisplayType eDisplayType;

            public int iXWindowAlign;

            public int iYWindowAlign;

            public int iHOutputTiles;

            public int iVOutputTiles;

            public int yDynamic;

            static EnvironInfo()
            {
                EnvironInfo.iVersionTick = 0;
                EnvironInfo.iVersionMinor = 2;
                EnvironInfo.iVersionMajor = 3;
            }

            public static string pcVersionString()
            {
                return "vs-4.0.0";
            }
        }

        public enum AcquireHardware
        {
            ACQUIRE_IPORT = 3005,
            ACQUIRE_TAG,
            ACQUIRE_GENIE,
            ACQUIRE_DIRECT_SHOW,
            ACQUIRE_UEYE,
            ACQUIRE_NONE = 3100,
            ACQUIRE_PEAK = 3010
        }

        public enum DS_PROPERTY
        {
            BRIGHTNESS = 0,
            CONTRAST,
            HUE,
            SATURATION,
            SHARPNESS,
            GAMMA,
            COLOR_ENABLE,
            WHITE_BALANCE,
            OFFSET,
            GAIN,
            EXPOSURE,
            PIXEL_CLOCK
        }

        public class DisplayInfo
        {
            public enum DisplayMode
            {
                DISPLAY_GRAYSCALE = 0,
                DISPLAY_BINARY,
                DISPLAY_DYNAMIC_BINARY,
                DISPLAY_SATURATED,
                DISPLAY_ZERO,
                DISPLAY_CUSTOM_LUT
            }

            private unsafe void* _oVisionEnv;

            public int yDeferred;

            public DisplayMode eDisplayMode;

            public int yInvertDisplay;

            public double dDisplayGain;

            public double dDisplayOffset;

            public int iBitPlane;

            public int iLowThreshold;

            public int iHighThreshold;

            public byte[] ucCustomLUT;
        }

        public enum PEAK_PROPERTY
        {
            BRIGHTNESS = 0,
            CONTRAST,
            HUE,
            SATURATION,
            SHARPNESS,
            GAMMA,
            COLOR_ENABLE,
            WHITE_BALANCE,
            OFFSET,
            GAIN_BOOST,
            MASTER_GAIN,
            RED_GAIN,
            GREEN_GAIN,
            BLUE_GAIN,
            PIXEL_CLOCK,
            EXPOSURE,
            THROUGHPUT = 18
        }

        public enum ResultFlags
        {
            ACQUIRE_INVALID_CAM_IMAGE = 1,
            ACQUIRE_DEVICE_NOT_SUPPORTED = 2,
            ACQUIRE_STOP_LIVE_FAILED = 4,
            ACQUIRE_INVALID_ACQ_OBJECT = 8,
            ACQUIRE_INVALID_WAIT = 0x10,
            ACQUIRE_DIRECT_SHOW_ERROR = 0x20,
            ACQUIRE_DIRECT_SHOW_ERROR_TYPE1 = 33,
            ACQUIRE_DIRECT_SHOW_TRIGGERED_TIME_OUT = 34,
            ACQUIRE_DIRECT_SHOW_COPY_IMAGE_FAILED = 35,
            ACQUIRE_DIRECT_SHOW_LIVE_ACQUIRE_STOP_TIMED_OUT = 36,
            ACQUIRE_DIRECT_SHOW_BAD_SELECTED_RESOLUTION = 37,
            ACQUIRE_DIRECT_SHOW_RESOLUTION_NOT_USABLE = 38,
            ACQUIRE_DIRECT_SHOW_OPEN_DEVICED_FAILED = 39,
            ACQUIRE_DIRECT_SHOW_SET_DEVICE_PROPERTY_FAILED = 40,
            ACQUIRE_DIRECT_SHOW_PROPERTY_ASSERTING_ACQUIRE_FAILED = 41,
            ACQUIRE_DIRECT_SHOW_DEVICE_NOT_OPEN = 42,
            ACQUIRE_DIRECT_SHOW_SET_HW_TRIGGER_FAILED = 43,
            ACQUIRE_DIRECT_SHOW_SET_SW_TRIGGER_FAILED = 44,
            ACQUIRE_DIRECT_SHOW_FRAME_RESET_EVENT_FAILED = 45,
            ACQUIRE_DIRECT_SHOW_SET_MODE_FAILED = 46,
            ACQUIRE_DIRECT_SHOW_STREAM_DEVICE_RUN_FAILED = 48,
            ACQUIRE_DIRECT_SHOW_STREAM_DEVICE_STOP_FAILED = 49,
            ACQUIRE_DIRECT_SHOW_STREAM_DEVICE_ONESHOT_ENABLE_FAILED = 50,
            ACQUIRE_DIRECT_SHOW_STREAM_DEVICE_ONESHOT_DISABLE_FAILED = 51,
            ACQUIRE_TIMED_OUT = 64,
            ACQUIRE_NOT_ASYNC_TRIGGER = 128,
            ACQUIRE_INVALID_VISION_OBJECT = 256,
            ACQUIRE_WAIT_FOR_LIVE = 512,
            ACQUIRE_ALLOCATION_FAILED = 1024,
            ACQUIRE_INCOMPATIBLE_CAM_IMAGES = 2048,
            ACQUIRE_INVALID_INPUT_CHANNELS = 4096,
            ACQUIRE_TRIGGER_WHILE_ACTIVE = 8192,
            ACQUIRE_IPORT_STRUCT_INVALID = 16384,
            ACQUIRE_NO_CAMERA = 32768,
            ACQUIRE_REALLOCATION = 131072,
            ACQUIRE_NEVER_ACQUIRED = 262144,
            ACQUIRE_CLIPPED = 524288,
            ACQUIRE_LIVE_RUNNING = 1048576,
            OK = 0
        }

        public enum UEYE_PROPERTY
        {
            BRIGHTNESS = 0,
            CONTRAST,
            HUE,
            SATURATION,
            SHARPNESS,
            GAMMA,
            COLOR_ENABLE,
            WHITE_BALANCE,
            OFFSET,
            GAIN_BOOST,
            MASTER_GAIN,
            RED_GAIN,
            GREEN_GAIN,
            BLUE_GAIN,
            PIXEL_CLOCK,
            EXPOSURE
        }

        private unsafe void* _oVisionEnv;

        private unsafe CDisplayWnd* m_ptDisplayWnd;

        private unsafe static CMsgWnd* m_ptMsgWnd;

        public long oVisionEnv;

        public ResultFlags iResultFlags;

        public unsafe void RedoDisplay()
        {
            Module1.RedoDisplayWnd((CDisplayWndBase*)m_ptDisplayWnd);
            GC.KeepAlive(this);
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

        public int AttachThread()
        {
            int result = Module1.vsAttachThread();
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int DetachThread()
        {
            int result = Module1.vsDetachThread(0L);
            GC.KeepAlive(this);
            return result;
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.ReleaseEnviron();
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
