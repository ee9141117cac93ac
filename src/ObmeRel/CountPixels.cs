/*
 * Counts and measures pixels in a rectangle of a camera image, in binary or grayscale mode. The
 * constructor creates the native counter from the mode, bit plane, rect and white-pixel choice,
 * then reads those settings back. DoIt writes the managed settings, runs vsCountPixels and copies
 * the statistics out only when it returned 0. Because the fields are a mirror of native memory,
 * edits take effect only at the next DoIt.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public partial class CountPixels : IDisposable
	{
		private unsafe VsStPixelCounter* ptPixCntr;

		private unsafe void* _oCamImage;

		public Mode eMode;

		public int yCountWhitePixels;

		public int iBitPlane;

		public vbVsToolRect tToolRect;

		public DisplayMode eDisplayMode;

		/// <summary>
		/// Fields from here through dCentroid are outputs; they change only after a successful
		/// DoIt.
		/// </summary>
		public int iPixelCount;

		public double dArea;

		public double dPixelSum;

		public double dPixelSumSqr;

		public int iMinPixelVal;

		public int iMaxPixelVal;

		public double dMean;

		public double dStdDev;

		public double[] dCentroid;

		public ResultFlags iResultFlags;

		public unsafe CountPixels(long oCamImage, Mode eMode, int iBitPlane, vbVsToolRect tToolRect, int yCountWhitePixels)
		{
			// Owned native block; it stays uninitialised until vsCreatePixelCounter fills it.
			ptPixCntr = (VsStPixelCounter*)Module1.malloc(216uL);
			_oCamImage = (void*)oCamImage;
			// CopyOutputs writes dCentroid by index, so the array must exist before the first
			// DoIt.
			dCentroid = new double[2];
			this.tToolRect.dCenter = new double[2];
			VsStToolRect rect = VsStToolRect.From(tToolRect);
			int result = Module1.vsCreatePixelCounter(oCamImage, (int)eMode, iBitPlane, &rect, yCountWhitePixels, ptPixCntr);
			InitInputs();
			// The native flags are not read at construction, so a failed create is marked by
			// setting every bit (-1).
			if (result != 0)
			{
				iResultFlags = (ResultFlags)(-1);
			}
		}

		/// <summary>
		/// Reads back only the five settings, so the managed fields match what the native counter
		/// holds after create.
		/// </summary>
		private unsafe void InitInputs()
		{
			eMode = (Mode)ptPixCntr->eMode;
			yCountWhitePixels = ptPixCntr->yCountWhitePixels;
			iBitPlane = ptPixCntr->iBitPlane;
			ptPixCntr->tToolRect.CopyTo(ref tToolRect);
			eDisplayMode = (DisplayMode)ptPixCntr->eDisplayMode;
			GC.KeepAlive(this);
		}

		private unsafe void CopyInputs()
		{
			ptPixCntr->eMode = (int)eMode;
			ptPixCntr->yCountWhitePixels = yCountWhitePixels;
			ptPixCntr->iBitPlane = iBitPlane;
			ptPixCntr->tToolRect = VsStToolRect.From(tToolRect);
			ptPixCntr->eDisplayMode = (int)eDisplayMode;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// yOk 0 updates only the flags; otherwise every statistic is copied as well.
		/// </summary>
		private unsafe void CopyOutputs(int yOk)
		{
			iResultFlags = (ResultFlags)ptPixCntr->iResultFlags;
			if (yOk != 0)
			{
				iPixelCount = ptPixCntr->iPixelCount;
				dArea = ptPixCntr->dArea;
				dPixelSum = ptPixCntr->dPixelSum;
				dPixelSumSqr = ptPixCntr->dPixelSumSqr;
				iMinPixelVal = ptPixCntr->iMinPixelVal;
				iMaxPixelVal = ptPixCntr->iMaxPixelVal;
				dMean = ptPixCntr->dMean;
				dStdDev = ptPixCntr->dStdDev;
				dCentroid[0] = ptPixCntr->dCentroid[0];
				dCentroid[1] = ptPixCntr->dCentroid[1];
			}
			GC.KeepAlive(this);
		}

		public unsafe int DoIt()
		{
			CopyInputs();
			int result = Module1.vsCountPixels(ptPixCntr);
			int yOk;
			// Only a zero return counts as success; any other value skips the statistics copy.
			if (result == 0)
			{
				yOk = 1;
			}
			else
			{
				yOk = 0;
			}
			CopyOutputs(yOk);
			return result;
		}

		public unsafe void ErrorPrint()
		{
			Module1.vsErrorPrint(ptPixCntr);
			Module1.fflush(Module1.__acrt_iob_func(2u));
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(ptPixCntr));
			GC.KeepAlive(this);
			return result;
		}

		private unsafe void DisposeNative()
		{
			Module1.vsDispose(ptPixCntr);
			Module1.free(ptPixCntr);
			ptPixCntr = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeNative()
		{
			Module1.free(ptPixCntr);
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

		/// <summary>
		/// Cast straight to int for the native eMode field, so values outside 0 and 1 pass through
		/// unchanged.
		/// </summary>
		public enum Mode
		{
			PIXCNTR_BINARY_STATS = 0,
			PIXCNTR_GRAYSCALE_STATS = 1
		}

		/// <summary>
		/// Bits can combine. For example, a clipped rect with a zero count gives 65536 | 131072 =
		/// 196608.
		/// </summary>
		public enum ResultFlags
		{
			PIXCNTR_INVALID_CAM_IMAGE = 1,
			PIXCNTR_INVALID_BITPLANE = 4,
			PIXCNTR_INVALID_MODE = 8,
			PIXCNTR_RECT_OUT_BOUND = 16,
			PIXCNTR_INVALID_ACQUISITION = 32,
			PIXCNTR_NO_LICENSE = 64,
			PIXCNTR_ALLOC_FAILED = 128,
			PIXCNTR_RECT_TOO_WIDE = 256,
			PIXCNTR_RECT_CLIPPED = 65536,
			PIXCNTR_ZERO_COUNT = 131072,
			PIXCNTR_BIG_CHANGE = 262144,
			PIXCNTR_SMALL_CHANGE = 524288,
			OK = 0
		}
	}
}
