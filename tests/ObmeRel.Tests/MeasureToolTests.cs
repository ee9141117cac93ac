/*
 * Tests the measuring tools against images whose pixel values come from a formula. The tools are
 * the edge locator, line and arc fitters, template training and finding, the self-inspect region
 * and light control. Image turns a function of (x, y) into a grey image, and the shapes built on
 * it place each edge, disc or feature at a known position. Each test checks the found geometry
 * against those positions within a small range, then changes one input to reach a failure flag.
 * Tools are disposed by hand; images are released through using blocks.
 */
using System;
using System.IO;
using ObmeRel;
using Xunit;

namespace ObmeRel.Tests
{
    /// <summary>
    /// The measuring tools on images the tests draw: edge locator, line and arc fitters, template finder,
    /// self-inspect region, light control.
    /// </summary>
    public class MeasureToolTests
    {
        /// <summary>A grey image whose pixel (x, y) is f(x, y), written in one go.</summary>
        private static CamImage Image(int w, int h, Func<double, double, double> f)
        {
            // The rect is centred at ((w - 1) / 2, (h - 1) / 2) with size w x h, so it covers
            // pixels 0..w - 1 and 0..h - 1 and needs exactly w * h bytes. Values are rounded and
            // clamped to 0..255 before the byte cast, so the formula cannot wrap.
            CamImage img = Vision.Grey(w, h);
            byte[] px = new byte[w * h];
            for (int y = 0; y < h; y++)
                for (int x = 0; x < w; x++)
                    px[y * w + x] = (byte)Math.Max(0, Math.Min(255, Math.Round(f(x, y))));
            Assert.Equal(0, img.WriteRect(Vision.Rect((w - 1) / 2.0, (h - 1) / 2.0, w, h), px));
            return img;
        }

        /// <summary>An asymmetric group of bright and dark blobs around (0, 0), so position and turn are unique.</summary>
        private static double Feature(double u, double v)
        {
            // Each row holds a centre (u, v), a spread and a signed height added to a base of 100.
            // The third blob is darker than the ground. Different spreads and heights give the
            // group no symmetry, so only one position and one angle match it.
            double[,] blobs = { { -12, -8, 4, 120 }, { 10, -10, 3, 90 }, { -6, 12, 5, -70 }, { 12, 9, 2.5, 60 } };
            double value = 100;
            for (int i = 0; i < blobs.GetLength(0); i++)
            {
                double du = u - blobs[i, 0], dv = v - blobs[i, 1], s = blobs[i, 2];
                value += blobs[i, 3] * Math.Exp(-(du * du + dv * dv) / (2 * s * s));
            }
            return value;
        }

        /// <summary>The feature turned by angle degrees and moved to (cx, cy).</summary>
        private static CamImage MovedFeature(double cx, double cy, double angle)
        {
            // Each image pixel is rotated by -angle about (cx, cy) into the feature's own frame.
            // Sampling that way makes the drawn feature appear turned by +angle and centred at
            // (cx, cy).
            double a = angle * Math.PI / 180, c = Math.Cos(a), s = Math.Sin(a);
            return Image(200, 160, (x, y) => Feature(c * (x - cx) + s * (y - cy), -s * (x - cx) + c * (y - cy)));
        }

