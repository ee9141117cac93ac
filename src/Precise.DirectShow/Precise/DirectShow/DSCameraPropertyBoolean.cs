/*
 * Camera property holding an on/off state, whose value crosses native calls as a one-byte boolean.
 */
using System.Runtime.InteropServices;

namespace Precise.DirectShow
{
    /// <inheritdoc/>
    public abstract class DSCameraPropertyBoolean : DSCameraProperty
    {
        /// <summary>
        /// Whether the control is enabled.
        /// </summary>
        public abstract bool Value
        {
            // U1 passes the bool as a single byte rather than the default four-byte Win32 BOOL.
            [return: MarshalAs(UnmanagedType.U1)]
            get;
            [param: MarshalAs(UnmanagedType.U1)]
            set;
        }
    }
}
