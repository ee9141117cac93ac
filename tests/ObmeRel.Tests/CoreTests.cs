/*
 * Tests the vision core: acquisition, camera and environment settings, pixel-to-mm calibration and
 * its file form, image files, rect and point I/O, auto threshold, display, geometry, line fitting
 * and robot-vision calibration. Most tests build an image from the Vision helpers, change one
 * setting or input, and check the numeric result and the result flag. Tests that change settings
 * on the shared Vision.Env or on an image's camera info set them back afterwards, so later tests
 * see the same state. Images are disposed at the end of each test.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace ObmeRel.Tests
{
    /// <summary>
    /// The environment, the cameras, images, calibration, files, display and the managed helpers the jobs rest on.
    /// </summary>
    public class CoreTests
    {
        /// <summary>
        /// Samples one pixel in every 8 along both axes, so a 640 x 480 frame gives 80 x 60 = 4800
        /// reads. The sum is only used to tell two frames apart, not to check any pixel value.
        /// </summary>
        private static int Checksum(CamImage img, int width, int height)
        {
            int sum = 0;
            for (int y = 0; y < height; y += 8)
                for (int x = 0; x < width; x += 8)
                    sum += img.ReadPoint(x, y);
            return sum;
        }

        /// <summary>
        /// Builds a Calibrate with one point pair per row of pixels, then copies both arrays into
        /// it in row-major order. Array.Copy on a two-dimensional array copies it as one flat run,
        /// so dImagePts and dWorldPts must hold at least as many elements as the given arrays. The
        /// caller still has to call DoIt.
        /// </summary>
        private static Calibrate Points(CamImage img, double[,] pixels, double[,] world)
        {
            Calibrate cal = new Calibrate(img.oCamImage, pixels.GetLength(0));
            Array.Copy(pixels, cal.dImagePts, pixels.Length);
            Array.Copy(world, cal.dWorldPts, world.Length);
            return cal;
        }

        /// <summary>
        /// Four corners give an exact fit, so RMS is near zero. Pixel (140, 380) becomes mm ((140 -
        /// 100) * 0.5, (400 - 380) * 0.5) = (20, 10). The y scale is negative because mm y grows as
        /// the pixel row shrinks.
        /// </summary>
        [Fact]
        public void PixelAndMMConversionsFollowTheCalibration()
        {
            CamImage img = Vision.Grey();
            // 0.5 mm per pixel, mm y running up from pixel row 400, mm x from pixel column 100
            Calibrate cal = Points(img, new double[,] { { 100, 400 }, { 300, 400 }, { 300, 200 }, { 100, 200 } },
                                        new double[,] { { 0, 0 }, { 100, 0 }, { 100, 100 }, { 0, 100 } });
            Assert.Equal(0, cal.DoIt());
            Assert.True(cal.RMS < 1e-9);
            double[] mm = new double[2], px = new double[2], scale = new double[2];
            img.PixelToMM(new double[] { 140, 380 }, mm);
            Assert.Equal(20.0, mm[0], 9);
            Assert.Equal(10.0, mm[1], 9);
            img.MMToPixel(mm, px);
            Assert.Equal(380.0, px[1], 9);
            img.PixelPerMM(mm, scale);
            Assert.Equal(2.0, scale[0], 9);
            Assert.Equal(-2.0, scale[1], 9);
            img.MMPerPixel(px, scale);
            Assert.Equal(0.5, scale[0], 9);

            // A tool rect of 10 x 20 mm centred at (20, 10) mm covers 20 x 40 pixels centred at
            // (140, 380). Its corner is therefore at (140 - 10, 380 - 20) = (130, 360). Going
            // back, pixels 130..149 have their centre at 139.5, which is (139.5 - 100) * 0.5 =
            // 19.75 mm, not 20.
            vbVsToolRect tool = Vision.Rect(20, 10, 10, 20);
            vbVsImRect im = new vbVsImRect();
            Assert.Equal(0, img.ConvertRect(CamImage.ConvType.VSRECT_TO_IMRECT, ref tool, ref im));
            Assert.Equal(new[] { 130, 360, 20, 40 }, new[] { im.iX, im.iY, im.iWidth, im.iHeight });
            vbVsToolRect back = new vbVsToolRect();
            Assert.Equal(0, img.ConvertRect(CamImage.ConvType.IMRECT_TO_VSRECT, ref back, ref im));
            Assert.Equal(19.75, back.dCenter[0], 9);   // the centre of pixels 130..149
            Assert.Equal(10.0, back.dWidth, 9);
            Assert.Equal(20.0, back.dHeight, 9);

            // A Calibrate with zero points resets the image to the identity mapping, so mm equal
            // pixels and 140 maps to 140.
            Assert.Equal(0, new Calibrate(img.oCamImage, 0).DoIt());
            img.PixelToMM(new double[] { 140, 380 }, mm);
            Assert.Equal(140.0, mm[0], 9);
            img.Dispose();
        }

        [Fact]
        public void AcquiresGiveNewFramesMadeFromTheCameraSettings()
        {
            CamImage img = Vision.Color();
            // Two full acquires must differ in their sampled sum, which shows each acquire
            // delivers a fresh frame rather than the previous one.
            Assert.True(img.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE) >= 0);
            int first = Checksum(img, 640, 480);
            Assert.True(img.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE) >= 0);
            Assert.NotEqual(first, Checksum(img, 640, 480));

            CamImage.CamImageInfo info = new CamImage.CamImageInfo(img.oCamImage);
            info.Inq();
            // With red gain 0 the red plane reads 0 while green still reads a value. Red gain is
            // set back to 1 afterwards so later acquires on this camera are not left without red.
            info.dGainRed = 0;
            info.dGainGreen = 1;
            Assert.Equal(0, info.Set());
            img.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE);
            Assert.Equal(0, img.ReadColorPoint(img.oRedImage, 600, 20));
            Assert.True(img.ReadColorPoint(img.oGreenImage, 600, 20) > 0);
            info.dGainRed = 1;
            info.Set();

            VisionEnviron.EnvironInfo env = new VisionEnviron.EnvironInfo(Vision.Env.oVisionEnv);
            env.Inq();
            int before = img.ReadPoint(600, 20);
            // Property 0 of DirectShow camera 0 is raised by 40. The next frame must be at least
            // 30 brighter at the sampled pixel, and the property is lowered again because
            // Vision.Env is shared by every test.
            env.DirectShowCameras[0].tProperties[0].lCurrentValue += 40;    // brightness
            Assert.Equal(0, env.Set());
            img.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE);
            Assert.True(img.ReadPoint(600, 20) > before + 30);
            env.DirectShowCameras[0].tProperties[0].lCurrentValue -= 40;
            env.Set();
            img.Dispose();
        }

        [Fact]
        public void AcquireRulesAndTheirErrors()
        {
            CamImage img = Vision.Grey(320, 240);
            // Waiting on frame 1 before any acquire fails and sets ACQUIRE_NEVER_ACQUIRED. A
            // no-wait acquire returns the frame number n; waiting on n succeeds, but waiting on n
            // + 1, which was never requested, fails.
            Assert.NotEqual(0, img.WaitAcquire(1, CamImage.Wait.ACQUIRE_WAIT_COMPLETE));
            Assert.Equal(CamImage.ResultFlags.ACQUIRE_NEVER_ACQUIRED, img.iResultFlags);
            int n = img.Acquire(CamImage.Wait.ACQUIRE_NOWAIT);
            Assert.Equal(0, img.WaitAcquire(n, CamImage.Wait.ACQUIRE_WAIT_COMPLETE));
            Assert.NotEqual(0, img.WaitAcquire(n + 1, CamImage.Wait.ACQUIRE_WAIT_COMPLETE));
            // 9 is not a member of the Wait enum, so Acquire returns a negative value and
            // ErrorString names the invalid wait.
            Assert.True(img.Acquire((CamImage.Wait)9) < 0);
            Assert.Contains("ACQUIRE_INVALID_WAIT", img.ErrorString());

            CamImage.CamImageInfo info = new CamImage.CamImageInfo(img.oCamImage);
            info.Inq();
            info.sPhysCamNum = 5;                                           // no such camera
            info.Set();
            Assert.True(img.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE) < 0);
            Assert.Contains("ACQUIRE_NO_CAMERA", img.ErrorString());

            // Stopping live acquisition (argument 0) when none is running fails with
            // ACQUIRE_STOP_LIVE_FAILED.
            Assert.NotEqual(0, img.LiveAcquire(0));                         // nothing to stop
            Assert.Equal(CamImage.ResultFlags.ACQUIRE_STOP_LIVE_FAILED, img.iResultFlags);
            img.Dispose();
        }

        [Fact]
        public void EnvironmentRefusesAPropertyOutOfRange()
        {
            // Sets exposure (property 10 of camera 1) one above its lMax. Set must refuse the
            // change, and a fresh Inq shows the old value, so a refused Set leaves the stored
            // property untouched.
            VisionEnviron.EnvironInfo env = new VisionEnviron.EnvironInfo(Vision.Env.oVisionEnv);
            env.Inq();
            int exposure = env.DirectShowCameras[1].tProperties[10].lCurrentValue;
            env.DirectShowCameras[1].tProperties[10].lCurrentValue = env.DirectShowCameras[1].tProperties[10].lMax + 1;
            Assert.NotEqual(0, env.Set());
            env.Inq();
            Assert.Equal(exposure, env.DirectShowCameras[1].tProperties[10].lCurrentValue);
        }

        [Fact]
        public void SquaresCalibrationRecoversTheSheetScale()
        {
            // Draws an 8 x 6 grid of dark (20) squares on a light (220) ground. Each square is 40
            // pixels wide and the squares repeat every 70 pixels. Threshold 120 lies between the
            // two levels. A 10 mm square over 40 pixels and a 17.5 mm pitch over 70 pixels both
            // give 0.25 mm per pixel. The 48 corners used equal 8 x 6. Abs allows either axis
            // sign.
            CamImage img = Vision.Grey();
            img.Fill(220);
            for (int i = 0; i < 8; i++)
                for (int j = 0; j < 6; j++)
                    Vision.Box(img, 40 + 70 * i, 30 + 70 * j, 80 + 70 * i, 70 + 70 * j, 20);
            TargetCalibrate target = new TargetCalibrate(img.oCamImage);
            target.tToolRect = Vision.Rect(319.5, 239.5, 640, 480);
            target.iThreshold = 120;
            target.dSquareSize = 10;
            target.dSquareSpacing = 17.5;                                   // 70 pixels -> 0.25 mm per pixel
            Assert.Equal(0, target.SquaresCalibrate());
            Assert.Equal(48, target.NumCornersUsed);
            Assert.True(target.RMS < 0.01);
            double[] scale = new double[2];
            img.MMPerPixel(new double[] { 300, 200 }, scale);
            Assert.Equal(0.25, Math.Abs(scale[0]), 6);
            Assert.Equal(0.25, Math.Abs(scale[1]), 6);

            // An image with no dark squares yields no blobs, so SquaresCalibrate fails with
            // TCALIB_NO_BLOB_FOUND.
            img.Fill(220);
            Assert.NotEqual(0, target.SquaresCalibrate());
            Assert.Equal(TargetCalibrate.ResultFlags.TCALIB_NO_BLOB_FOUND, target.iResultFlags);
            img.Dispose();
        }

        [Fact]
        public void CalibrationFilesRoundTripAndReportBadFiles()
        {
            // The left edge spans 100 mm over the rows and the right edge spans 160 mm, so mm per
            // pixel in y on the right is about 1.6 times the left. The test only demands more than
            // 1.3 times.
            CamImage img = Vision.Grey();
            // a tilted view: the far (right) side shows more mm per pixel
            Assert.Equal(0, Points(img, new double[,] { { 0, 0 }, { 639, 0 }, { 639, 479 }, { 0, 479 } },
                                        new double[,] { { 0, 0 }, { 200, -30 }, { 200, 130 }, { 0, 100 } }).DoIt());
            double[] left = new double[2], right = new double[2];
            img.MMPerPixel(new double[] { 0, 240 }, left);
            img.MMPerPixel(new double[] { 639, 240 }, right);
            Assert.True(right[1] > left[1] * 1.3);

            string file = Path.Combine(Path.GetTempPath(), "vs-core-test.dat");
            CalibLoadStore store = new CalibLoadStore();
            Assert.Equal(0, store.SaveCalib(img.oCamImage, file));
            // Resets the image to identity between save and load, so matching values after
            // LoadCalib can only come from the file.
            new Calibrate(img.oCamImage, 0).DoIt();
            Assert.Equal(0, store.LoadCalib(img.oCamImage, file));
            double[] again = new double[2];
            img.MMPerPixel(new double[] { 639, 240 }, again);
            Assert.Equal(right[1], again[1], 9);

            // A missing file gives LOAD_CALIB_INVALID_FILENAME. A file that exists but holds text
            // gives LOAD_CALIB_INVALID_FILE_TYPE instead.
            Assert.NotEqual(0, store.LoadCalib(img.oCamImage, file + ".missing"));
            Assert.Equal(CalibLoadStore.CalibLoadStoreResults.LOAD_CALIB_INVALID_FILENAME, store.iResultFlags);
            File.WriteAllText(file, "not a calibration");
            Assert.NotEqual(0, store.LoadCalib(img.oCamImage, file));
            Assert.Contains("LOAD_CALIB_INVALID_FILE_TYPE", store.ErrorString());
            img.Dispose();
        }

        [Fact]
        public void ImageFilesRoundTripThroughTheColourPlanes()
        {
            CamImage img = Vision.Color(64, 48);
            CamImage back = Vision.Color(64, 48);
            // Row 10 gets a red ramp 0, 4, ..., 252 and a falling blue ramp 255 down to 3. Both
            // stay inside a byte for 64 columns, so any channel swap or loss shows up on reload.
            for (int x = 0; x < 64; x++)
            {
                img.WriteColorPoint(img.oRedImage, x, 10, 4 * x);
                img.WriteColorPoint(img.oBlueImage, x, 10, 255 - 4 * x);
            }
            LoadStoreImage io = new LoadStoreImage();
            io.pcFileName = Path.Combine(Path.GetTempPath(), "vs-core-test.bmp");
            io.eFileType = LoadStoreImage.FileType.FFORMAT_BMP;
            Assert.Equal(0, io.SaveImageData(img.oCamImage));
            Assert.Equal(0, io.LoadImageData(back.oCamImage));
            Assert.Equal(24, io.cBitsPerPixel);
            // Every seventh column is checked, which covers both ends of the ramps without reading
            // every pixel.
            for (int x = 0; x < 64; x += 7)
            {
                Assert.Equal(4 * x, back.ReadColorPoint(back.oRedImage, x, 10));
                Assert.Equal(255 - 4 * x, back.ReadColorPoint(back.oBlueImage, x, 10));
            }

            // Saving in FFORMAT_RAW is refused with FILE_IO_INVALID_FILE_TYPE. Loading from a path
            // that does not exist gives FILE_IO_INVALID_FILENAME.
            io.eFileType = LoadStoreImage.FileType.FFORMAT_RAW;
            Assert.NotEqual(0, io.SaveImageData(img.oCamImage));
            Assert.Equal(LoadStoreImage.FileIOResults.FILE_IO_INVALID_FILE_TYPE, io.iResultFlags);
            io.pcFileName += ".missing";
            Assert.NotEqual(0, io.LoadImageData(back.oCamImage));
            Assert.Equal(LoadStoreImage.FileIOResults.FILE_IO_INVALID_FILENAME, io.iResultFlags);
            img.Dispose();
            back.Dispose();
        }

        [Fact]
        public void RectsAndPointsReadWriteAndDraw()
        {
            CamImage img = Vision.Grey(100, 100);
            img.Fill(10);
            // Box covers columns and rows 20..21 only. With a 10 x 10 rect centred at 24.5 (pixels
            // 20..29) and depth 2, each output byte is the mean of a 2 x 2 block. This gives 5 x 5
            // = 25 bytes: the first is 90 and the next (pixels 22..23) is 10.
            Vision.Box(img, 20, 20, 22, 22, 90);
            byte[] half = new byte[25];
            Assert.Equal(0, img.ReadRect(Vision.Rect(24.5, 24.5, 10, 10), 2, ref half));   // depth 2: 2 x 2 means
            Assert.Equal(90, half[0]);
            Assert.Equal(10, half[1]);
            byte[] small = new byte[3];
            // A 3-byte buffer cannot hold the 25 results, so ReadRect returns non-zero.
            Assert.NotEqual(0, img.ReadRect(Vision.Rect(24.5, 24.5, 10, 10), 1, ref small));
            // The 4 x 4 rect centred at 1.5 covers pixels 0..3 and is filled row by row. Pixel (1,
            // 1) is therefore index 1 * 4 + 1 = 5, which holds the value 6.
            Assert.Equal(0, img.WriteRect(Vision.Rect(1.5, 1.5, 4, 4), new byte[16] { 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16 }));
            Assert.Equal(6, img.ReadPoint(1, 1));
            // After drawing, the rect reads 200 and the earlier write at (1, 1) reads 5, so the
            // call also repaints the rest of the image with 5. Column 100 lies outside a 100-wide
            // image, so ReadPoint returns -1.
            Assert.Equal(0, img.DrawRectangle(Vision.Rect(50, 50, 10, 10), 200, 5, -1, 0));
            Assert.Equal(200, img.ReadPoint(50, 50));
            Assert.Equal(5, img.ReadPoint(1, 1));                                          // background erased
            Assert.Equal(-1, img.ReadPoint(100, 0));
            img.Dispose();
        }

        [Fact]
        public void AutoThresholdSplitsTwoLevels()
        {
            // The left half is 50 and the right half is 200. DoIt returns 3 values: a split level
            // between the two, then the two levels themselves. A 4 x 4 tool rect is refused with
            // AUTOTHRESHOLD_TOOL_TOO_SMALL.
            CamImage img = Vision.Grey(200, 100);
            img.Fill(50);
            Vision.Box(img, 100, 0, 200, 100, 200);
            CamImage.AutoThreshold auto = new CamImage.AutoThreshold();
            auto.oCamImage = img.oCamImage;
            auto.tToolRect = Vision.Rect(99.5, 49.5, 200, 100);
            Assert.Equal(3, auto.DoIt());
            Assert.InRange(auto.iThresholds[0], 51, 200);
            Assert.Equal(new[] { 50, 200 }, new[] { auto.iThresholds[1], auto.iThresholds[2] });
            auto.tToolRect = Vision.Rect(10, 10, 4, 4);
            Assert.True(auto.DoIt() <= 0);
            Assert.Equal(CamImage.AutoThreshold.ResultFlags.AUTOTHRESHOLD_TOOL_TOO_SMALL, auto.iResultFlags);
            img.Dispose();
        }

        [Fact]
        public void DisplayDrawsTheImageAndItsGraphicsIntoTheControl()
        {
            CamImage img = Vision.Grey(64, 48);
            // Vision.Env has no display connected, so Display returns -1.
            Assert.Equal(-1, Vision.Env.Display(img.oCamImage, -1, -1));                  // not connected yet
            using (Panel panel = new Panel { Width = 64, Height = 48 })
            using (Bitmap shown = new Bitmap(64, 48))
            {
                // A separate environment is used so the display connection does not stay on the
                // shared Vision.Env. The edge locator runs along row 20 from x 5 for 50 pixels, so
                // its green line passes through (30, 20) while (30, 40) shows the plain image
                // value 77.
                VisionEnviron env = new VisionEnviron(VisionEnviron.AcquireHardware.ACQUIRE_DIRECT_SHOW, "");
                CamImage own = new CamImage(env.oVisionEnv, 0, 0, 64, 48, CamImage.ImageBufType.SINGLE_BUFFER, CamImage.ImagePixelSize.BUFFER_HOST_BYTE, -1);
                own.Fill(77);
                EdgeLocator locator = new EdgeLocator(own.oCamImage, 10, 2);
                locator.dStart[0] = 5;
                locator.dStart[1] = 20;
                locator.dLength = 50;
                locator.eDisplayMode = DisplayMode.Green;
                locator.LocateEdges();
                Assert.Equal(0, env.ConnectDisplay(panel.Handle.ToInt64(), own.oCamImage, 64, 48));
                Assert.Equal(0, env.Display(own.oCamImage, -1, -1));
                panel.DrawToBitmap(shown, new Rectangle(0, 0, 64, 48));
                Assert.Equal(Color.FromArgb(77, 77, 77).ToArgb(), shown.GetPixel(30, 40).ToArgb());
                Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb(), shown.GetPixel(30, 20).ToArgb());   // the locator's line
                // With 0 as the second argument the locator's line is not drawn, and (30, 20)
                // shows the image value again.
                env.Display(own.oCamImage, 0, -1);
                panel.DrawToBitmap(shown, new Rectangle(0, 0, 64, 48));
                Assert.Equal(Color.FromArgb(77, 77, 77).ToArgb(), shown.GetPixel(30, 20).ToArgb());
                locator.Dispose();
                env.Dispose();
            }
            img.Dispose();
        }

        [Fact]
        public void GeometryIntersectionsAndTheirDegenerateCases()
        {
            Geometry geom = new Geometry();
            double[] point = new double[2];
            double[,] two = new double[2, 2];
            // The diagonals (0,0)-(2,2) and (0,4)-(4,0) meet at (2, 2), and the call returns 1.
            // Two lines of slope 1 never meet, so it returns 0.
            Assert.Equal(1, geom.LineLineIntersect(new double[,] { { 0, 0 }, { 2, 2 } }, new double[,] { { 0, 4 }, { 4, 0 } }, point));
            Assert.Equal(new[] { 2.0, 2.0 }, point);
            Assert.Equal(0, geom.LineLineIntersect(new double[,] { { 0, 0 }, { 1, 1 } }, new double[,] { { 0, 1 }, { 1, 2 } }, point));
            // The foot of the perpendicular from (0, 5) to the x axis is (0, 0).
            Assert.Equal(0, geom.PointLine(new double[] { 0, 5 }, new double[,] { { 0, 0 }, { 10, 0 } }, point));
            Assert.Equal(new[] { 0.0, 0.0 }, point);
            // Circles of radius 5 centred 8 apart meet at x = 4, y = ±3 (a 3-4-5 triangle). Abs
            // accepts either order of the two points.
            Assert.Equal(2, geom.CircleCircleIntersect(new double[] { 0, 0 }, 5, new double[] { 8, 0 }, 5, two));
            Assert.Equal(4.0, two[0, 0], 9);
            Assert.Equal(3.0, Math.Abs(two[0, 1]), 9);
            Assert.Equal(0, geom.CircleCircleIntersect(new double[] { 0, 0 }, 1, new double[] { 8, 0 }, 1, two));
            Assert.Equal(0, geom.LineCircleIntersect(new double[,] { { 0, 5 }, { 1, 5 } }, new double[] { 0, 0 }, 1, two));
            // The point equidistant from (0,0), (2,0) and (0,2) is (1, 1). Three points on one
            // line have no such point, so the call returns -1.
            Assert.Equal(0, geom.EquiDistTo3Points(new double[] { 0, 0 }, new double[] { 2, 0 }, new double[] { 0, 2 }, point));
            Assert.Equal(new[] { 1.0, 1.0 }, point);
            Assert.Equal(-1, geom.EquiDistTo3Points(new double[] { 0, 0 }, new double[] { 1, 1 }, new double[] { 2, 2 }, point));
            // The arguments are the sum 15, the sum of squares 55 and the count 5 of 1..5. The
            // mean is 3, and (55 - 5 * 9) / (5 - 1) = 2.5, so the result is the sample deviation
            // sqrt(2.5).
            Assert.Equal(Math.Sqrt(2.5), geom.StandardDeviation(15, 55, 5), 9);      // 1, 2, 3, 4, 5
        }

        [Fact]
        public void LeastSquaresFitsALineNearTheNominalAngle()
        {
            // The points follow slope -0.5 with ±0.1 alternating noise. atan(-0.5) is -26.57
            // degrees, and nominal 150 selects the direction 180 - 26.57 = 153.43. The found point
            // lies at x 5, the middle of 0..10. A 0.1 offset measured across the slope is about
            // 0.089, inside the allowed deviation range. A single point cannot define a line, so
            // Fit returns -1.
            LinearLeastSquares fit = new LinearLeastSquares(20);
            fit.lNumPoints = 11;
            for (int i = 0; i <= 10; i++)
            {
                fit.dPoints[i, 0] = i;
                fit.dPoints[i, 1] = 3 - 0.5 * i + ((i % 2 == 0) ? 0.1 : -0.1);
            }
            fit.dNominalAngle = 150;
            Assert.Equal(0, fit.Fit());
            Assert.Equal(180 - Math.Atan(0.5) * 180 / Math.PI, fit.dFoundAngle, 1);
            Assert.Equal(5.0, fit.dFoundPoint[0], 9);
            Assert.InRange(fit.dFoundMaxDev, 0.08, 0.1);
            fit.lNumPoints = 1;
            Assert.Equal(-1, fit.Fit());
        }

        [Fact]
        public void RobotVisionCalibrationRecoversAKnownTransform()
        {
            // Robot x = 100 - y and robot y = 50 + x is a 90 degree turn plus an offset. Point 4
            // is raised to z 7 while the others are at 2, so the planar fit is exact (RmsA near 0)
            // but the full RMS is not. Vision (4, 6) maps to (100 - 6, 50 + 4) = (94, 54) with a
            // 90 degree angle. An all-zero matrix is refused with -1, and so is a calibration with
            // only 3 points.
            RobotVisionCalib calib = new RobotVisionCalib(0, 5);
            double[,] vision = { { 0, 0 }, { 10, 0 }, { 10, 10 }, { 0, 10 }, { 5, 3 } };
            for (int i = 0; i < 5; i++)
            {
                double x = vision[i, 0], y = vision[i, 1];
                calib.dImagePts[i, 0] = x;
                calib.dImagePts[i, 1] = y;
                calib.dRobotPts[i, 0] = 100 - y;                                 // turned a quarter and moved
                calib.dRobotPts[i, 1] = 50 + x;
                calib.dRobotPts[i, 2] = (i == 4) ? 7 : 2;                          // not all in one plane
            }
            Assert.Equal(0, calib.DoIt());
            Assert.True(calib.RmsA < 1e-6, "RmsA " + calib.RmsA);
            Assert.True(calib.RMS > 0.5 && calib.RMS < 3, "RMS " + calib.RMS);      // the raised point does not fit the plane
            double[] robot = new double[3], angles = new double[3];
            Assert.Equal(0, calib.TransLoc(calib.VisionToRobotTrans, new double[] { 4, 6, 0 }, new double[] { 0, 0, 0 }, robot, angles));
            Assert.Equal(94.0, robot[0], 6);
            Assert.Equal(54.0, robot[1], 6);
            Assert.Equal(90.0, angles[0], 6);
            Assert.Equal(-1, calib.TransLoc(new double[4, 4], robot, angles, robot, angles));
            Assert.Equal(-1, new RobotVisionCalib(0, 3).DoIt());
        }
    }
}
