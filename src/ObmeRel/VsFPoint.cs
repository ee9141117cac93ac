namespace ObmeRel {
    /// <summary>
    /// Feature point result
    /// </summary>
    public struct VsFPoint {
        /// <summary>
        /// Center of feature in image coordinates
        /// </summary>
        public double[] dLoc;

        /// <summary>
        /// Orientation of feature in image coordinates
        /// </summary>
        public double dOrientation;

        /// <summary>
        /// Feature scale in x and y dimensions in image coordinates
        /// </summary>
        public double[] dScale;

        /// <summary>
        /// Normalized Gradient Correlation Fit Score
        /// </summary>
        public double dScore;

        /// <summary>
        /// Normalized Gradient Correlation Fit Score
        /// </summary>
        public double dNgcScore;

        /// <summary>
        /// Best Fitting linear gain between model brightness and image feature
        /// brightness
        /// </summary>
        public double dImageGain;

        /// <summary>
        /// Best linear offset between model brightness and image feature brightness
        /// </summary>
        public double dImageOffset;
    };
}
