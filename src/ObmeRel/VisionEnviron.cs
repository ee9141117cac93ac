/*
 * Wraps a native vision environment handle and adds a WinForms display for its camera images. The
 * constructor creates the environment from a hardware kind and a configuration string. The nested
 * EnvironInfo and DisplayInfo classes read and write its settings through Inq and Set.
 * ConnectDisplay ties a control to the object. Display renders an image into a bitmap shared under
 * displayLock and asks the control to repaint, and a 100 ms timer re-renders whenever the native
 * change count of the shown image moves. Dispose stops the timer, unhooks the control, frees the
 * bitmap and releases the handle, in that order.
 */
namespace ObmeRel
{
    using System;
    using System.Runtime.InteropServices;

    public partial class VisionEnviron : IDisposable
    {
        /// <summary>
        /// Managed snapshot of environment settings. Inq copies a large native struct out, and Set
        /// copies a writable subset back after re-reading it.
        /// </summary>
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

            /// <summary>
            /// The two runs of names share the values 0 to 5. For example, DISPLAY_CCIR and
            /// DISPLAY_DYNAMIC_BINARY are both 2, so an int converted back may show either name.
            /// </summary>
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

            /// <summary>
            /// Set once by the static constructor. They are not read from the native side.
            /// </summary>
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

            public unsafe EnvironInfo(long oVisionEnv)
            {
                this._oVisionEnv = (void*)oVisionEnv;
                this.iDefaultImageSize = new int[2];
            }

            private static unsafe string Text(sbyte* pcText)
            {
                return Marshal.PtrToStringAnsi((IntPtr)pcText);
            }

