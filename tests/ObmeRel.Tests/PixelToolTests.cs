/*
 * Runs each image tool end to end on small greyscale images of W x H pixels. Each test draws a
 * pattern with Fill, Vision.Box or SetPixels, builds the tool on the images' oCamImage handles and
 * a tool rect, sets fields and calls DoIt. It then checks the return code (0 on success, -1 on
 * refusal), iResultFlags and the pixels or statistics the tool produced. Several tests change one
 * field and run the same tool again, so later asserts depend on what earlier DoIt calls wrote in
 * place. Images are released by using blocks and tools by explicit Dispose calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Xunit;

namespace ObmeRel.Tests
{
    /// <summary>
    /// The pixel tools as the jobs use them: each test draws what it needs into a small image, runs the tool
    /// through its public class and checks the pixels or numbers the tool computed from it.
    /// </summary>
    public class PixelToolTests
    {
        /// <summary>
        /// Every image is this size, and Whole and SetPixels assume it.
        /// </summary>
        private const int W = 200, H = 150;

        /// <summary>
        /// The rect is centred at ((W - 1) / 2, (H - 1) / 2) and is W x H in size, so it spans -0.5
        /// to 199.5 in x and covers pixels 0..199 by 0..149 exactly. Pixel centres sit on integer
        /// coordinates throughout these tests.
        /// </summary>
        private static vbVsToolRect Whole() => Vision.Rect(99.5, 74.5, W, H);

        /// <summary>
        /// Fills the whole image row by row into a buffer indexed y * W + x, then writes it through
        /// Whole. A value above 255 wraps on the byte cast.
        /// </summary>
        private static void SetPixels(CamImage img, Func<int, int, int> value)
        {
            byte[] px = new byte[W * H];
            for (int y = 0; y < H; y++)
                for (int x = 0; x < W; x++)
                    px[y * W + x] = (byte)value(x, y);
            Assert.Equal(0, img.WriteRect(Whole(), px));
        }

        /// <summary>A blocky pseudo-random texture (4 x 4 blocks), so that a pyramid keeps its structure.</summary>
        private static int Texture(int x, int y)
        {
            // The multiplications overflow by design, and unchecked keeps them wrapping even in a
            // checked build.
            unchecked
            {
                // Only the block indices x / 4 and y / 4 enter the hash, so each 4 x 4 block
                // shares one value.
                uint h = (uint)(x / 4) * 73856093u ^ (uint)(y / 4) * 19349663u;
                h ^= h >> 13;
                h *= 0x5bd1e995u;
                // Masking with 0xff keeps the result in 0..255.
                return (int)((h ^ (h >> 15)) & 0xff);
            }
        }

        [Fact]
        public void Copy_ZoomHalf_AveragesAndHalvesABox_LeavesTheRestOfTheOutput()
        {
            using (CamImage a = Vision.Grey(W, H))
            using (CamImage b = Vision.Grey(W, H))
            {
                // The output starts at 7 so that pixels the copy leaves untouched can be told
                // apart from written ones.
                a.Fill(0);
                b.Fill(7);
                // Box ends are exclusive: this box covers columns 41..79 and rows 20..59, which
                // the asserts below rely on.
                Vision.Box(a, 41, 20, 80, 60, 200);
                Copy copy = new Copy(a.oCamImage, 0, Whole(), 0, b.oCamImage);
                copy.dXZoom = copy.dYZoom = 0.5;
                copy.yPyramid = -1;
                // With zoom 0.5 the W x H input becomes a 100 x 75 tile, and this centre (49.5,
                // 37.5) places that tile at pixels 0..99 by 0..74.
                copy.dOutCenter[0] = 49.5;
                copy.dOutCenter[1] = 37.5;
                Assert.Equal(0, copy.DoIt());
                // Output (30, 20) draws on input columns 60, 61 and rows 40, 41, all of them
                // inside the box.
                Assert.Equal(200, b.ReadPoint(30, 20));     // inside the halved box
                Assert.Equal(100, b.ReadPoint(20, 20));     // covers input columns 40 (0) and 41 (200)
                Assert.Equal(0, b.ReadPoint(40, 20));       // input columns 80, 81
                Assert.Equal(0, b.ReadPoint(30, 30));       // input rows 60, 61
                Assert.Equal(0, b.ReadPoint(99, 74));       // last pixel of the 100 x 75 tile
                Assert.Equal(7, b.ReadPoint(100, 74));      // outside the tile nothing changes
                Assert.Equal(7, b.ReadPoint(50, 75));
                copy.Dispose();
            }
        }

        [Fact]
        public void Threshold_MarksPixelsInBand_OnlyInsideTheRect()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                // Each pixel's value equals its column, so the band 100..150 maps straight onto
                // columns 100..150.
                SetPixels(img, (x, y) => x);
                // The rect covers the full width and rows 0..99, and the result is written back
                // into the same image.
                Threshold thr = new Threshold(img.oCamImage, 7, 100, 150, Vision.Rect(99.5, 49.5, 200, 100), img.oCamImage, 7, 0);
                Assert.Equal(0, thr.DoIt());
                // A zero iResultFlags means a clean run with no flag raised.
                Assert.Equal(0, (int)thr.iResultFlags);
                Assert.Equal(0, img.ReadPoint(99, 10));
                // The band limits are inclusive: columns 100 and 150 are marked, while columns 99
                // and 151 are not.
                Assert.Equal(255, img.ReadPoint(100, 10));
                Assert.Equal(255, img.ReadPoint(150, 99));
                Assert.Equal(0, img.ReadPoint(151, 99));
                Assert.Equal(120, img.ReadPoint(120, 100));  // row 100 is outside the rect
                thr.Dispose();
            }
        }

        [Fact]
        public void Convolve_SmoothYSpreadsAStripe_AndAUserKernelShiftsItsSum()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                img.Fill(0);
                // This draws a one-row stripe at row 50.
                Vision.Box(img, 0, 50, W, 51, 255);
                Convolve conv = new Convolve(img.oCamImage, 7, Whole(), img.oCamImage);
                conv.vbFilterType = Convolve.FilterType.CONV_FILTER_LOWPASS_V;
                Assert.Equal(0, conv.DoIt());
                // The vertical low-pass splits 255 over three rows as 255 / 3 = 85, so rows 49..51
                // get 85 and rows 48 and 52 stay 0.
                Assert.Equal(new[] { 0, 85, 85, 85, 0 },
                    new[] { img.ReadPoint(60, 48), img.ReadPoint(60, 49), img.ReadPoint(60, 50), img.ReadPoint(60, 51), img.ReadPoint(60, 52) });

                // The image is redrawn because the previous DoIt overwrote it in place.
                SetPixels(img, (x, y) => y < 50 ? 0 : 90);
                // This stores a 3 x 3 kernel under index 2. Read row by row, it adds the row above
                // and subtracts the row below.
                Assert.Equal(0, conv.DefineConvolveKernel(2, 3, 3, new short[] { 1, 1, 1, 0, 0, 0, -1, -1, -1 }));
                conv.yPreDefinedKernel = 0;
                conv.iKernelIndex = 2;
                // At (60, 49) the row above is 0 and the row below is 90, so the sum is 3 * 0 - 3
                // * 90 = -270, which this shift then halves.
                conv.iOutShift = 1;
                Assert.Equal(0, conv.DoIt());
                Assert.Equal(0, img.ReadPoint(60, 49));      // 0 - 270 clips at 0
                // Setting -1 switches the absolute value on. The y-fields in these tests take -1
                // for on and 0 for off.
                conv.yAbsoluteValue = -1;
                // The image is redrawn again because the clipped result replaced the step.
                SetPixels(img, (x, y) => y < 50 ? 0 : 90);
                Assert.Equal(0, conv.DoIt());
                Assert.Equal(135, img.ReadPoint(60, 49));    // |0 - 270| >> 1
                // Row 30 and its neighbours are all 0, so the sum there is 0.
                Assert.Equal(0, img.ReadPoint(60, 30));
                conv.iKernelIndex = 3;                       // never defined
                // An unset kernel index makes DoIt return -1 and name the cause in iResultFlags.
                Assert.Equal(-1, conv.DoIt());
                Assert.Equal(Convolve.ResultFlags.CONV_INVALID_KERNEL_INDEX, conv.iResultFlags);
                conv.Dispose();
            }
        }

        [Fact]
        public void EdgeFilter_FindsADrawnStep()
        {
            using (CamImage img = Vision.Grey(W, H))
            using (CamImage edges = Vision.Grey(W, H))
            {
                // This draws a vertical step of height 100 between columns 99 and 100.
                SetPixels(img, (x, y) => x < 100 ? 0 : 100);
                EdgeFilter ef = new EdgeFilter(img.oCamImage, 7, Whole(), EdgeFilter.Method.EFILTER_SOBEL, -1, edges.oCamImage, 7, 0);
                ef.iThreshold = 15;
                Assert.Equal(0, ef.DoIt());
                // Columns 99 and 100 both straddle the step and pass threshold 15, while columns
                // 98 and 101 see a flat neighbourhood.
                Assert.Equal(new[] { 0, 255, 255, 0 },
                    new[] { edges.ReadPoint(98, 70), edges.ReadPoint(99, 70), edges.ReadPoint(100, 70), edges.ReadPoint(101, 70) });
                // With thresholding off, the edges image receives the gradient magnitude instead
                // of 255.
                ef.yThreshold = 0;
                Assert.Equal(0, ef.DoIt());
                Assert.Equal(100, edges.ReadPoint(99, 70));   // magnitude of a 100 step
                Assert.Equal(0, edges.ReadPoint(50, 70));
                ef.Dispose();
            }
        }

        [Fact]
        public void Arithmetic_DifferenceOfTwoImages_IsAbsolute()
        {
            using (CamImage a = Vision.Grey(W, H))
            using (CamImage b = Vision.Grey(W, H))
            using (CamImage d = Vision.Grey(W, H))
            {
                // The difference is 30 everywhere except inside the box, where b is 30 and the
                // difference is 70.
                a.Fill(100);
                b.Fill(130);
                // This box covers pixels 10..19 in both axes, so (15, 15) falls inside it.
                Vision.Box(b, 10, 10, 20, 20, 30);
                Arithmetic arith = new Arithmetic(a.oCamImage, b.oCamImage, Whole(), Arithmetic.Operation.Difference, d.oCamImage);
                Assert.Equal(0, arith.DoIt());
                Assert.Equal(30, d.ReadPoint(50, 50));
                Assert.Equal(70, d.ReadPoint(15, 15));
                arith.eOperation = Arithmetic.Operation.ARITH_SUBTRACT;
                Assert.Equal(0, arith.DoIt());
                // 100 - 130 = -30 is stored modulo 256 as 226, with no clipping.
                Assert.Equal(226, d.ReadPoint(50, 50));      // 100 - 130 wraps to 8 bits
                arith.eOperation = Arithmetic.Operation.ARITH_LUT16;
                // The 16-bit table operation is refused because no table was supplied, and the
                // cause is reported as ARITH_UNDEFINED_LUT.
                Assert.Equal(-1, arith.DoIt());
                Assert.Equal(Arithmetic.ResultFlags.ARITH_UNDEFINED_LUT, arith.iResultFlags);
                arith.Dispose();
            }
        }

        [Fact]
        public void BMorphClose_FillsAOnePixelGap()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                img.Fill(0);
                // This draws a bar over columns 20..79 and rows 50..52.
                Vision.Box(img, 20, 50, 80, 53, 255);
                // This clears column 50 of the bar, leaving a one-pixel gap that the closing must
                // fill.
                Vision.Box(img, 50, 50, 51, 53, 0);
                BMorph morph = new BMorph(img.oCamImage, 7, Whole(), BMorph.Operation.Close, img.oCamImage, 7, 0);
                Assert.Equal(0, morph.DoIt());
                Assert.Equal(255, img.ReadPoint(50, 51));
                Assert.Equal(255, img.ReadPoint(20, 50));    // closing keeps the bar's own corners
                // The pixels just above the bar and just left of it stay 0, so closing does not
                // grow the bar.
                Assert.Equal(0, img.ReadPoint(50, 49));
                Assert.Equal(0, img.ReadPoint(19, 51));
                morph.Dispose();
            }
        }

        [Fact]
        public void GMorphErode_AndBoxcar_WorkOnTheGreyValues()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                img.Fill(10);
                // This draws a bright box over pixels 40..59 in both axes on a background of 10.
                Vision.Box(img, 40, 40, 60, 60, 100);
                GMorph erode = new GMorph(img.oCamImage, 7, Whole(), GMorph.Operation.Erode, img.oCamImage);
                Assert.Equal(0, erode.DoIt());
                // Erosion takes each box edge in by one pixel, so after this the box spans 41..58.
                Assert.Equal(10, img.ReadPoint(40, 50));     // the box lost its border pixels
                Assert.Equal(100, img.ReadPoint(41, 50));
                // Boxcar runs on the eroded image because the erode wrote in place.
                Boxcar box = new Boxcar(img.oCamImage, Whole(), img.oCamImage);
                box.iKernelRadius = 1;
                Assert.Equal(0, box.DoIt());
                // At (41, 50) the 3 x 3 window holds column 40 (three pixels of 10) and columns
                // 41, 42 (six pixels of 100), so 630 / 9 = 70.
                Assert.Equal(70, img.ReadPoint(41, 50));     // (3 * 10 + 6 * 100) / 9
                Assert.Equal(100, img.ReadPoint(50, 50));
                erode.Dispose();
                box.Dispose();
            }
        }

        [Fact]
        public void Transform_MovesPixelsByItsMatrix_InsideTheClipRect()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                img.Fill(0);
                // This draws the source box over pixels 20..29 in both axes.
                Vision.Box(img, 20, 20, 30, 30, 200);
                // The rect covers pixels 0..99 in both axes, and the tool reads from and writes to
                // the same image.
                Transform tf = new Transform(img.oCamImage, 0, Vision.Rect(49.5, 49.5, 100, 100), img.oCamImage);
                // The matrix starts as the identity here, at least in its corner entry, so only
                // the translation column is set.
                Assert.Equal(1.0, tf.dTrans[2, 2]);
                tf.dTrans[0, 2] = 40;                        // input (x, y) lands at (x + 40, y + 5)
                tf.dTrans[1, 2] = 5;
                Assert.Equal(0, tf.DoIt());
                // The translated box covers columns 60..69 and rows 25..34, which the four asserts
                // probe from inside and just outside.
                Assert.Equal(200, img.ReadPoint(60, 25));
                Assert.Equal(200, img.ReadPoint(69, 34));
                Assert.Equal(0, img.ReadPoint(60, 24));
                Assert.Equal(0, img.ReadPoint(70, 34));
                Assert.Equal(200, img.ReadPoint(25, 25));    // its source (-15, 20) is outside the input rect: left as it was
                // Zeroing these two entries of the first column leaves a matrix the tool rejects
                // as invalid.
                tf.dTrans[0, 0] = 0;
                tf.dTrans[1, 0] = 0;
                Assert.Equal(-1, tf.DoIt());
                Assert.Equal(Transform.ResultFlags.TRANSFORM_INVALID_TRANSFORM, tf.iResultFlags);
                tf.Dispose();
            }
        }

        [Fact]
        public void CountPixels_BinaryCountAndCentroid_GreyStatistics()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                img.Fill(0);
                // This draws a box over columns 20..49 and rows 30..39, which is 30 * 10 = 300
                // pixels.
                Vision.Box(img, 20, 30, 50, 40, 255);
                CountPixels cp = new CountPixels(img.oCamImage, CountPixels.Mode.PIXCNTR_BINARY_STATS, 7, Whole(), -1);
                Assert.Equal(0, cp.DoIt());
                Assert.Equal(300, cp.iPixelCount);
                Assert.Equal(300.0, cp.dArea, 6);
                // The centroid is (20 + 49) / 2 = 34.5 in x and (30 + 39) / 2 = 34.5 in y.
                Assert.Equal(34.5, cp.dCentroid[0], 6);
                Assert.Equal(34.5, cp.dCentroid[1], 6);
                cp.yCountWhitePixels = 0;
                Assert.Equal(0, cp.DoIt());
                // With white counting off, the count is all other pixels: 30000 - 300.
                Assert.Equal(W * H - 300, cp.iPixelCount);
                cp.eMode = CountPixels.Mode.PIXCNTR_GRAYSCALE_STATS;
                // This rect covers columns 20..49 and rows 30..49. Its top 10 rows are box (255)
                // and its bottom 10 rows are 0.
                cp.tToolRect = Vision.Rect(34.5, 39.5, 30, 20);   // half of it is the box
                Assert.Equal(0, cp.DoIt());
                Assert.Equal(600, cp.iPixelCount);
                Assert.Equal(127.5, cp.dMean, 6);
                // Half the pixels are 0 and half are 255, so every pixel deviates by 127.5 and the
                // population standard deviation is 127.5.
                Assert.Equal(127.5, cp.dStdDev, 6);
                Assert.Equal(0, cp.iMinPixelVal);
                Assert.Equal(255, cp.iMaxPixelVal);
                cp.tToolRect = Vision.Rect(1000, 1000, 30, 20);
                // A rect wholly outside the image is refused, unlike the partly clipped rect in
                // the histogram test.
                Assert.Equal(-1, cp.DoIt());
                Assert.Equal(CountPixels.ResultFlags.PIXCNTR_RECT_OUT_BOUND, cp.iResultFlags);
                cp.Dispose();
            }
        }

        [Fact]
        public void CountRotPixels_StatisticsOfTheRotatedRect_AndItsEllipse()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                // This draws a ramp along both axes that wraps at 256, so the rotated rect sees
                // many distinct values.
                SetPixels(img, (x, y) => (x * 3 + y * 5) % 256);
                // The angle a is in radians for the reference loop, while Vision.Rect below takes
                // the same 30 in degrees.
                double cx = 100.3, cy = 75.2, w = 60, h = 30, a = 30 * Math.PI / 180;
                var inside = new List<int>();
                for (int y = 0; y < H; y++)
                    for (int x = 0; x < W; x++)
                    {
                        // This rotates the offset from the centre into the rect's own axes: s runs
                        // along the width and t along the height.
                        double s = (x - cx) * Math.Cos(a) + (y - cy) * Math.Sin(a), t = -(x - cx) * Math.Sin(a) + (y - cy) * Math.Cos(a);
                        // The bounds are half-open, matching the sampling the asserts expect the
                        // tool to use.
                        if (s >= -w / 2 && s < w / 2 && t >= -h / 2 && t < h / 2)
                            inside.Add((x * 3 + y * 5) % 256);
                    }
                CountRotPixels crp = new CountRotPixels(img.oCamImage);
                crp.tToolRect = Vision.Rect(cx, cy, w, h, 30);
                crp.eMode = CountRotPixels.Mode.PIXCNT_ROT_GRAYSCALE_STATS;
                // Display settings are set alongside. The statistics asserted below must come out
                // the same with them on.
                crp.eDisplayMode = DisplayMode.PERMANENT;
                crp.iShowStage = CountRotPixels.ShowOptions.SHOW_DIVISION_LINES;
                Assert.Equal(0, crp.DoIt());
                Assert.Equal(inside.Count, crp.iMaskPixelCount);
                Assert.Equal(inside.Sum(), crp.dPixelSum, 6);
                Assert.Equal(inside.Min(), crp.iMinPixelVal);
                Assert.Equal(inside.Max(), crp.iMaxPixelVal);
                Assert.Equal(inside.Average(), crp.dMean, 6);

                crp.eMode = CountRotPixels.Mode.PIXCNT_ROT_BINARY_STATS;
                crp.iEdgeThreshold = 128;
                crp.yCountWhitePixels = -1;
                Assert.Equal(0, crp.DoIt());
                // With white counting on and threshold 128, the binary count equals the reference
                // values at or above 128.
                Assert.Equal(inside.Count(v => v >= 128), crp.iBinaryCount);

                crp.yCircular = -1;
                Assert.Equal(0, crp.DoIt());
                // In circular mode the mask is the inscribed ellipse with semi-axes 30 and 15, so
                // its area is pi * 30 * 15 ≈ 1414. A 3 % tolerance allows for the pixel boundary.
                Assert.InRange(crp.iMaskPixelCount, 0.97 * Math.PI * 30 * 15, 1.03 * Math.PI * 30 * 15);
                crp.Dispose();
            }
        }

        [Fact]
        public void Histogram_CountsADrawnBox_AndOnlyThePixelsInTheImage()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                img.Fill(10);
                // This draws a box of 20 x 10 = 200 pixels at value 200.
                Vision.Box(img, 40, 40, 60, 50, 200);
                // The rect covers columns 30..69 and rows 30..59, which is 1200 pixels; 1000 of
                // them are background.
                Histogram hist = new Histogram(img.oCamImage, 7, Vision.Rect(49.5, 44.5, 40, 30));
                Assert.Equal(0, hist.DoIt());
                Assert.Equal(200, hist.plData[200]);
                Assert.Equal(1000, hist.plData[10]);
                Assert.Equal(1200, hist.plData.Sum());
                // This rect would cover columns -20..19 and rows -15..14, and only columns 0..19
                // by rows 0..14 lie in the image. That leaves 20 * 15 = 300 pixels, all of value
                // 10.
                hist.tToolRect = Vision.Rect(-0.5, 0, 40, 30);  // the left half lies outside
                Assert.Equal(0, hist.DoIt());
                // A clipped rect still returns 0, and the clipping is reported only through the
                // flag.
                Assert.Equal(Histogram.ResultFlags.HISTOGRAM_RECT_CLIPPED, hist.iResultFlags);
                Assert.Equal(300, hist.plData[10]);
                hist.Dispose();
            }
        }

        [Fact]
        public void Projection_ColumnAndRowMeans_ScaledByTheShift()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                SetPixels(img, (x, y) => x < 100 ? 10 : 50);
                // The rect covers columns 90..109 and rows 70..79: 20 column projections and 10
                // row projections.
                Projection proj = new Projection(img.oCamImage, Vision.Rect(99.5, 74.5, 20, 10), 0);
                // With a shift of -2 each mean is multiplied by 4 here: column mean 10 becomes 40
                // and 50 becomes 200.
                proj.iShift = -2;
                Assert.Equal(0, proj.DoIt());
                Assert.Equal(20, proj.iNumXData);
                Assert.Equal(10, proj.iNumYData);
                Assert.Equal(40, proj.pwXProjData[0]);
                Assert.Equal(200, proj.pwXProjData[19]);
                // Each row holds ten pixels of 10 and ten of 50, so its mean is 30, which becomes
                // 120.
                Assert.Equal(120, proj.pwYProjData[3]);
                Assert.Equal(200, proj.wXLevel);
                // The mean of the x data is (10 * 40 + 10 * 200) / 20 = 120.
                Assert.Equal(120.0, proj.dXProjMean, 6);
                proj.Dispose();
            }
        }

        [Fact]
        public void AutoGainOffset_StretchesTheUsedRange()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                // Each value in 50..149 fills two columns of 150 rows.
                SetPixels(img, (x, y) => 50 + x / 2);       // 50 .. 149, 300 pixels each
                AutoGainOffset ago = new AutoGainOffset(img.oCamImage, Whole(), 7, 100, 100, 0);
                ago.bAvoidLow = 10;
                ago.bAvoidHigh = 245;
                Assert.Equal(0, ago.DoIt());
                // The gain maps the used range 50..149 onto 10..245: 235 / 99.
                Assert.Equal(235.0 / 99, ago.dGain, 6);
                // The offset makes 50 land on 10. Then 149 lands on 10 + 235 = 245.
                Assert.Equal(10 - 235.0 / 99 * 50, ago.dOffset, 6);
                ago.Dispose();
            }
        }

        [Fact]
        public void Connectivity_CountsBlobsAndHoles_AndTheLargestChainCloses()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                img.Fill(0);
                // This box covers pixels 20..29 in both axes.
                Vision.Box(img, 20, 20, 30, 30, 220);          // 100 pixels
                // This box covers columns 100..129 and rows 60..79.
                Vision.Box(img, 100, 60, 130, 80, 220);        // 600 pixels with a 10 x 5 hole
                // This carves a hole over columns 110..119 and rows 65..69 inside the second box.
                Vision.Box(img, 110, 65, 120, 70, 0);
                Vision.Box(img, 170, 130, 172, 131, 220);      // a 2-pixel speck, below lMinArea
                Connectivity conn = new Connectivity(img.oCamImage, Whole(), 5, 1000, 5000, 10000);
                conn.yGrayscaleInput = -1;
                Assert.Equal(0, conn.DoIt());
                // The total counts the two boxes and the hole. The speck is counted separately as
                // discarded.
                Assert.Equal(3, conn.iNumTotalBlobs);
                Assert.Equal(2, conn.iNumTopLevelBlobs);
                Assert.Equal(1, conn.yBlobDiscarded);

                var areas = new List<double>();
                double maxArea = 0, bx = 0, by = 0;
                // Iteration starts at the first blob and steps with NEXT until a call returns
                // non-zero. Each feature query reads the blob currently selected.
                for (int rc = conn.FindConnectivityBlob(Connectivity.Relation.CONN_FIRST_BLOB); rc == 0;
                     rc = conn.FindConnectivityBlob(Connectivity.Relation.CONN_NEXT_BLOB))
                {
                    double area = conn.GetConnectivityDoubleFeature(Connectivity.Feature.CONN_BLOB_AREA);
                    areas.Add(area);
                    if (area > maxArea)
                    {
                        maxArea = area;
                        bx = conn.GetConnectivityDoubleFeature(Connectivity.Feature.CONN_X_CENTROID);
                        by = conn.GetConnectivityDoubleFeature(Connectivity.Feature.CONN_Y_CENTROID);
                    }
                }
                // The large box reports 600 - 50 = 550, so its area excludes the hole.
                Assert.Equal(new[] { 100.0, 550, 50 }, areas);
                // The box's columns 100..129 and the hole's columns 110..119 both centre on 114.5,
                // so removing the hole leaves x unchanged.
                Assert.Equal(114.5, bx, 6);                    // the hole is symmetric about x
                // The hole's rows 65..69 lie above the box's middle row 69.5, so removing them
                // pushes the centroid down.
                Assert.True(by > 69.5);                        // and sits above the box's middle row

                // Selecting by location makes the hole the current blob. The queries that follow
                // depend on this order.
                Assert.Equal(0, conn.FindConnectivityBlobAtLoc(114, 67));
                Assert.Equal(0, conn.GetConnectivityLongFeature(Connectivity.Feature.CONN_COLOR));
                // Moving to the parent reselects the large box, which owns exactly one hole.
                Assert.Equal(0, conn.FindConnectivityBlob(Connectivity.Relation.CONN_PARENT_BLOB));
                Assert.Equal(1, conn.GetConnectivityLongFeature(Connectivity.Feature.CONN_HOLE_COUNT));

                byte[] border = new byte[W];
                int[] range = new int[2];
                // The large box's right side spans rows 60..79, which is 20 rows, and the range
                // array receives the first and last of them.
                Assert.Equal(20, conn.GetConnectivityBlobImageBorder(Connectivity.WhichSide.CONN_IMAGE_RIGHT, border, range));
                Assert.Equal(new[] { 60, 79 }, range);
                Connectivity.ChainDirections[] chain = new Connectivity.ChainDirections[1000];
                double[] start = new double[2];
                // This follows the currently selected blob, which is the large box since the
                // parent step.
                int n = conn.GetConnectivityBorderChain(chain, start);
                Assert.Equal(2 * (30 + 20), n);                // the outer boundary only
                // The chain starts at the box's top-left corner, half a pixel off the centres of
                // pixel (100, 60).
                Assert.Equal(new[] { 99.5, 59.5 }, start);
                double px = start[0], py = start[1];
                // Summing one unit step per chain code must lead back to the start, which shows
                // the chain is closed.
                for (int i = 0; i < n; i++)
                {
                    px += chain[i] == Connectivity.ChainDirections.CHAIN_MOVE_R ? 1 : chain[i] == Connectivity.ChainDirections.CHAIN_MOVE_L ? -1 : 0;
                    py += chain[i] == Connectivity.ChainDirections.CHAIN_MOVE_D ? 1 : chain[i] == Connectivity.ChainDirections.CHAIN_MOVE_U ? -1 : 0;
                }
                Assert.Equal(start, new[] { px, py });
                conn.Dispose();
            }
        }

        [Fact]
        public void Correlation_FindsTheTemplateAtAShiftedPlace_In2DAnd1D()
        {
            using (CamImage a = Vision.Grey(W, H))
            using (CamImage b = Vision.Grey(W, H))
            {
                // The offset of 400 keeps Texture's arguments positive.
                SetPixels(a, (x, y) => Texture(x + 400, y + 400));
                // Here b(x, y) equals a(x - 17, y - 11), so content at p in a appears at p + (17,
                // 11) in b.
                SetPixels(b, (x, y) => Texture(x - 17 + 400, y - 11 + 400));   // a moved by (17, 11)

                // This template is the 30 x 30 patch centred at (60, 50) in a.
                CTemplate2D tpl = new CTemplate2D(a.oCamImage, Vision.Rect(60, 50, 30, 30), 3, 0);
                Assert.Equal(CTemplate2D.ResultFlags.OK, tpl.iResultFlags);
                Correlate2D corr = new Correlate2D(b.oCamImage, Whole(), new[] { tpl });
                Assert.Equal(0, corr.DoIt());
                Assert.Equal(1, corr.iNumResultPoints);
                Assert.InRange(corr.ptCPoint[0].dLoc[0], 76.7, 77.3);    // (60, 50) + (17, 11), to the sub-pixel step
                Assert.InRange(corr.ptCPoint[0].dLoc[1], 60.7, 61.3);
                Assert.True(corr.ptCPoint[0].dScore > 0.99);
                // Both images use the same texture values, so the fitted gain is 1.
                Assert.Equal(1.0, corr.ptCPoint[0].dImageGain, 3);

                CTemplate1D tpl1 = new CTemplate1D(a.oCamImage, Vision.Rect(60, 50, 40, 1), 3, 0);
                // The search runs along row 61 across the full width, so the match keeps y = 61
                // exactly.
                Correlate1D corr1 = new Correlate1D(b.oCamImage, Vision.Rect(99.5, 61, 200, 1), new[] { tpl1 });
                Assert.Equal(0, corr1.DoIt());
                Assert.InRange(corr1.ptCPoint[0].dLoc[0], 76.7, 77.3);
                Assert.Equal(61, corr1.ptCPoint[0].dLoc[1], 6);
                corr.Dispose();
                corr1.Dispose();
                tpl.Dispose();
                tpl1.Dispose();
            }
        }

        [Fact]
        public void Correlation_UniformTemplate_IsRefused()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                img.Fill(90);
                CTemplate2D tpl = new CTemplate2D(img.oCamImage, Vision.Rect(60, 50, 30, 30), 3, 0);
                // A uniform patch is flagged as soon as the template is built, before any
                // correlation.
                Assert.Equal(CTemplate2D.ResultFlags.CTEMPLATE_UNIFORM_TEMPLATE, tpl.iResultFlags);
                Correlate2D corr = new Correlate2D(img.oCamImage, Whole(), new[] { tpl });
                // The correlator refuses a flagged template rather than search with it.
                Assert.Equal(-1, corr.DoIt());
                Assert.Equal(Correlate2D.ResultFlags.CORRELATE_INVALID_TEMPLATE, corr.iResultFlags);
                corr.Dispose();
                tpl.Dispose();
            }
        }

        [Fact]
        public void ClearGrip_CountsEdgesUnderThePlacedFootprint()
        {
            using (CamImage img = Vision.Grey(W, H))
            {
                SetPixels(img, (x, y) => x < 100 ? 0 : 100);
                // The mask rows are 640 bytes wide, and index y * 640 + x follows that stride.
                byte[] mask = new byte[640 * 150];
                for (int y = 60; y < 90; y++)
                    for (int x = 310; x < 330; x++)
                        mask[y * 640 + x] = 255;                // a 20 x 30 finger, its reference at its middle
                ClearGrip grip = new ClearGrip(img.oCamImage, mask, 75, 74.5);
                // The starting centre 319.5 is the middle of the finger's columns 310..329.
                Assert.Equal(319.5, grip.dCenterX);
                grip.dCenterX = 99.5;
                grip.dCenterY = 74.5;
                grip.iEdgeThreshold = 20;
                Assert.Equal(0, grip.DoIt());
                Assert.Equal(600, grip.iArea);
                // The finger covers columns 90..109 over rows 60..89. Columns 99 and 100 straddle
                // the step, giving 2 * 30 edge pixels.
                Assert.Equal(60, grip.iEdgeCount);              // columns 99 and 100 under 30 rows
                grip.dAngle = 90;                               // now 30 wide and 20 high
                Assert.Equal(0, grip.DoIt());
                // Turned by 90 degrees, the footprint has only 20 rows, so 2 * 20 edge pixels.
                Assert.Equal(40, grip.iEdgeCount);
                grip.dCenterX = 40;
                Assert.Equal(0, grip.DoIt());
                Assert.Equal(600, grip.iArea);
                // At x = 40 the footprint lies wholly in the flat dark half: its area is unchanged
                // but it meets no edges.
                Assert.Equal(0, grip.iEdgeCount);
                grip.Dispose();

                // An all-zero mask gives the footprint no pixels, and DoIt refuses it.
                ClearGrip empty = new ClearGrip(img.oCamImage, new byte[640 * 10], 5, 5);
                Assert.Equal(-1, empty.DoIt());
                Assert.Equal(ClearGrip.ResultFlags.CLEARGRIP_EMPTY_MASK, empty.iResultFlags);
                empty.Dispose();
            }
        }

        [Fact]
        public void Tools_OnAnInvalidImage_SetTheirInvalidImageFlag()
        {
            // This handle was not obtained from Vision.Grey, so no image stands behind it.
            const long bogus = 0x12345678;
            Threshold thr = new Threshold(bogus, 7, 0, 255, Whole(), bogus, 7, 0);
            Assert.Equal(-1, thr.DoIt());
            Assert.Equal(Threshold.ResultFlags.THRESHOLD_INVALID_CAM_IMAGE, thr.iResultFlags);
            thr.Dispose();
            Connectivity conn = new Connectivity(bogus, Whole(), 1, 10, 10, 10);
            Assert.Equal(-1, conn.DoIt());
            // Connectivity reports a bad handle through its general parameter flag.
            Assert.Equal(Connectivity.ResultFlags.CONN_INVALID_PARAMETER, conn.iResultFlags);
            conn.Dispose();
            CTemplate2D tpl = new CTemplate2D(bogus, Whole(), 3, 0);
            // The template checks the image as it is built, so the flag is set without any DoIt
            // call.
            Assert.Equal(CTemplate2D.ResultFlags.CTEMPLATE_INVALID_CAM_IMAGE, tpl.iResultFlags);
            tpl.Dispose();
        }
    }
}
