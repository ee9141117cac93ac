namespace ObmeRel {
    /// <summary>
    /// Enumerable used to state the display mode of the ObmeRel Viewer
    /// </summary>
    public enum DisplayMode {
        DRAW_NO_GRAPHICS = 0, //Don't display of live or captured vision tool visualization
        DRAW_GRAPHICS = 100, //Draw Old vision graphics rendering scheme
        DRAW_NEW_GRAPHICS = 101, //Draw New vision graphics rendering scheme
        EXTVISION5_OVRL_DISP_VIS1 = 102, //Draw into the overlay of display 1
        EXTVISION5_OVRL_DISP_VIS2 = 103, //Draw into the overlay of display 2
        Green = 104, //Draw the graphics in green
        ShowAll = 105, //Draw every graphic the tool has, edge points included
        PERMANENT = 106, //Draw graphics that stay until the graphics are erased
        EdgeGraphic = 107 //Draw the edge graphics
    };
}
