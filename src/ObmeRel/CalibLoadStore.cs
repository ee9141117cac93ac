/*
 * Saves or loads a camera image's calibration to or from a named file with one native call each.
 * Each call keeps the flag word the call wrote, so ErrorPrint and ErrorString can turn the last
 * flags into text.
 */
namespace ObmeRel
{
    using System;
    using System.Runtime.InteropServices;

    public class CalibLoadStore
    {
        /// <summary>
        /// Bit flags, so one failed call can report several at once. OK is 0.
        /// </summary>
        public enum CalibLoadStoreResults
        {
            LOAD_CALIB_INVALID_FILENAME = 1,
            LOAD_CALIB_INVALID_CAM_IMAGE = 2,
            LOAD_CALIB_INVALID_FILE_TYPE = 4,
            OK = 0
        }

        public CalibLoadStoreResults iResultFlags;

        public unsafe int SaveCalib(long oCamImage, string pcFileName)
        {
            // The file name is copied to an ANSI buffer for the native call and freed right after
            // the call returns, before the flags are stored.
            IntPtr fileName = Marshal.StringToHGlobalAnsi(pcFileName);
            uint flags;
            int result = Module1.vsSaveCalib(oCamImage, (sbyte*)fileName, &flags);
            Marshal.FreeHGlobal(fileName);
            this.iResultFlags = (CalibLoadStoreResults)flags;
            return result;
        }

        public unsafe int LoadCalib(long oCamImage, string pcFileName)
        {
            // Same sequence as SaveCalib: convert the name, call, free the name, then store the
            // flags.
            IntPtr fileName = Marshal.StringToHGlobalAnsi(pcFileName);
            uint flags;
            int result = Module1.vsLoadCalib(oCamImage, (sbyte*)fileName, &flags);
            Marshal.FreeHGlobal(fileName);
            this.iResultFlags = (CalibLoadStoreResults)flags;
            return result;
        }

        public unsafe void ErrorPrint()
        {
            // Reports the flags from the most recent SaveCalib or LoadCalib. Before either has
            // run, they are 0.
            Module1.vsErrorCPrint(572666966u, (int)this.iResultFlags);
            Module1.fflush(Module1.__acrt_iob_func(2u));
        }

        public unsafe string ErrorString()
        {
            return Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorCString(572666966u, (int)this.iResultFlags));
        }
    }
}
