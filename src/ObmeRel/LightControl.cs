/*
 * Passes bankSelect and ledBrightness to a native call for the image handle; there is no native
 * block to allocate or free.
 */
using System;

namespace ObmeRel
{
    public class LightControl
    {
        public enum ResultFlags
        {
            LIGHTCONTROL_NOT_SUPPORTED = 0x1,
            LIGHTCONTROL_INVALID_CAM_IMAGE = 0x2,
            OK = 0
        }

        private long _oCamImage;

        public int bankSelect;

        public int ledBrightness;

        public ResultFlags iResultFlags;

        public LightControl(long oCamImage)
        {
            this._oCamImage = oCamImage;
        }

        public bool IsSupported()
        {
            bool result = Module1.vsLightControlSupported(this._oCamImage) != 0;
            GC.KeepAlive(this);
            return result;
        }

        public unsafe int DoIt()
        {
            // Starts at 0 and is filled by the native call. iResultFlags is updated whatever the
            // call returns.
            uint flags = 0u;
            int result = Module1.vsLightControl(this._oCamImage, this.bankSelect, this.ledBrightness, &flags);
            this.iResultFlags = (ResultFlags)flags;
            GC.KeepAlive(this);
            return result;
        }
    }
}
