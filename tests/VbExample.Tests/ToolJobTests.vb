''' <summary>
''' The jobs of CameraTestForm.ToolsMenu.vb: self inspect, DS brightness, DirectShow discover, RGB gains, fit arc, lots of
''' images, rotated finder, smoothing, bar code.
''' </summary>
Public Class ToolJobTests

    <Fact>
    Public Sub SelfInspectBuildsTheRegionAndShowsEachStage()
        Using run As New FormRun()
            Dim stage = run.Image("vsCamImageB")
            run.Form.MenuItemSelfInspect.PerformClick()
            run.Form.MenuItemSelfInspect.PerformClick()
            run.Form.MenuItemSelfInspect.PerformClick()
            Assert.Contains("iShowStage = 2", run.Printed)
            Assert.DoesNotContain("failed", run.Printed)
            Assert.Equal(255, stage.ReadPoint(300, 250))      ' stage 2: the flooded panel
            Assert.Equal(0, stage.ReadPoint(100, 100))        ' outside it
        End Using
    End Sub

    <Fact>
    Public Sub DSBrightnessAlternatesTheCameraBrightness()
        Using run As New FormRun()
            run.Form.DSBrightness.PerformClick()
            Assert.Contains("Property 10 is Exposure", run.Printed)
            Assert.Contains("Property 10 min and max are -14, -1", run.Printed)
            Assert.Equal(100, run.Environ().DirectShowCameras(0).tProperties(0).lCurrentValue)
            run.Form.DSBrightness.PerformClick()
            Assert.Contains("Brightness = 50", run.Printed)
            Assert.Equal(50, run.Environ().DirectShowCameras(0).tProperties(0).lCurrentValue)
        End Using
    End Sub

    <Fact>
    Public Sub DirectShowDiscoverListsEveryCamera()
        Using run As New FormRun()
            run.Form.DirectShowDiscover.PerformClick()
            Assert.Contains("# DirectShow cameras detected: 2", run.Printed)
            Assert.Contains("#1 DS device name: Stand-in mono camera 1", run.Printed)
            Assert.Contains("SubType: RGB24", run.Printed)
            Assert.Contains("Property 11: PixelClock", run.Printed)
        End Using
    End Sub

    <Fact>
    Public Sub RGBGainsReachTheNextColourFrames()
        Using run As New FormRun()
            run.Form.TestRGBgains.PerformClick()
            Dim info = run.Info("vsCamImage")
            Assert.Equal(0.5, info.dGainRed)
            Assert.Equal(2.0, info.dGainGreen)
            Dim image = run.Image("vsCamImage")
            image.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE)
            Dim red = image.ReadColorPoint(image.oRedImage, 1800, 20)
            Dim blue = image.ReadColorPoint(image.oBlueImage, 1800, 20)
            Assert.True(red > 0 AndAlso red < blue)               ' halved red against a blue gain of 1
        End Using
    End Sub

    <Fact>
    Public Sub FitArcFindsTheTitleDisc()
        Using run As New FormRun()
            run.Form.TestFitArc.PerformClick()
            Assert.InRange(run.Number("found circle at \(([-\d.E]+),"), 202.0, 206.0)
            Assert.InRange(run.Number("found circle at \([-\d.E]+, ([-\d.E]+)\)"), 151.0, 155.0)
            Assert.InRange(run.Number("with radius ([-\d.E]+)"), 65.0, 69.0)
        End Using
    End Sub

    <Fact>
    Public Sub LotsOfCamImagesAreMade()
        Using run As New FormRun()
            run.Form.LotsOfCamImages.PerformClick()
            Assert.Contains("LotsOfCamImages succeeded", run.Printed)
            ' The 231 images of 1600 x 1200 colour pixels, over a gigabyte, are released before the next click.
            ' The C library keeps some freed blocks reserved in its heaps; one more click lets that settle, so
            ' the click measured after it grows by nothing when the images are released, by over a gigabyte if not.
            run.Form.LotsOfCamImages.PerformClick()
            Dim before = Diagnostics.Process.GetCurrentProcess().VirtualMemorySize64
            run.Form.LotsOfCamImages.PerformClick()
            Assert.InRange(Diagnostics.Process.GetCurrentProcess().VirtualMemorySize64 - before, -1000000000L, 500000000L)
        End Using
    End Sub

    <Fact>
    Public Sub RotatedFinderFindsTheMarkAtBothAngles()
        Using run As New FormRun()
            run.Form.RotatedFinder.PerformClick()
            Dim angles = Text.RegularExpressions.Regex.Matches(run.Printed, "Angle: ([-\d.E]+)")
            Assert.Equal(2, angles.Count)
            Assert.InRange(Double.Parse(angles(0).Groups(1).Value, Globalization.CultureInfo.InvariantCulture), -2.0, 2.0)
            Assert.InRange(Double.Parse(angles(1).Groups(1).Value, Globalization.CultureInfo.InvariantCulture), 17.0, 23.0)
            Dim places = Text.RegularExpressions.Regex.Matches(run.Printed, "Best loc: \([-\d.E]+, ([-\d.E]+)\)")
            Assert.InRange(Double.Parse(places(1).Groups(1).Value, Globalization.CultureInfo.InvariantCulture), 148.0, 156.0)
        End Using
    End Sub

    <Fact>
    Public Sub SmoothingBlursTheRectangleInY()
        Using run As New FormRun()
            Dim image = run.Image("vsCamImage")
            Dim box = image.ReadPoint(265, 650)
            Dim ground = image.ReadPoint(265, 590)
            run.Form.Smoothing_in_X_or_Y.PerformClick()
            Assert.InRange(image.ReadPoint(265, 600), box + 10, ground - 10)   ' the box's top edge, smoothed across
            Assert.Equal(box, image.ReadPoint(265, 650))                      ' inside the box nothing changes
            Assert.Equal(box, image.ReadPoint(200, 600))                      ' left of the rectangle: untouched
        End Using
    End Sub

    <Fact>
    Public Sub BarCodeScanIsRefusedByTheLicenceCheck()
        Using run As New FormRun()
            run.Form.BarCodeTest.PerformClick()
            Assert.Contains("refused: the licence key ""YOUR-LICENSE-KEY"" is not valid", run.Printed)
            Using shown = run.Picture()
                Assert.Equal(0, CInt(shown.GetPixel(31, 50).R))     ' the first bar
            End Using
        End Using
    End Sub

End Class
