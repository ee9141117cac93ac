/*
 * Wraps a native arc-fitting block that lives in unmanaged memory and is mirrored by the public
 * fields. The constructor allocates the block and has vsCreateArcFitter fill it. InitInputs then
 * copies the block's settings into the fields. FitArc pushes the fields in with CopyInputs, runs
 * vsFitArc, and pulls the flags back, plus the fitted arc on success, with CopyOutputs. Edits to
 * the fields therefore reach the native side only at the next FitArc. After Dispose(true) the
 * pointer is null, and every other method would hand that null to native code.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
    public partial class ArcFitter : IDisposable
    {
        /// <summary>
        /// The low 16 bits are errors and the high 16 are warnings. FITARC_ERROR_MASK covers 0x1 to
        /// 0x100, and FITARC_WARNING_MASK covers CLIPPED and OVERFLOW. For example, 0x10001 masks
        /// to 0x1 (UNREASONABLE_COORD) as an error and to 0x10000 (CLIPPED) as a warning. A failed
        /// create stores all ones, which matches both masks.
        /// </summary>
        public enum ResultFlags : uint
        {
            OK = 0x0,
            FITARC_ERROR_MASK = 0xFFFF,
            FITARC_WARNING_MASK = 0xFFFF0000,
            FITARC_UNREASONABLE_COORD = 0x1,
            FITARC_TOO_FEW_POINTS_FOR_FIT = 0x2,
            FITARC_GRAPHICS_ALLOC_FAILED = 0x4,
            FITARC_INVALID_ACQUISITION = 0x8,
            FITARC_INVALID_CAM_IMAGE = 0x10,
            FITARC_MAP_IMAGE_FAILED = 0x20,
            FITARC_ALLOC_FAILED = 0x40,
            FITARC_INCONSISTANT_ARGS = 0x80,
            FITARC_NO_LICENSE = 0x100,
            FITARC_CLIPPED = 0x10000,
            FITARC_OVERFLOW = 0x20000,
        }

        /// <summary>
        /// Sent to the block as its int value and read back by a plain cast, so a native value
        /// outside these members keeps its number.
        /// </summary>
        public enum FindWhat
        {
            FITARC_FIND_CENTER,
            FITARC_FIND_RADIUS,
            FITARC_FIND_BOTH,
            smallest = 3
        }

        public enum UseWhichEdges
        {
            FITARC_MIDDLE_EDGES,
            FITARC_INNER_EDGES,
            FITARC_OUTER_EDGES,
            FITARC_MAX_GRADIENTS,
            bright = 4
        }

        /// <summary>
        /// Numbered from 1, so a zero read from the block is held as an unnamed value.
        /// </summary>
        public enum DesiredAlg
        {
            EDGE_BINARY = 1,
            EDGE_GRAYTHRESH = 2,
            EDGE_SUBPIX = 3,
            EDGE_HIGH_PRECISION_SUBPIX = 4
        }

        public enum DrawEdgePoints
        {
            DRAW_NO_EDGE_POINTS,
            DRAW_USED_EDGE_POINTS,
            DRAW_ALL_EDGE_POINTS
        }

        /// <summary>
        /// A 736-byte block from malloc, owned by this instance; it is null after Dispose(true).
        /// </summary>
        private unsafe VsStArcFitter* ptFitArc;

        /// <summary>
        /// A two-element array; CopyInputs reads indexes 0 and 1, so a shorter replacement array
        /// throws there.
        /// </summary>
        public double[] dNominalCenter;

        public double dNominalRadius;

        public double dSearchRadiusRange;

        public double dSearchMinAngle;

        public double dSearchMaxAngle;

        public FindWhat sFindWhat;

        public UseWhichEdges sUseWhichEdges;

        public DesiredAlg lDesiredAlg;

        public DrawEdgePoints eDrawEdgePoints;

        public short sGradDiffWidth;

        public short sBitPlane;

        public short sThresh;

        public short yBrightCircle;

        public short sMaxEdgePoints;

        public DisplayMode eDisplayMode;

        public short yDrawOnly;

        public int yDrawFittedArc;

        public short sMaxIterations;

        public double dSigmaFilter;

        public double dMinFilterDist;

        /// <summary>
        /// Overwritten after every FitArc, success or not, and never sent to the native side.
        /// </summary>
        public ResultFlags iResultFlags;

        /// <summary>
        /// This and the other found values keep their previous contents when FitArc returns
        /// nonzero.
        /// </summary>
        public double dFoundRadius;

        public double[] dFoundCenter;

        public short sNumEdgesFound;

        public short sNumEdgesUsed;

        public double dRMS;

        public unsafe int FitArc()
        {
            this.CopyInputs();
            int result = Module1.vsFitArc(this.ptFitArc);
            // A status of 0 is the only case that refreshes the found values.
            this.CopyOutputs((result == 0) ? 1 : 0);
            return result;
        }

        /// <summary>
        /// Runs once, from the constructor. The short casts narrow the native integers. The flags
        /// are read too, so a fresh instance reports the creation state.
        /// </summary>
        private unsafe void InitInputs()
        {
            VsStArcFitter* pt = this.ptFitArc;
            this.dNominalCenter[0] = pt->dNominalCenter[0];
            this.dNominalCenter[1] = pt->dNominalCenter[1];
            this.dNominalRadius = pt->dNominalRadius;
            this.dSearchRadiusRange = pt->dSearchRadiusRange;
            this.dSearchMinAngle = pt->dSearchMinAngle;
            this.dSearchMaxAngle = pt->dSearchMaxAngle;
            this.sFindWhat = (FindWhat)pt->sFindWhat;
            this.sUseWhichEdges = (UseWhichEdges)pt->sUseWhichEdges;
            this.lDesiredAlg = (DesiredAlg)pt->lDesiredAlg;
            this.eDrawEdgePoints = (DrawEdgePoints)pt->eDrawEdgePoints;
            this.sGradDiffWidth = (short)pt->sGradDiffWidth;
            this.sBitPlane = (short)pt->sBitPlane;
            this.sThresh = (short)pt->sThresh;
            this.yBrightCircle = (short)pt->yBrightCircle;
            this.sMaxEdgePoints = (short)pt->sMaxEdgePoints;
            this.eDisplayMode = (DisplayMode)pt->eDisplayMode;
            this.yDrawOnly = (short)pt->yDrawOnly;
            this.yDrawFittedArc = pt->yDrawFittedArc;
            this.sMaxIterations = (short)pt->sMaxIterations;
            this.dSigmaFilter = pt->dSigmaFilter;
            this.dMinFilterDist = pt->dMinFilterDist;
            this.iResultFlags = (ResultFlags)pt->iResultFlags;
            // Keeps this instance reachable until the raw pointer is no longer in use.
            GC.KeepAlive(this);
        }

        private unsafe void CopyInputs()
        {
            VsStArcFitter* pt = this.ptFitArc;
            pt->dNominalCenter[0] = this.dNominalCenter[0];
            pt->dNominalCenter[1] = this.dNominalCenter[1];
            pt->dNominalRadius = this.dNominalRadius;
            pt->dSearchRadiusRange = this.dSearchRadiusRange;
            pt->dSearchMinAngle = this.dSearchMinAngle;
            pt->dSearchMaxAngle = this.dSearchMaxAngle;
            pt->sFindWhat = (int)this.sFindWhat;
            pt->sUseWhichEdges = (int)this.sUseWhichEdges;
            pt->lDesiredAlg = (int)this.lDesiredAlg;
            pt->eDrawEdgePoints = (int)this.eDrawEdgePoints;
            pt->sGradDiffWidth = this.sGradDiffWidth;
            pt->sBitPlane = this.sBitPlane;
            pt->sThresh = this.sThresh;
            pt->yBrightCircle = this.yBrightCircle;
            pt->sMaxEdgePoints = this.sMaxEdgePoints;
            pt->eDisplayMode = (int)this.eDisplayMode;
            pt->yDrawOnly = this.yDrawOnly;
            pt->yDrawFittedArc = this.yDrawFittedArc;
            pt->sMaxIterations = this.sMaxIterations;
            pt->dSigmaFilter = this.dSigmaFilter;
            pt->dMinFilterDist = this.dMinFilterDist;
            GC.KeepAlive(this);
        }

        /// <summary>
        /// The flags are copied even when yOk is 0, so a failed fit still reports why.
        /// </summary>
        private unsafe void CopyOutputs(int yOk)
        {
            VsStArcFitter* pt = this.ptFitArc;
            this.iResultFlags = (ResultFlags)pt->iResultFlags;
            if (yOk != 0)
            {
                this.dFoundRadius = pt->dFoundRadius;
                this.dFoundCenter[0] = pt->dFoundCenter[0];
                this.dFoundCenter[1] = pt->dFoundCenter[1];
                this.sNumEdgesFound = (short)pt->sNumEdgesFound;
                this.sNumEdgesUsed = (short)pt->sNumEdgesUsed;
                this.dRMS = pt->dRMS;
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Flushes the C runtime's stderr (stream 2) so the native message is written out at once.
        /// </summary>
        public unsafe void ErrorPrint()
        {
            Module1.vsErrorPrint(this.ptFitArc);
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Copies the native ANSI text into a managed string; the native pointer is not freed here.
        /// </summary>
        public unsafe string ErrorString()
        {
            string result = Marshal.PtrToStringAnsi(new IntPtr(Module1.vsErrorString(this.ptFitArc)));
            GC.KeepAlive(this);
            return result;
        }

        /// <summary>
        /// vsDispose runs first, because free releases the very block vsDispose is given.
        /// </summary>
        private unsafe void DisposeNative()
        {
            Module1.vsDispose(this.ptFitArc);
            Module1.free(this.ptFitArc);
            this.ptFitArc = null;
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Frees the memory without calling vsDispose and leaves the pointer unchanged.
        /// </summary>
        private unsafe void FreeNative()
        {
            Module1.free(this.ptFitArc);
            GC.KeepAlive(this);
        }

        public unsafe ArcFitter(long oCamImage)
        {
            void* ptr = Module1.malloc(736uL);
            this.ptFitArc = (VsStArcFitter*)ptr;
            // Both arrays must exist before InitInputs writes into them.
            this.dNominalCenter = new double[2];
            this.dFoundCenter = new double[2];
            int result = Module1.vsCreateArcFitter(oCamImage, (VsStArcFitter*)ptr);
            // Runs even when creation failed, so the fields then show whatever the block holds.
            this.InitInputs();
            if (result != 0)
            {
                this.iResultFlags = (ResultFlags)uint.MaxValue;
            }
        }

        /// <summary>
        /// With disposing true, runs vsDispose, frees the block and nulls the pointer; with false,
        /// only frees the block.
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
        /// Releases the block through Dispose(true) and removes the instance from finalization.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }
    }
}