        [Fact]
        public void EdgeLocatorFindsTheDrawnEdgeAndWarnsWhenTheLineLeavesTheImage()
        {
            // The step from 40 to 200 lies between columns 59 and 60, so the edge is found at
            // 59.5. Scanning back from x 110 for 150 pixels would end at x -40, so the line is
            // clipped. The edge is still found, but the flag changes to EDGELOC_LINE_CLIPPED. A
            // threshold of 200 exceeds the 160 step, so no edge is found.
            using (CamImage img = Image(120, 40, (x, y) => x >= 60 ? 200 : 40))
            {
                EdgeLocator loc = new EdgeLocator(img.oCamImage, 10, 3);
                loc.dStart[0] = 10;
                loc.dStart[1] = 20;
                loc.dLength = 100;
                loc.dAngle = 0;
                loc.sThresh = 30;
                Assert.Equal(1, loc.LocateEdges());
                Assert.Equal(EdgeLocator.ResultFlags.OK, loc.iResultFlags);
                Assert.Equal(59.5, loc.pdEdgeCoords[0], 1);   // between pixels 59 and 60
                Assert.Equal(20.0, loc.pdEdgeCoords[1], 1);

                loc.dStart[0] = 110;
                loc.dAngle = 180;
                loc.dLength = 150;                              // runs off the left side
                Assert.Equal(1, loc.LocateEdges());
                Assert.Equal(EdgeLocator.ResultFlags.EDGELOC_LINE_CLIPPED, loc.iResultFlags);
                Assert.Equal(59.5, loc.pdEdgeCoords[0], 1);

                loc.sThresh = 200;                              // the step is only 160
                Assert.Equal(0, loc.LocateEdges());
                loc.Dispose();
            }
        }

        /// <summary>Light above, dark below a line through (80, 60) at 8 degrees.</summary>
        private static CamImage HalfPlane()
        {
            // A pixel is dark (30) when its signed distance across the 8 degree line through (80,
            // 60) is positive, which is the side of larger y. Every other pixel is light (220).
            double a = 8 * Math.PI / 180;
            return Image(160, 120, (x, y) => -(x - 80) * Math.Sin(a) + (y - 60) * Math.Cos(a) > 0 ? 30 : 220);
        }

        [Fact]
        public void LineFitterReturnsTheDrawnLine()
        {
            using (CamImage img = HalfPlane())
            {
                // With FITLINE_MAX_GRADIENTS the fitter keeps the 40 strongest edge points, and
                // their fit gives the 8 degree line through (80, 60).
                LineFitter fitter = new LineFitter(img.oCamImage);
                fitter.tToolRect = Vision.Rect(80, 60, 100, 50);
                fitter.sUseWhichEdges = LineFitter.UseWhichEdges.FITLINE_MAX_GRADIENTS;
                fitter.sMaxEdgePoints = 40;
                Assert.Equal(0, fitter.FitLine());
                Assert.InRange(fitter.dFoundAngle, 7.5, 8.5);
                Assert.InRange(fitter.dFoundCenter[0], 79.5, 80.5);
                Assert.InRange(fitter.dFoundCenter[1], 59.5, 60.5);
                Assert.Equal(40, fitter.sNumEdgesFound);
                fitter.Dispose();
            }
        }

        [Fact]
        public void LineFitterBlackToWhiteTakesOnlyDarkToLightAlongTheScan()
        {
            using (CamImage img = HalfPlane())
            {
                // Rect angle 0 scans the edge from light to dark, so BlackToWhite finds no points
                // and FitLine fails. Turning the rect to 180 reverses the scans. The line is then
                // reported as 188 degrees rather than 8, the direction closest to the rect's own.
                LineFitter fitter = new LineFitter(img.oCamImage);
                fitter.sUseWhichEdges = LineFitter.UseWhichEdges.BlackToWhite;
                fitter.tToolRect = Vision.Rect(80, 60, 100, 50, 0);     // scans run down: light to dark
                Assert.Equal(-1, fitter.FitLine());
                Assert.Equal(LineFitter.ResultFlags.FITLINE_TOO_FEW_POINTS_FOR_FIT, fitter.iResultFlags);

                fitter.tToolRect = Vision.Rect(80, 60, 100, 50, 180);   // scans run up: dark to light
                Assert.Equal(0, fitter.FitLine());
                Assert.InRange(fitter.dFoundAngle, 187.5, 188.5);        // the direction nearest the rect's
                fitter.Dispose();
            }
        }

