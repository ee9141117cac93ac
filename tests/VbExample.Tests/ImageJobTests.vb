''' <summary>
''' The jobs of CameraTestForm.ImageTests.vb: binning Y, rediscover, rotated pixel counter, light control, counter timing,
''' colour planes, save and load, tilt, time it, threshold, scaling calibration.
''' </summary>
Public Class ImageJobTests

    <Fact>
    Public Sub BinningYHalvesTheFrameHeight()
        Using run As New FormRun()
            Dim image = run.Image("vsCamImage")
            ' Checking the box acts at once, with no acquire in between. The flag is read back
            ' from the live image's info, while the frame below is taken with vsCamImage.
            run.Form.BinningY.Checked = True
            Assert.Equal(1, run.Info("vsCamImageLive").yBinY)
            ' Filling with 7 before the acquire marks every row the frame leaves unwritten. With
            ' 1080 rows binned to 540, row 539 is the last one rewritten and row 540 the first one
            ' left at 7.
            image.Fill(7)
            image.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE)
            Assert.NotEqual(7, image.ReadPoint(900, 539))
            Assert.Equal(7, image.ReadPoint(900, 540))                ' 1080 sensor rows binned to 540
        End Using
    End Sub

    <Fact>
    Public Sub RediscoverReadsTheCamerasAnew()
        Using run As New FormRun()
            Dim env = run.Environ()
            ' Brightness is set to 99 and stored with Set, so rediscovery has a value to replace.
            ' Each Environ() call builds a new EnvironInfo and calls Inq, so the reads below see
            ' the state after the click.
            env.DirectShowCameras(0).tProperties(0).lCurrentValue = 99
            env.Set()
            run.Form.RediscoverCams.PerformClick()
            Assert.Equal(2, run.Environ().iNumDSCamsDetected)
            ' Reading 128 rather than 99 shows the property was read from the camera again, not
            ' kept from the earlier Set.
            Assert.Equal(128, run.Environ().DirectShowCameras(0).tProperties(0).lCurrentValue)
        End Using
    End Sub

    <Fact>
    Public Sub RotatedPixelCounterPrintsTheRectStatistics()
        Using run As New FormRun()
            Dim image = run.Image("vsCamImage")
            run.Form.RotatedPixelCounter.PerformClick()
            ' The masked area of the 80 x 120 rectangle should be near 9600 pixels, so a small
            ' band around it is allowed.
            Assert.InRange(run.Number("with mask area (\d+)"), 9500.0, 9700.0)     ' 80 x 120
            Assert.Equal(image.ReadPoint(204, 153), CInt(run.Number("iMinPix = (\d+)")))    ' the title's dark disc
            Assert.Equal(image.ReadPoint(900, 700), CInt(run.Number("iMaxPix = (\d+)")))    ' its light ground
            Dim mean = run.Number("mean = ([\d.E-]+)")
            ' The printed mean must equal the printed pixel sum divided by the printed area to 6
            ' decimal places, so the three figures agree with one another.
            Assert.Equal(run.Number("Pixel sum = ([\d.E+]+)") / run.Number("with mask area (\d+)"), mean, 6)
        End Using
    End Sub

    <Fact>
    Public Sub TempTestLightsTheColourCameraOnly()
        Using run As New FormRun()
            Dim image = run.Image("vsCamImage")
            run.Form.Acquire.PerformClick()
            ' Checksum adds up a grid of every 8th pixel, so a frame taken under more light gives
            ' a larger sum than this unlit one.
            Dim unlit = FormRun.Checksum(image)
            run.Form.txtTestArg.Text = "200"
            run.Form.TempTest.PerformClick()
            Assert.Contains("LightControl supported: True", run.Printed)
            run.Form.Acquire.PerformClick()
            Assert.True(FormRun.Checksum(image) > unlit)
            ' Printed holds all the output since the form was made. The earlier "True" line stays
            ' in it, and "False" can only come from this second click on camera 2.
            run.Form.CamNumber.Value = 2
            run.Form.TempTest.PerformClick()
            Assert.Contains("LightControl supported: False", run.Printed)
        End Using
    End Sub

    <Fact>
    Public Sub TempTest2TimesTheCounters()
        Using run As New FormRun()
            run.Form.TempTest2.PerformClick()
            Assert.True(run.Number("Milliseconds elapsed time for 100 windows = ([\d.E-]+)") > 0)
            Assert.DoesNotContain("CountRotPixels failed", run.Printed)
        End Using
    End Sub

    <Fact>
    Public Sub ColourPlanesAndModesAreShown()
        Using run As New FormRun()
            ' Field returns the form's own array, so zeroing element 0 changes the red gain that
            ' the next acquire uses.
            CType(run.Field("dGainRedLocal"), Double())(0) = 0
            run.Form.Acquire.PerformClick()
            run.Form.DisplayRedImage.PerformClick()
            Using shown = run.Picture()
                Assert.Equal(0, CInt(shown.GetPixel(300, 300).R))       ' the red plane, made with no red gain
            End Using
            run.Form.DisplayGreenImage.PerformClick()
            Using shown = run.Picture()
                ' A nonzero red channel shows that the green plane, not the zeroed red plane, is
                ' now displayed.
                Assert.True(shown.GetPixel(300, 300).R > 0)
            End Using
            run.Form.DisplayGrayscale.PerformClick()
            Assert.Equal(0, run.Environ().yDisplayColorImages)
            run.Form.DisplayColor.PerformClick()
            ' -1 is how Visual Basic stores True as an integer, so the two buttons set the flag to
            ' False and then True.
            Assert.Equal(-1, run.Environ().yDisplayColorImages)
        End Using
    End Sub

    <Fact>
    Public Sub SaveImageWritesThePlanes()
        Using run As New FormRun()
            run.Form.Acquire.PerformClick()
            Dim image = run.Image("vsCamImage")
            run.Form.SaveRed.PerformClick()
            run.Form.SaveGreen.PerformClick()
            run.Form.SaveBlue.PerformClick()
            Assert.Contains("Red image saved as Red.bmp", run.Printed)
            Assert.Contains("Blue image saved as Blue.bmp", run.Printed)
            ' The relative names resolve in the output folder, because FormRun made it the current
            ' directory.
            Using red As New Bitmap("Red.bmp"), blue As New Bitmap("Blue.bmp")
                ' Each saved file must hold its plane's value at the same pixel, in the matching
                ' colour channel.
                Assert.Equal(image.ReadColorPoint(image.oRedImage, 700, 500), CInt(red.GetPixel(700, 500).R))
                Assert.Equal(image.ReadColorPoint(image.oBlueImage, 700, 500), CInt(blue.GetPixel(700, 500).B))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SaveMonochromeWritesAPng()
        Using run As New FormRun()
            ' The old file is deleted first, so the bitmap below can only be the one this click
            ' wrote. File.Delete does nothing if the file is absent.
            IO.File.Delete("Monochrome.png")
            run.Form.SaveMonochrome.PerformClick()
            Assert.True(run.Number("Average time for 100 saves is ([\d.E-]+)") > 0)
            Using saved As New Bitmap("Monochrome.png")
                Assert.True(saved.GetPixel(204, 153).R < 80)            ' the title, as the image held it
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LoadImageLoadsAndShowsPart1()
        Using run As New FormRun()
            run.Form.LoadImage.PerformClick()
            ' The click must print "Image loaded" exactly 11 times.
            Assert.Equal(11, Text.RegularExpressions.Regex.Matches(run.Printed, "Image loaded").Count)
            Assert.Equal(200, run.Image("vsCamImage").ReadPoint(300, 150))     ' the bracket
            Using shown = run.Picture()
                ' The picture on screen must show the same value at the bracket as the loaded
                ' image holds there.
                Assert.Equal(200, CInt(shown.GetPixel(300, 150).R))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TiltIsComputedFromTheCalibration()
        Using run As New FormRun()
            run.Form.TiltTest.PerformClick()
            Dim xTilt = run.Number("X tilt is ([-\d.E]+) degrees")
            Dim yTilt = run.Number("Y tilt is ([-\d.E]+) degrees")
            ' Only the size of each tilt is checked, so either sign passes.
            Assert.InRange(Math.Abs(xTilt), 10.0, 80.0)
            Assert.InRange(Math.Abs(yTilt), 5.0, 80.0)
            Assert.True(run.Number("pixel sizes in mm are ([\d.E-]+)") > 0)
        End Using
    End Sub

    <Fact>
    Public Sub TimeItTimesTheFinderAndTheTransform()
        Using run As New FormRun()
            run.Form.TimeIt.PerformClick()
            Assert.DoesNotContain("Finder failed", run.Printed)
            Dim mean = run.Number("Mean: ([\d.E-]+)")
            ' The second pattern skips the first number, so the mean is checked to lie between the
            ' printed min and max.
            Assert.InRange(mean, run.Number("Min and max times: ([\d.E-]+)"), run.Number("Min and max times: [\d.E-]+ ([\d.E-]+)"))
            Assert.True(run.Number("SD: ([\d.E-]+)") >= 0)
            Assert.True(run.Number("Time per Transform = ([\d.E-]+) ms") > 0)
        End Using
    End Sub

    <Fact>
    Public Sub ThresholdShowsTheBinaryImageAndRestoresTheOriginal()
        Using run As New FormRun()
            ' The ground value is taken before the click, so the threshold can be shown to change
            ' only the displayed picture and not the image.
            Dim ground = run.Image("vsCamImage").ReadPoint(300, 120)
            run.Form.MenuItemThreshold.PerformClick()
            Using shown = run.Picture()
                Assert.Equal(255, CInt(shown.GetPixel(300, 120).R))     ' light ground at or above 128
                Assert.Equal(0, CInt(shown.GetPixel(400, 280).R))       ' the dark box below it
                Assert.True(shown.GetPixel(900, 700).R < 250)           ' outside the rectangle: untouched
            End Using
            Assert.Equal(ground, run.Image("vsCamImage").ReadPoint(300, 120))
        End Using
    End Sub

    <Fact>
    Public Sub ScalingCalibrationSetsThePixelSizes()
        Using run As New FormRun()
            ' MenuItem3 runs the scaling calibration. The pixel sizes are then read back through a
            ' new image info.
            run.Form.MenuItem3.PerformClick()
            Dim info = run.Info("vsCamImage")
            Assert.Equal(0.27, info.dXPixelSize, 6)
            Assert.Equal(0.35, info.dYPixelSize, 6)
        End Using
    End Sub

End Class
