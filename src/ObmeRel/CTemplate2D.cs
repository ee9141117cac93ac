/*
 * Wraps a trained 2D correlation template held in a malloc'd native block, which
 * vsCreate2DTemplate fills from a region of a camera image. The public fields are a managed mirror
 * of that block. InitInputs reads every field back after creation or a load, and CopyInputs writes
 * the editable ones back before a save. Each method ends with GC.KeepAlive, so the object stays
 * reachable until its native calls have returned. Dispose runs vsDispose and then frees the block.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public partial class CTemplate2D : IDisposable
	{
		private unsafe void* _oCamImage;

		/// <summary>
		/// Public so Correlate2D can copy this pointer into its own create call; that class does
		/// not take ownership, and this object still frees the block.
		/// </summary>
		public unsafe VsStCTemplate* pt2DTemplate;

		public vbVsToolRect tToolRect;

		public int iDepth;

		public vbVsToolRect tPixelRect;

		public double[] dUserCenter;

		public int iBuiltDepth;

		public ResultFlags iResultFlags;

		// Training happens at construction: iResultFlags then tells how it went (e.g. CTEMPLATE_UNIFORM_TEMPLATE).
		public unsafe CTemplate2D(long oCamImage, vbVsToolRect tToolRect, int iDepth, int iFlags)
		{
			// The block is uninitialised after malloc, so InitInputs is only meaningful once
			// vsCreate2DTemplate has filled it.
			pt2DTemplate = (VsStCTemplate*)Module1.malloc(208uL);
			_oCamImage = (void*)oCamImage;
			// The two-element center arrays are created before any native data is copied into the
			// managed rects.
			this.tToolRect.dCenter = new double[2];
			tPixelRect.dCenter = new double[2];
			dUserCenter = new double[2];
			// The native copy of the rect lives on the stack, so its address is valid only for the
			// duration of the create call.
			VsStToolRect rect = VsStToolRect.From(tToolRect);
			Module1.vsCreate2DTemplate(oCamImage, &rect, iDepth, iFlags, pt2DTemplate);
			InitInputs();
		}

		/// <summary>
		/// Reads every native field into the mirror, including outputs such as iBuiltDepth and the
		/// flags, so the managed side shows what the library holds after a create or a load.
		/// </summary>
		private unsafe void InitInputs()
		{
			pt2DTemplate->tToolRect.CopyTo(ref tToolRect);
			iDepth = pt2DTemplate->iDepth;
			pt2DTemplate->tPixelRect.CopyTo(ref tPixelRect);
			dUserCenter[0] = pt2DTemplate->dUserCenter[0];
			dUserCenter[1] = pt2DTemplate->dUserCenter[1];
			iBuiltDepth = pt2DTemplate->iBuiltDepth;
			iResultFlags = (ResultFlags)pt2DTemplate->iResultFlags;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Writes back only the editable settings. Managed edits to tPixelRect, iBuiltDepth or
		/// iResultFlags are never pushed and are overwritten by the next InitInputs.
		/// </summary>
		private unsafe void CopyInputs()
		{
			pt2DTemplate->tToolRect = VsStToolRect.From(tToolRect);
			pt2DTemplate->iDepth = iDepth;
			pt2DTemplate->dUserCenter[0] = dUserCenter[0];
			pt2DTemplate->dUserCenter[1] = dUserCenter[1];
			GC.KeepAlive(this);
		}

		public unsafe int SaveTemplate(string pcFileName)
		{
			IntPtr fileName = Marshal.StringToHGlobalAnsi(pcFileName);
			// Managed edits to the rect, depth and user center go into native memory first, so the
			// saved file includes them.
			CopyInputs();
			int result = Module1.vsSaveTemplate(pt2DTemplate, (sbyte*)fileName);
			Marshal.FreeHGlobal(fileName);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe int LoadTemplate(string pcFileName, int yReUseTemplate)
		{
			IntPtr fileName = Marshal.StringToHGlobalAnsi(pcFileName);
			int reuse;
			// Any nonzero yReUseTemplate is passed on as exactly 1; the other numeric arguments to
			// vsLoadTemplate are fixed at zero.
			if (yReUseTemplate == 0)
			{
				reuse = 0;
			}
			else
			{
				reuse = 1;
			}
			int result = Module1.vsLoadTemplate(0L, (sbyte*)fileName, 0, 0, 0, reuse, pt2DTemplate);
			// The mirror is refreshed whatever the load returned, so a failed load still updates
			// the managed fields, flags included.
			InitInputs();
			Marshal.FreeHGlobal(fileName);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe void ErrorPrint()
		{
			Module1.vsErrorPrint(pt2DTemplate);
			// CRT stream 2 is stderr; it is flushed so the printed error shows up at once.
			Module1.fflush(Module1.__acrt_iob_func(2u));
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(pt2DTemplate));
			GC.KeepAlive(this);
			return result;
		}

		private unsafe void DisposeNative()
		{
			Module1.vsDispose(pt2DTemplate);
			Module1.free(pt2DTemplate);
			// After free the pointer is set to null, so later calls see null rather than a freed
			// address.
			pt2DTemplate = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeNative()
		{
			Module1.free(pt2DTemplate);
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
		/// Values are bits that can be combined in iResultFlags; OK (0) means none is set.
		/// </summary>
		public enum ResultFlags
		{
			CTEMPLATE_INVALID_CAM_IMAGE = 1,
			CTEMPLATE_ALLOC_FAILED = 2,
			CTEMPLATE_INVALID_DEPTH = 4,
			CTEMPLATE_TOOL_OUTSIDE_IMAGE = 8,
			CTEMPLATE_UNIFORM_TEMPLATE = 16,
			CTEMPLATE_TOO_SMALL = 32,
			CTEMPLATE_INVALID_ACQUISITION = 256,
			CTEMPLATE_OFF_AXIS_ANGLE = 65536,
			CTEMPLATE_TOOL_CLIPPED_BY_IMAGE = 131072,
			CTEMPLATE_INVALID_TEMPLATE = 512,
			CTEMPLATE_OPEN_FAILED = 1024,
			CTEMPLATE_IO_FAILED = 2048,
			CTEMPLATE_INVALID_TEMPLATE_FILE = 8192,
			CTEMPLATE_DELETE_FAILED = 16384,
			OK = 0
		}
	}
}
