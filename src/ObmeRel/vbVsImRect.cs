namespace ObmeRel {
    /// <summary>
    /// Structure passed to library as subregion rectangle to search in
    /// which if numerical value are left at 0
    /// will search over entire image.
    /// </summary>
    public struct vbVsImRect {
        /// <summary>
        /// upper left x coordinate of subregion in imager
        /// </summary>
        public int iX;

        /// <summary>
        /// upper left y coordinate of subregion of image in pixels
        /// </summary>
        public int iY;

        /// <summary>
        /// width of subregion in image in pixels
        /// </summary>
        public int iWidth;

        /// <summary>
        /// height of subregion in image in pixels
        /// </summary>
        public int iHeight;
    };
}
