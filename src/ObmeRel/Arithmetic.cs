/*
 * Combines two camera images into an output image through a natively allocated arithmetic block.
 * The constructor allocates the block and has Module1.vsCreateArithmetic fill it. InitInputs then
 * mirrors the block's settings into the public fields. Callers edit those fields and call DoIt,
 * which writes them back into the block, runs Module1.vsArithmetic and copies the result flags
 * out. The block pointer is state this object owns and shares with every method, and disposal
 * frees it, so no method should be used after Dispose.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public class Arithmetic : IDisposable
	{
		/// <summary>
		/// Native block owned by this instance. Every copy, error and release method reads or
		/// writes through it, and ReleaseArithmetic sets it to null after freeing it.
		/// </summary>
		private unsafe VsStArithmetic* ptArithmetic;

		private unsafe void* _oInCamImageA;

		private unsafe void* _oInCamImageB;

		private unsafe void* _oOutCamImage;

		/// <summary>
		/// Rectangle for image A. The constructor gives it a two-element dCenter before InitInputs
		/// copies the native rectangle into it.
		/// </summary>
		public vbVsToolRect tToolRectA;

		public double[] dCenterB;

		public double[] dOutCenter;

		public int iInMSB_A;

		public int iInMSB_B;

		public int iOutMSB;

		public int iOutShift;

		public Arithmetic.Operation eOperation;

		public int iLUTNum;

		public DisplayMode eInDisplayMode;

		public DisplayMode eOutDisplayMode;

		/// <summary>
		/// Bit flags from the last run. The constructor stores -1, which sets every bit, when the
		/// create call returns non-zero. The next DoIt replaces that value.
		/// </summary>
		public Arithmetic.ResultFlags iResultFlags;

		public unsafe Arithmetic(long oInCamImageA, long oInCamImageB, vbVsToolRect tToolRectA, Arithmetic.Operation eOperation, long oOutCamImage)
		{
			void* ptr = Module1.malloc(360uL);
			this.ptArithmetic = (VsStArithmetic*)ptr;
			this._oInCamImageA = (void*)oInCamImageA;
			this._oInCamImageB = (void*)oInCamImageB;
			this._oOutCamImage = (void*)oOutCamImage;
			// All three centre arrays exist before InitInputs writes into them element by element.
			this.tToolRectA.dCenter = new double[2];
			this.dCenterB = new double[2];
			this.dOutCenter = new double[2];
			// The managed rectangle is converted to its native layout so its address can be passed
			// to the create call.
			VsStToolRect rect = VsStToolRect.From(tToolRectA);
			int result = Module1.vsCreateArithmetic(oInCamImageA, oInCamImageB, &rect, (int)eOperation, oOutCamImage, (VsStArithmetic*)ptr);
			// InitInputs runs before the result is checked, so the public fields are filled from
			// the block in both outcomes.
			this.InitInputs();
			if (result != 0)
			{
				this.iResultFlags = (Arithmetic.ResultFlags)(-1);
			}
		}

		/// <summary>
		/// The native return code comes back unchanged. Only iResultFlags is refreshed afterwards;
		/// the edited input fields are not re-read from the block.
		/// </summary>
		public unsafe int DoIt()
		{
			this.CopyInputs();
			int result = Module1.vsArithmetic(this.ptArithmetic);
			this.CopyOutputs((result == 0) ? 1 : 0);
			return result;
		}

		private unsafe void InitInputs()
		{
			// Centres are copied one element at a time into the arrays the constructor allocated,
			// so the managed arrays keep their identity.
			this.ptArithmetic->tToolRectA.CopyTo(ref this.tToolRectA);
			this.dCenterB[0] = this.ptArithmetic->dCenterB[0];
			this.dCenterB[1] = this.ptArithmetic->dCenterB[1];
			this.dOutCenter[0] = this.ptArithmetic->dOutCenter[0];
			this.dOutCenter[1] = this.ptArithmetic->dOutCenter[1];
			this.iInMSB_A = this.ptArithmetic->iInMSB_A;
			this.iInMSB_B = this.ptArithmetic->iInMSB_B;
			this.iOutMSB = this.ptArithmetic->iOutMSB;
			this.iOutShift = this.ptArithmetic->iOutShift;
			this.eOperation = (Arithmetic.Operation)this.ptArithmetic->eOperation;
			this.iLUTNum = this.ptArithmetic->iLUTNum;
			this.eInDisplayMode = (DisplayMode)this.ptArithmetic->eInDisplayMode;
			this.eOutDisplayMode = (DisplayMode)this.ptArithmetic->eOutDisplayMode;
			// KeepAlive keeps this object reachable until the pointer reads above have finished.
			GC.KeepAlive(this);
		}

		private unsafe void CopyInputs()
		{
			// Writes the same fields that InitInputs reads, in the same order. A DoIt with no
			// edits therefore passes back the values the block started with.
			this.ptArithmetic->tToolRectA = VsStToolRect.From(this.tToolRectA);
			this.ptArithmetic->dCenterB[0] = this.dCenterB[0];
			this.ptArithmetic->dCenterB[1] = this.dCenterB[1];
			this.ptArithmetic->dOutCenter[0] = this.dOutCenter[0];
			this.ptArithmetic->dOutCenter[1] = this.dOutCenter[1];
			this.ptArithmetic->iInMSB_A = this.iInMSB_A;
			this.ptArithmetic->iInMSB_B = this.iInMSB_B;
			this.ptArithmetic->iOutMSB = this.iOutMSB;
			this.ptArithmetic->iOutShift = this.iOutShift;
			this.ptArithmetic->eOperation = (int)this.eOperation;
			this.ptArithmetic->iLUTNum = this.iLUTNum;
			this.ptArithmetic->eInDisplayMode = (int)this.eInDisplayMode;
			this.ptArithmetic->eOutDisplayMode = (int)this.eOutDisplayMode;
			GC.KeepAlive(this);
		}

		private unsafe void CopyOutputs(int yOk)
		{
			// The flag word is read straight from the block after the native run.
			this.iResultFlags = (Arithmetic.ResultFlags)this.ptArithmetic->iResultFlags;
			GC.KeepAlive(this);
		}

		public unsafe void ErrorPrint()
		{
			// Stream 2 of the C runtime is standard error. Flushing it makes the printed message
			// appear before any later output.
			Module1.vsErrorPrint(this.ptArithmetic);
			Module1.fflush(Module1.__acrt_iob_func(2U));
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			// The native string is copied into a managed string. The native pointer is neither
			// kept nor freed here.
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(this.ptArithmetic));
			GC.KeepAlive(this);
			return result;
		}

		/// <summary>
		/// Used on explicit disposal. The native side disposes the block's contents first, then the
		/// memory is freed and the pointer cleared.
		/// </summary>
		private unsafe void ReleaseArithmetic()
		{
			Module1.vsDispose(this.ptArithmetic);
			Module1.free(this.ptArithmetic);
			this.ptArithmetic = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeArithmetic()
		{
			// Used when Dispose runs with disposing false. It frees only the memory, without the
			// vsDispose step.
			Module1.free(this.ptArithmetic);
			GC.KeepAlive(this);
		}

		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				this.ReleaseArithmetic();
				return;
			}
			this.FreeArithmetic();
		}

		public void Dispose()
		{
			// Explicit disposal takes the ReleaseArithmetic path. SuppressFinalize follows it.
			this.Dispose(true);
			GC.SuppressFinalize(this);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Passed to native code as an int. Values run from 0 in declaration order to
		/// ARITH_SUBTRACT_CLIP at 10, and Difference follows at 11.
		/// </summary>
		public enum Operation
		{
			ARITH_ADD,
			ARITH_SUBTRACT,
			ARITH_MAXIMUM,
			ARITH_MINIMUM,
			ARITH_ACCUMULATE,
			ARITH_LUT16,
			ARITH_OR,
			ARITH_AND,
			ARITH_XOR,
			ARITH_MULTIPLY,
			ARITH_SUBTRACT_CLIP,
			Difference = 11
		}

		/// <summary>
		/// Single-bit flags that can be combined, with ARITH_INVALID_STRUCT at 2 by implicit
		/// numbering. Values from 65536 up sit in the upper half-word.
		/// </summary>
		public enum ResultFlags
		{
			ARITH_INVALID_CAM_IMAGE = 1,
			ARITH_INVALID_STRUCT,
			ARITH_INVALID_MSB = 4,
			ARITH_INVALID_SHIFT_VALUE = 8,
			ARITH_RECT_OUT_BOUND = 16,
			ARITH_INVALID_OPTION = 32,
			ARITH_INVALID_ACQUISITION = 64,
			ARITH_UNDEFINED_LUT = 128,
			ARITH_ALLOC_FAILED = 256,
			ARITH_UNEQUAL_PIXEL_DEPTHS = 512,
			ARITH_NO_LICENSE = 1024,
			ARITH_RECT_CLIPPED = 65536,
			ARITH_BIG_CHANGE = 131072,
			ARITH_SMALL_CHANGE = 262144,
			OK = 0
		}
	}
}
