namespace ObmeRel {
    /// <summary>
    /// Structure for rectangle
    /// </summary>
    public struct vbVsStRect {
        /// <summary>
        /// X coordinate of upper left corner
        /// </summary>
        public int lXMin;

        /// <summary>
        /// Y coordinate of upper left corner
        /// </summary>
        public int lYMin;

        /// <summary>
        /// X coordinate of lower right corner
        /// </summary>
        public int lXMax;

        /// <summary>
        /// y coordinate of lower right corndr
        /// </summary>
        public int lYMax;
    };
}
