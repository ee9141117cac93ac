using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public class Arithmetic : IDisposable
	{
		private unsafe VsStArithmetic* ptArithmetic;

		private unsafe void* _oInCamImageA;

		private unsafe void* _oInCamImageB;

		private unsafe void* _oOutCamImage;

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

		public Arithmetic.ResultFlags iResultFlags;

		public unsafe void ErrorPrint()
		{
			Module1.vsErrorPrint(this.ptArithmetic);
			Module1.fflush(Module1.__acrt_iob_func(2U));
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)(void*)Module1.vsErrorString(this.ptArithmetic));
			GC.KeepAlive(this);
			return result;
		}

		private unsafe void ReleaseArithmetic()
		{
			Module1.vsDispose(this.ptArithmetic);
			Module1.free(this.ptArithmetic);
			GC.KeepAlive(this);
		}

		private unsafe void FreeArithmetic()
		{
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
			this.Dispose(true);
			GC.SuppressFinalize(this);
			GC.KeepAlive(this);
		}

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
			ARITH_SUBTRACT_CLIP
		}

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
