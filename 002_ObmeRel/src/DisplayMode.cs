namespace ObmeRel {
    /// <summary>
    /// Enumerable used to state the display mode of the ObmeRel Viewer
    /// </summary>
    public enum DisplayMode {
        DRAW_NO_GRAPHICS = 0, //Don't display of live or captured vision tool visualization
        DRAW_GRAPHICS = 100, //Draw Old vision graphics rendering scheme
        DRAW_NEW_GRAPHICS = 101 //Draw New vision graphics rendering scheme
    };
}
