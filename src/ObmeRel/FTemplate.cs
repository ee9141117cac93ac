/*
 * Holds a finder template in a malloc'd native block, built either by training on a camera image
 * region within angle and scale limits, or by loading a file. The managed fields mirror the block
 * through three helpers. InitInputs_priv reads the settings, and CopyInputs_priv writes the
 * editable ones back before any native call that reads them. CopyOutputs_priv copies results:
 * template and mask pixels, match points, used-point pairs and the calibration matrix. The helpers
 * are internal so Finder can push each template's settings before a search and pull its matches
 * afterwards. The result arrays are reused while their size still fits.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ObmeRel
{
	public partial class FTemplate : IDisposable
	{
		/// <summary>
		/// Used as the default image by ShowFTemplate() and passed to vsLoadFTemplate when
		/// reloading.
		/// </summary>
		private unsafe void* _oCamImage;

		/// <summary>
		/// Current length of ptFPoint, kept by AllocResultPoints; it never decreases.
		/// </summary>
		private int iResultPointsAllocated;

		/// <summary>
		/// Public so Finder can hand it to native calls; this object still owns and frees it.
		/// </summary>
		public unsafe VsStFTemplate* ptFTemplate_priv;

		public vbVsToolRect tToolRect;

		public int iDepth;

		public PyramidType iPyramidType;

		public double dMinAngle;

		public double dMaxAngle;

		public double[] dMinScale;

		public double[] dMaxScale;

		public int yUniformScaling;

		public int iSpeed;

		public TemplateType iTemplateType;

		public int yMultiLayerBuildup;

		public double dLoResMinScore;

		public double dHiResMinScore;

		public int iAccuracy;

		public int iIgnoreValuesAbove;

		public int iIgnoreValuesBelow;

		public CorrelationType iCorrelationType;

		public double dGainFactor;

		public int iOffsetValue;

		public int yAllowNegatives;

		public int yAllowPyramidTypeChange;

		public int yAllowCorrelationTypeChange;

		public int iMinimumPyramidDepth;

		public int iMaxResultPoints;

		public int yComputeTrueNgcScore;

		public vbVsToolRect tPixelRect;

		/// <summary>
		/// Indexed [x, y], which is transposed from the native row-major buffer. It stays null
		/// until a successful copy finds both native pixel buffers.
		/// </summary>
		public byte[,] pbTemplate;

		public byte[,] pbMask;

		public int iNumResultPoints;

		public ResultFlags iResultFlags;

		/// <summary>
		/// May be longer than iNumResultPoints, and entries past that count can hold values from an
		/// earlier run.
		/// </summary>
		public VsFPoint[] ptFPoint;

		public int[] iNPoints;

		/// <summary>
		/// 3x3 matrix filled row by row from nine native doubles.
		/// </summary>
		public double[,] dPixelToMM;

		public double dTargetAngle;

		public int yCalibrated;

		public int yOriginLL;

		/// <summary>
		/// Row i holds native elements 2*i and 2*i+1; the row count comes from iNPoints[2].
		/// </summary>
		public int[,] iUsedPoints;

		public unsafe FTemplate(long oCamImage, vbVsToolRect vbToolRect, int iDepth, double dMinAngle, double dMaxAngle, double[] dMinScale, double[] dMaxScale)
		{
			_oCamImage = (void*)oCamImage;
			ptFTemplate_priv = (VsStFTemplate*)Module1.malloc(952uL);
			this.dMinScale = new double[2];
			this.dMaxScale = new double[2];
			iNPoints = new int[3];
			dPixelToMM = new double[3, 3];
			tToolRect.dCenter = new double[2];
			tPixelRect.dCenter = new double[2];
			VsStToolRect rect = VsStToolRect.From(vbToolRect);
			// Scale limits are staged on the stack. A null or short caller array falls back to 1.0
			// for each missing element, so {0.8} gives {0.8, 1.0}.
			double* minScale = stackalloc double[2];
			double* maxScale = stackalloc double[2];
			for (int i = 0; i < 2; i++)
			{
				minScale[i] = (dMinScale != null && dMinScale.Length > i) ? dMinScale[i] : 1.0;
				maxScale[i] = (dMaxScale != null && dMaxScale.Length > i) ? dMaxScale[i] : 1.0;
			}
			int createResult = Module1.vsCreateFTemplate(oCamImage, &rect, iDepth, dMinAngle, dMaxAngle, minScale, maxScale, ptFTemplate_priv);
			InitInputs_priv();
			int yOk;
			if (createResult == 0)
			{
				yOk = 1;
			}
			else
			{
				yOk = 0;
			}
			// Unlike the simpler tools, construction also copies outputs, so a trained template's
			// pixels, mask and flags are available at once.
			CopyOutputs_priv(yOk);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Same setup as the training constructor, but the native block is filled from the file.
		/// The ANSI copy of the name is freed only after all copies.
		/// </summary>
		public unsafe FTemplate(long oCamImage, string pcFileName)
		{
			IntPtr fileName = Marshal.StringToHGlobalAnsi(pcFileName);
			_oCamImage = (void*)oCamImage;
			ptFTemplate_priv = (VsStFTemplate*)Module1.malloc(952uL);
			dMinScale = new double[2];
			dMaxScale = new double[2];
			iNPoints = new int[3];
			dPixelToMM = new double[3, 3];
			tToolRect.dCenter = new double[2];
			tPixelRect.dCenter = new double[2];
			int loadResult = Module1.vsLoadFTemplate(_oCamImage, ptFTemplate_priv, (sbyte*)fileName);
			InitInputs_priv();
			int yOk;
			if (loadResult == 0)
			{
				yOk = 1;
			}
			else
			{
				yOk = 0;
			}
			CopyOutputs_priv(yOk);
			Marshal.FreeHGlobal(fileName);
			GC.KeepAlive(this);
		}

		public unsafe int SaveFTemplate(string pcFileName)
		{
			IntPtr fileName = Marshal.StringToHGlobalAnsi(pcFileName);
			// Managed edits are written first so the file records them.
			CopyInputs_priv();
			int result = Module1.vsSaveFTemplate(ptFTemplate_priv, (sbyte*)fileName);
			Marshal.FreeHGlobal(fileName);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe int LoadFTemplate(string pcFileName)
		{
			IntPtr fileName = Marshal.StringToHGlobalAnsi(pcFileName);
			int result = Module1.vsLoadFTemplate(_oCamImage, ptFTemplate_priv, (sbyte*)fileName);
			// Settings are read back even when the load fails; outputs beyond the flags are copied
			// only on success.
			InitInputs_priv();
			int yOk;
			if (result == 0)
			{
				yOk = 1;
			}
			else
			{
				yOk = 0;
			}
			CopyOutputs_priv(yOk);
			Marshal.FreeHGlobal(fileName);
			GC.KeepAlive(this);
			return result;
		}

		public unsafe int ShowFTemplate()
		{
			// Uses the image given at construction; the long overload lets the caller show the
			// template on another image.
			return ShowFTemplate(_oCamImage);
		}

		public unsafe int ShowFTemplate(long oCamImage)
		{
			return ShowFTemplate((void*)oCamImage);
		}

		private unsafe int ShowFTemplate(void* oCamImage)
		{
			// Showing also pushes settings first and refreshes outputs afterwards, with the same
			// zero-only success check.
			CopyInputs_priv();
			int result = Module1.vsShowFTemplate(ptFTemplate_priv, (long)oCamImage);
			int yOk;
			if (result == 0)
			{
				yOk = 1;
			}
			else
			{
				yOk = 0;
			}
			CopyOutputs_priv(yOk);
			GC.KeepAlive(this);
			return result;
		}

		internal unsafe void InitInputs_priv()
		{
			VsStFTemplate* pt = ptFTemplate_priv;
			pt->tToolRect.CopyTo(ref tToolRect);
			iDepth = pt->iDepth;
			iPyramidType = (PyramidType)pt->iPyramidType;
			dMinAngle = pt->dMinAngle;
			dMaxAngle = pt->dMaxAngle;
			dMinScale[0] = pt->dMinScale[0];
			dMinScale[1] = pt->dMinScale[1];
			dMaxScale[0] = pt->dMaxScale[0];
			dMaxScale[1] = pt->dMaxScale[1];
			yUniformScaling = pt->yUniformScaling;
			iSpeed = pt->iSpeed;
			iTemplateType = (TemplateType)pt->iTemplateType;
			yMultiLayerBuildup = pt->yMultiLayerBuildup;
			dLoResMinScore = pt->dLoResMinScore;
			dHiResMinScore = pt->dHiResMinScore;
			iAccuracy = pt->iAccuracy;
			iIgnoreValuesAbove = pt->iIgnoreValuesAbove;
			iIgnoreValuesBelow = pt->iIgnoreValuesBelow;
			iCorrelationType = (CorrelationType)pt->iCorrelationType;
			dGainFactor = pt->dGainFactor;
			iOffsetValue = pt->iOffsetValue;
			yAllowNegatives = pt->yAllowNegatives;
			yAllowPyramidTypeChange = pt->yAllowPyramidTypeChange;
			yAllowCorrelationTypeChange = pt->yAllowCorrelationTypeChange;
			iMinimumPyramidDepth = pt->iMinimumPyramidDepth;
			iMaxResultPoints = pt->iMaxResultPoints;
			yComputeTrueNgcScore = pt->yComputeTrueNgcScore;
			// Flags are read here as well, so a failed create or load still exposes the native
			// flags.
			iResultFlags = (ResultFlags)pt->iResultFlags;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Writes settings only; outputs such as tPixelRect, pixels and result points are never
		/// pushed back.
		/// </summary>
		internal unsafe void CopyInputs_priv()
		{
			VsStFTemplate* pt = ptFTemplate_priv;
			pt->tToolRect = VsStToolRect.From(tToolRect);
			pt->iDepth = iDepth;
			pt->iPyramidType = (int)iPyramidType;
			pt->dMinAngle = dMinAngle;
			pt->dMaxAngle = dMaxAngle;
			pt->dMinScale[0] = dMinScale[0];
			pt->dMinScale[1] = dMinScale[1];
			pt->dMaxScale[0] = dMaxScale[0];
			pt->dMaxScale[1] = dMaxScale[1];
			pt->yUniformScaling = yUniformScaling;
			pt->iSpeed = iSpeed;
			pt->iTemplateType = (int)iTemplateType;
			pt->yMultiLayerBuildup = yMultiLayerBuildup;
			pt->dLoResMinScore = dLoResMinScore;
			pt->dHiResMinScore = dHiResMinScore;
			pt->iAccuracy = iAccuracy;
			pt->iIgnoreValuesAbove = iIgnoreValuesAbove;
			pt->iIgnoreValuesBelow = iIgnoreValuesBelow;
			pt->iCorrelationType = (int)iCorrelationType;
			pt->dGainFactor = dGainFactor;
			pt->iOffsetValue = iOffsetValue;
			pt->yAllowNegatives = yAllowNegatives;
			pt->yAllowPyramidTypeChange = yAllowPyramidTypeChange;
			pt->yAllowCorrelationTypeChange = yAllowCorrelationTypeChange;
			pt->iMinimumPyramidDepth = iMinimumPyramidDepth;
			pt->iMaxResultPoints = iMaxResultPoints;
			pt->yComputeTrueNgcScore = yComputeTrueNgcScore;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Called after create, load and show, and by Finder after a search. yOk 0 updates only the
		/// flags.
		/// </summary>
		internal unsafe void CopyOutputs_priv(int yOk)
		{
			VsStFTemplate* pt = ptFTemplate_priv;
			iResultFlags = (ResultFlags)pt->iResultFlags;
			if (yOk != 0)
			{
				pt->tPixelRect.CopyTo(ref tPixelRect);
				int width = pt->iWidth;
				int height = pt->iHeight;
				// Pixels are copied only when both native buffers exist and both dimensions are
				// positive; otherwise the arrays keep their last contents.
				if (pt->pbTemplate != null && pt->pbMask != null && width > 0 && height > 0)
				{
					// The arrays are reused when the size matches, and pbMask is reallocated
					// together with pbTemplate.
					if (pbTemplate == null || pbTemplate.GetLength(0) != width || pbTemplate.GetLength(1) != height)
					{
						pbTemplate = new byte[width, height];
						pbMask = new byte[width, height];
					}
					for (int y = 0; y < height; y++)
					{
						for (int x = 0; x < width; x++)
						{
							// The native buffers are row-major, so (x, y) is at index y*width + x;
							// with width 4, (1, 2) is index 9.
							pbTemplate[x, y] = pt->pbTemplate[y * width + x];
							pbMask[x, y] = pt->pbMask[y * width + x];
						}
					}
				}
				iNumResultPoints = pt->iNumResultPoints;
				// Makes sure ptFPoint has room for iNumResultPoints before the loop indexes it.
				AllocResultPoints();
				for (int i = 0; i < iNumResultPoints; i++)
				{
					VsStFPoint* src = pt->ptFPoint + i;
					ptFPoint[i].dLoc[0] = src->dLoc[0];
					ptFPoint[i].dLoc[1] = src->dLoc[1];
					ptFPoint[i].dOrientation = src->dOrientation;
					ptFPoint[i].dScale[0] = src->dScale[0];
					ptFPoint[i].dScale[1] = src->dScale[1];
					ptFPoint[i].dScore = src->dScore;
					ptFPoint[i].dNgcScore = src->dNgcScore;
					ptFPoint[i].dImageGain = src->dImageGain;
					ptFPoint[i].dImageOffset = src->dImageOffset;
				}
				for (int k = 0; k < 3; k++)
				{
					iNPoints[k] = pt->iNPoints[k];
				}
				if (pt->piUsedPoints != null)
				{
					// iUsedPoints is reallocated only when the pair count from iNPoints[2]
					// changes.
					int used = pt->iNPoints[2];
					if (iUsedPoints == null || iUsedPoints.GetLength(0) != used)
					{
						iUsedPoints = new int[used, 2];
					}
					for (int i = 0; i < used; i++)
					{
						iUsedPoints[i, 0] = pt->piUsedPoints[2 * i];
						iUsedPoints[i, 1] = pt->piUsedPoints[2 * i + 1];
					}
				}
				for (int i = 0; i < 9; i++)
				{
					// Flat index i maps to row i/3 and column i%3, so index 5 goes to [1, 2].
					dPixelToMM[i / 3, i % 3] = pt->dPixelToMM[i];
				}
				dTargetAngle = pt->dTargetAngle;
				yCalibrated = pt->yCalibrated;
				yOriginLL = pt->yOriginLL;
			}
			GC.KeepAlive(this);
		}

		public unsafe void ErrorPrint()
		{
			Module1.vsErrorPrint(ptFTemplate_priv);
			Module1.fflush(Module1.__acrt_iob_func(2u));
			GC.KeepAlive(this);
		}

		public unsafe string ErrorString()
		{
			string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorString(ptFTemplate_priv));
			GC.KeepAlive(this);
			return result;
		}

		/// <summary>
		/// Grows ptFPoint to the largest of its current length, iMaxResultPoints and
		/// iNumResultPoints, and otherwise returns without change. For example, length 0 with max
		/// 10 and count 3 gives 10. A later count of 12 grows it to 12, and a later max of 5
		/// returns at once. A rebuild discards old points and gives each new entry fresh dLoc and
		/// dScale arrays.
		/// </summary>
		public void AllocResultPoints()
		{
			int grown = 0;
			int maxPoints = iMaxResultPoints;
			if (iResultPointsAllocated < maxPoints)
			{
				iResultPointsAllocated = maxPoints;
				grown = 1;
			}
			int numPoints = iNumResultPoints;
			if (iResultPointsAllocated >= numPoints)
			{
				if (grown == 0)
				{
					return;
				}
			}
			else
			{
				iResultPointsAllocated = numPoints;
			}
			int count = iResultPointsAllocated;
			ptFPoint = new VsFPoint[count];
			int index = 0;
			// A length of zero leaves an empty array and skips the fill loop.
			if (0 >= count)
			{
				return;
			}
			do
			{
				ptFPoint[index].dLoc = new double[2];
				ptFPoint[index].dScale = new double[2];
			}
			while (++index < iResultPointsAllocated);
		}

		private unsafe void DisposeNative()
		{
			Module1.vsDispose(ptFTemplate_priv);
			Module1.free(ptFTemplate_priv);
			ptFTemplate_priv = null;
			GC.KeepAlive(this);
		}

		private unsafe void FreeNative()
		{
			Module1.free(ptFTemplate_priv);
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

		public enum CorrelationType
		{
			GAIN_ONLY = 0,
			GAIN_OFFSET = 1
		}

		public enum PyramidType
		{
			FINDER_PYRAMID_AVERAGE = 0,
			FINDER_PYRAMID_MIN = 1,
			FINDER_PYRAMID_MAX = 2
		}

		/// <summary>
		/// Bits can combine. For example, not trained plus not calibrated gives 65536 | 524288 =
		/// 589824.
		/// </summary>
		public enum ResultFlags
		{
			FTEMPLATE_ALLOC_FAILED = 1,
			FTEMPLATE_DELETE_FAILED = 2,
			FTEMPLATE_FINDER_FAILED = 4,
			FTEMPLATE_INVALID_ACQUISITION = 8,
			FTEMPLATE_INVALID_ANGLES = 16,
			FTEMPLATE_INVALID_CAM_IMAGE = 32,
			FTEMPLATE_INVALID_DEPTH = 64,
			FTEMPLATE_INVALID_SCALE_FACTORS = 128,
			FTEMPLATE_INVALID_TEMPLATE = 256,
			FTEMPLATE_IO_FAILED = 512,
			FTEMPLATE_NO_LICENSE = 1024,
			FTEMPLATE_NOT_TRAINED = 65536,
			FTEMPLATE_OFF_AXIS_ANGLE = 2048,
			FTEMPLATE_OPEN_FAILED = 4096,
			FTEMPLATE_TOOL_CLIPPED_BY_IMAGE = 131072,
			FTEMPLATE_TOOL_OUTSIDE_IMAGE = 8192,
			FTEMPLATE_TOO_SMALL = 16384,
			FTEMPLATE_UNIFORM_TEMPLATE = 32768,
			FTEMPLATE_MATCHES_RESTRICTED = 262144,
			FTEMPLATE_NOT_CALIBRATED = 524288,
			CAMERA_NOT_CALIBRATED = 1048576,
			OK = 0
		}

		public enum TemplateType
		{
			FINDER_GRAY_SCALE_BASED = 0,
			FINDER_EDGE_BASED = 1
		}
	}
}
