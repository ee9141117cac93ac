/*
 * Applies an edge filter, Sobel or cross gradient, from a region of an input camera image toward
 * an output image and bit plane. The constructor creates the native filter from its arguments,
 * then mirrors every setting into managed fields. That includes iInShift, iThreshold and
 * iOutShift, which the constructor does not take. DoIt writes all the settings back, runs
 * vsEdgeFilter and copies only the result flags into this object.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public class EdgeFilter : IDisposable
	{
		private unsafe VsStEdgeFilter* ptEdgeFilter;

		private unsafe void* _oInCamImage;

		/// <summary>
		/// Kept as a raw copy; the create call receives the long value directly.
		/// </summary>
		private unsafe void* _oOutCamImage;

		public vbVsToolRect tToolRect;

		/// <summary>
		/// Written by index in InitInputs, so it is created in the constructor before that call.
		/// </summary>
		public double[] dOutCenter;

		public Method eMethod;

		public int iInShift;

		public int iInMSB;

		public int yThreshold;

		/// <summary>
		/// Not a constructor argument; its first value comes from the native struct.
		/// </summary>
		public int iThreshold;

		public int iOutShift;

		public int iOutBitPlane;

		public int yProtectBits;

		public DisplayMode eInDisplayMode;

		public DisplayMode eOutDisplayMode;

		public ResultFlags iResultFlags;

		public unsafe EdgeFilter(long oInCamImage, int iInMSB, vbVsToolRect tToolRect, Method eMethod, int yThreshold, long oOutCamImage, int iOutBitPlane, int yProtectBits)
		{
			ptEdgeFilter = (VsStEdgeFilter*)Module1.malloc(296uL);
			_oInCamImage = (void*)oInCamImage;
			_oOutCamImage = (void*)oOutCamImage;
			this.tToolRect.dCenter = new double[2];
			dOutCenter = new double[2];
			VsStToolRect rect = VsStToolRect.From(tToolRect);
			int result = Module1.vsCreateEdgeFilter(oInCamImage, iInMSB, &rect, (int)eMethod, yThreshold, oOutCamImage, iOutBitPlane, yProtectBits, ptEdgeFilter);
			InitInputs();
			if (result != 0)
			{
				// InitInputs does not read the flags, so a failed create is marked by setting
				// every bit (-1).
				iResultFlags = (ResultFlags)(-1);
			}
		}

		public unsafe int DoIt()
		{
			CopyInputs();
			int result = Module1.vsEdgeFilter(ptEdgeFilter);
			// The success value is passed, but CopyOutputs reads only the flags, so they are
			// copied whether or not the call succeeded.
			CopyOutputs((result == 0) ? 1 : 0);
			return result;
		}

		private unsafe void InitInputs()
		{
			ptEdgeFilter->tToolRect.CopyTo(ref tToolRect);
			dOutCenter[0] = ptEdgeFilter->dOutCenter[0];
			dOutCenter[1] = ptEdgeFilter->dOutCenter[1];
			eMethod = (Method)ptEdgeFilter->eMethod;
			iInShift = ptEdgeFilter->iInShift;
			iInMSB = ptEdgeFilter->iInMSB;
			yThreshold = ptEdgeFilter->yThreshold;
			iThreshold = ptEdgeFilter->iThreshold;
			iOutShift = ptEdgeFilter->iOutShift;
			iOutBitPlane = ptEdgeFilter->iOutBitPlane;
			yProtectBits = ptEdgeFilter->yProtectBits;
			eInDisplayMode = (DisplayMode)ptEdgeFilter->eInDisplayMode;
			eOutDisplayMode = (DisplayMode)ptEdgeFilter->eOutDisplayMode;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Every setting read by InitInputs is written back, including dOutCenter, so managed edits
		/// to any of them apply at the next DoIt.
		/// </summary>
		private unsafe void CopyInputs()
		{
			ptEdgeFilter->tToolRect = VsStToolRect.From(tToolRect);
			ptEdgeFilter->dOutCenter[0] = dOutCenter[0];
			ptEdgeFilter->dOutCenter[1] = dOutCenter[1];
			ptEdgeFilter->eMethod = (int)eMethod;
			ptEdgeFilter->iInShift = iInShift;
			ptEdgeFilter->iInMSB = iInMSB;
			ptEdgeFilter->yThreshold = yThreshold;
			ptEdgeFilter->iThreshold = iThreshold;
			ptEdgeFilter->iOutShift = iOutShift;
			ptEdgeFilter->iOutBitPlane = iOutBitPlane;
			ptEdgeFilter->yProtectBits = yProtectBits;
			ptEdgeFilter->eInDisplayMode = (int)eInDisplayMode;
			ptEdgeFilter->eOutDisplayMode = (int)eOutDisplayMode;
			GC.KeepAlive(this);
		}

		private unsafe void CopyOutputs(int yOk)
		{
			iResultFlags = (ResultFlags)ptEdgeFilter->iResultFlags;
			GC.KeepAlive(this);
		}

		public unsafe void ErrorPrint()
		{
			Module1.vsErrorPrint(ptEdgeFilter);
			Module1.fflush(Module1.__acrt_iob_func(2u));
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(ptEdgeFilter));
			GC.KeepAlive(this);
			return result;
		}

		private unsafe void DisposeNative()
		{
			Module1.vsDispose(ptEdgeFilter);
			Module1.free(ptEdgeFilter);
			ptEdgeFilter = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeNative()
		{
			Module1.free(ptEdgeFilter);
			GC.KeepAlive(this);
		}

		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				DisposeNative();
				return;
			}
			FreeNative();
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
			GC.KeepAlive(this);
		}

		public enum Method
		{
			EFILTER_SOBEL = 0,
			EFILTER_CROSS_GRADIENT = 1
		}

		/// <summary>
		/// Bits can combine. For example, a clipped rect with a big change gives 65536 | 262144 =
		/// 327680.
		/// </summary>
		public enum ResultFlags
		{
			EFILTER_INVALID_CAM_IMAGE = 1,
			EFILTER_INVALID_STRUCT = 2,
			EFILTER_INVALID_MSB = 4,
			EFILTER_INVALID_SHIFT = 8,
			EFILTER_INVALID_OPTION = 16,
			EFILTER_INVALID_BITPLANE = 32,
			EFILTER_INVALID_RECT = 64,
			EFILTER_RECT_OUT_BOUND = 128,
			EFILTER_ALLOC_FAILED = 256,
			EFILTER_INVALID_PROTECT = 512,
			EFILTER_INVALID_ACQUISITION = 1024,
			EFILTER_UNSUPPORTED = 2048,
			EFILTER_NO_LICENSE = 4096,
			EFILTER_RECT_CLIPPED = 65536,
			EFILTER_LOAD_LUT = 131072,
			EFILTER_BIG_CHANGE = 262144,
			EFILTER_SMALL_CHANGE = 524288,
			OK = 0
		}
	}
}