            public unsafe int Inq()
            {
                // The native struct is allocated on the native heap for this call. It is freed at
                // the end whether or not the inquiry succeeded.
                VsStEnvironInfo* info = (VsStEnvironInfo*)Module1.malloc(466336uL);
                int result = Module1.vsInqEnvironInfo((long)this._oVisionEnv, info);
                // On a failed inquiry, no field changes and the code is returned.
                if (result == 0)
                {
                    this.eAcquireHardware = (AcquireHardware)info->eAcquireHardware;
                    this.eVDMDisplay = info->eVDMDisplay;
                    this.iDefaultImageSize[0] = info->iDefaultImageSize[0];
                    this.iDefaultImageSize[1] = info->iDefaultImageSize[1];
                    this.oIM = info->oIM;
                    this.lMaxDynamicStackUsed = info->lMaxDynamicStackUsed;
                    this.iNumImagesToToss = info->iNumImagesToToss;
                    this.iPortDevice = new VsIPortDevice[2];
                    // The two port entries lie next to each other in the struct, so the first
                    // one's address is indexed as an array of two.
                    VsStIPortDevice* ports = &info->iPortDevice0;
                    for (int i = 0; i < 2; i++)
                    {
                        this.iPortDevice[i].iIPort2Connected = ports[i].iIPort2Connected;
                        this.iPortDevice[i].iIPort6Connected = ports[i].iIPort6Connected;
                        // Text copies the native character array into a managed string.
                        this.iPortDevice[i].MACname = Text(ports[i].MACname);
                        this.iPortDevice[i].IPname = Text(ports[i].IPname);
                    }
                    this.iNumDSCamsDetected = info->iNumDSCamsDetected;
                    // All eight camera slots are copied, each with all sixteen resolution and
                    // property entries, whatever the detected counts say.
                    this.DirectShowCameras = new VsDirectShowCameras[8];
                    VsStDSCamera* cameras = (VsStDSCamera*)info->DirectShowCameras;
                    for (int i = 0; i < 8; i++)
                    {
                        VsStDSCamera* cam = cameras + i;
                        // Each camera is filled as a local struct and stored into the array once
                        // complete.
                        VsDirectShowCameras managed = default(VsDirectShowCameras);
                        managed.DeviceName = Text(cam->DeviceName);
                        managed.iNumResolutions = cam->iNumResolutions;
                        managed.iVirtualCamNum = cam->iVirtualCamNum;
                        managed.tResolutions = new VsDSResolutions[16];
                        // The resolution table is read through a pointer cast and walked entry by
                        // entry.
                        VsStDSResolutions* resolutions = (VsStDSResolutions*)cam->tResolutions;
                        for (int r = 0; r < 16; r++)
                        {
                            VsStDSResolutions* res = resolutions + r;
                            managed.tResolutions[r].iResolution = res->iResolution;
                            managed.tResolutions[r].yUsable = res->yUsable;
                            managed.tResolutions[r].iMinSizeX = res->iMinSizeX;
                            managed.tResolutions[r].iMinSizeY = res->iMinSizeY;
                            managed.tResolutions[r].iMaxSizeX = res->iMaxSizeX;
                            managed.tResolutions[r].iMaxSizeY = res->iMaxSizeY;
                            managed.tResolutions[r].iGranularityX = res->iGranularityX;
                            managed.tResolutions[r].iGranularityY = res->iGranularityY;
                            managed.tResolutions[r].iMinFrameRate = res->iMinFrameRate;
                            managed.tResolutions[r].iMaxFrameRate = res->iMaxFrameRate;
                            managed.tResolutions[r].iBitCount = res->iBitCount;
                            managed.tResolutions[r].SubType = Text(res->SubType);
                        }
                        managed.iSelectedResolution = cam->iSelectedResolution;
                        managed.iNumProperties = cam->iNumProperties;
                        managed.tProperties = new VsDSProperties[16];
                        VsStDSProperties* properties = (VsStDSProperties*)cam->tProperties;
                        for (int p = 0; p < 16; p++)
                        {
                            VsStDSProperties* prop = properties + p;
                            managed.tProperties[p].PropertyName = Text(prop->PropertyName);
                            managed.tProperties[p].ySupported = prop->ySupported;
                            managed.tProperties[p].lDefault = prop->lDefault;
                            managed.tProperties[p].lCurrentValue = prop->lCurrentValue;
                            managed.tProperties[p].lMin = prop->lMin;
                            managed.tProperties[p].lMax = prop->lMax;
                            managed.tProperties[p].lDelta = prop->lDelta;
                        }
                        managed.iWidth = cam->iWidth;
                        managed.iHeight = cam->iHeight;
                        managed.iFrameRate = cam->iFrameRate;
                        managed.yStreaming = cam->yStreaming;
                        managed.yColorCamera = cam->yColorCamera;
                        managed.yReverseOrder = cam->yReverseOrder;
                        managed.yEnabled = cam->yEnabled;
                        this.DirectShowCameras[i] = managed;
                    }
                    this.iNumGenieCamsDetected = info->iNumGenieCamsDetected;
                    this.GenieCameras = new VsGenieCameras[8];
                    VsStGenieCamera* genies = (VsStGenieCamera*)info->GenieCameras;
                    // Eight slots are copied regardless of iNumGenieCamsDetected.
                    for (int i = 0; i < 8; i++)
                    {
                        this.GenieCameras[i].MACname = Text(genies[i].MACname);
                        this.GenieCameras[i].iVirtualCamNum = genies[i].iVirtualCamNum;
                        this.GenieCameras[i].iWidth = genies[i].iWidth;
                        this.GenieCameras[i].iHeight = genies[i].iHeight;
                        this.GenieCameras[i].yColorCamera = genies[i].yColorCamera;
                        this.GenieCameras[i].yEnabled = genies[i].yEnabled;
                    }
                    this.iNumUEyeCamsDetected = info->iNumUEyeCamsDetected;
                    this.UEyeCameras = new VsUEyeCameras[info->iNumUEyeCamsDetected];
                    this.iNumPeakCamsDetected = info->iNumPeakCamsDetected;
                    this.PeakCameras = new VsPeakCameras[info->iNumPeakCamsDetected];
                    this.yDetachAttachGenieIfAcquireFailure = info->yDetachAttachGenieIfAcquireFailure;
                    this.iReAttachGenieCount = info->iReAttachGenieCount;
                    this.iMaxLiveFrameRate = info->iMaxLiveFrameRate;
                    this.iAcquiresQueued = info->iAcquiresQueued;
                    this.iAcquiresDone = info->iAcquiresDone;
                    this.yDrawGraphics = info->yDrawGraphics;
                    this.yDisplayColorImages = info->yDisplayColorImages;
                    this.eDisplayType = (DisplayType)info->eDisplayType;
                    this.iXWindowAlign = info->iXWindowAlign;
                    this.iYWindowAlign = info->iYWindowAlign;
                    this.iHOutputTiles = info->iHOutputTiles;
                    this.iVOutputTiles = info->iVOutputTiles;
                    this.yDynamic = info->yDynamic;
                }
                Module1.free(info);
                GC.KeepAlive(this);
                return result;
            }

