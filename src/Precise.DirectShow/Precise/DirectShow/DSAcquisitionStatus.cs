namespace Precise.DirectShow
{
    /// <summary>
    /// Possible return values from an acquire call.
    /// </summary>
    public enum DSAcquisitionStatus : int
    {
        /// <summary>
        /// Indicates that the acquire call was successful.
        /// </summary>
        Success = 0,

        /// <summary>
        /// Indicates that an error occurred when starting the stream.
        /// </summary>
        StartFailure = 1,

        /// <summary>
        /// Indicates that an error occurred when waiting to acquire a frame from the camera.
        /// </summary>
        AcquireFailure = 2,

        /// <summary>
        /// Indicates that the camera has been disconnected from the computer.
        /// </summary>
        Disconnected = 3,
    }
}
