namespace ObmeRel {
    /// <summary>
    /// Visual Basic's True and False, the values the y-flags take
    /// </summary>
    public enum VB_YVALUE {
        VB_TRUE = -1, //Visual Basic True
        VB_FALSE = 0 //Visual Basic False
    };
}
