/*
 * Wraps a native histogram over a rectangle of an image. Creation mirrors the rectangle and MSB
 * into the fields. DoIt pushes those fields back and runs vsHistogram. It then copies the flags
 * and, on a status of 0, the bin counts.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public class Histogram : IDisposable
	{
		private unsafe VsStHistogram* ptHistogram;

		private unsafe void* _oCamImage;

		public vbVsToolRect tToolRect;

		public int iInMSB;

		public int iNumBins;

		public int[] plData;

		public ResultFlags iResultFlags;

		public unsafe Histogram(long oCamImage, int iInMSB, vbVsToolRect tToolRect)
		{
			ptHistogram = (VsStHistogram*)Module1.malloc(256uL);
			_oCamImage = (void*)oCamImage;
			this.tToolRect.dCenter = new double[2];
			// Fixed at 256 entries however many bins the native side reports.
			plData = new int[256];
			VsStToolRect rect = VsStToolRect.From(tToolRect);
			int result = Module1.vsCreateHistogram(oCamImage, iInMSB, &rect, ptHistogram);
			InitInputs();
			if (result != 0)
			{
				// A failed create stores -1, setting every flag bit.
				iResultFlags = (ResultFlags)(-1);
			}
		}

		public unsafe int DoIt()
		{
			CopyInputs();
			int result = Module1.vsHistogram(ptHistogram);
			CopyOutputs((result == 0) ? 1 : 0);
			return result;
		}

		private unsafe void InitInputs()
		{
			ptHistogram->tToolRect.CopyTo(ref tToolRect);
			iInMSB = ptHistogram->iInMSB;
			GC.KeepAlive(this);
		}

		private unsafe void CopyInputs()
		{
			ptHistogram->tToolRect = VsStToolRect.From(tToolRect);
			ptHistogram->iInMSB = iInMSB;
			GC.KeepAlive(this);
		}

		private unsafe void CopyOutputs(int yOk)
		{
			iResultFlags = (ResultFlags)ptHistogram->iResultFlags;
			if (yOk != 0)
			{
				iNumBins = ptHistogram->iNumBins;
				// Copies the first iNumBins counts and zeroes the rest. With 16 bins, entries 0 to
				// 15 are copied and 16 to 255 become 0. More than 256 bins are cut to 256.
				for (int i = 0; i < plData.Length; i++)
				{
					plData[i] = (i < iNumBins) ? ptHistogram->plData[i] : 0;
				}
			}
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(ptHistogram));
			GC.KeepAlive(this);
			return result;
		}

		private unsafe void DisposeNative()
		{
			Module1.vsDispose(ptHistogram);
			Module1.free(ptHistogram);
			ptHistogram = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeNative()
		{
			Module1.free(ptHistogram);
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

		public enum ResultFlags
		{
			HISTOGRAM_INVALID_CAM_IMAGE = 1,
			HISTOGRAM_INVALID_MSB = 2,
			HISTOGRAM_RECT_OUT_BOUND = 4,
			HISTOGRAM_ALLOC_FAILED = 8,
			HISTOGRAM_RECT_CLIPPED = 65536,
			OK = 0
		}
	}
}
