/*
 * Wraps a native edge-locating block. The constructor allocates the block, creates it, and sizes
 * the coordinate array from the capacity the native side settled on. InitInputs then mirrors the
 * inputs into the fields. LocateEdges copies the inputs in, runs vsLocateEdges, and copies the
 * flags back. When the status is not negative, it also copies the edge count and coordinates.
 * Dispose(true) runs vsDispose, frees the block and nulls the pointer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
    public partial class EdgeLocator : IDisposable
    {
        /// <summary>
        /// Values up to 0x8 are failures and values from 0x10000 up are warnings. A failed create
        /// stores -1, which sets every bit.
        /// </summary>
        public enum ResultFlags
        {
            EDGELOC_INVALID_CAM_IMAGE = 0x1,
            EDGELOC_INVALID_LENGTH = 0x2,
            EDGELOC_LINE_OUTSIDE_IMAGE = 0x4,
            EDGELOC_ALLOC_FAILED = 0x8,
            EDGELOC_LINE_CLIPPED = 0x10000,
            EDGELOC_TOO_MANY_EDGES = 0x20000,
            OK = 0
        }

        private unsafe VsStEdgeLocator* ptEdgeLocator;

        public double[] dStart;

        public double dLength;

        public double dAngle;

        public short sThresh;

        public DisplayMode eDisplayMode;

        public int yPerspectiveAngle;

        public ResultFlags iResultFlags;

        public int iNumEdges;

        /// <summary>
        /// Holds two doubles per edge. Each call refreshes only the first 2 * iNumEdges entries,
        /// capped at the length; the rest keep older values.
        /// </summary>
        public double[] pdEdgeCoords;

        public unsafe int LocateEdges()
        {
            this.CopyInputs();
            int result = Module1.vsLocateEdges(this.ptEdgeLocator);
            // Any non-negative status counts as success here, so a positive return still copies
            // the edges out.
            this.CopyOutputs((result >= 0) ? 1 : 0);
            return result;
        }

        public unsafe void ErrorPrint()
        {
            Module1.vsErrorPrint(this.ptEdgeLocator);
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            string result = Marshal.PtrToStringAnsi(new IntPtr(Module1.vsErrorString(this.ptEdgeLocator)));
            GC.KeepAlive(this);
            return result;
        }

        private unsafe void InitInputs()
        {
            VsStEdgeLocator* pt = this.ptEdgeLocator;
            this.dStart[0] = pt->dStart[0];
            this.dStart[1] = pt->dStart[1];
            this.dLength = pt->dLength;
            this.dAngle = pt->dAngle;
            this.sThresh = (short)pt->sThresh;
            this.eDisplayMode = (DisplayMode)pt->eDisplayMode;
            this.yPerspectiveAngle = pt->yPerspectiveAngle;
            this.iResultFlags = (ResultFlags)pt->iResultFlags;
            GC.KeepAlive(this);
        }

        private unsafe void CopyInputs()
        {
            VsStEdgeLocator* pt = this.ptEdgeLocator;
            pt->dStart[0] = this.dStart[0];
            pt->dStart[1] = this.dStart[1];
            pt->dLength = this.dLength;
            pt->dAngle = this.dAngle;
            pt->sThresh = this.sThresh;
            pt->eDisplayMode = (int)this.eDisplayMode;
            pt->yPerspectiveAngle = this.yPerspectiveAngle;
            GC.KeepAlive(this);
        }

        private unsafe void CopyOutputs(int yOk)
        {
            VsStEdgeLocator* pt = this.ptEdgeLocator;
            this.iResultFlags = (ResultFlags)pt->iResultFlags;
            if (yOk != 0)
            {
                this.iNumEdges = pt->iNumEdges;
                // Clamps the count to the array so a count above capacity cannot overrun it. With
                // room for 10 edges (20 doubles) and 12 reported, 20 values are copied while
                // iNumEdges still reads 12. A negative count copies nothing.
                int count = Math.Min(2 * pt->iNumEdges, this.pdEdgeCoords.Length);
                for (int i = 0; i < count; i++)
                {
                    this.pdEdgeCoords[i] = pt->pdEdgeCoords[i];
                }
            }
            GC.KeepAlive(this);
        }

        private unsafe void DisposeNative()
        {
            Module1.vsDispose(this.ptEdgeLocator);
            Module1.free(this.ptEdgeLocator);
            this.ptEdgeLocator = null;
            GC.KeepAlive(this);
        }

        private unsafe void FreeNative()
        {
            Module1.free(this.ptEdgeLocator);
            GC.KeepAlive(this);
        }

        public unsafe EdgeLocator(long oCamImage, int iMaxEdges, int sFilterWidth)
        {
            // A 336-byte block owned by this instance.
            void* ptr = Module1.malloc(336uL);
            this.ptEdgeLocator = (VsStEdgeLocator*)ptr;
            this.dStart = new double[2];
            int result = Module1.vsCreateEdgeLocator(oCamImage, iMaxEdges, sFilterWidth, (VsStEdgeLocator*)ptr);
            // Uses the iMaxEdges the native block holds after creation rather than the argument.
            // Keeps at least one pair so the array is never empty.
            this.pdEdgeCoords = new double[2 * Math.Max(this.ptEdgeLocator->iMaxEdges, 1)];
            this.InitInputs();
            if (result != 0)
            {
                this.iResultFlags = (ResultFlags)(-1);
            }
        }

        /// <summary>
        /// With disposing true, does the full native release and nulls the pointer; with false,
        /// only frees the memory.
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
