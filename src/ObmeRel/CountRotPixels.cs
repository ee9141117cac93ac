/*
 * Measures pixels in a region of a camera image as binary, grayscale or edge counts. The
 * constructor takes only the image, and vsCreatePixRotCnt fills the settings, including the tool
 * rect. InitInputs copies those settings into the managed fields for the caller to adjust before
 * the first run. DoIt writes the settings back, runs vsCountRotPixels and copies counts, centroid
 * and statistics out only when it returned 0. The flags are copied on every run.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public partial class CountRotPixels : IDisposable
	{
		/// <summary>
		/// Owned block that every method dereferences directly; DisposeNative sets it to null, so
		/// the object must not be used after Dispose.
		/// </summary>
		private unsafe VsStPixCntRot* ptPixCntRot;

		private unsafe void* _oCamImage;

		public Mode eMode;

		public int yCircular;

		public int iEdgeThreshold;

		public int yCountWhitePixels;

		public int yComputeMinPixelExactly;

		/// <summary>
		/// Starts with the values vsCreatePixRotCnt wrote; set it before DoIt to place the region.
		/// </summary>
		public vbVsToolRect tToolRect;

		public DisplayMode eDisplayMode;

		public ShowOptions iShowStage;

		/// <summary>
		/// Fields from here through dStdDev keep their previous values when DoIt fails.
		/// </summary>
		public int iMaskPixelCount;

		public int iBinaryCount;

		public double[] dCentroid;

		public int iEdgeCount;

		public double dPixelSum;

		public double dPixelSumSqr;

		public int iMinPixelVal;

		public int iMaxPixelVal;

		public double dMean;

		public double dStdDev;

		public ResultFlags iResultFlags;

		public unsafe CountRotPixels(long oCamImage)
		{
			ptPixCntRot = (VsStPixCntRot*)Module1.malloc(2824uL);
			_oCamImage = (void*)oCamImage;
			dCentroid = new double[2];
			// Only the center array is created here; the rest of tToolRect comes from native
			// memory in InitInputs.
			tToolRect.dCenter = new double[2];
			int result = Module1.vsCreatePixRotCnt(oCamImage, ptPixCntRot);
			InitInputs();
			// InitInputs does not read the flags, so a failed create is marked by setting every
			// bit (-1).
			if (result != 0)
			{
				iResultFlags = (ResultFlags)(-1);
			}
		}

		private unsafe void InitInputs()
		{
			eMode = (Mode)ptPixCntRot->eMode;
			yCircular = ptPixCntRot->yCircular;
			iEdgeThreshold = ptPixCntRot->iEdgeThreshold;
			yCountWhitePixels = ptPixCntRot->yCountWhitePixels;
			yComputeMinPixelExactly = ptPixCntRot->yComputeMinPixelExactly;
			ptPixCntRot->tToolRect.CopyTo(ref tToolRect);
			eDisplayMode = (DisplayMode)ptPixCntRot->eDisplayMode;
			iShowStage = (ShowOptions)ptPixCntRot->iShowStage;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Every setting read by InitInputs is written back, so edits to any of them reach the next
		/// vsCountRotPixels call.
		/// </summary>
		private unsafe void CopyInputs()
		{
			ptPixCntRot->eMode = (int)eMode;
			ptPixCntRot->yCircular = yCircular;
			ptPixCntRot->iEdgeThreshold = iEdgeThreshold;
			ptPixCntRot->yCountWhitePixels = yCountWhitePixels;
			ptPixCntRot->yComputeMinPixelExactly = yComputeMinPixelExactly;
			ptPixCntRot->tToolRect = VsStToolRect.From(tToolRect);
			ptPixCntRot->eDisplayMode = (int)eDisplayMode;
			ptPixCntRot->iShowStage = (int)iShowStage;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// dCentroid is updated in place, so a caller holding that array sees the new values.
		/// </summary>
		private unsafe void CopyOutputs(int yOk)
		{
			iResultFlags = (ResultFlags)ptPixCntRot->iResultFlags;
			if (yOk != 0)
			{
				iMaskPixelCount = ptPixCntRot->iMaskPixelCount;
				iBinaryCount = ptPixCntRot->iBinaryCount;
				dCentroid[0] = ptPixCntRot->dCentroid[0];
				dCentroid[1] = ptPixCntRot->dCentroid[1];
				iEdgeCount = ptPixCntRot->iEdgeCount;
				dPixelSum = ptPixCntRot->dPixelSum;
				dPixelSumSqr = ptPixCntRot->dPixelSumSqr;
				iMinPixelVal = ptPixCntRot->iMinPixelVal;
				iMaxPixelVal = ptPixCntRot->iMaxPixelVal;
				dMean = ptPixCntRot->dMean;
				dStdDev = ptPixCntRot->dStdDev;
			}
			GC.KeepAlive(this);
		}

		public unsafe int DoIt()
		{
			CopyInputs();
			int result = Module1.vsCountRotPixels(ptPixCntRot);
			int yOk;
			// Only a zero return counts as success for copying the counts.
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
			Module1.vsErrorPrint(ptPixCntRot);
			Module1.fflush(Module1.__acrt_iob_func(2u));
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(ptPixCntRot));
			GC.KeepAlive(this);
			return result;
		}

		private unsafe void DisposeNative()
		{
			Module1.vsDispose(ptPixCntRot);
			Module1.free(ptPixCntRot);
			ptPixCntRot = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeNative()
		{
			Module1.free(ptPixCntRot);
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

		public enum Mode
		{
			PIXCNT_ROT_BINARY_STATS = 0,
			PIXCNT_ROT_GRAYSCALE_STATS = 1,
			PIXCNT_ROT_EDGE_COUNT = 2
		}

		/// <summary>
		/// Bits can combine. For example, a clipped rect with a zero mask gives 65536 | 4096 =
		/// 69632.
		/// </summary>
		public enum ResultFlags
		{
			PIXCNT_ROT_INVALID_CAM_IMAGE = 1,
			PIXCNT_ROT_EMPTY_RECT = 2,
			PIXCNT_ROT_INVALID_BITPLANE = 4,
			PIXCNT_ROT_INVALID_MODE = 8,
			PIXCNT_ROT_RECT_OUT_BOUND = 16,
			PIXCNT_ROT_NO_LICENSE = 32,
			PIXCNT_ROT_ALLOC_FAILED = 64,
			PIXCNT_ROT_SUBTOOL_FAILED = 128,
			PIXCNT_ROT_INVALID_ACQUISITION = 256,
			PIXCNT_ROT_WRITERECT_FAILED = 1024,
			PIXCNT_ROT_RECT_TOO_WIDE = 2048,
			PIXCNT_ROT_ZERO_MASK = 4096,
			PIXCNT_ROT_MASK_CLIPPED = 8192,
			PIXCNT_ROT_RECT_CLIPPED = 65536,
			OK = 0
		}

		/// <summary>
		/// Both display stages (0 to 5) and overlay options (6 to 11) share this enum and are
		/// written as a plain int to iShowStage.
		/// </summary>
		public enum ShowOptions
		{
			PIXCNT_ROT_DISPLAY_NONE = 0,
			PIXCNT_ROT_DISPLAY_MASK = 1,
			PIXCNT_ROT_DISPLAY_TRANSFORMED = 2,
			PIXCNT_ROT_DISPLAY_EDGE_IMAGE = 3,
			PIXCNT_ROT_DISPLAY_THRESHOLDED = 4,
			PIXCNT_ROT_DISPLAY_ANDED_IMAGE = 5,
			SHOW_PIXEL_BOUNDARIES = 6,
			SHOW_PIXEL_COUNTS = 7,
			SHOW_ANGLES_AND_NUMBER = 8,
			SHOW_DIVISION_LINES = 9,
			SHOW_CIRCULAR_PIXELS = 10,
			SHOW_SAMPLING_POINTS = 11
		}
	}
}