        [Fact]
        public void ArcFitterReturnsTheDrawnDisc()
        {
            using (CamImage img = Image(120, 120, (x, y) => Math.Sqrt((x - 61.3) * (x - 61.3) + (y - 58.6) * (y - 58.6)) < 25 ? 40 : 210))
            {
                // The dark disc has radius 25 and centre (61.3, 58.6). The nominal circle is off
                // by a few pixels, and the 24 pixel search range still reaches the true edge.
                // yBrightCircle 0 asks for a dark disc.
                ArcFitter fitter = new ArcFitter(img.oCamImage);
                fitter.dNominalCenter[0] = 58;
                fitter.dNominalCenter[1] = 62;
                fitter.dNominalRadius = 27;
                fitter.dSearchRadiusRange = 24;
                fitter.dSearchMinAngle = 0;
                fitter.dSearchMaxAngle = 0;
                fitter.sMaxEdgePoints = 60;
                fitter.yBrightCircle = 0;
                Assert.Equal(0, fitter.FitArc());
                Assert.InRange(fitter.dFoundCenter[0], 60.8, 61.8);
                Assert.InRange(fitter.dFoundCenter[1], 58.1, 59.1);
                Assert.InRange(fitter.dFoundRadius, 24.5, 25.5);

                // With yBrightCircle -1 the fitter expects a bright disc. This dark disc has no
                // matching edge, so the fit fails with FITARC_TOO_FEW_POINTS_FOR_FIT.
                fitter.sUseWhichEdges = ArcFitter.UseWhichEdges.FITARC_MIDDLE_EDGES;
                fitter.yBrightCircle = -1;                       // a bright disc: no light-to-dark edge outwards
                Assert.Equal(-1, fitter.FitArc());
                Assert.Equal(ArcFitter.ResultFlags.FITARC_TOO_FEW_POINTS_FOR_FIT, fitter.iResultFlags);
                fitter.Dispose();
            }
        }

        [Fact]
        public void ArcFitterSmallestKeepsTheInnerEdgeAndBrightTheStrongest()
        {
            // dark disc r 20 (40), grey ring to r 30 (120), light ground (220): two dark-to-light edges outwards
            using (CamImage img = Image(100, 100, (x, y) =>
            {
                double r = Math.Sqrt((x - 50) * (x - 50) + (y - 50) * (y - 50));
                return r < 20 ? 40 : r < 30 ? 120 : 220;
            }))
            {
                // Both edges rise outwards: 40 to 120 at r 20 (a step of 80) and 120 to 220 at r
                // 30 (a step of 100). The stronger edge wins under bright with FIND_BOTH, giving r
                // 30. smallest keeps the inner edge, giving r 20.
                ArcFitter fitter = new ArcFitter(img.oCamImage);
                fitter.dNominalCenter[0] = 50;
                fitter.dNominalCenter[1] = 50;
                fitter.dNominalRadius = 25;
                fitter.dSearchRadiusRange = 30;
                fitter.sMaxEdgePoints = 60;
                fitter.sUseWhichEdges = ArcFitter.UseWhichEdges.bright;
                fitter.sFindWhat = ArcFitter.FindWhat.FITARC_FIND_BOTH;
                Assert.Equal(0, fitter.FitArc());
                Assert.InRange(fitter.dFoundRadius, 29.5, 30.5);
                fitter.sFindWhat = ArcFitter.FindWhat.smallest;
                Assert.Equal(0, fitter.FitArc());
                Assert.InRange(fitter.dFoundRadius, 19.5, 20.5);
                fitter.Dispose();
            }
        }