            /// <summary>
            /// Re-reads the native struct so everything not copied here keeps its native value,
            /// then overwrites the writable settings and sends the whole struct back. If the read
            /// fails, its code is returned without writing.
            /// </summary>
            public unsafe int Set()
            {
                VsStEnvironInfo* info = (VsStEnvironInfo*)Module1.malloc(466336uL);
                int result = Module1.vsInqEnvironInfo((long)this._oVisionEnv, info);
                if (result == 0)
                {
                    info->eAcquireHardware = (int)this.eAcquireHardware;
                    info->iNumImagesToToss = this.iNumImagesToToss;
                    VsStDSCamera* cameras = (VsStDSCamera*)info->DirectShowCameras;
                    // Only cameras present both in the managed array and in the native detected
                    // count are written. For example, 3 managed and 2 detected writes 2, and a
                    // null array writes none.
                    int count = (this.DirectShowCameras == null) ? 0 : Math.Min(this.DirectShowCameras.Length, info->iNumDSCamsDetected);
                    for (int i = 0; i < count; i++)
                    {
                        VsStDSCamera* cam = cameras + i;
                        VsDirectShowCameras managed = this.DirectShowCameras[i];
                        cam->iSelectedResolution = managed.iSelectedResolution;
                        cam->iWidth = managed.iWidth;
                        cam->iHeight = managed.iHeight;
                        cam->iFrameRate = managed.iFrameRate;
                        cam->yStreaming = managed.yStreaming;
                        cam->yReverseOrder = managed.yReverseOrder;
                        cam->yEnabled = managed.yEnabled;
                        VsStDSProperties* properties = (VsStDSProperties*)cam->tProperties;
                        // Per camera, only each property's current value is written back, up to
                        // the smaller of the managed and native property counts.
                        int numProperties = (managed.tProperties == null) ? 0 : Math.Min(managed.tProperties.Length, cam->iNumProperties);
                        for (int p = 0; p < numProperties; p++)
                        {
                            properties[p].lCurrentValue = managed.tProperties[p].lCurrentValue;
                        }
                    }
                    info->yDetachAttachGenieIfAcquireFailure = this.yDetachAttachGenieIfAcquireFailure;
                    info->iMaxLiveFrameRate = this.iMaxLiveFrameRate;
                    info->yDrawGraphics = this.yDrawGraphics;
                    info->yDisplayColorImages = this.yDisplayColorImages;
                    info->eDisplayType = (int)this.eDisplayType;
                    info->iXWindowAlign = this.iXWindowAlign;
                    info->iYWindowAlign = this.iYWindowAlign;
                    info->iHOutputTiles = this.iHOutputTiles;
                    info->iVOutputTiles = this.iVOutputTiles;
                    info->yDynamic = this.yDynamic;
                    result = Module1.vsSetEnvironInfo((long)this._oVisionEnv, info);
                }
                Module1.free(info);
                GC.KeepAlive(this);
                return result;
            }
        }

        /// <summary>
        /// Adds ACQUIRE_PEAK and FIREWIRE to the nested enum's names. Shared names have equal
        /// numbers, so casting between the two keeps the meaning.
        /// </summary>
        public enum AcquireHardware
        {
            ACQUIRE_IPORT = 3005,
            ACQUIRE_TAG,
            ACQUIRE_GENIE,
            ACQUIRE_DIRECT_SHOW,
            ACQUIRE_UEYE,
            ACQUIRE_NONE = 3100,
            ACQUIRE_PEAK = 3010,
            FIREWIRE = 3011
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

        /// <summary>
        /// Display settings for the environment. Render reads the same native struct when it builds
        /// its lookup table.
        /// </summary>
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

