/*
 * Moves pixels between a file and the native image through System.Drawing. The handle is treated
 * as a pointer to VsStructCamImage, a grey plane with optional red, green and blue planes. Both
 * methods reset iResultFlags and check the handle with vsImageChanges. On any failure they return
 * -1 with a single flag set. Formats is indexed by FileType, and its null RAW and CCF slots mean
 * those types are refused on save and never reported on load. Loading goes through 32-bit ARGB and
 * bumps the image's change counter; saving writes 24-bit RGB.
 */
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

        /// <summary>
        /// Lined up with FileType: index 0 is GIF, 1 RAW, 2 BMP, 3 CCF, 4 PNG, 5 JPG.
        /// </summary>
        private static readonly System.Drawing.Imaging.ImageFormat[] Formats =
        {
            System.Drawing.Imaging.ImageFormat.Gif, null, System.Drawing.Imaging.ImageFormat.Bmp, null,
            System.Drawing.Imaging.ImageFormat.Png, System.Drawing.Imaging.ImageFormat.Jpeg
        };

        /// <summary>
        /// Reads pcFileName (GIF, BMP, PNG or JPG) into the image: its grey plane and, for a colour image, its red,
        /// green and blue planes. A file smaller than the image fills its top left corner and the rest is cleared.
        /// </summary>
        public unsafe int LoadImageData(long oCamImage)
        {
            this.iResultFlags = 0;
            if (Module1.vsImageChanges(0L, oCamImage) < 0)
            {
                this.iResultFlags = FileIOResults.FILE_IO_INVALID_CAM_IMAGE;
                return -1;
            }
            // File.Exists also returns false for a path that cannot be accessed, which is reported
            // as an invalid name.
            if (string.IsNullOrEmpty(this.pcFileName) || !System.IO.File.Exists(this.pcFileName))
            {
                this.iResultFlags = FileIOResults.FILE_IO_INVALID_FILENAME;
                return -1;
            }
            System.Drawing.Bitmap bitmap;
            try
            {
                // System.Drawing raises ArgumentException for a file it cannot decode, which maps
                // to an invalid file type.
                bitmap = new System.Drawing.Bitmap(this.pcFileName);
            }
            catch (ArgumentException)
            {
                this.iResultFlags = FileIOResults.FILE_IO_INVALID_FILE_TYPE;
                return -1;
            }
            using (bitmap)
            {
                // ImageFormat equality compares format GUIDs, so a decoded format missing from the
                // table, such as TIFF, gives -1.
                int fileType = Array.IndexOf(Formats, bitmap.RawFormat);
                if (fileType < 0)
                {
                    this.iResultFlags = FileIOResults.FILE_IO_INVALID_FILE_TYPE;
                    return -1;
                }
                this.eFileType = (FileType)fileType;
                this.iWidth = bitmap.Width;
                this.iHeight = bitmap.Height;
                // Reports the file's own pixel depth, not the 32-bit layout used for the copy.
                this.cBitsPerPixel = (sbyte)System.Drawing.Image.GetPixelFormatSize(bitmap.PixelFormat);
                VsStructCamImage* image = (VsStructCamImage*)oCamImage;
                // The overlap of file and image; the image keeps its own size.
                int width = Math.Min(image->iWidth, bitmap.Width);
                int height = Math.Min(image->iHeight, bitmap.Height);
                // Locks the whole bitmap converted to 32-bit ARGB, so each source pixel is one int
                // whatever the file's format.
                System.Drawing.Imaging.BitmapData data = bitmap.LockBits(new System.Drawing.Rectangle(0, 0, bitmap.Width, bitmap.Height), System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                // The grey plane followed by the colour planes; a null colour plane is skipped.
                VsStructCamImage*[] planes = { image, image->ptRed, image->ptGreen, image->ptBlue };
                for (int y = 0; y < image->iHeight; y++)
                {
                    // Rows past the file's height reuse its last row so the pointer stays inside
                    // the locked data. Those pixels are cleared below anyway.
                    int* src = (int*)((byte*)data.Scan0 + (long)Math.Min(y, bitmap.Height - 1) * data.Stride);
                    for (int p = 0; p < 4; p++)
                    {
                        if (planes[p] == null)
                        {
                            continue;
                        }
                        byte* dst = planes[p]->pbBuf + (long)y * planes[p]->iSpan;
                        for (int x = 0; x < image->iWidth; x++)
                        {
                            if (x >= width || y >= height)
                            {
                                dst[x] = 0;
                                continue;
                            }
                            int argb = src[x];
                            int r = (argb >> 16) & 0xFF;
                            int g = (argb >> 8) & 0xFF;
                            int b = argb & 0xFF;
                            // Grey is a fixed-point weighted sum whose weights add up to 256, with
                            // 128 added for rounding. White gives (255 * 256 + 128) >> 8 = 255,
                            // and pure red gives (255 * 77 + 128) >> 8 = 77. Planes 1, 2 and 3
                            // take red, green and blue unchanged.
                            dst[x] = (byte)((p == 0) ? (r * 77 + g * 150 + b * 29 + 128) >> 8 : (p == 1) ? r : (p == 2) ? g : b);
                        }
                    }
                }
                bitmap.UnlockBits(data);
                // Bumps the image's change counter atomically once all pixels are written.
                System.Threading.Interlocked.Increment(ref image->iChanges);
            }
            GC.KeepAlive(this);
            return 0;
        }

        /// <summary>
        /// Writes the image to pcFileName as eFileType says: in colour when the image has colour planes, else grey.
        /// </summary>
        public unsafe int SaveImageData(long oCamImage)
        {
            this.iResultFlags = 0;
            if (Module1.vsImageChanges(0L, oCamImage) < 0)
            {
                this.iResultFlags = FileIOResults.FILE_IO_INVALID_CAM_IMAGE;
                return -1;
            }
            int fileType = (int)this.eFileType;
            // Rejects enum values outside the table and the RAW and CCF slots, which have no
            // encoder here.
            if (fileType < 0 || fileType >= Formats.Length || Formats[fileType] == null)
            {
                this.iResultFlags = FileIOResults.FILE_IO_INVALID_FILE_TYPE;
                return -1;
            }
            if (string.IsNullOrEmpty(this.pcFileName))
            {
                this.iResultFlags = FileIOResults.FILE_IO_INVALID_FILENAME;
                return -1;
            }
            VsStructCamImage* image = (VsStructCamImage*)oCamImage;
            // Colour is decided by ptRed alone, so ptGreen and ptBlue must be set whenever ptRed
            // is.
            bool color = image->ptRed != null;
            using (System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(image->iWidth, image->iHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb))
            {
                System.Drawing.Imaging.BitmapData data = bitmap.LockBits(new System.Drawing.Rectangle(0, 0, image->iWidth, image->iHeight), System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                for (int y = 0; y < image->iHeight; y++)
                {
                    byte* dst = (byte*)data.Scan0 + (long)y * data.Stride;
                    byte* grey = image->pbBuf + (long)y * image->iSpan;
                    // A grey image feeds its single plane to all three channels, giving equal red,
                    // green and blue.
                    byte* red = color ? image->ptRed->pbBuf + (long)y * image->ptRed->iSpan : grey;
                    byte* green = color ? image->ptGreen->pbBuf + (long)y * image->ptGreen->iSpan : grey;
                    byte* blue = color ? image->ptBlue->pbBuf + (long)y * image->ptBlue->iSpan : grey;
                    for (int x = 0; x < image->iWidth; x++)
                    {
                        // Format24bppRgb stores each pixel in memory as blue, green, red.
                        dst[3 * x] = blue[x];
                        dst[3 * x + 1] = green[x];
                        dst[3 * x + 2] = red[x];
                    }
                }
                bitmap.UnlockBits(data);
                try
                {
                    bitmap.Save(this.pcFileName, Formats[fileType]);
                }
                catch (Exception e) when (e is System.Runtime.InteropServices.ExternalException || e is System.IO.IOException || e is UnauthorizedAccessException)
                {
                    this.iResultFlags = FileIOResults.FILE_IO_INVALID_FILENAME;
                    return -1;
                }
            }
            // Set only after a successful save; the bit depth is 24 for a colour image and 8 for
            // grey.
            this.iWidth = image->iWidth;
            this.iHeight = image->iHeight;
            this.cBitsPerPixel = (sbyte)(color ? 24 : 8);
            GC.KeepAlive(this);
            return 0;
        }

        public unsafe void ErrorPrint()
        {
            // Passes a fixed code and the current flags to the native printer, then flushes stderr
            // (stream 2).
            Module1.vsErrorCPrint(286540577u, (int)this.iResultFlags);
            Module1.fflush(Module1.__acrt_iob_func(2u));
            GC.KeepAlive(this);
        }

        public unsafe string ErrorString()
        {
            // Same lookup as ErrorPrint, decoded from ANSI into a managed string.
            string result = Marshal.PtrToStringAnsi((IntPtr)Module1.vsErrorCString(286540577u, (int)iResultFlags));
            GC.KeepAlive(this);
            return result;
        }
    }
}