        /// <summary>Trains on the feature at (60, 60) and finds it turned 15 degrees at (130.4, 92.7).</summary>
        private static void FindMoved(Func<CamImage, FTemplate> template)
        {
            using (CamImage trainImg = MovedFeature(60, 60, 0))
            using (CamImage img = MovedFeature(130.4, 92.7, 15))
            {
                // The template is trained on the unmoved feature. The search covers the whole 200
                // x 160 image, and the finder must report one match near (130.4, 92.7) turned
                // about 15 degrees, at scale 1 and with a score of at least 0.95.
                FTemplate tpl = template(trainImg);
                Assert.Equal(FTemplate.ResultFlags.OK, tpl.iResultFlags);
                FTemplate[] templates = { tpl };
                Finder finder = new Finder(img.oCamImage, Vision.Rect(99.5, 79.5, 200, 160), 1, ref templates, 20.0);
                Assert.Equal(Finder.ResultFlags.OK, finder.iResultFlags);
                Assert.False(finder.Obsessing());
                Assert.Equal(1, finder.Find(1, templates));
                Assert.Equal(1, tpl.iNumResultPoints);
                VsFPoint p = tpl.ptFPoint[0];
                Assert.InRange(p.dLoc[0], 129.9, 130.9);
                Assert.InRange(p.dLoc[1], 92.2, 93.2);
                Assert.InRange(p.dOrientation, 14, 16);
                Assert.Equal(1.0, p.dScale[0], 6);
                Assert.InRange(p.dScore, 0.95, 1.0);
                Assert.True(finder.dRecogTime > 0);

                // The rect centred at (40, 40) covers pixels 10..70. This is where the feature was
                // trained, but in this image the feature lies near (130, 93), so Find returns 0
                // and the template holds no results.
                finder.tToolRect = Vision.Rect(40, 40, 60, 60);  // away from the feature: nothing above the score
                Assert.Equal(0, finder.Find(1, templates));
                Assert.Equal(0, tpl.iNumResultPoints);
                finder.Dispose();
                tpl.Dispose();
            }
        }

        [Fact]
        public void FinderLocatesTheMovedAndTurnedTemplate()
        {
            // The 44 x 44 training rect covers the feature's four blobs. The angle range -30..30
            // includes the 15 degree turn the finder must recover.
            FindMoved(img => new FTemplate(img.oCamImage, Vision.Rect(60, 60, 44, 44), 4, -30, 30,
                new double[] { 1, 1 }, new double[] { 1, 1 }));
        }

        [Fact]
        public void TemplateSavedAndLoadedFindsTheSame()
        {
            // A GUID in the name keeps parallel or repeated runs from sharing a file, and finally
            // removes it even when an assert fails.
            string path = Path.Combine(Path.GetTempPath(), "MeasureToolTests_" + Guid.NewGuid().ToString("N") + ".tpl");
            try
            {
                byte[,] trained = null;
                FindMoved(img =>
                {
                    // The template is saved and reloaded from disk. The reloaded one must hold the
                    // same template bytes and minimum angle, and it is the copy handed to
                    // FindMoved, so the search itself proves the file round trip.
                    FTemplate made = new FTemplate(img.oCamImage, Vision.Rect(60, 60, 44, 44), 4, -30, 30,
                        new double[] { 1, 1 }, new double[] { 1, 1 });
                    Assert.Equal(0, made.SaveFTemplate(path));
                    trained = made.pbTemplate;
                    made.Dispose();
                    FTemplate loaded = new FTemplate(img.oCamImage, path);
                    Assert.Equal(trained, loaded.pbTemplate);
                    Assert.Equal(-30.0, loaded.dMinAngle);
                    return loaded;
                });
            }
            finally
            {
                File.Delete(path);
            }
        }

        [Fact]
        public void TemplateFilesThatAreMissingOrBadAreRefused()
        {
            using (CamImage img = Vision.Grey(40, 40))
            {
                string missing = Path.Combine(Path.GetTempPath(), "no_such_template_" + Guid.NewGuid().ToString("N") + ".tpl");
                // A path that does not exist leaves the template flagged FTEMPLATE_OPEN_FAILED. A
                // 9-byte file is then refused by LoadFTemplate with FTEMPLATE_INVALID_TEMPLATE.
                FTemplate tpl = new FTemplate(img.oCamImage, missing);
                Assert.Equal(FTemplate.ResultFlags.FTEMPLATE_OPEN_FAILED, tpl.iResultFlags);
                string bad = Path.GetTempFileName();
                try
                {
                    File.WriteAllBytes(bad, new byte[] { (byte)'V', (byte)'S', (byte)'F', (byte)'T', 1, 0, 0, 0, 9 });
                    Assert.Equal(-1, tpl.LoadFTemplate(bad));
                    Assert.Equal(FTemplate.ResultFlags.FTEMPLATE_INVALID_TEMPLATE, tpl.iResultFlags);
                }
                finally
                {
                    File.Delete(bad);
                }
                tpl.Dispose();
            }
        }

