/*
 * Runs a 2D correlation search of a trained CTemplate2D over a region of a camera image. The
 * constructor creates the native correlator and mirrors its settings into public fields. DoIt
 * pushes those settings back, runs vsCorrelate and copies the results out. Only the first template
 * in the array is used, and its native pointer is borrowed rather than owned. The result points
 * are rebuilt as a fresh managed array on every successful run.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public class Correlate2D : IDisposable
	{
		private unsafe void* _oCamImage;

		private unsafe VsStCorrelate* ptCorrelate;

		/// <summary>
		/// Borrowed from templates[0]; neither Dispose path frees it, so the CTemplate2D must be
		/// disposed separately.
		/// </summary>
		private unsafe VsStCTemplate* pt2DTemplate;

		public vbVsToolRect tToolRect;

		public int iDepth;

		public int iMaxResultPoints;

		public double dLoResMinScore;

		public double dHiResMinScore;

		public int ySortResultPoints;

		public double dTimeout;

		public int eDisplayMode;

		public int iNumResultPoints;

		/// <summary>
		/// Holds at least max(iMaxResultPoints, 1) entries, and only the first iNumResultPoints are
		/// real matches.
		/// </summary>
		public StCPoint[] ptCPoint;

		public double dRecogTime;

		public int iMaximumScores;

		public int iBuiltDepth;

		public ResultFlags iResultFlags;

		public unsafe Correlate2D(long oCamImage, vbVsToolRect tToolRect, CTemplate2D[] templates)
		{
			ptCorrelate = (VsStCorrelate*)Module1.malloc(216uL);
			_oCamImage = (void*)oCamImage;
			// A null or empty array, or a null first element, passes a null template pointer, and
			// vsCreateCorrelate decides how to report it. Elements past index 0 are ignored.
			pt2DTemplate = (templates != null && templates.Length > 0 && templates[0] != null) ? templates[0].pt2DTemplate : null;
			this.tToolRect.dCenter = new double[2];
			VsStToolRect rect = VsStToolRect.From(tToolRect);
			int result = Module1.vsCreateCorrelate(oCamImage, &rect, pt2DTemplate, ptCorrelate);
			InitInputs();
			// InitInputs does not read the flags, so without this a failed create would leave
			// iResultFlags at OK. -1 sets every bit.
			if (result != 0)
			{
				iResultFlags = (ResultFlags)(-1);
			}
		}

		public unsafe int DoIt()
		{
			CopyInputs();
			int result = Module1.vsCorrelate(ptCorrelate);
			// Only a zero return counts as success. On failure only the flags change, and the
			// previous run's points and times remain.
			CopyOutputs((result == 0) ? 1 : 0);
			return result;
		}

		private unsafe void InitInputs()
		{
			ptCorrelate->tToolRect.CopyTo(ref tToolRect);
			iDepth = ptCorrelate->iDepth;
			iMaxResultPoints = ptCorrelate->iMaxResultPoints;
			dLoResMinScore = ptCorrelate->dLoResMinScore;
			dHiResMinScore = ptCorrelate->dHiResMinScore;
			ySortResultPoints = ptCorrelate->ySortResultPoints;
			dTimeout = ptCorrelate->dTimeout;
			eDisplayMode = ptCorrelate->eDisplayMode;
			GC.KeepAlive(this);
		}

		private unsafe void CopyInputs()
		{
			ptCorrelate->tToolRect = VsStToolRect.From(tToolRect);
			ptCorrelate->iDepth = iDepth;
			ptCorrelate->iMaxResultPoints = iMaxResultPoints;
			ptCorrelate->dLoResMinScore = dLoResMinScore;
			ptCorrelate->dHiResMinScore = dHiResMinScore;
			ptCorrelate->ySortResultPoints = ySortResultPoints;
			ptCorrelate->dTimeout = dTimeout;
			ptCorrelate->eDisplayMode = eDisplayMode;
			GC.KeepAlive(this);
		}

		private unsafe void CopyOutputs(int yOk)
		{
			// Flags are copied even on failure so the caller can see the reason.
			iResultFlags = (ResultFlags)ptCorrelate->iResultFlags;
			if (yOk != 0)
			{
				iNumResultPoints = ptCorrelate->iNumResultPoints;
				dRecogTime = ptCorrelate->dRecogTime;
				iMaximumScores = ptCorrelate->iMaximumScores;
				iBuiltDepth = ptCorrelate->iBuiltDepth;
				// A new array is built on each success. For example, iMaxResultPoints 5 with 2
				// matches gives 5 entries, and indices 2 to 4 keep a zero score and a zeroed dLoc.
				ptCPoint = new StCPoint[Math.Max(1, ptCorrelate->iMaxResultPoints)];
				for (int i = 0; i < ptCPoint.Length; i++)
				{
					ptCPoint[i].dLoc = new double[2];
					// Unfilled entries still get a dLoc array, so callers can index every entry
					// without a null check.
					if (i >= iNumResultPoints)
					{
						continue;
					}
					// Reads the library's point array by pointer arithmetic and touches only
					// indices below iNumResultPoints.
					VsStCPoint* p = ptCorrelate->ptCPoint + i;
					ptCPoint[i].dLoc[0] = p->dLoc[0];
					ptCPoint[i].dLoc[1] = p->dLoc[1];
					ptCPoint[i].dScore = p->dScore;
					ptCPoint[i].dImageGain = p->dImageGain;
					ptCPoint[i].dImageOffset = p->dImageOffset;
				}
			}
			GC.KeepAlive(this);
		}

		public unsafe void ErrorPrint()
		{
			Module1.vsErrorPrint(ptCorrelate);
			Module1.fflush(Module1.__acrt_iob_func(2u));
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(ptCorrelate));
			GC.KeepAlive(this);
			return result;
		}

		private unsafe void DisposeNative()
		{
			Module1.vsDispose(ptCorrelate);
			Module1.free(ptCorrelate);
			ptCorrelate = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeNative()
		{
			Module1.free(ptCorrelate);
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
			CORRELATE_INVALID_CAM_IMAGE = 1,
			CORRELATE_INVALID_TEMPLATE = 2,
			CORRELATE_ALLOC_FAILED = 4,
			CORRELATE_INVALID_CORRELATE_OBJECT = 32,
			CORRELATE_INVALID_DEPTH = 256,
			CORRELATE_TOOL_OUTSIDE_IMAGE = 1024,
			CORRELATE_INVALID_MINSCORE = 2048,
			CORRELATE_TIMED_OUT = 4096,
			CORRELATE_INVALID_ACQUISITION = 8192,
			CORRELATE_NO_LICENSE = 16384,
			CORRELATE_OFF_AXIS_ANGLE = 65536,
			CORRELATE_TOOL_CLIPPED_BY_IMAGE = 131072,
			CORRELATE_REALLOCATION = 262144,
			CORRELATE_DEPTH_MISMATCH = 524288,
			CORRELATE_MATCHES_RESTRICTED = 1048576,
			OK = 0
		}

		/// <summary>
		/// Managed copy of one match, with a two-element location plus its score, gain and offset.
		/// </summary>
		public struct StCPoint
		{
			public double[] dLoc;

			public double dScore;

			public double dImageGain;

			public double dImageOffset;
		}
	}
}
