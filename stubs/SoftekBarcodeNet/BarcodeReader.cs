// STAND-IN for the barcode SDK's reader (a licensed outside product that cannot be had here).
// It keeps the SDK's licence check in force: no key is valid, so every scan is refused with the licence error.
using System;
using System.Drawing;

namespace SoftekBarcodeNet
{
    /// <summary>
    /// Reads barcodes from bitmaps once a valid licence key is set.
    /// </summary>
    public class BarcodeReader
    {
        /// <summary>
        /// The result of a scan refused because the reader holds no valid licence.
        /// </summary>
        public const int LicenceError = -2;

        /// <summary>
        /// The licence key the reader checks before each scan.
        /// </summary>
        public string LicenseKey { get; set; }

        /// <summary>
        /// Whether scans look for DataBar symbols too.
        /// </summary>
        public bool ReadDatabar { get; set; }

        /// <summary>
        /// Scans the bitmap; returns the number of barcodes found, or a negative error. The stand-in knows no valid
        /// key, so the licence check refuses every scan.
        /// </summary>
        public int ScanBarCodeFromBitmap(Bitmap bitmap)
        {
            if (bitmap == null)
            {
                throw new ArgumentNullException(nameof(bitmap));
            }
            Console.WriteLine("Barcode scan of a " + bitmap.Width + " x " + bitmap.Height + " bitmap refused: the licence key \"" + LicenseKey + "\" is not valid (error " + LicenceError + ")");
            return LicenceError;
        }
    }
}