        [Fact]
        public void TemplateOfAUniformAreaIsRefused()
        {
            using (CamImage img = Image(60, 60, (x, y) => 90))
            {
                // Every pixel is 90, so the training rect holds no contrast and the template is
                // flagged FTEMPLATE_UNIFORM_TEMPLATE.
                FTemplate tpl = new FTemplate(img.oCamImage, Vision.Rect(30, 30, 20, 20), 4, 0, 0,
                    new double[] { 1, 1 }, new double[] { 1, 1 });
                Assert.Equal(FTemplate.ResultFlags.FTEMPLATE_UNIFORM_TEMPLATE, tpl.iResultFlags);
                tpl.Dispose();
            }
        }

        [Fact]
        public void SelfInspectRegionFlagsADefectOnlyInsideTheRegion()
        {
            using (CamImage img = Image(100, 100, (x, y) => 60))
            using (CamImage outImg = Vision.Grey(100, 100))
            {
                // The four lines at 0, 90, 180 and 270 degrees through the corners (20,20),
                // (80,20), (80,80) and (20,80) bound a square region. The output image shows the
                // flooded square as 255 inside and 0 outside.
                SelfInspectRegion region = new SelfInspectRegion(img.oCamImage, outImg.oCamImage);
                Assert.Equal(0, region.AddLineToSelfInspect(new double[] { 20, 20 }, 0));
                Assert.Equal(0, region.AddLineToSelfInspect(new double[] { 80, 20 }, 90));
                Assert.Equal(0, region.AddLineToSelfInspect(new double[] { 80, 80 }, 180));
                Assert.Equal(0, region.AddLineToSelfInspect(new double[] { 20, 80 }, 270));
                region.yEdgeProcessing = (int)SelfInspectRegion.Property.enabled;
                region.iEdgeThreshold = 40;
                region.iNumErosions = 2;
                region.iShowStage = SelfInspectRegion.ShowOptions.SELF_INSPECT_DISPLAY_FLOODED_REGION;
                // A bright box at 4..10 lies outside the square, so it leaves the part OK. A box
                // at 48..52 lies inside and makes the same call report INSPECT_REGION_BAD_PART.
                Vision.Box(img, 4, 4, 10, 10, 220);              // outside the square
                Assert.Equal(0, region.DoIt());
                Assert.Equal(SelfInspectRegion.ResultFlags.OK, region.iResultFlags);
                Assert.Equal(255, outImg.ReadPoint(50, 50));     // the flooded square
                Assert.Equal(0, outImg.ReadPoint(10, 50));

                Vision.Box(img, 48, 48, 52, 52, 220);            // inside
                Assert.Equal(0, region.DoIt());
                Assert.Equal(SelfInspectRegion.ResultFlags.INSPECT_REGION_BAD_PART, region.iResultFlags);

                // After a reset, two lines both at 0 degrees are parallel and never meet, so DoIt
                // fails with INSPECT_REGION_INTERSECTION_OF_TOOLS_FAILED.
                region.ResetSelfInspectSequence();
                region.AddLineToSelfInspect(new double[] { 20, 20 }, 0);
                region.AddLineToSelfInspect(new double[] { 20, 80 }, 0);
                Assert.Equal(-1, region.DoIt());
                Assert.Equal(SelfInspectRegion.ResultFlags.INSPECT_REGION_INTERSECTION_OF_TOOLS_FAILED, region.iResultFlags);
                region.Dispose();
            }
        }

