/*
 * Plans and runs a search for one or more FTemplate objects over a region of a camera image.
 * Construction plans at once through vsPlanFinder, with a timeout of 20.0 unless one is given.
 * Find writes this object's settings and each template's settings into native memory, runs vsFind,
 * then copies results into this object and into every template. The templates reach native code as
 * a pinned array of raw pointers that each FTemplate still owns. Obsessing and Abort use volatile
 * access on native fields, so another thread can poll or stop a running Find.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Threading;

namespace ObmeRel
{
	public partial class Finder : IDisposable
	{
		private unsafe void* _oCamImage;

		private unsafe VsStFinder* ptFinder;

		/// <summary>
		/// Set by Plan to 1 when vsPlanFinder returned 0, otherwise 0, and passed to CopyOutputs as
		/// its success flag.
		/// </summary>
		private int iPlanned;

		public vbVsToolRect tToolRect;

		public int yFirstTime;

		public DisplayMode eDisplayMode;

		public int yDisplayCross;

		public int yDisplayTemplatePts;

		public double dTimeout;

		/// <summary>
		/// Output only; CopyOutputs refreshes it whether or not the call succeeded.
		/// </summary>
		public int iPercentClipped;

		public int iMatchesToFind;

		public double dRecogTime;

		public int yRetrain;

		public ResultFlags iResultFlags;

		/// <summary>
		/// The array is passed by ref, but Plan never replaces it.
		/// </summary>
		public unsafe Finder(long oCamImage, vbVsToolRect vbToolRect, int iNumTemplates, ref FTemplate[] ptFTemplates, double dTimeOut)
		{
			ptFinder = (VsStFinder*)Module1.malloc(920uL);
			tToolRect.dCenter = new double[2];
			Plan(oCamImage, vbToolRect, iNumTemplates, ref ptFTemplates, dTimeOut);
		}

		public unsafe Finder(long oCamImage, vbVsToolRect vbToolRect, int iNumTemplates, ref FTemplate[] ptFTemplates)
		{
			ptFinder = (VsStFinder*)Module1.malloc(920uL);
			tToolRect.dCenter = new double[2];
			Plan(oCamImage, vbToolRect, iNumTemplates, ref ptFTemplates, 20.0);
		}

		/// <summary>
		/// The constructors discard this return value, so iResultFlags is how a caller sees a
		/// failed plan.
		/// </summary>
		private unsafe int Plan(long oCamImage, vbVsToolRect vbToolRect, int iNumTemplates, ref FTemplate[] ptFTemplates, double dTimeOut)
		{
			_oCamImage = (void*)oCamImage;
			VsStToolRect rect = VsStToolRect.From(vbToolRect);
			// Each template's settings are written to its native block before its pointer is
			// collected.
			VsStFTemplate*[] templates = TemplatePointers(iNumTemplates, ptFTemplates);
			int result;
			// Pinning keeps the pointer array from moving while native code reads it; the pin ends
			// when the call returns.
			fixed (VsStFTemplate** pptTemplates = templates)
			{
				result = Module1.vsPlanFinder(oCamImage, &rect, iNumTemplates, pptTemplates, dTimeOut, ptFinder);
			}
			iPlanned = (result == 0) ? 1 : 0;
			// Settings are read first and outputs second, and both steps read the flags.
			InitInputs();
			CopyOutputs(iPlanned);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe int Find(int iNumTemplates, FTemplate[] ptFTemplates)
		{
			CopyInputs();
			VsStFTemplate*[] templates = TemplatePointers(iNumTemplates, ptFTemplates);
			int result;
			fixed (VsStFTemplate** pptTemplates = templates)
			{
				result = Module1.vsFind(ptFinder, iNumTemplates, pptTemplates);
			}
			int yOk;
			// Any non-negative return counts as success here, unlike the zero-only checks
			// elsewhere, so a positive value still copies results.
			if (result >= 0)
			{
				yOk = 1;
			}
			else
			{
				yOk = 0;
			}
			CopyOutputs(yOk);
			// Each template gets the same yOk; null entries and indices past the array's end are
			// skipped.
			for (int i = 0; i < iNumTemplates && ptFTemplates != null && i < ptFTemplates.Length; i++)
			{
				if (ptFTemplates[i] != null)
				{
					ptFTemplates[i].CopyOutputs_priv(yOk);
				}
			}
			GC.KeepAlive(this);
			// Keeps the template objects reachable until after the native search and the copy-out.
			GC.KeepAlive(ptFTemplates);
			return result;
		}

		public unsafe bool Obsessing()
		{
			bool result = Volatile.Read(ref ptFinder->yObsessing) != 0;
			GC.KeepAlive(this);
			return result;
		}

		public unsafe void Abort()
		{
			// An abort is written as 1 only while yObsessing is set; when idle this writes 0,
			// which clears any earlier request.
			Volatile.Write(ref ptFinder->yAbort, (Volatile.Read(ref ptFinder->yObsessing) != 0) ? 1 : 0);
			GC.KeepAlive(this);
		}

		private unsafe VsStFTemplate*[] TemplatePointers(int iNumTemplates, FTemplate[] ptFTemplates)
		{
			// Math.Max keeps one slot so fixed gets a real address even with zero templates. Null
			// or missing entries stay null, so 3 requested with a 2-element array gives {p0, p1,
			// null}.
			VsStFTemplate*[] templates = new VsStFTemplate*[Math.Max(iNumTemplates, 1)];
			for (int i = 0; i < iNumTemplates && ptFTemplates != null && i < ptFTemplates.Length; i++)
			{
				if (ptFTemplates[i] != null)
				{
					ptFTemplates[i].CopyInputs_priv();
					templates[i] = ptFTemplates[i].ptFTemplate_priv;
				}
			}
			return templates;
		}

		private unsafe void InitInputs()
		{
			VsStFinder* pt = ptFinder;
			pt->tToolRect.CopyTo(ref tToolRect);
			yFirstTime = pt->yFirstTime;
			eDisplayMode = (DisplayMode)pt->eDisplayMode;
			yDisplayCross = pt->yDisplayCross;
			yDisplayTemplatePts = pt->yDisplayTemplatePts;
			dTimeout = pt->dTimeout;
			iMatchesToFind = pt->iMatchesToFind;
			yRetrain = pt->yRetrain;
			iResultFlags = (ResultFlags)pt->iResultFlags;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Only these settings go back; iPercentClipped and dRecogTime are outputs.
		/// </summary>
		private unsafe void CopyInputs()
		{
			VsStFinder* pt = ptFinder;
			pt->tToolRect = VsStToolRect.From(tToolRect);
			pt->yFirstTime = yFirstTime;
			pt->eDisplayMode = (int)eDisplayMode;
			pt->yDisplayCross = yDisplayCross;
			pt->yDisplayTemplatePts = yDisplayTemplatePts;
			pt->dTimeout = dTimeout;
			pt->iMatchesToFind = iMatchesToFind;
			pt->yRetrain = yRetrain;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Flags and iPercentClipped are copied even on failure. yFirstTime and dRecogTime are
		/// copied only on success, which picks up any change native code made to yFirstTime.
		/// </summary>
		private unsafe void CopyOutputs(int yOk)
		{
			VsStFinder* pt = ptFinder;
			iResultFlags = (ResultFlags)pt->iResultFlags;
			iPercentClipped = pt->iPercentClipped;
			if (yOk != 0)
			{
				yFirstTime = pt->yFirstTime;
				dRecogTime = pt->dRecogTime;
			}
			GC.KeepAlive(this);
		}

		public unsafe void ErrorPrint()
		{
			Module1.vsErrorPrint(ptFinder);
			Module1.fflush(Module1.__acrt_iob_func(2u));
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(ptFinder));
			GC.KeepAlive(this);
			return result;
		}

		private unsafe void DisposeNative()
		{
			Module1.vsDispose(ptFinder);
			Module1.free(ptFinder);
			ptFinder = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeNative()
		{
			Module1.free(ptFinder);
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
		/// Bits can combine. For example, a timed-out run clipped by the image gives 4194304 |
		/// 8388608 = 12582912.
		/// </summary>
		public enum ResultFlags
		{
			FINDER_ALLOC_FAILED = 1,
			FINDER_DIFF_TEMPLATE_TYPES = 2,
			FINDER_INVALID_ACQUISITION = 4,
			FINDER_INVALID_CAM_IMAGE = 8,
			FINDER_INVALID_NUMBER_OF_TEMPLATES = 16,
			FINDER_INVALID_OBJECT = 32,
			FINDER_INVALID_TEMPLATE = 64,
			FINDER_INVALID_TEMPLATE_ACCURACY = 128,
			FINDER_INVALID_TEMPLATE_GAIN_OFFSET = 256,
			FINDER_INVALID_TEMPLATE_SPEED = 512,
			FINDER_DIFFERENT_CALIBRATIONS = 67108864,
			FINDER_OFF_AXIS_ANGLE = 2048,
			FINDER_TEMPLATE_OUTSIDE_ROI = 4096,
			FINDER_TOOL_OUTSIDE_IMAGE = 8192,
			FINDER_TRAINING_ABORTED = 16384,
			FINDER_TRAINING_FAILED = 32768,
			FINDER_ANGLES_SCALE_RESET = 65536,
			FINDER_ACCURACY_OVR_SPECIFIED = 131072,
			FINDER_DIFF_TEMPLATE_GAIN_OFFSET = 262144,
			FINDER_FORCED_SLOW_LEARNING = 524288,
			FINDER_PYRAMID_DEPTH_CLIPPED = 1048576,
			FINDER_PYRAMID_STRATEGY_RESET = 2097152,
			FINDER_TIMED_OUT = 4194304,
			FINDER_TOOL_CLIPPED_BY_IMAGE = 8388608,
			FINDER_TEMPLATE_OR_IMAGE_NOT_CALIBRATED = 16777216,
			FINDER_TEMPLATE_IMAGE_CALIBS_DIFFERENT = 33554432,
			OK = 0
		}
	}
}
