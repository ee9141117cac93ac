/*
 * Calibrates a camera image from a target of squares through one native call. Callers set the
 * threshold, square geometry and region fields, then call SquaresCalibrate. SquaresCalibrate
 * always stores the flags and corner counts, but stores RMS and MaxError only when the call
 * returns 0. ErrorPrint and ErrorString turn the stored flags into text.
 */
namespace ObmeRel
{
    using System;
    using System.Runtime.InteropServices;

    public class TargetCalibrate
    {
        /// <summary>
        /// Handle passed to the native call as a long. The class does not own or release it.
        /// </summary>
        public long _oCamImage;

        public int iThreshold;

        public int yDarkSquares;

        public int iMinBlobArea;

        public vbVsToolRect tToolRect;

        public double dSquareSize;

        public double dSquareSpacing;

        public double dFilterDistFraction;

        public int yDrawGraphics;

        public double RMS;

        public double MaxError;

        /// <summary>
        /// Filled on every call, successful or not, from values the native call writes.
        /// </summary>
        public int NumCornersFound;

        public int NumCornersUsed;

        public ResultFlags iResultFlags;

        /// <summary>
        /// Defaults are threshold 128, dark squares, a minimum blob area of 20, squares of size 1
        /// spaced 2 apart, and a filter fraction of 0.5. yDrawGraphics stays 0.
        /// </summary>
        public TargetCalibrate(long oCamImage)
        {
            this._oCamImage = oCamImage;
            this.tToolRect.dCenter = new double[2];
            this.iThreshold = 128;
            this.yDarkSquares = (int)VB_YVALUE.VB_TRUE;
            this.iMinBlobArea = 20;
            this.dSquareSize = 1.0;
            this.dSquareSpacing = 2.0;
            this.dFilterDistFraction = 0.5;
        }

        public unsafe int SquaresCalibrate()
        {
            // The managed rectangle is converted so its address can be passed. dCenter was
            // allocated by the constructor.
            VsStToolRect rect = VsStToolRect.From(this.tToolRect);
            // Seeded to 0 and copied out only when the result is 0. After a failure, RMS and
            // MaxError keep the figures from the last successful call.
            double rms = 0.0;
            double maxError = 0.0;
            int found;
            int used;
            uint flags;
            int result = Module1.vsSquaresCalibrate(this._oCamImage, &rect, this.iThreshold, this.yDarkSquares, this.iMinBlobArea, this.dSquareSize, this.dSquareSpacing, this.dFilterDistFraction, this.yDrawGraphics, &rms, &maxError, &found, &used, &flags);
            this.iResultFlags = (ResultFlags)flags;
            this.NumCornersFound = found;
            this.NumCornersUsed = used;
            if (result == 0)
            {
                this.RMS = rms;
                this.MaxError = maxError;
            }
            return result;
        }

        public unsafe void ErrorPrint()
        {
            // Reports the flags from the most recent SquaresCalibrate. Before any call they are 0.
            Module1.vsErrorCPrint(572876681u, (int)this.iResultFlags);
            Module1.fflush(Module1.__acrt_iob_func(2u));
        }

        public unsafe string ErrorString()
        {
            return Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorCString(572876681u, (int)this.iResultFlags));
        }

        /// <summary>
        /// Bit flags, so several can be set by one failed call. OK is 0.
        /// </summary>
        public enum ResultFlags
        {
            TCALIB_INVALID_CAM_IMAGE = 1,
            TCALIB_INVALID_TARGET_NUMBER = 2,
            TCALIB_NO_BLOB_FOUND = 4,
            TCALIB_CIRCLE_NOT_FOUND = 8,
            TCALIB_CONNECTIVITY_FAILED = 0x10,
            TCALIB_LOC_SQUARES_FAILED = 0x20,
            TCALIB_ALLOC_FAILED = 0x40,
            TCALIB_INVALID_ACQUISITION = 0x80,
            TCALIB_INVALID_PARAMETER = 0x100,
            OK = 0
        }
    }
}