        [Fact]
        public void ToolsOnAnInvalidImageSetTheirInvalidFlag()
        {
            // A camera image handle of 0 makes each tool fail at once and set its own
            // invalid-image flag.
            EdgeLocator loc = new EdgeLocator(0, 10, 3);
            Assert.True(loc.LocateEdges() < 0);
            Assert.Equal(EdgeLocator.ResultFlags.EDGELOC_INVALID_CAM_IMAGE, loc.iResultFlags);
            loc.Dispose();
            LineFitter fitter = new LineFitter(0);
            Assert.Equal(-1, fitter.FitLine());
            Assert.Equal(LineFitter.ResultFlags.FITLINE_INVALID_CAM_IMAGE, fitter.iResultFlags);
            fitter.Dispose();
            LightControl light = new LightControl(0);
            Assert.Equal(-1, light.DoIt());
            Assert.Equal(LightControl.ResultFlags.LIGHTCONTROL_INVALID_CAM_IMAGE, light.iResultFlags);
        }

        [Fact]
        public void ToolsDisposedTwiceFreeTheirNativeStructOnce()
        {
            using (CamImage img = Vision.Grey(40, 40))
            {
                long o = img.oCamImage;
                vbVsToolRect rect = Vision.Rect(19.5, 19.5, 20, 20);
                // The finder is built with a template loaded from a path that does not exist, so
                // even a template with no trained data must survive two Dispose calls.
                FTemplate[] templates = { new FTemplate(o, Path.Combine(Path.GetTempPath(), "no_such_template.tpl")) };
                IDisposable[] tools =
                {
                    new ArcFitter(o), new CountRotPixels(o), new Transform(o, 0, rect, o),
                    new EdgeFilter(o, 7, rect, EdgeFilter.Method.EFILTER_SOBEL, -1, o, 7, 0),
                    new AutoGainOffset(o, rect, 7, 100, 100, 0), new Projection(o, rect, 0),
                    new Finder(o, rect, 1, ref templates), templates[0], new LineFitter(o)
                };
                // Each tool is disposed twice in a row. The test passes only if the second call
                // does not throw.
                foreach (IDisposable tool in tools)
                {
                    tool.Dispose();
                    tool.Dispose();                                  // a second Dispose frees nothing again
                }
            }
        }

        [Fact]
        public void LightControlRefusesAMissingLightBankOrBrightness()
        {
            using (CamImage img = Vision.Grey(16, 16))
            {
                // Camera 0 supports the light. Bank 4 is refused as not supported. Brightness 256
                // is refused while 0 is accepted with OK, so brightness must fit in 0..255.
                LightControl light = new LightControl(img.oCamImage);
                Assert.True(light.IsSupported());                              // the colour camera 0
                light.bankSelect = 4;
                light.ledBrightness = 0;
                Assert.Equal(-1, light.DoIt());
                Assert.Equal(LightControl.ResultFlags.LIGHTCONTROL_NOT_SUPPORTED, light.iResultFlags);
                light.bankSelect = 3;
                light.ledBrightness = 256;
                Assert.Equal(-1, light.DoIt());
                light.ledBrightness = 0;
                Assert.Equal(0, light.DoIt());
                Assert.Equal(LightControl.ResultFlags.OK, light.iResultFlags);

                CamImage.CamImageInfo info = new CamImage.CamImageInfo(img.oCamImage);
                info.Inq();
                // Switching the image to physical camera 1, which has no light, makes IsSupported
                // false and DoIt fail as not supported.
                info.sPhysCamNum = 1;                                          // the mono camera has no light
                info.Set();
                Assert.False(light.IsSupported());
                Assert.Equal(-1, light.DoIt());
                Assert.Equal(LightControl.ResultFlags.LIGHTCONTROL_NOT_SUPPORTED, light.iResultFlags);
            }
        }
    }
}