            /// <summary>
            /// 256 entries, one output level per 8-bit input value, used when eDisplayMode is
            /// DISPLAY_CUSTOM_LUT.
            /// </summary>
            public byte[] ucCustomLUT;

            public unsafe DisplayInfo(long oVisionEnv)
            {
                this._oVisionEnv = (void*)oVisionEnv;
                this.ucCustomLUT = new byte[256];
            }

            public unsafe int Inq()
            {
                VsStDisplayInfo info;
                // On failure the fields, including the table, keep their previous values.
                int result = Module1.vsInqDisplayInfo((long)this._oVisionEnv, &info);
                if (result == 0)
                {
                    this.yDeferred = info.yDeferred;
                    this.eDisplayMode = (DisplayMode)info.eDisplayMode;
                    this.yInvertDisplay = info.yInvertDisplay;
                    this.dDisplayGain = info.dDisplayGain;
                    this.dDisplayOffset = info.dDisplayOffset;
                    this.iBitPlane = info.iBitPlane;
                    this.iLowThreshold = info.iLowThreshold;
                    this.iHighThreshold = info.iHighThreshold;
                    for (int i = 0; i < 256; i++)
                    {
                        this.ucCustomLUT[i] = info.ucCustomLUT[i];
                    }
                }
                GC.KeepAlive(this);
                return result;
            }

            /// <summary>
            /// Unlike EnvironInfo.Set, this builds the struct from scratch without reading it
            /// first, so every field is written, including the padding set to 0.
            /// </summary>
            public unsafe int Set()
            {
                VsStDisplayInfo info;
                info.yDeferred = this.yDeferred;
                info.eDisplayMode = (int)this.eDisplayMode;
                info.yInvertDisplay = this.yInvertDisplay;
                info.iPad0 = 0;
                info.dDisplayGain = this.dDisplayGain;
                info.dDisplayOffset = this.dDisplayOffset;
                info.iBitPlane = this.iBitPlane;
                info.iLowThreshold = this.iLowThreshold;
                info.iHighThreshold = this.iHighThreshold;
                info.iPad1 = 0;
                for (int i = 0; i < 256; i++)
                {
                    // A null ucCustomLUT sends the identity table, where entry i holds i.
                    info.ucCustomLUT[i] = (this.ucCustomLUT == null) ? (byte)i : this.ucCustomLUT[i];
                }
                int result = Module1.vsSetDisplayInfo((long)this._oVisionEnv, &info);
                GC.KeepAlive(this);
                return result;
            }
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

        /// <summary>
        /// Mostly single bits, but 33 to 51 are plain codes that all carry bit 0x20. For example,
        /// 33 also carries bit 1, so test those codes by equality rather than as separate bits.
        /// </summary>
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

        /// <summary>
        /// Guards displayBitmap, displayedImage, displayedChanges and displayGraphics. Display may
        /// write them from any thread, while the paint and timer handlers read them on the UI
        /// thread.
        /// </summary>
        private readonly object displayLock = new object();

        private System.Windows.Forms.Control displayControl;

        private int displayWidth;

        private int displayHeight;

        private System.Drawing.Bitmap displayBitmap;

        private long displayedImage;

        /// <summary>
        /// Native change count of displayedImage at its last render. The timer re-renders when the
        /// current count differs.
        /// </summary>
        private int displayedChanges;

        private int displayGraphics;

        /// <summary>
        /// 0 or 1, swapped atomically. At most one repaint request is queued to the UI thread at a
        /// time, and it is cleared when that request runs.
        /// </summary>
        private int paintPending;

        private System.Windows.Forms.Timer refreshTimer;

        /// <summary>
        /// Overlay palette as 0xRRGGBB, indexed by the low three bits of a non-zero overlay byte.
        /// For example, a mark of 9 gives index 1, red, and a mark of 8 gives index 0, black.
        /// </summary>
        private static readonly int[] OverlayColors = { 0, 0xFF0000, 0x00FF00, 0x0000FF, 0xFFFF00, 0x00FFFF, 0xFF00FF, 0xFFFFFF };

