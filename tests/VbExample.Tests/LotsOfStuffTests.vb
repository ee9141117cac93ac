''' <summary>
''' The job of CameraTestForm.LotsOfStuff.vb: Test > "Lots of stuff" runs every tool of the wrapper in turn.
''' </summary>
Public Class LotsOfStuffTests

    <Fact>
    Public Sub LotsOfStuffRunsEveryToolToItsEnd()
        Using run As New FormRun()
            run.Form.TestLotsOfStuff.PerformClick()
            ' Any exception caught and printed during the run fails the test, even if the run goes
            ' on to its end.
            Assert.DoesNotContain("EXCEPTION", run.Printed)
            Assert.Contains("Vision version: vs-4.0.0", run.Printed)
            Assert.Contains("Saved CalibrationSheet.gif as CalibrationSheet.bmp", run.Printed)
            Assert.Contains("Target calibration:", run.Printed)
            ' Only the size of the scaling is checked, to 3 places, so either sign passes.
            Assert.Equal(1.0, Math.Abs(run.Number("Pixel/mm scaling at \(200,300\) is ([-\d.E]+)")), 3)
            Assert.Contains("LocalToGlobal: (256, 240 transforms to", run.Printed)
            Assert.Contains("GlobalToLocal: (", run.Printed)
            ' The average is matched but not captured, so only the minimum, 24, is compared.
            Assert.Equal(24.0, run.Number("Pixel counter: Average = [\d.E]+, Min = (\d+)"))
            ' The 256 histogram bins, eight to a row.
            Assert.Matches("Histogram counts:\r?\n((\d+ ){8}\r?\n){32}(?!\d)", run.Printed)
            Assert.Equal(6.0, run.Number("tBlobEnv.DoIt found (\d+) blobs"))     ' five blobs and the ring's hole
            Assert.InRange(run.Number("The largest blob has index #\d+ with area ([\d.]+)"), 11000.0, 11500.0)
            Assert.Contains("Edge locator found", run.Printed)
            ' The expected distance is the square root of 2, checked to 9 decimal places.
            Assert.Equal(1.4142135623731, run.Number("Pt-pt Dist: ([\d.]+)"), 9)
            Assert.Contains("LineLineIntersect: 50, 50", run.Printed)
            Assert.Contains("3dLineLineIntersect: (50, 50, 50)", run.Printed)
            Assert.Contains("CircleCircleIntersect: (40, -30), (-30, 40)", run.Printed)
            Assert.InRange(run.Number("Angle = ([\d.E-]+)"), 44.0, 46.0)
            Assert.InRange(run.Number("Best loc: \(([-\d.E]+),"), 478.0, 482.0)        ' the office lamp
            Assert.Contains("2-D correlation found", run.Printed)
            Assert.Contains("1-D correlation found", run.Printed)
            ' The four leading spaces tie this match to the indented RMS line.
            Assert.True(run.Number("    RMS: ([-\d.E]+)") < 0.001)
            Assert.Contains("Vision-to-robot Calibration:", run.Printed)
            Assert.DoesNotContain("TransLoc failed", run.Printed)
        End Using
    End Sub

End Class
