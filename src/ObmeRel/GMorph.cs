/*
 * Wraps a native grey-level morphology block that takes an input image and an output image. The
 * constructor converts the rectangle, creates the block with vsCreateGMorph, and mirrors its
 * settings into the fields. DoIt copies the fields in, runs vsGMorph, and reads back only the
 * result flags. Dispose(true) runs vsDispose, frees the block and nulls the pointer.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public class GMorph : IDisposable
	{
		private unsafe VsStGMorph* ptGMorph;

		private unsafe void* _oInCamImage;

		private unsafe void* _oOutCamImage;

		public vbVsToolRect tToolRect;

		public double[] dOutCenter;

		public int iInMSB;

		public Operation eOperation;

		public DisplayMode eInDisplayMode;

		public DisplayMode eOutDisplayMode;

		public ResultFlags iResultFlags;

		public unsafe GMorph(long oInCamImage, int iInMSB, vbVsToolRect tToolRect, Operation eOperation, long oOutCamImage)
		{
			ptGMorph = (VsStGMorph*)Module1.malloc(240uL);
			_oInCamImage = (void*)oInCamImage;
			_oOutCamImage = (void*)oOutCamImage;
			// Allocates the field's center array, not the parameter's, so it exists before
			// InitInputs copies the native rectangle into the field.
			this.tToolRect.dCenter = new double[2];
			dOutCenter = new double[2];
			// Converts the parameter to the native layout on the stack; creation receives only its
			// address.
			VsStToolRect rect = VsStToolRect.From(tToolRect);
			int result = Module1.vsCreateGMorph(oInCamImage, iInMSB, &rect, (int)eOperation, oOutCamImage, ptGMorph);
			InitInputs();
			if (result != 0)
			{
				// A failed create stores -1, setting every flag bit.
				iResultFlags = (ResultFlags)(-1);
			}
		}

		/// <summary>
		/// Returns the native status; iResultFlags is the only field refreshed afterwards.
		/// </summary>
		public unsafe int DoIt()
		{
			CopyInputs();
			int result = Module1.vsGMorph(ptGMorph);
			CopyOutputs((result == 0) ? 1 : 0);
			return result;
		}

		private unsafe void InitInputs()
		{
			ptGMorph->tToolRect.CopyTo(ref tToolRect);
			dOutCenter[0] = ptGMorph->dOutCenter[0];
			dOutCenter[1] = ptGMorph->dOutCenter[1];
			iInMSB = ptGMorph->iInMSB;
			eOperation = (Operation)ptGMorph->eOperation;
			eInDisplayMode = (DisplayMode)ptGMorph->eInDisplayMode;
			eOutDisplayMode = (DisplayMode)ptGMorph->eOutDisplayMode;
			GC.KeepAlive(this);
		}

		private unsafe void CopyInputs()
		{
			ptGMorph->tToolRect = VsStToolRect.From(tToolRect);
			ptGMorph->dOutCenter[0] = dOutCenter[0];
			ptGMorph->dOutCenter[1] = dOutCenter[1];
			ptGMorph->iInMSB = iInMSB;
			ptGMorph->eOperation = (int)eOperation;
			ptGMorph->eInDisplayMode = (int)eInDisplayMode;
			ptGMorph->eOutDisplayMode = (int)eOutDisplayMode;
			GC.KeepAlive(this);
		}

		private unsafe void CopyOutputs(int yOk)
		{
			// yOk is not consulted; the flags are copied whatever the status.
			iResultFlags = (ResultFlags)ptGMorph->iResultFlags;
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(ptGMorph));
			GC.KeepAlive(this);
			return result;
		}

		private unsafe void DisposeNative()
		{
			Module1.vsDispose(ptGMorph);
			Module1.free(ptGMorph);
			ptGMorph = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeNative()
		{
			Module1.free(ptGMorph);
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
		/// Erode, with value 0, is the only operation.
		/// </summary>
		public enum Operation
		{
			Erode = 0
		}

		public enum ResultFlags
		{
			GMORPH_INVALID_CAM_IMAGE = 1,
			GMORPH_INVALID_MSB = 2,
			GMORPH_INVALID_OPERATION = 4,
			GMORPH_RECT_OUT_BOUND = 8,
			GMORPH_ALLOC_FAILED = 16,
			GMORPH_RECT_CLIPPED = 65536,
			OK = 0
		}
	}
}
