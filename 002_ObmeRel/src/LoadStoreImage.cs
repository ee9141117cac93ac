namespace ObmeRel
{
    using System;
    using System.Runtime.InteropServices;

    public class LoadStoreImage
    {
        public enum FileIOResults
        {
            FILE_IO_INVALID_FILENAME = 1,
            FILE_IO_INVALID_CAM_IMAGE = 2,
            FILE_IO_INVALID_FILE_TYPE = 4,
            FILE_IO_TIFF_INFO_INCOMPLETE = 8,
            FILE_IO_RAW_INFO_INCORRECT = 0x10,
            FILE_IO_GIF_INFO_INCOMPLETE = 0x20,
            FILE_IO_UNSUPPORTED_BMP_FORMAT = 0x40,
            FILE_IO_BAD_TIFF_PIXEL_RES = 256,
            FILE_IO_INVALID_ACQUISITION = 1024,
            FILE_IO_ALLOC_FAILED = 2048,
            FILE_IO_BAD_CCF_FORMAT = 0x1000,
            FILE_IO_UNSUPPORTED_CCF_FORMAT = 0x2000,
            FILE_IO_UNSUPPORTED_PNG_FORMAT = 0x4000
        }

        public enum FileType
        {
            FFORMAT_GIF,
            FFORMAT_RAW,
            FFORMAT_BMP,
            FFORMAT_CCF,
            FFORMAT_PNG,
            FFORMAT_JPG
        }

        public string pcFileName;

        public FileType eFileType;

        public int iWidth;

        public int iHeight;

        public sbyte cBitsPerPixel;

        public int quality;

        public FileIOResults iResultFlags;

        public unsafe void ErrorPrint()
        {
            Module1.vsErrorCPrint(286540577u, (int)this.iResultFlags);
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            string result = Marshal.PtrToStringAnsi(checked((IntPtr)((void*)Module1.vsErrorCString(286540577u, (int)iResultFlags))));
            GC.KeepAlive(this);
            return result;
        }
    }
}
