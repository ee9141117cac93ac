namespace ObmeRel {
    /// <summary>
    /// Generic rectangle structure containing data related to an oriented
    /// rectangle
    /// </summary>
    public struct vbVsToolRect {
        /// <summary>
        /// Center of rectangle in image coordinates
        /// </summary>
        public double[] dCenter;

        /// <summary>
        /// Angle of rectangle
        /// </summary>
        public double dAngle;

        /// <summary>
        /// Width of rectangle in pixels
        /// </summary>
        public double dWidth;

        /// <summary>
        /// Height of rectangle in pixels
        /// </summary>
        public double dHeight;
    };
}
