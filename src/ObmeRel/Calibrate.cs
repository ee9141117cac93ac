namespace ObmeRel {
    /// <summary>
    /// Pixel-to-World calibration data returned by tool.
    /// </summary>
    public unsafe class Calibrate {
        /// <summary>
        /// number of calibration pixel-world point pairs in the calibration files
        /// </summary>
        private int _iNumPts;

        /// <summary>
        /// Pointer for Camera calibration 
        /// </summary>
        public void* _oCamImage;

        /// <summary>
        /// Two dimensional array of calibration points in pixels
        /// </summary>
        public double[,] dImagePts;

        /// <summary>
        /// Two dimensional array of calibration points in world coordinates
        /// </summary>
        public double[,] dWorldPts;

        public double RMS;

        /// <summary>
        /// Maximum error between rectified image using the calibration and the
        /// actual world file, provided to user as a way of evaluating the accuracy
        /// of the rectification based calibration, units are in world coordinates
        /// </summary>
        public double MaxError;

        public Calibrate(long oCamImage, int iNumPts) {
            this._oCamImage = (void*)oCamImage;
            this._iNumPts = iNumPts;
            this.dImagePts = new double[iNumPts, 2];
            this.dWorldPts = new double[iNumPts, 2];
        }

        /// <summary>
        /// Fits the image's pixel-to-world transform to the point pairs; with no pairs, erases it
        /// </summary>
        public int DoIt() {
            double rms;
            double maxError;
            int result;
            fixed (double* imagePts = this.dImagePts, worldPts = this.dWorldPts) {
                result = Module1.vsCalibrate((long)this._oCamImage, this._iNumPts, imagePts, worldPts, &rms, &maxError);
            }
            if (result == 0) {
                this.RMS = rms;
                this.MaxError = maxError;
            }
            System.GC.KeepAlive(this);
            return result;
        }
    }
}
