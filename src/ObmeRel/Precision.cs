namespace ObmeRel {
    /// <summary>
    /// Number of calibration point pairs, where None erases the calibration
    /// </summary>
    public enum Precision {
        None = 0 //No point pairs: the image is left uncalibrated
    };
}
