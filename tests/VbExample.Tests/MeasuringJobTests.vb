''' <summary>
''' The jobs of CameraTestForm.TestRoutines.vb: fit line, handles, motion detection, clear grip, calibration and finder,
''' acquire timing, binning X.
''' </summary>
Public Class MeasuringJobTests

    <Fact>
    Public Sub FitLineFindsTheTitleEdge()
        Using run As New FormRun()
            run.Form.TestFitLine.PerformClick()
            ' The centre of the found line must lie near x 279.5 and y 750.
            Assert.InRange(run.Number("FitLine found loc is \(([-\d.E]+), "), 278.5, 280.5)
            Assert.InRange(run.Number("FitLine found loc is \([-\d.E]+, ([-\d.E]+)\)"), 740.0, 760.0)
            ' The angle is converted from degrees to radians. A sine of almost ±1 means the line
            ' lies near ±90 degrees, whichever sign is printed.
            Assert.InRange(Math.Abs(Math.Sin(run.Number("with angle ([-\d.E]+)") * Math.PI / 180)), 0.999, 1.0)
        End Using
    End Sub

    <Fact>
    Public Sub HandlesAreComputedForEveryTool()
        Using run As New FormRun()
            run.Form.TestHandles.PerformClick()
            ' Each row of dDispHandles holds one handle, with x in column 0 and y in column 1.
            Dim found = CType(run.Field("dDispHandles"), Double(,))
            Assert.Equal(31, CInt(run.Field("iNumHandles")))
            Assert.Equal(853.0, found(0, 0), 6)          ' the edge locator's start, uncalibrated
            Assert.Equal(-27.0, found(0, 1), 6)
            ' The top centre lies midway between columns 250 and 549: (250 + 549) / 2 = 399.5.
            Assert.Equal(399.5, found(6, 0), 6)          ' the convolve rectangle's top centre: x 250..549
            Assert.Equal(200.0, found(6, 1), 6)
        End Using
    End Sub

    <Fact>
    Public Sub MotionDetectionSeesTheMovingDisc()
        Using run As New FormRun()
            run.Form.TestMotionDetection.PerformClick()
            Assert.Contains("Motion detected!", run.Printed)
        End Using
    End Sub

    <Fact>
    Public Sub ClearGripCountsEdgesUnderTheFootprint()
        Using run As New FormRun()
            run.Form.TestClearGrip.PerformClick()
            Dim area = run.Number("in an area of (\d+)")
            ' Two pads of 80 x 120 make 19200 pixels, so the area may range from 17280 to 21120.
            Assert.InRange(area, 2 * 80 * 120 * 0.9, 2 * 80 * 120 * 1.1)   ' the two 80 x 120 pads
            Assert.True(run.Number("an edge count of (\d+)") > 0)        ' the title's box lies under a pad
        End Using
    End Sub

    <Fact>
    Public Sub CalibrationAndFinderFindTheTemplateTwice()
        Using run As New FormRun()
            run.Form.TestCalibAndFinder.PerformClick()
            Assert.Contains("AutoThreshold thinks best threshold is", run.Printed)
            Assert.True(run.Number("RMS = ([-\d.E]+)") < 0.5)
            Dim finds = Text.RegularExpressions.Regex.Matches(run.Printed, "Best loc: \(([-\d.E]+), ([-\d.E]+)\)")
            Assert.Equal(2, finds.Count)
            ' Comparing the whole matched text requires both finds to print the same place, digit
            ' for digit.
            Assert.Equal(finds(0).Value, finds(1).Value)              ' saved, loaded and found again at the same place
            Assert.True(run.Number("Score: ([-\d.E]+)") > 0.95)
            ' Both files are looked for in the output folder, which FormRun made the current
            ' directory.
            Assert.True(IO.File.Exists("TestCalib.dat") AndAlso IO.File.Exists("TestTemplate.tpl"))
        End Using
    End Sub

    <Fact>
    Public Sub OneCameraAcquiresAreTimed()
        Using run As New FormRun()
            run.Form.Test1CameraAcquires.PerformClick()
            Assert.True(run.Number("100 pictures taken: ([\d.E-]+) ms/image") > 0)
            ' After the timing run, property 11 of camera 0 holds 86 and the image's exposure time
            ' holds -14.
            Assert.Equal(86, run.Environ().DirectShowCameras(0).tProperties(11).lCurrentValue)   ' pixel clock at its max
            Assert.Equal(-14.0, run.Info("vsCamImage").dExposureTime)
        End Using
    End Sub

    <Fact>
    Public Sub TwoCameraAcquiresSwitchCameras()
        Using run As New FormRun()
            run.Form.Test2CameraAcquires.PerformClick()
            Assert.True(run.Number("1000 pictures taken: ([\d.E-]+) ms/image") > 0)
            Assert.Contains("Finished with camera switching test", run.Printed)
            ' After the switching test, property 10 of camera 1 holds -13.
            Assert.Equal(-13, run.Environ().DirectShowCameras(1).tProperties(10).lCurrentValue)
        End Using
    End Sub

    <Fact>
    Public Sub BinningXHalvesTheFrameWidth()
        Using run As New FormRun()
            Dim image = run.Image("vsCamImage")
            run.Form.BinningX.Checked = True
            Assert.Equal(1, run.Info("vsCamImage").yBinX)
            image.Fill(7)
            image.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE)
            ' With 1920 columns binned to 960, column 959 is the last one the acquire rewrites and
            ' column 960 the first one left at 7.
            Assert.NotEqual(7, image.ReadPoint(959, 500))
            Assert.Equal(7, image.ReadPoint(960, 500))                ' 1920 sensor columns binned to 960
            run.Form.BinningX.Checked = False
            ' Clearing the box sets the image's X binning back to 0.
            Assert.Equal(0, run.Info("vsCamImage").yBinX)
        End Using
    End Sub

End Class