        public unsafe VisionEnviron(AcquireHardware eAcquireHardware, string pcConfig)
        {
            // The configuration string is copied to an ANSI buffer that is freed right after the
            // create call.
            IntPtr config = Marshal.StringToHGlobalAnsi(pcConfig);
            uint flags;
            long handle = Module1.vsCreateVisionEnviron((int)eAcquireHardware, (sbyte*)config, &flags);
            Marshal.FreeHGlobal(config);
            this._oVisionEnv = (void*)handle;
            this.oVisionEnv = handle;
            // The create call's flags are kept for ErrorPrint and ErrorString.
            this.iResultFlags = (ResultFlags)flags;
        }

        /// <summary>
        /// Static, so it can run before any environment object exists.
        /// </summary>
        public static void minitialize()
        {
            Module1.vsInitialize();
        }

        public static void mterminate()
        {
            Module1.vsTerminate();
        }

        /// <summary>
        /// Ties the display to the control whose window handle is given; Display then draws images there.
        /// </summary>
        public int ConnectDisplay(long hWnd, long oCamImage, int iWidth, int iHeight)
        {
            // Control.FromHandle returns null when the handle is not a WinForms control of this
            // process. That case is rejected along with non-positive sizes, before any state
            // changes.
            System.Windows.Forms.Control control = System.Windows.Forms.Control.FromHandle(new IntPtr(hWnd));
            if (control == null || iWidth <= 0 || iHeight <= 0)
            {
                return -1;
            }
            // The previous control is unhooked first, so reconnecting does not leave a stale Paint
            // handler drawing this object's bitmap.
            if (this.displayControl != null)
            {
                this.displayControl.Paint -= this.OnDisplayPaint;
            }
            this.displayControl = control;
            this.displayWidth = iWidth;
            this.displayHeight = iHeight;
            control.Paint += this.OnDisplayPaint;
            lock (this.displayLock)
            {
                this.displayedImage = oCamImage;
                // -1 differs from any count Display stores, so the first tick normally renders the
                // newly connected image.
                this.displayedChanges = -1;
            }
            // Only one timer is created for the life of the object. A WinForms timer ticks on the
            // thread that created it, which here is the thread that called ConnectDisplay.
            if (this.refreshTimer == null)
            {
                this.refreshTimer = new System.Windows.Forms.Timer();
                this.refreshTimer.Interval = 100;
                this.refreshTimer.Tick += this.OnRefreshTick;
                this.refreshTimer.Start();
            }
            GC.KeepAlive(this);
            return 0;
        }

        /// <summary>
        /// Draws an image (grey, or colour as the environment says) with its tool graphics into the connected display.
        /// Safe to call from any thread.
        /// </summary>
        public int Display(long oCamImage, int yDrawGraphics, int yUpdate)
        {
            // The field is read once, so a concurrent reconnect cannot switch controls partway
            // through this call.
            System.Windows.Forms.Control control = this.displayControl;
            // A negative change count is taken as an invalid image, and nothing is drawn.
            int changes = Module1.vsImageChanges(this.oVisionEnv, oCamImage);
            if (control == null || changes < 0)
            {
                return -1;
            }
            // Rendering runs outside the lock. Only the swap of the finished bitmap is locked, so
            // a paint never waits for a render.
            System.Drawing.Bitmap bitmap = this.Render(oCamImage, yDrawGraphics != 0);
            System.Drawing.Bitmap old;
            lock (this.displayLock)
            {
                old = this.displayBitmap;
                this.displayBitmap = bitmap;
                this.displayedImage = oCamImage;
                this.displayedChanges = changes;
                this.displayGraphics = yDrawGraphics;
            }
            // The old bitmap is disposed after the swap. OnDisplayPaint draws only while holding
            // the lock, so it cannot still be drawing the old one.
            if (old != null)
            {
                old.Dispose();
            }
            if (yUpdate != 0 && !control.IsDisposed)
            {
                // From a worker thread the repaint is queued to the UI thread. paintPending
                // collapses bursts, so many Display calls before the UI runs queue a single
                // Invalidate.
                if (control.InvokeRequired)
                {
                    if (System.Threading.Interlocked.Exchange(ref this.paintPending, 1) == 0)
                    {
                        control.BeginInvoke((System.Windows.Forms.MethodInvoker)delegate
                        {
                            this.paintPending = 0;
                            if (!control.IsDisposed)
                            {
                                control.Invalidate();
                            }
                        });
                    }
                }
                else
                {
                    // Already on the UI thread, so Refresh paints at once rather than waiting for
                    // a later paint message.
                    control.Refresh();
                }
            }
            GC.KeepAlive(this);
            return 0;
        }

