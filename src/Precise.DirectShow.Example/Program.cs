/*
 * Creates an RGB24 image type, an AutoExposure flag set to true and a Success acquisition status,
 * then prints each of them to the console.
 */
using System;

namespace Precise.DirectShow.Example
{
    /// <summary>
    /// A boolean camera property that keeps its value in memory.
    /// </summary>
    internal sealed class AutoExposure : DSCameraPropertyBoolean
    {
        /// <inheritdoc/>
        public override bool Value { get; set; }
    }

    internal static class Program
    {
        private static void Main()
        {
            DSImageTypes imageType = DSImageTypes.RGB24;
            DSCameraPropertyBoolean autoExposure = new AutoExposure();
            autoExposure.Value = true;
            DSAcquisitionStatus status = DSAcquisitionStatus.Success;

            // Format item {0} prints the value itself and {1} its (int) conversion, so each line
            // shows both forms.
            Console.WriteLine("Image type: {0} ({1})", imageType, (int)imageType);
            Console.WriteLine("Auto exposure: {0}", autoExposure.Value ? "enabled" : "disabled");
            Console.WriteLine("Acquisition status: {0} ({1})", status, (int)status);
        }
    }
}
