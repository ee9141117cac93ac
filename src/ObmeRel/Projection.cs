/*
 * Wraps a native projection tool whose state lives in an unmanaged block allocated with
 * Module1.malloc and set up by vsCreateProjection. The public fields mirror that block. The
 * constructor reads its inputs into them, and DoIt writes edited fields back, runs vsProjection
 * and copies the results out. ErrorPrint and ErrorString report on the same block. Callers set
 * fields, call DoIt, then read fields; Dispose(true) releases the block and nulls the pointer, so
 * no member may be used afterwards.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
    public partial class Projection : IDisposable
    {
        /// <summary>
        /// Each nonzero value is a single bit, so one result can combine several; the constructor's
        /// -1 sets every bit.
        /// </summary>
        public enum ResultFlags
        {
            OK = 0,
            PROJ_INVALID_CAM_IMAGE = 0x1,
            PROJ_INVALID_STRUCT = 0x2,
            PROJ_INVALID_SHIFT = 0x4,
            PROJ_RECT_OUT_BOUND = 0x8,
            PROJ_INVALID_ACQUISITION = 0x10,
            PROJ_ALLOC_FAILED = 0x20,
            PROJ_NO_LICENSE = 0x40,
            PROJ_RECT_CLIPPED = 0x10000,
            PROJ_BIG_CHANGE = 0x20000,
            PROJ_SMALL_CHANGE = 0x40000
        }

        /// <summary>
        /// Owned pointer to the native tool state; every member dereferences it, and Dispose(true)
        /// sets it to null.
        /// </summary>
        private unsafe VsStProjection* ptProjection;

        private unsafe void* _oCamImage;

        public vbVsToolRect tToolRect;

        public int iShift;

        public DisplayMode eDisplayMode;

        public int yDrawData;

        public int yDrawRectangle;

        public int yPositiveImage;

        public int iNumXData;

        public int iNumYData;

        /// <summary>
        /// Replaced by new arrays, sized from iNumXData and iNumYData, on each successful DoIt;
        /// after a failed run the earlier arrays stay.
        /// </summary>
        public ushort[] pwXProjData;
        public ushort[] pwYProjData;

        public short wXLevel;

        public short wYLevel;

        public double dXProjMean;

        public double dYProjMean;

        public ResultFlags iResultFlags;

        public unsafe Projection(long oCamImage, vbVsToolRect tToolRect, int iShift)
        {
            // The block stays owned by this instance until Dispose, whatever vsCreateProjection
            // returns.
            void* ptr = Module1.malloc(232uL);
            this.ptProjection = (VsStProjection*)ptr;
            this._oCamImage = (void*)oCamImage;
            // Gives the field's center a two-element array before InitInputs fills the field from
            // the native rectangle; the parameter of the same name, not this field, is what gets
            // converted below.
            this.tToolRect.dCenter = new double[2];
            VsStToolRect rect = VsStToolRect.From(tToolRect);
            // Native code receives the address of the local VsStToolRect built by From, not the
            // caller's vbVsToolRect.
            int result = Module1.vsCreateProjection(oCamImage, &rect, iShift, (VsStProjection*)ptr);
            // Runs whatever the create result, so the fields show the block as creation left it.
            this.InitInputs();
            if (result != 0)
            {
                // Marks creation failure with all flag bits set; the next DoIt replaces this with
                // flags read from the block.
                this.iResultFlags = (ResultFlags)(-1);
            }
        }

        private unsafe void InitInputs()
        {
            this.ptProjection->tToolRect.CopyTo(ref this.tToolRect);
            this.iShift = this.ptProjection->iShift;
            this.eDisplayMode = (DisplayMode)this.ptProjection->eDisplayMode;
            this.yDrawData = this.ptProjection->yDrawData;
            this.yDrawRectangle = this.ptProjection->yDrawRectangle;
            this.yPositiveImage = this.ptProjection->yPositiveImage;
            // Keeps this instance reachable until the native reads finish, so the garbage
            // collector cannot treat it as dead while its pointer is in use.
            GC.KeepAlive(this);
        }

        private unsafe void CopyInputs()
        {
            // DoIt calls this first, so edits made to public fields since the last run reach
            // vsProjection.
            this.ptProjection->tToolRect = VsStToolRect.From(this.tToolRect);
            this.ptProjection->iShift = this.iShift;
            this.ptProjection->eDisplayMode = (int)this.eDisplayMode;
            this.ptProjection->yDrawData = this.yDrawData;
            this.ptProjection->yDrawRectangle = this.yDrawRectangle;
            this.ptProjection->yPositiveImage = this.yPositiveImage;
            GC.KeepAlive(this);
        }

        private unsafe void CopyOutputs(int yOk)
        {
            // Flags are copied even on failure, so callers can see why vsProjection returned
            // nonzero.
            this.iResultFlags = (ResultFlags)this.ptProjection->iResultFlags;
            // Counts, arrays, levels and means are copied only when vsProjection returned zero;
            // otherwise they keep the values from the last success.
            if (yOk != 0)
            {
                this.iNumXData = this.ptProjection->iNumXData;
                this.iNumYData = this.ptProjection->iNumYData;
                this.pwXProjData = new ushort[this.iNumXData];
                this.pwYProjData = new ushort[this.iNumYData];
                // Copies element by element out of native memory; with iNumXData of 3, indices 0,
                // 1 and 2 are read, and a count of 0 leaves an empty array.
                for (int i = 0; i < this.iNumXData; i++)
                {
                    this.pwXProjData[i] = this.ptProjection->pwXProjData[i];
                }
                for (int i = 0; i < this.iNumYData; i++)
                {
                    this.pwYProjData[i] = this.ptProjection->pwYProjData[i];
                }
                this.wXLevel = this.ptProjection->wXLevel;
                this.wYLevel = this.ptProjection->wYLevel;
                this.dXProjMean = this.ptProjection->dXProjMean;
                this.dYProjMean = this.ptProjection->dYProjMean;
            }
            GC.KeepAlive(this);
        }

        public unsafe int DoIt()
        {
            this.CopyInputs();
            int result = Module1.vsProjection(this.ptProjection);
            // A zero return maps to yOk = 1, and any other code maps to 0.
            this.CopyOutputs((result == 0) ? 1 : 0);
            return result;
        }

        public unsafe void ErrorPrint()
        {
            Module1.vsErrorPrint(this.ptProjection);
            // Index 2 from __acrt_iob_func is the C runtime's stderr, flushed so the printed error
            // appears at once.
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            // Copies the native ANSI text into a managed string; a null pointer yields null.
            string result = Marshal.PtrToStringAnsi(new IntPtr(Module1.vsErrorString(this.ptProjection)));
            GC.KeepAlive(this);
            return result;
        }

        private unsafe void DisposeNative()
        {
            // The native side releases its own resources before the block is freed, and the
            // pointer is nulled last.
            Module1.vsDispose(this.ptProjection);
            Module1.free(this.ptProjection);
            this.ptProjection = null;
            GC.KeepAlive(this);
        }

        private unsafe void FreeNative()
        {
            // Frees only the block, without vsDispose.
            Module1.free(this.ptProjection);
            GC.KeepAlive(this);
        }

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
