/*
 * Wraps a native self-inspect region tool held in an unmanaged block that
 * vsCreateSelfInspectRegion sets up from an input and an output image handle. Line and arc shapes
 * are handed to the tool one call at a time through AddLineToSelfInspect and AddArcToSelfInspect,
 * and each call refreshes the result flags. DoIt writes the public edge, threshold, erosion and
 * display settings into the block, runs vsSelfInspectRegion and reads back only the flags.
 * ResetSelfInspectSequence, ErrorPrint and ErrorString act on the same block. Dispose(true)
 * releases it and nulls the pointer, so no member may be used afterwards.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
    public partial class SelfInspectRegion : IDisposable
    {
        /// <summary>
        /// Members take the values 0 through 6 in declared order, and CopyInputs passes that
        /// number; SELF_INSPECT_DISPLAY_EDGE_IMAGE is passed as 4.
        /// </summary>
        public enum ShowOptions
        {
            SELF_INSPECT_DISPLAY_NONE,
            SELF_INSPECT_DISPLAY_LINE_ARC_BOUNDARY,
            SELF_INSPECT_DISPLAY_FLOODED_REGION,
            SELF_INSPECT_DISPLAY_ERODED_IMAGE,
            SELF_INSPECT_DISPLAY_EDGE_IMAGE,
            SELF_INSPECT_DISPLAY_THRESHOLDED_IMAGE,
            SELF_INSPECT_DISPLAY_ANDED_IMAGE
        }

        /// <summary>
        /// Each nonzero value is one bit, so several failures can be reported together; the
        /// constructor's -1 sets all bits.
        /// </summary>
        public enum ResultFlags
        {
            OK = 0,
            INSPECT_REGION_INVALID_CAM_IMAGE = 0x1,
            INSPECT_REGION_BAD_PART = 0x2,
            INSPECT_REGION_INVALID_STRUCT = 0x4,
            INSPECT_REGION_INVALID_INPUT_RECT = 0x8,
            INSPECT_REGION_INVALID_ACQUISITION = 0x10,
            INSPECT_REGION_SUBTOOL_FAILED = 0x20,
            INSPECT_REGION_TOO_MANY_TOOLS_IN_SEQUENCE = 0x40,
            INSPECT_REGION_INTERSECTION_OF_TOOLS_FAILED = 0x80,
            INSPECT_REGION_ALLOC_FAILED = 0x100
        }

        public enum Property
        {
            enabled = -1
        }

        /// <summary>
        /// Owned pointer to the native tool state; every member dereferences it, and Dispose(true)
        /// sets it to null.
        /// </summary>
        private unsafe VsStSelfInspectRegion* ptSelfInspect;

        private unsafe void* _oInCamImage;

        private unsafe void* _oOutCamImage;

        public int yEdgeProcessing;

        public int iEdgeThreshold;

        public int iBlackToWhite;

        public int iWhiteToBlack;

        public int iNumErosions;

        public ShowOptions iShowStage;

        public ResultFlags iResultFlags;

        public unsafe int AddLineToSelfInspect(double[] center, double angle)
        {
            int result;
            // Pins the array so its address cannot move during the native call; a null or empty
            // array yields a null pointer.
            fixed (double* pdCenter = center)
            {
                result = Module1.vsAddLineToSelfInspect(this.ptSelfInspect, pdCenter, angle);
            }
            // The flags are refreshed after each add, so a failed add shows without running DoIt.
            this.iResultFlags = (ResultFlags)this.ptSelfInspect->iResultFlags;
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int AddArcToSelfInspect(double[] center, double radius, double minAngle, double maxAngle)
        {
            int result;
            // Pinned for the call in the same way as in AddLineToSelfInspect.
            fixed (double* pdCenter = center)
            {
                result = Module1.vsAddArcToSelfInspect(this.ptSelfInspect, pdCenter, radius, minAngle, maxAngle);
            }
            this.iResultFlags = (ResultFlags)this.ptSelfInspect->iResultFlags;
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int DoIt()
        {
            // Edits to the public settings reach the native tool only through this copy, made just
            // before the run.
            this.CopyInputs();
            int result = Module1.vsSelfInspectRegion(this.ptSelfInspect);
            // A zero return maps to yOk = 1, and any other code maps to 0.
            this.CopyOutputs((result == 0) ? 1 : 0);
            return result;
        }

        private unsafe void InitInputs()
        {
            VsStSelfInspectRegion* pt = this.ptSelfInspect;
            this.yEdgeProcessing = pt->yEdgeProcessing;
            this.iEdgeThreshold = pt->iEdgeThreshold;
            this.iBlackToWhite = pt->iBlackToWhite;
            this.iWhiteToBlack = pt->iWhiteToBlack;
            this.iNumErosions = pt->iNumErosions;
            this.iShowStage = (ShowOptions)pt->iShowStage;
            // Unlike CopyInputs, this also reads the flags, so a new instance starts with the
            // flags creation left in the block.
            this.iResultFlags = (ResultFlags)pt->iResultFlags;
            GC.KeepAlive(this);
        }

        private unsafe void CopyInputs()
        {
            VsStSelfInspectRegion* pt = this.ptSelfInspect;
            pt->yEdgeProcessing = this.yEdgeProcessing;
            pt->iEdgeThreshold = this.iEdgeThreshold;
            pt->iBlackToWhite = this.iBlackToWhite;
            pt->iWhiteToBlack = this.iWhiteToBlack;
            pt->iNumErosions = this.iNumErosions;
            pt->iShowStage = (int)this.iShowStage;
            GC.KeepAlive(this);
        }

        private unsafe void CopyOutputs(int yOk)
        {
            // Reads the flags the native run left in the block.
            this.iResultFlags = (ResultFlags)this.ptSelfInspect->iResultFlags;
            GC.KeepAlive(this);
        }

        public unsafe int ResetSelfInspectSequence()
        {
            // iResultFlags is not refreshed here; it keeps the value from the last add, DoIt or
            // construction.
            int result = Module1.vsResetSelfInspectSequence(this.ptSelfInspect);
            GC.KeepAlive(this);
            return result;
        }

        public unsafe void ErrorPrint()
        {
            Module1.vsErrorPrint(this.ptSelfInspect);
            // Index 2 from __acrt_iob_func is stderr in the C runtime; flushing makes the native
            // message appear immediately.
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            // Copies the native ANSI text into a managed string; a null pointer yields null rather
            // than an empty string.
            string result = Marshal.PtrToStringAnsi(new IntPtr(Module1.vsErrorString(this.ptSelfInspect)));
            GC.KeepAlive(this);
            return result;
        }

        private unsafe void DisposeNative()
        {
            // The native side releases its own resources before the block is freed, and the
            // pointer is nulled last.
            Module1.vsDispose(this.ptSelfInspect);
            Module1.free(this.ptSelfInspect);
            this.ptSelfInspect = null;
            GC.KeepAlive(this);
        }

        private unsafe void FreeNative()
        {
            // Frees the block without vsDispose and leaves the pointer value unchanged.
            Module1.free(this.ptSelfInspect);
            GC.KeepAlive(this);
        }

        public unsafe SelfInspectRegion(long oInCamImage, long oOutCamImage)
        {
            // The block stays owned by this instance until Dispose, whatever creation returns.
            void* ptr = Module1.malloc(10912uL);
            this.ptSelfInspect = (VsStSelfInspectRegion*)ptr;
            this._oInCamImage = (void*)oInCamImage;
            this._oOutCamImage = (void*)oOutCamImage;
            int result = Module1.vsCreateSelfInspectRegion(oInCamImage, oOutCamImage, (VsStSelfInspectRegion*)ptr);
            // Runs even when creation fails; the -1 below then overwrites the flags it read.
            this.InitInputs();
            if (result != 0)
            {
                // All bits stay set to mark creation failure until an add or DoIt reads fresh
                // flags.
                this.iResultFlags = (ResultFlags)(-1);
            }
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Explicit disposal tears down native state first; the other path only frees the
            // memory.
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
