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
    }
}
