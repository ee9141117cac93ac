namespace Precise.DirectShow
{
    /// <summary>
    /// Describes the image type of the camera
    /// </summary>
    public enum DSImageTypes : int
    {
        /// <summary>
        /// Image type is unknown
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Image type is Windows RGB 8bit
        /// </summary>
        RGB8 = 1,

        /// <summary>
        /// Image type is grayscale 8 bit
        /// </summary>
        GREY = 2,

        /// <summary>
        /// Image type is luminance plane 4:4:4 (often labeled 8-bit)
        /// </summary>
        Y8 = 3,

        /// <summary>
        /// Image type is 8-bit grayscale
        /// </summary>
        Y800 = 4,

        /// <summary>
        /// Image type is luminance plane 4:4:4 (16-bit)
        /// </summary>
        Y16 = 5,

        /// <summary>
        /// Image type is YUV 4:2:2 interleaved
        /// </summary>
        YUY2 = 6,

        /// <summary>
        /// Image type is Windows bitmap RGB 5-6-5
        /// </summary>
        RGB565 = 7,

        /// <summary>
        /// Image type is Windows bitmap RGB 5-5-5
        /// </summary>
        RGB555 = 8,

        /// <summary>
        /// Image type is Windows RGB 24bit
        /// </summary>
        RGB24 = 9,

        /// <summary>
        /// Image type is MJPG 
        /// </summary>
        MJPG = 10
    }
}