        /// <summary>
        /// Builds a 32-bit bitmap the size of the image. Each pixel takes an overlay colour when
        /// graphics are on and its overlay byte is non-zero. Otherwise it takes a colour or grey
        /// value mapped through a 256-entry table built from the current display settings.
        /// </summary>
        private unsafe System.Drawing.Bitmap Render(long oCamImage, bool yDrawGraphics)
        {
            VsStructCamImage* image = (VsStructCamImage*)oCamImage;
            VsStDisplayInfo display;
            Module1.vsInqDisplayInfo(this.oVisionEnv, &display);
            VsStEnvironInfo* info = (VsStEnvironInfo*)Module1.malloc(466336uL);
            Module1.vsInqEnvironInfo(this.oVisionEnv, info);
            // Colour is used only when the environment asks for colour display, the image has a
            // red plane, and the mode is plain grayscale. Any other mode renders the grey plane.
            bool color = info->yDisplayColorImages != 0 && image->ptRed != null && display.eDisplayMode == (int)DisplayInfo.DisplayMode.DISPLAY_GRAYSCALE;
            Module1.free(info);
            int[] lut = new int[256];
            // Examples by mode: BINARY with iBitPlane 7 maps 200 to 255 and 100 to 0.
            // DYNAMIC_BINARY is white inside [iLowThreshold, iHighThreshold]. The default, which
            // also covers SATURATED, is v × gain + offset, so gain 2 and offset -10 map 100 to
            // 190.
            for (int v = 0; v < 256; v++)
            {
                double grey;
                switch ((DisplayInfo.DisplayMode)display.eDisplayMode)
                {
                    case DisplayInfo.DisplayMode.DISPLAY_BINARY:
                        grey = ((v >> display.iBitPlane) & 1) != 0 ? 255 : 0;
                        break;
                    case DisplayInfo.DisplayMode.DISPLAY_DYNAMIC_BINARY:
                        grey = (v >= display.iLowThreshold && v <= display.iHighThreshold) ? 255 : 0;
                        break;
                    case DisplayInfo.DisplayMode.DISPLAY_ZERO:
                        grey = 0;
                        break;
                    case DisplayInfo.DisplayMode.DISPLAY_CUSTOM_LUT:
                        grey = display.ucCustomLUT[v];
                        break;
                    default:
                        grey = v * display.dDisplayGain + display.dDisplayOffset;
                        break;
                }
                // Rounded, then clamped to 0..255, so gain 2 maps 200 to 255. Inversion is applied
                // after clamping.
                int g = (int)Math.Max(0, Math.Min(255, Math.Round(grey)));
                if (display.yInvertDisplay != 0)
                {
                    g = 255 - g;
                }
                lut[v] = g;
            }
            // SATURATED uses the linear table but paints raw 0 blue and raw 255 red, tested on the
            // unmapped value.
            bool saturated = display.eDisplayMode == (int)DisplayInfo.DisplayMode.DISPLAY_SATURATED;
            int width = image->iWidth;
            int height = image->iHeight;
            System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(width, height, System.Drawing.Imaging.PixelFormat.Format32bppRgb);
            System.Drawing.Imaging.BitmapData data = bitmap.LockBits(new System.Drawing.Rectangle(0, 0, width, height), System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format32bppRgb);
            byte* overlay = yDrawGraphics ? image->pbOverlay : null;
            for (int y = 0; y < height; y++)
            {
                // Rows are addressed through Stride and iSpan rather than width, since a row's
                // storage can be longer than its pixels.
                int* dst = (int*)((byte*)data.Scan0 + (long)y * data.Stride);
                byte* grey = image->pbBuf + (long)y * image->iSpan;
                // Each colour plane has its own span and is stepped separately from the grey
                // plane.
                byte* red = color ? image->ptRed->pbBuf + (long)y * image->ptRed->iSpan : null;
                byte* green = color ? image->ptGreen->pbBuf + (long)y * image->ptGreen->iSpan : null;
                byte* blue = color ? image->ptBlue->pbBuf + (long)y * image->ptBlue->iSpan : null;
                // The overlay is addressed with width as its row length, one byte per pixel.
                byte* marks = (overlay != null) ? overlay + (long)y * width : null;
                for (int x = 0; x < width; x++)
                {
                    int rgb;
                    if (marks != null && marks[x] != 0)
                    {
                        rgb = OverlayColors[marks[x] & 7];
                    }
                    else if (color)
                    {
                        // The same table maps each channel, so gain, offset and inversion apply to
                        // colour as well.
                        rgb = (lut[red[x]] << 16) | (lut[green[x]] << 8) | lut[blue[x]];
                    }
                    else if (saturated && (grey[x] == 0 || grey[x] == 255))
                    {
                        rgb = (grey[x] == 0) ? 0x0000FF : 0xFF0000;
                    }
                    else
                    {
                        int g = lut[grey[x]];
                        rgb = (g << 16) | (g << 8) | g;
                    }
                    // Alpha is set to 0xFF. In Format32bppRgb the top byte is not used for
                    // drawing.
                    dst[x] = unchecked((int)0xFF000000) | rgb;
                }
            }
            bitmap.UnlockBits(data);
            return bitmap;
        }

