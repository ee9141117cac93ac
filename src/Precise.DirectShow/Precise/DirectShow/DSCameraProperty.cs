namespace Precise.DirectShow
{
    /// <summary>
    /// Base class of a camera property that a DirectShow camera exposes.
    /// </summary>
    public abstract class DSCameraProperty
    {
    }
}
