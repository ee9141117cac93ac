/*
 * Wraps a native line-fitting block working inside a rectangle of an image. The constructor
 * allocates 544 bytes and has vsCreateLineFitter fill them. InitInputs then copies the settings
 * into the fields. FitLine copies every input field in and runs vsFitLine. It then copies the
 * flags back, plus the fitted line on a status of 0. Field edits therefore take effect only at the
 * next FitLine. After Dispose(true) the pointer is null, and every other method would pass that
 * null to native code.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
    public partial class LineFitter : IDisposable
    {
        /// <summary>
        /// FITLINE_ERROR_MASK covers the errors 0x1 to 0x200, and FITLINE_WARNING_MASK covers the
        /// warnings from 0x10000 up. For example, 0x20004 holds TOO_FEW_POINTS_FOR_FIT as an error
        /// and RECT_CLIPPED as a warning. A failed create stores all ones, which matches both
        /// masks.
        /// </summary>
        public enum ResultFlags : uint
        {
            OK = 0x0,
            FITLINE_ERROR_MASK = 0xFFFF,
            FITLINE_WARNING_MASK = 0xFFFF0000,
            FITLINE_UNREASONABLE_COORD = 0x1,
            FITLINE_NOMINAL_OUTSIDE_IMAGE = 0x2,
            FITLINE_TOO_FEW_POINTS_FOR_FIT = 0x4,
            FITLINE_INVALID_CAM_IMAGE = 0x8,
            FITLINE_WIDTH_TOO_SMALL = 0x10,
            FITLINE_INVALID_ACQUISITION = 0x20,
            FITLINE_ALLOC_FAILED = 0x40,
            FITLINE_MAP_IMAGE_FAILED = 0x80,
            FITLINE_INCONSISTANT_ARGS = 0x100,
            FITLINE_NO_LICENSE = 0x200,
            FITLINE_NOMINAL_LINE_CLIPPED = 0x10000,
            FITLINE_RECT_CLIPPED = 0x20000,
            FITLINE_OVERFLOW = 0x40000,
            FITLINE_TOO_MUCH_TRIMMING = 0x100000,
            FITLINE_NOT_DRAWN = 0x200000,
            FITLINE_DYNAMIC_ALLOC_FAILED = 0x400000,
            FITLINE_MAPSURF_FAILED = 0x800000,
            FITLINE_EDGE_OVERFLOW = 0x1000000,
            FITLINE_GRAPHIC_ALLOCATION_FAILED = 0x2000000
        }

        /// <summary>
        /// Sent to the block as its int value; BlackToWhite = 5 follows the five members numbered 0
        /// to 4.
        /// </summary>
        public enum UseWhichEdges
        {
            FITLINE_NEAREST_DARK,
            FITLINE_NEAREST_NOMINAL,
            FITLINE_NEAREST_LIGHT,
            FITLINE_MAX_GRADIENTS,
            FITLINE_MAX_CONCENTRATION,
            BlackToWhite = 5
        }

        public enum BiasFilter
        {
            FITLINE_BIAS_NONE,
            FITLINE_BIAS_TO_LIGHT,
            FITLINE_BIAS_TO_DARK
        }

        public enum DrawEdgePoints
        {
            DRAW_NO_EDGE_POINTS,
            DRAW_USED_EDGE_POINTS,
            DRAW_ALL_EDGE_POINTS,
            Diamonds = 3
        }

        /// <summary>
        /// A native block owned by this instance; it is null after Dispose(true).
        /// </summary>
        private unsafe VsStLineFitter* ptFitLine;

        public vbVsToolRect tToolRect;

        public UseWhichEdges sUseWhichEdges;

        public short sMaxEdgePoints;

        public int lDesiredAlg;

        public short sGradDiffWidth;

        public short sBitPlane;

        public short sThresh;

        public DisplayMode eDisplayMode;

        public int yDrawOnly;

        public int yDrawFittedLineOnly;

        public short sMaxIterations;

        public BiasFilter sBiasFilter;

        public DrawEdgePoints eDrawEdgePoints;

        public double dSigmaFilter;

        public double dMinFilterDist;

        public int iMinPercentEdges;

        public double dAllowedAngularRange;

        /// <summary>
        /// Overwritten after every FitLine, success or not, and never sent to the native side.
        /// </summary>
        public ResultFlags iResultFlags;

        /// <summary>
        /// A two-element array; like the other found values, it keeps its old contents when FitLine
        /// returns nonzero.
        /// </summary>
        public double[] dFoundCenter;

        public double dFoundAngle;

        public double dRMS;

        public short sNumEdgesFound;

        public short sNumEdgesUsed;

        public unsafe int FitLine()
        {
            this.CopyInputs();
            int result = Module1.vsFitLine(this.ptFitLine);
            // A status of 0 is the only case that refreshes the found values.
            this.CopyOutputs((result == 0) ? 1 : 0);
            return result;
        }

        private unsafe void InitInputs()
        {
            VsStLineFitter* pt = this.ptFitLine;
            // Fills the field's rectangle, whose center array the constructor allocates first.
            pt->tToolRect.CopyTo(ref this.tToolRect);
            this.sUseWhichEdges = (UseWhichEdges)pt->sUseWhichEdges;
            this.sMaxEdgePoints = (short)pt->sMaxEdgePoints;
            this.lDesiredAlg = pt->lDesiredAlg;
            this.sGradDiffWidth = (short)pt->sGradDiffWidth;
            this.sBitPlane = (short)pt->sBitPlane;
            this.sThresh = (short)pt->sThresh;
            this.eDisplayMode = (DisplayMode)pt->eDisplayMode;
            this.yDrawOnly = pt->yDrawOnly;
            this.yDrawFittedLineOnly = pt->yDrawFittedLineOnly;
            this.sMaxIterations = (short)pt->sMaxIterations;
            this.sBiasFilter = (BiasFilter)pt->sBiasFilter;
            this.eDrawEdgePoints = (DrawEdgePoints)pt->eDrawEdgePoints;
            this.dSigmaFilter = pt->dSigmaFilter;
            this.dMinFilterDist = pt->dMinFilterDist;
            this.iMinPercentEdges = pt->iMinPercentEdges;
            this.dAllowedAngularRange = pt->dAllowedAngularRange;
            this.iResultFlags = (ResultFlags)pt->iResultFlags;
            GC.KeepAlive(this);
        }

        private unsafe void CopyInputs()
        {
            VsStLineFitter* pt = this.ptFitLine;
            // Converts the managed rectangle to the native layout on every call, so edits to its
            // members are picked up.
            pt->tToolRect = VsStToolRect.From(this.tToolRect);
            pt->sUseWhichEdges = (int)this.sUseWhichEdges;
            pt->sMaxEdgePoints = this.sMaxEdgePoints;
            pt->lDesiredAlg = this.lDesiredAlg;
            pt->sGradDiffWidth = this.sGradDiffWidth;
            pt->sBitPlane = this.sBitPlane;
            pt->sThresh = this.sThresh;
            pt->eDisplayMode = (int)this.eDisplayMode;
            pt->yDrawOnly = this.yDrawOnly;
            pt->yDrawFittedLineOnly = this.yDrawFittedLineOnly;
            pt->sMaxIterations = this.sMaxIterations;
            pt->sBiasFilter = (int)this.sBiasFilter;
            pt->eDrawEdgePoints = (int)this.eDrawEdgePoints;
            pt->dSigmaFilter = this.dSigmaFilter;
            pt->dMinFilterDist = this.dMinFilterDist;
            pt->iMinPercentEdges = this.iMinPercentEdges;
            pt->dAllowedAngularRange = this.dAllowedAngularRange;
            GC.KeepAlive(this);
        }

        private unsafe void CopyOutputs(int yOk)
        {
            VsStLineFitter* pt = this.ptFitLine;
            // The flags are read even on failure, so the reason is available.
            this.iResultFlags = (ResultFlags)pt->iResultFlags;
            if (yOk != 0)
            {
                this.dFoundCenter[0] = pt->dFoundCenter[0];
                this.dFoundCenter[1] = pt->dFoundCenter[1];
                this.dFoundAngle = pt->dFoundAngle;
                this.dRMS = pt->dRMS;
                this.sNumEdgesFound = (short)pt->sNumEdgesFound;
                this.sNumEdgesUsed = (short)pt->sNumEdgesUsed;
            }
            GC.KeepAlive(this);
        }

        public unsafe void ErrorPrint()
        {
            Module1.vsErrorPrint(this.ptFitLine);
            // Flushes the C runtime's stderr (stream 2) after the native print so the message is
            // written out at once.
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            // Copies the ANSI text into a managed string; the native pointer is not freed here.
            string result = Marshal.PtrToStringAnsi(new IntPtr(Module1.vsErrorString(this.ptFitLine)));
            GC.KeepAlive(this);
            return result;
        }

        private unsafe void DisposeNative()
        {
            // vsDispose must come before free, since free releases the block vsDispose works on.
            Module1.vsDispose(this.ptFitLine);
            Module1.free(this.ptFitLine);
            this.ptFitLine = null;
            GC.KeepAlive(this);
        }

        private unsafe void FreeNative()
        {
            // Only frees the memory, with no vsDispose, and leaves the pointer unchanged.
            Module1.free(this.ptFitLine);
            GC.KeepAlive(this);
        }

        public unsafe LineFitter(long oCamImage)
        {
            void* ptr = Module1.malloc(544uL);
            this.ptFitLine = (VsStLineFitter*)ptr;
            // Both center arrays must exist before InitInputs writes into them.
            this.tToolRect.dCenter = new double[2];
            this.dFoundCenter = new double[2];
            int result = Module1.vsCreateLineFitter(oCamImage, (VsStLineFitter*)ptr);
            // Runs even on a failed create, so the fields then show whatever the block holds.
            this.InitInputs();
            if (result != 0)
            {
                this.iResultFlags = (ResultFlags)uint.MaxValue;
            }
        }

        /// <summary>
        /// With disposing true, does the full release and nulls the pointer; with false, only frees
        /// the memory.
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

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }
    }
}
