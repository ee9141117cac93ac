/*
 * Wraps the native threshold tool. The constructor mallocs a native struct, lets vsCreateThreshold
 * fill it, and copies its settings into public fields. Callers then edit those fields and call
 * DoIt, which pushes them back into the struct, runs vsThreshold and reads the result flags.
 * ErrorPrint and ErrorString report errors from the same struct, and Dispose releases it through
 * vsDispose and free.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
    public class Threshold : IDisposable
    {
        /// <summary>
        /// The values are single bits. iResultFlags is a cast of the native int, so it can hold
        /// several flags at once, and OK means no bit is set.
        /// </summary>
        public enum ResultFlags
        {
            OK = 0,
            THRESHOLD_INVALID_CAM_IMAGE = 0x1,
            THRESHOLD_INVALID_STRUCT = 0x2,
            THRESHOLD_INVALID_BITPLANE = 0x4,
            THRESHOLD_INVALID_MSB = 0x8,
            THRESHOLD_INVALID_PROTECT = 0x10,
            THRESHOLD_RECT_OUT_BOUND = 0x20,
            THRESHOLD_INVALID_ACQUISITION = 0x40,
            THRESHOLD_ALLOC_FAILED = 0x80,
            THRESHOLD_NO_LICENSE = 0x100,
            THRESHOLD_RECT_CLIPPED = 0x10000,
            THRESHOLD_BIG_CHANGE = 0x20000,
            THRESHOLD_SMALL_CHANGE = 0x40000
        }

        private unsafe VsStThreshold* ptThreshold;

        private unsafe void* _oInCamImage;

        private unsafe void* _oOutCamImage;

        /// <summary>
        /// This field and iMaxOutBitPlane are read from the struct once after creation and never
        /// copied back, so changing them has no effect on the native tool.
        /// </summary>
        public int iMaxInMSB;

        public int iMaxOutBitPlane;

        public vbVsToolRect tToolRect;

        /// <summary>
        /// CopyInputs copies exactly two elements, so replacing this array with a shorter one or
        /// with null makes DoIt throw.
        /// </summary>
        public double[] dOutCenter;

        public int iInMSB;

        public int yProtectBits;

        public int iOutBitPlane;

        public int lBlackToWhite;

        public int lWhiteToBlack;

        public DisplayMode eInDisplayMode;

        public DisplayMode eOutDisplayMode;

        public ResultFlags iResultFlags;

        public unsafe Threshold(long oInCamImage, int iInMSB, int lBlackToWhite, int lWhiteToBlack, vbVsToolRect tToolRect, long oOutCamImage, int iOutBitPlane, int yProtectBits)
        {
            // This object owns the block until Dispose. Its size must cover the whole struct that
            // vsCreateThreshold fills.
            void* ptr = Module1.malloc(224uL);
            this.ptThreshold = (VsStThreshold*)ptr;
            this._oInCamImage = (void*)oInCamImage;
            this._oOutCamImage = (void*)oOutCamImage;
            this.tToolRect.dCenter = new double[2];
            this.dOutCenter = new double[2];
            VsStToolRect rect = VsStToolRect.From(tToolRect);
            int result = Module1.vsCreateThreshold(oInCamImage, iInMSB, lBlackToWhite, lWhiteToBlack, &rect, oOutCamImage, iOutBitPlane, yProtectBits, (VsStThreshold*)ptr);
            // The fields are read back from the struct rather than taken from the arguments, so
            // they show whatever vsCreateThreshold stored.
            this.InitInputs();
            if (result != 0)
            {
                // -1 sets every bit, so any flag test reports true. For example, iResultFlags &
                // THRESHOLD_RECT_CLIPPED is nonzero.
                this.iResultFlags = (ResultFlags)(-1);
            }
        }

        public unsafe int DoIt()
        {
            // Edits made to the fields since the last call reach the native tool only here, before
            // vsThreshold runs.
            this.CopyInputs();
            int result = Module1.vsThreshold(this.ptThreshold);
            this.CopyOutputs((result == 0) ? 1 : 0);
            return result;
        }

        private unsafe void InitInputs()
        {
            this.iMaxInMSB = this.ptThreshold->iMaxInMSB;
            this.iMaxOutBitPlane = this.ptThreshold->iMaxOutBitPlane;
            this.ptThreshold->tToolRect.CopyTo(ref this.tToolRect);
            this.dOutCenter[0] = this.ptThreshold->dOutCenter[0];
            this.dOutCenter[1] = this.ptThreshold->dOutCenter[1];
            this.iInMSB = this.ptThreshold->iInMSB;
            this.yProtectBits = this.ptThreshold->yProtectBits;
            this.iOutBitPlane = this.ptThreshold->iOutBitPlane;
            this.lBlackToWhite = this.ptThreshold->lBlackToWhite;
            this.lWhiteToBlack = this.ptThreshold->lWhiteToBlack;
            this.eInDisplayMode = (DisplayMode)this.ptThreshold->eInDisplayMode;
            this.eOutDisplayMode = (DisplayMode)this.ptThreshold->eOutDisplayMode;
            // GC.KeepAlive keeps this object reachable until the reads through ptThreshold are
            // finished, here and in the other members.
            GC.KeepAlive(this);
        }

        private unsafe void CopyInputs()
        {
            this.ptThreshold->tToolRect = VsStToolRect.From(this.tToolRect);
            this.ptThreshold->dOutCenter[0] = this.dOutCenter[0];
            this.ptThreshold->dOutCenter[1] = this.dOutCenter[1];
            this.ptThreshold->iInMSB = this.iInMSB;
            this.ptThreshold->yProtectBits = this.yProtectBits;
            this.ptThreshold->iOutBitPlane = this.iOutBitPlane;
            this.ptThreshold->lBlackToWhite = this.lBlackToWhite;
            this.ptThreshold->lWhiteToBlack = this.lWhiteToBlack;
            this.ptThreshold->eInDisplayMode = (int)this.eInDisplayMode;
            this.ptThreshold->eOutDisplayMode = (int)this.eOutDisplayMode;
            GC.KeepAlive(this);
        }

        private unsafe void CopyOutputs(int yOk)
        {
            this.iResultFlags = (ResultFlags)this.ptThreshold->iResultFlags;
            GC.KeepAlive(this);
        }

        public unsafe void ErrorPrint()
        {
            Module1.vsErrorPrint(this.ptThreshold);
            // Flushes the CRT stderr stream at index 2, so anything vsErrorPrint left buffered
            // there is written out now.
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            // PtrToStringAnsi copies the native text into a managed string and returns null if the
            // pointer is null.
            string result = Marshal.PtrToStringAnsi(new IntPtr(Module1.vsErrorString(this.ptThreshold)));
            GC.KeepAlive(this);
            return result;
        }

        private unsafe void DisposeNative()
        {
            // vsDispose must run while the block is still allocated. Only then does free return
            // the block, after which the field is cleared.
            Module1.vsDispose(this.ptThreshold);
            Module1.free(this.ptThreshold);
            this.ptThreshold = null;
            GC.KeepAlive(this);
        }

        private unsafe void FreeNative()
        {
            Module1.free(this.ptThreshold);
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
                // This path calls free without calling vsDispose.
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