        private void OnDisplayPaint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            lock (this.displayLock)
            {
                if (this.displayBitmap != null)
                {
                    // Draws at the control's top-left without scaling, clipped to the size given
                    // to ConnectDisplay and to the bitmap's own size.
                    e.Graphics.DrawImageUnscaledAndClipped(this.displayBitmap, new System.Drawing.Rectangle(0, 0, Math.Min(this.displayWidth, this.displayBitmap.Width), Math.Min(this.displayHeight, this.displayBitmap.Height)));
                }
            }
        }

        /// <summary>
        /// Keeps the display current while the shown image changes (live video, tools writing into it).
        /// </summary>
        private void OnRefreshTick(object sender, EventArgs e)
        {
            long image;
            int changes;
            int graphics;
            lock (this.displayLock)
            {
                image = this.displayedImage;
                changes = this.displayedChanges;
                graphics = this.displayGraphics;
            }
            // The snapshot is taken under the lock and compared outside it. Display re-runs only
            // when the native change count differs, and it reuses the last graphics setting.
            if (image != 0L && Module1.vsImageChanges(this.oVisionEnv, image) != changes)
            {
                this.Display(image, graphics, (int)VB_YVALUE.VB_TRUE);
            }
        }

        /// <summary>
        /// The timer stops first, so no tick can call Display during teardown. The control is then
        /// unhooked, the bitmap freed under the lock, and the native environment released last.
        /// </summary>
        private unsafe void ReleaseEnviron()
        {
            if (this.refreshTimer != null)
            {
                this.refreshTimer.Stop();
                this.refreshTimer.Dispose();
                this.refreshTimer = null;
            }
            if (this.displayControl != null)
            {
                this.displayControl.Paint -= this.OnDisplayPaint;
                this.displayControl = null;
            }
            lock (this.displayLock)
            {
                if (this.displayBitmap != null)
                {
                    this.displayBitmap.Dispose();
                    this.displayBitmap = null;
                }
                this.displayedImage = 0L;
            }
            Module1.vsDispose(this._oVisionEnv);
            this._oVisionEnv = null;
            GC.KeepAlive(this);
        }

        public unsafe void RedoDisplay()
        {
            Module1.RedoDisplayWnd((CDisplayWndBase*)m_ptDisplayWnd);
            GC.KeepAlive(this);
        }

        public unsafe void ErrorPrint()
        {
            // Reports the flags stored by the constructor's create call.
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

        public int AttachThread()
        {
            // Neither this nor DetachThread passes the environment's handle. DetachThread passes 0
            // as its argument.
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

        /// <summary>
        /// Resources are released only on explicit disposal. Without Dispose, the timer, Paint hook
        /// and native handle stay in place.
        /// </summary>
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
