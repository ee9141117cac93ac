' Test handlers on the camera test form run vision-library operations against the shared form
' objects vsCamImage, vsEnviron and tFileIO, and report results or failures on the console. A
' typical handler builds or reuses a tool bound to vsCamImage.oCamImage, sets its properties,
' calls DoIt, Find, Set, or a load or save method, and treats a nonzero or True return as failure,
' printing ErrorString. Settings objects are read with Inq before Set, so fields that are not
' touched keep their current values. Some handlers depend on state left by others: tFileIO keeps
' the file type last set on it, tCountRotPixels persists across clicks, and several tests erase
' the image calibration first.
Imports System.Management
Imports System.Threading
Imports System.IO

Imports ObmeRel
Imports SoftekBarcode

Partial Public Class CameraTestForm
    Inherits System.Windows.Forms.Form

    ' For Example 1


    ' For others

    ' For removing FUP distortion


    Private Sub BinningY_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BinningY.CheckedChanged
        '-----------------------------------------------------------
        '  remove distortion
        '-----------------------------------------------------------
        Dim vsCamInfo = New CamImage.CamImageInfo(vsCamImage.oCamImage)
        ' The processing image and the live image both get the same flag; Inq loads their current
        ' settings so Set writes back only the changed yBinY.
        Dim vsCamInfoLive = New CamImage.CamImageInfo(vsCamImageLive.oCamImage)
        vsCamInfo.Inq()
        vsCamInfoLive.Inq()

        ' The form field yBinY mirrors the 1 or 0 written to both images, following the checkbox.
        If BinningY.Checked Then
            yBinY = 1
            vsCamInfo.yBinY = 1
            vsCamInfoLive.yBinY = 1
        Else
            yBinY = 0
            vsCamInfo.yBinY = 0
            vsCamInfoLive.yBinY = 0
        End If
        vsCamInfo.Set()
        vsCamInfoLive.Set()
    End Sub


    Private Sub RediscoverCams_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RediscoverCams.Click
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        ' For hardware other than FIREWIRE, the acquire setting is cycled through ACQUIRE_NONE and
        ' then back to AcqHardware using two separate Set calls; FIREWIRE is left untouched.
        If AcqHardware <> VisionEnviron.AcquireHardware.FIREWIRE Then
            vsEnvInfo.Inq()
            vsEnvInfo.eAcquireHardware = VisionEnviron.AcquireHardware.ACQUIRE_NONE
            ' Set returning True is treated as failure; it is logged and the second Set still
            ' runs.
            If vsEnvInfo.Set() Then Console.WriteLine("vsEnvInfo.Set() failed")
            vsEnvInfo.eAcquireHardware = AcqHardware
            If vsEnvInfo.Set() Then Console.WriteLine("vsEnvInfo.Set() failed")
        End If
    End Sub

    Private Sub RotatedPixelCounter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotatedPixelCounter.Click
        ' Static keeps _frameCount across clicks, so each click moves the tool and picks a
        ' different show stage.
        Static _frameCount As Integer
        Dim eShowOptions As CountRotPixels.ShowOptions
        eShowOptions = CountRotPixels.ShowOptions.SHOW_PIXEL_BOUNDARIES

        ' The console message treats Calibrate with a count of 0 as erasing the calibration; a
        ' failure is logged but counting still goes ahead.
        Dim tCalib As New Calibrate(vsCamImage.oCamImage, 0)
        If tCalib.DoIt <> 0 Then Console.WriteLine("Erasing the calibration failed")

        ' tCountRotPixels is a form field created on the first click and reused afterwards, so its
        ' settings carry over between clicks.
        If tCountRotPixels Is Nothing Then
            tCountRotPixels = New CountRotPixels(vsCamImage.oCamImage)
        End If
        tCountRotPixels.eMode = CountRotPixels.Mode.PIXCNT_ROT_GRAYSCALE_STATS
        tCountRotPixels.yCircular = 0 'FALSE
        tCountRotPixels.yCountWhitePixels = -1 ' -1 means unknown (calculate if needed)
        tCountRotPixels.yComputeMinPixelExactly = -1 ' calculates if needed
        ' eMode was just set to grayscale stats, so this branch takes threshold 20 unless the mode
        ' line above is changed.
        If tCountRotPixels.eMode = CountRotPixels.Mode.PIXCNT_ROT_BINARY_STATS Then
            tCountRotPixels.iEdgeThreshold = 80
        Else
            tCountRotPixels.iEdgeThreshold = 20
        End If
        ' The center drifts one pixel diagonally per click: the first click uses (200, 280) and
        ' the fourth uses (203, 283).
        tCountRotPixels.tToolRect.dCenter(0) = 200 + _frameCount
        tCountRotPixels.tToolRect.dCenter(1) = 280 + _frameCount
        tCountRotPixels.tToolRect.dAngle = 30
        tCountRotPixels.tToolRect.dWidth = 80
        tCountRotPixels.tToolRect.dHeight = 120
        tCountRotPixels.eDisplayMode = DisplayMode.PERMANENT
        ' Temp code to shuffle image showing during tests
        tCountRotPixels.iShowStage = eShowOptions
        Dim j() As Integer = New Integer() {CountRotPixels.ShowOptions.SHOW_PIXEL_BOUNDARIES,
                CountRotPixels.ShowOptions.SHOW_PIXEL_COUNTS,
                CountRotPixels.ShowOptions.SHOW_ANGLES_AND_NUMBER,
                CountRotPixels.ShowOptions.SHOW_DIVISION_LINES,
                CountRotPixels.ShowOptions.SHOW_CIRCULAR_PIXELS,
                CountRotPixels.ShowOptions.SHOW_SAMPLING_POINTS}
        ' This replaces the eShowOptions value assigned above; j cycles the six options, e.g. the
        ' 8th click has _frameCount 7, 7 Mod 6 = 1, giving SHOW_PIXEL_COUNTS.
        tCountRotPixels.iShowStage = j(_frameCount Mod 6)
        ' The counter is incremented before DoIt, so a failed run still advances the position and
        ' the stage cycle.
        _frameCount += 1
        ' A nonzero DoIt aborts before any results are printed; nonzero iResultFlags after a
        ' successful DoIt is only logged, and the results are still printed.
        If tCountRotPixels.DoIt <> 0 Then
            Console.WriteLine("CountRotPixels failed")
            Console.WriteLine(tCountRotPixels.ErrorString)
            Exit Sub
        ElseIf tCountRotPixels.iResultFlags <> 0 Then
            Console.WriteLine(tCountRotPixels.ErrorString)
        End If
        Console.WriteLine("CountRotPixels with mask area " & tCountRotPixels.iMaskPixelCount & " returned:")

        ' Only the fields for the current mode are printed; with the mode set above, the grayscale
        ' case runs.
        Select Case tCountRotPixels.eMode
            Case CountRotPixels.Mode.PIXCNT_ROT_BINARY_STATS
                Console.WriteLine("Bin count = " & tCountRotPixels.iBinaryCount & _
                        ", Centroid = (" & tCountRotPixels.dCentroid(0) & _
                        ", " & tCountRotPixels.dCentroid(1) & ")")
            Case CountRotPixels.Mode.PIXCNT_ROT_GRAYSCALE_STATS
                Console.WriteLine("Pixel sum = " & tCountRotPixels.dPixelSum & _
                    ", SumSq = " & tCountRotPixels.dPixelSumSqr & _
                    ", iMinPix = " & tCountRotPixels.iMinPixelVal & _
                    ", iMaxPix = " & tCountRotPixels.iMaxPixelVal & _
                    ", mean = " & tCountRotPixels.dMean & _
                    ", StdDev = " & tCountRotPixels.dStdDev)
            Case CountRotPixels.Mode.PIXCNT_ROT_EDGE_COUNT
                Console.WriteLine("Edge count = " & tCountRotPixels.iEdgeCount)
        End Select
    End Sub

    Private Sub TempTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TempTest.Click
        Dim tLightControl As New LightControl(vsCamImage.oCamImage)
        Dim bSupported As Boolean
        ' The support check is only reported; bank and brightness are sent even when it returns
        ' False.
        bSupported = tLightControl.IsSupported()
        Console.WriteLine("LightControl supported: " & bSupported)
        tLightControl.bankSelect = 2
        Try
            ' CInt rounds numeric text ("12.6" gives 13) and throws on empty or non-numeric text,
            ' in which case brightness falls back to 0.
            tLightControl.ledBrightness = CInt(txtTestArg.Text)
        Catch
            tLightControl.ledBrightness = 0
        End Try
        ' The return value of DoIt is not checked here.
        tLightControl.DoIt()
    End Sub

    Private Sub TempTest2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TempTest2.Click
        Dim k, j, iterations, sign, offset, spacing, radius As Integer
        ' Bounds (10, 10) give 11 x 11 slots, but only indices 0 to 9 are filled and used, forming
        ' a 10 x 10 grid of 100 tools.
        Dim tCountRotPixels(10, 10) As CountRotPixels
        Dim tCalib As New Calibrate(vsCamImage.oCamImage, 0)
        If tCalib.DoIt <> 0 Then Console.WriteLine("Erasing the calibration failed")
        ' Centers are offset + index * spacing, so the grid runs from 50 to 410 on both axes, with
        ' each tool 30 x 30 at 30 degrees.
        offset = 50
        radius = 30
        spacing = 40
        For k = 0 To 9
            For j = 0 To 9
                If tCountRotPixels(k, j) Is Nothing Then
                    tCountRotPixels(k, j) = New CountRotPixels(vsCamImage.oCamImage)
                End If
                tCountRotPixels(k, j).eMode = CountRotPixels.Mode.PIXCNT_ROT_EDGE_COUNT
                ' yCircular is set to -1 (VB True) here, whereas RotatedPixelCounter_Click sets it
                ' to 0.
                tCountRotPixels(k, j).yCircular = -1
                If tCountRotPixels(k, j).eMode = CountRotPixels.Mode.PIXCNT_ROT_BINARY_STATS Then
                    tCountRotPixels(k, j).iEdgeThreshold = 128
                Else
                    tCountRotPixels(k, j).iEdgeThreshold = 20
                End If
                tCountRotPixels(k, j).iShowStage = CountRotPixels.ShowOptions.SHOW_PIXEL_BOUNDARIES
                tCountRotPixels(k, j).tToolRect.dCenter(0) = offset + (k * spacing)
                tCountRotPixels(k, j).tToolRect.dCenter(1) = offset + (j * spacing)
                tCountRotPixels(k, j).tToolRect.dAngle = 30
                tCountRotPixels(k, j).tToolRect.dWidth = radius
                tCountRotPixels(k, j).tToolRect.dHeight = radius
                tCountRotPixels(k, j).eDisplayMode = DisplayMode.PERMANENT
            Next
        Next

        ' The result of this first call is discarded; the later ElapsedTime.Seconds call is read
        ' as the time since this point.
        ElapsedTime.Seconds()
        iterations = 100
        sign = 1
        ' Each pass nudges every tool's center and angle by sign, which flips after the pass, so
        ' tools alternate between start and start + 1; after 100 passes they are back at the
        ' start.
        For k = 1 To iterations
            For m = 0 To 9
                For n = 0 To 9
                    tCountRotPixels(m, n).tToolRect.dCenter(0) = tCountRotPixels(m, n).tToolRect.dCenter(0) + sign
                    tCountRotPixels(m, n).tToolRect.dCenter(1) = tCountRotPixels(m, n).tToolRect.dCenter(1) + sign
                    tCountRotPixels(m, n).tToolRect.dAngle = tCountRotPixels(m, n).tToolRect.dAngle + sign
                    ' Failures are logged per tool and the loop keeps going, so the timing
                    ' includes failed runs.
                    If tCountRotPixels(m, n).DoIt <> 0 Then
                        Console.WriteLine("CountRotPixels failed")
                        Console.WriteLine(tCountRotPixels(m, n).ErrorString)
                    ElseIf tCountRotPixels(m, n).iResultFlags <> 0 Then
                        Console.WriteLine(tCountRotPixels(m, n).ErrorString)
                    End If
                Next
            Next
            sign *= -1
        Next
        ' Seconds * 1000 / iterations gives milliseconds per pass over all 100 tools; e.g. 2.5 s
        ' gives 25 ms.
        Console.WriteLine("Milliseconds elapsed time for 100 windows = " & ((ElapsedTime.Seconds) * 1000 / iterations))

        ' Each grid tool is disposed before the local array goes out of scope.
        For k = 0 To 9
            For j = 0 To 9
                tCountRotPixels(k, j).Dispose()
            Next
        Next
    End Sub

    Private Sub DisplayRedImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayRedImage.Click
        ' The red plane of vsCamImage is shown; the green and blue handlers below differ only in
        ' the image passed.
        vsEnviron.Display(vsCamImage.oRedImage, -1, -1)
    End Sub

    Private Sub DisplayGreenImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayGreenImage.Click
        vsEnviron.Display(vsCamImage.oGreenImage, -1, -1)
    End Sub

    Private Sub DisplayBlueImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayBlueImage.Click
        vsEnviron.Display(vsCamImage.oBlueImage, -1, -1)
    End Sub


    Private Sub SaveImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveImage.Click
    End Sub

    Private Sub SaveMonochrome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveMonochrome.Click
        Dim jj As Integer
        Dim startTime, endTime As Double
        Const Count As Integer = 100
        ' Type and name set on the shared tFileIO stay in place for later loads that set only a
        ' file name.
        tFileIO.eFileType = LoadStoreImage.FileType.FFORMAT_PNG
        tFileIO.pcFileName = "Monochrome.png"
        ' DateAndTime.Timer counts seconds since midnight, so the average is in seconds per save,
        ' and a run that crosses midnight gives a negative difference.
        startTime = DateAndTime.Timer
        ' The same file is overwritten 100 times so the save cost can be averaged.
        For jj = 1 To Count
            ' SaveImageData returning True is treated as failure; the loop continues regardless.
            If tFileIO.SaveImageData(vsCamImage.oCamImage) Then
                Console.WriteLine("Failed to save Monochrome image")
                Console.WriteLine(tFileIO.ErrorString)
            End If
        Next jj
        endTime = DateAndTime.Timer
        Console.WriteLine("Average time for " & Count & " saves is " & (endTime - startTime) / Count)
    End Sub


    Private Sub SaveRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveRed.Click
        ' Type and name are both set before saving, so this save does not depend on earlier
        ' handlers.
        tFileIO.eFileType = LoadStoreImage.FileType.FFORMAT_BMP
        tFileIO.pcFileName = "Red.bmp"
        If tFileIO.SaveImageData(vsCamImage.oRedImage) Then
            Console.WriteLine("Failed to save image Red.bmp")
            Console.WriteLine(tFileIO.ErrorString)
        Else
            Console.WriteLine("Red image saved as Red.bmp")
        End If
    End Sub


    Private Sub SaveGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveGreen.Click
        tFileIO.eFileType = LoadStoreImage.FileType.FFORMAT_BMP
        tFileIO.pcFileName = "Green.bmp"
        If tFileIO.SaveImageData(vsCamImage.oGreenImage) Then
            Console.WriteLine("Failed to save image Green.bmp")
            Console.WriteLine(tFileIO.ErrorString)
        Else
            Console.WriteLine("Green image saved as Green.bmp")
        End If
    End Sub

    Private Sub SaveBlue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBlue.Click
        tFileIO.eFileType = LoadStoreImage.FileType.FFORMAT_BMP
        tFileIO.pcFileName = "Blue.bmp"
        If tFileIO.SaveImageData(vsCamImage.oBlueImage) Then
            Console.WriteLine("Failed to save image BLue.bmp")
            Console.WriteLine(tFileIO.ErrorString)
        Else
            Console.WriteLine("Blue image saved as Blue.bmp")
        End If
    End Sub

    Private Sub LoadImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadImage.Click
        tFileIO.eFileType = LoadStoreImage.FileType.FFORMAT_BMP
        tFileIO.pcFileName = "Part1.bmp"
        ' The loop runs 11 times (0 to 10), reloading and redisplaying the same file each time.
        For i = 0 To 10
            If tFileIO.LoadImageData(vsCamImage.oCamImage) Then
                Console.WriteLine("Failed to load image")
                Console.WriteLine(tFileIO.ErrorString)
            Else
                Console.WriteLine("Image loaded")
                vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
            End If
        Next
    End Sub

    Private Sub TiltTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TiltTest.Click
        Dim imageCenter(1), mmCenter541(1), mmCenter1278(1), mmDist As Double
        Dim tiltX, tiltY, minMMPerPixel As Double
        Dim mmPerPixelCenter541(1), mmPerPixelCenter1278(1) As Double
        ' Only the name is set, so the load uses whatever eFileType tFileIO last held: BMP after
        ' LoadImage or a plane save, PNG after SaveMonochrome.
        tFileIO.pcFileName = "ExtremeCalib.bmp"
        ' A failed load is logged, and the test goes on with the image already present.
        If tFileIO.LoadImageData(vsCamImage.oCamImage) Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString)
        Else
            vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
        End If

        Dim vsCalLoadStore As New CalibLoadStore
        Dim vsCamInfo As CamImage.CamImageInfo
        ' LoadCalib returning True is treated as failure; the tilt is still computed from whatever
        ' calibration the image then has.
        If vsCalLoadStore.LoadCalib(vsCamImage.oCamImage, "ExtremeCalib.dat") Then
            Console.WriteLine("File Calib.dat not present")
            Console.WriteLine(vsCalLoadStore.ErrorString)
        End If
        vsCamInfo = New CamImage.CamImageInfo(vsCamImage.oCamImage)
        vsCamInfo.Inq()
        Console.WriteLine("X and Y pixel sizes in mm are " & vsCamInfo.dXPixelSize & " and " & vsCamInfo.dYPixelSize)

        ' Find the tilt of the platform by mapping the ends of a central line
        ' The image is tilted in the X axis if TL and BL points indicate different sizes
        ' Also, in the same example the image is tilted in the Y axis if TL and TR points
        'indicate different sizes.
        imageCenter(0) = 0
        ' Points lie on the vertical middle, e.g. height 480 gives 240 - 0.5 = 239.5, midway
        ' between rows 239 and 240; x is 0 here and width - 1 next.
        imageCenter(1) = vsCamInfo.iBufHeight / 2 - 1 / 2
        vsCamImage.PixelToMM(imageCenter, mmCenter541)
        vsCamImage.MMPerPixel(imageCenter, mmPerPixelCenter541)
        imageCenter(0) = vsCamInfo.iBufWidth - 1
        imageCenter(1) = vsCamInfo.iBufHeight / 2 - 1 / 2
        vsCamImage.PixelToMM(imageCenter, mmCenter1278)
        vsCamImage.MMPerPixel(imageCenter, mmPerPixelCenter1278)

        ' Work out the difference between the two sizes.
        mmDist = mmCenter541(0) - mmCenter1278(0)
        Dim sign As Double
        ' tiltY holds the mm Y difference between the two ends for now and is given its real value
        ' at the end.
        tiltY = mmCenter541(1) - mmCenter1278(1)
        ' mmDist becomes the straight-line mm distance between the left and right samples.
        mmDist = System.Math.Sqrt(mmDist * mmDist + tiltY * tiltY)
        ' The smaller X mm-per-pixel of the two ends is used; sign is -1 when the left end has the
        ' smaller value.
        If mmPerPixelCenter541(0) < mmPerPixelCenter1278(0) Then
            minMMPerPixel = mmPerPixelCenter541(0)
            sign = -1
        Else
            minMMPerPixel = mmPerPixelCenter1278(0)
            sign = 1
        End If
        ' This takes acos of (pixel span times the smaller scale) divided by the mm distance:
        ' width 640, 0.1 mm/pixel and 65 mm give 64/65 ≈ 0.985, about 10 degrees. A ratio above 1
        ' makes Math.Acos return NaN.
        tiltX = sign * System.Math.Acos(vsCamInfo.iBufWidth * minMMPerPixel / mmDist)
        Console.WriteLine("X tilt is " & tiltX * 180.0 / Math.PI & " degrees")

        ' The same method is repeated along the vertical center line, from row 0 to row height -
        ' 1, with x = width/2 - 0.5.
        imageCenter(0) = vsCamInfo.iBufWidth / 2 - 1 / 2
        imageCenter(1) = 0
        vsCamImage.PixelToMM(imageCenter, mmCenter541)
        vsCamImage.MMPerPixel(imageCenter, mmPerPixelCenter541)
        imageCenter(0) = vsCamInfo.iBufWidth / 2 - 1 / 2
        imageCenter(1) = vsCamInfo.iBufHeight - 1
        vsCamImage.PixelToMM(imageCenter, mmCenter1278)
        vsCamImage.MMPerPixel(imageCenter, mmPerPixelCenter1278)
        ' Work out the difference between the two sizes.  Then make them absolute.
        mmDist = mmCenter541(0) - mmCenter1278(0)
        ' tiltX has already been printed, so it is reused here for the mm Y difference.
        tiltX = mmCenter541(1) - mmCenter1278(1)
        mmDist = System.Math.Sqrt(mmDist * mmDist + tiltX * tiltX)
        ' The Y scales are made absolute so that the comparison is by magnitude.
        mmPerPixelCenter541(1) = System.Math.Abs(mmPerPixelCenter541(1))
        mmPerPixelCenter1278(1) = System.Math.Abs(mmPerPixelCenter1278(1))
        If mmPerPixelCenter541(1) < mmPerPixelCenter1278(1) Then
            minMMPerPixel = mmPerPixelCenter541(1)
            sign = -1
        Else
            minMMPerPixel = mmPerPixelCenter1278(1)
            sign = 1
        End If
        ' iBufHeight is used as the pixel span for the vertical line.
        tiltY = sign * System.Math.Acos(vsCamInfo.iBufHeight * minMMPerPixel / mmDist)
        Console.WriteLine("Y tilt is " & tiltY * 180.0 / Math.PI & " degrees")
    End Sub

    Private Sub TimeIt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeIt.Click
        Dim tSourceRect As vbVsToolRect

        tSourceRect = New vbVsToolRect()
        ' dCenter must be allocated before it is assigned; three elements are allocated, of which
        ' two are set.
        tSourceRect.dCenter = New Double(2) {}
        tSourceRect.dCenter(0) = 664
        tSourceRect.dCenter(1) = 576.5
        tSourceRect.dAngle = 0
        tSourceRect.dWidth = 1024
        tSourceRect.dHeight = 1024
        ' As in TiltTest_Click, eFileType comes from the last handler that set it.
        tFileIO.pcFileName = "PV_FinderJitterTest_find_circle_1.bmp"
        If tFileIO.LoadImageData(vsCamImage.oCamImage) Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString)
        Else
            vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
        End If


        Dim vsCalLoadStore As New CalibLoadStore
        If vsCalLoadStore.LoadCalib(vsCamImage.oCamImage, "SimpleCalibration.dat") Then
            Console.WriteLine("Calib file not present")
            Console.WriteLine(vsCalLoadStore.ErrorString)
        End If

        ' The constructor loads the template from the .tp file; nonzero iResultFlags is logged but
        ' the test continues.
        Dim vsFTemplate As New FTemplate(vsCamImage.oCamImage, "PV_FinderJitterTest_find_circle_1.tp")
        If vsFTemplate.iResultFlags Then
            Console.WriteLine("LoadFTemplate failed")
            Console.WriteLine(vsFTemplate.ErrorString)
        End If
        ' This is a two-slot array with only slot 0 filled; the Finder constructor and Find are
        ' each passed a count of 1 with it.
        Dim aFTemplate(1) As FTemplate
        aFTemplate(0) = vsFTemplate
        Dim tSearchRect As New vbVsToolRect
        tSearchRect.dCenter = New Double(1) {}
        tSearchRect.dCenter(0) = 320
        tSearchRect.dCenter(1) = 240
        tSearchRect.dWidth = IMAGE_WIDTH
        tSearchRect.dHeight = IMAGE_HEIGHT
        Dim vsFinder As New Finder(vsCamImage.oCamImage, tSearchRect, 1, aFTemplate, 20)
        If vsFinder.iResultFlags Then
            Console.WriteLine(vsFinder.ErrorString)
            ' Any nonzero flag prints ErrorString; it is also reported as a creation failure only
            ' when one of the low 16 bits is set.
            If vsFinder.iResultFlags And 65535 Then
                Console.WriteLine("Finder creation failed")
                Console.WriteLine(vsFinder.ErrorString)
            End If
        End If
        vsFinder.eDisplayMode = DisplayMode.PERMANENT
        vsFinder.yDisplayCross = -1
        ' There are 501 finds (0 to 500) that print each recognition time; these are not part of
        ' the statistics below.
        For i = 0 To 500
            If vsFinder.Find(1, aFTemplate) <= 0 Then
                Console.WriteLine("Finder failed")
                Console.WriteLine(vsFinder.ErrorString)
            Else
                Console.WriteLine(i & " " & vsFinder.dRecogTime)
            End If
        Next

        Dim geom As New Geometry()
        Dim meanTime As Double
        Dim sumSqTimes As Double
        ' minTime starts at 10000, so the first time below that replaces it; maxTime starts at 0.
        Dim minTime As Double = 10000
        Dim maxTime As Double = 0
        Dim testNumber As Int32 = 5000
        Dim thisTime As Double
        meanTime = 0
        sumSqTimes = 0
        For i = 0 To testNumber - 1
            ' A failed find is logged, but its dRecogTime still enters the statistics.
            If vsFinder.Find(1, aFTemplate) <= 0 Then
                Console.WriteLine("Finder failed")
                Console.WriteLine(vsFinder.ErrorString)
            End If
            thisTime = vsFinder.dRecogTime
            If thisTime < minTime Then minTime = thisTime
            If thisTime > maxTime Then maxTime = thisTime

            ' meanTime holds the running sum and is divided by testNumber only when printed;
            ' StandardDeviation receives the sum, the sum of squares and the count.
            meanTime += thisTime
            sumSqTimes += thisTime * thisTime
        Next
        Console.WriteLine("Min and max times: " & minTime & " " & maxTime)
        Console.WriteLine("Mean: " & meanTime / testNumber)
        Console.WriteLine("SD: " & geom.StandardDeviation(meanTime, sumSqTimes, testNumber))

        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
        ' Finder and template are disposed before the transform part starts.
        vsFinder.Dispose()
        vsFTemplate.Dispose()


        ' The source rectangle is reset to the values set at the top, which are unchanged in
        ' between.
        tSourceRect.dCenter(0) = 664
        tSourceRect.dCenter(1) = 576.5
        tSourceRect.dAngle = 0
        tSourceRect.dWidth = 1024
        tSourceRect.dHeight = 1024
        Dim vsTransform As New Transform(vsCamImage.oCamImage, -1, tSourceRect, vsCamImage.oCamImage)
        ' dTrans is a 3 x 3 matrix filled row by row with fixed coefficients.
        vsTransform.dTrans(0, 0) = 1.04765
        vsTransform.dTrans(0, 1) = 0.03177
        vsTransform.dTrans(0, 2) = 158.864
        vsTransform.dTrans(1, 0) = 0.04137
        vsTransform.dTrans(1, 1) = 1.02758
        vsTransform.dTrans(1, 2) = 137.93
        vsTransform.dTrans(2, 0) = 0.0003
        vsTransform.dTrans(2, 1) = 0.0002
        vsTransform.dTrans(2, 2) = 1.0001

        Dim iterations As Integer = 100
        ' Timing
        ElapsedTime.Seconds()

        For c = 0 To iterations - 1
            If vsTransform.DoIt <> 0 Then
                Console.WriteLine("Transform failed")
                Console.WriteLine(vsTransform.ErrorString)
            End If
        Next

        ' Seconds * 10 equals seconds * 1000 / 100, so it gives milliseconds per transform only
        ' while iterations is 100; e.g. 0.3 s gives 3 ms.
        Console.WriteLine("Time per Transform = " & ((ElapsedTime.Seconds) * 10) & " ms")
        vsTransform.Dispose()
    End Sub

    Private Sub DisplayGrayscale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayGrayscale.Click
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        vsEnvInfo.Inq()
        ' 0 clears the colour-display flag, while DisplayColor_Click sets it to -1 (VB True); Inq
        ' first keeps the other environment settings.
        vsEnvInfo.yDisplayColorImages = 0
        If vsEnvInfo.Set() Then Console.WriteLine("vsEnvInfo.Set() failed")
    End Sub

    Private Sub DisplayColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayColor.Click
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        vsEnvInfo.Inq()
        vsEnvInfo.yDisplayColorImages = -1
        If vsEnvInfo.Set() Then Console.WriteLine("vsEnvInfo.Set() failed")
    End Sub

    Private Sub MenuItemThreshold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemThreshold.Click
        Dim vsSubimages As CamImage
        Dim ToolRect As New vbVsToolRect()
        ' A 400 x 300 rectangle centered at (320, 240), covering x 120 to 520 and y 90 to 390.
        ToolRect.dCenter = New Double(2) {}
        ToolRect.dCenter(0) = 320
        ToolRect.dCenter(1) = 240
        ToolRect.dAngle = 0
        ToolRect.dWidth = 400
        ToolRect.dHeight = 300

        ' A scratch buffer the size of the full image holds a copy of the rectangle so the region
        ' can be restored after thresholding.
        vsSubimages = New CamImage(vsEnviron.oVisionEnv, vsCamImage.oCamImage, _
               0, _
               IMAGE_WIDTH, _
               IMAGE_HEIGHT, _
               BufferType, _
               CamImage.ImagePixelSize.BUFFER_HOST_BYTE, _
               -1)

        ' Copy
        Dim vbCopy As New Copy(vsCamImage.oCamImage, -1, ToolRect, _
                0, _
                vsSubimages.oCamImage)
        ' A nonzero DoIt is failure; the copy object is disposed right away since it is not used
        ' again.
        If vbCopy.DoIt Then
            Console.WriteLine("Copy failed")
            Console.WriteLine(vbCopy.ErrorString)
        End If
        vbCopy.Dispose()

        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        vsEnvInfo.Inq()

        ' Colour display is switched off before thresholding and is not switched back on at the
        ' end.
        vsEnvInfo.yDisplayColorImages = 0
        If vsEnvInfo.Set() Then Console.WriteLine("vsEnvInfo.Set() failed")
        ' oCamImage is passed as both the input and the output image, within ToolRect.
        Dim thresh As New Threshold(vsCamImage.oCamImage, 7, 128, 255, ToolRect, _
                    vsCamImage.oCamImage, 7, 0)

        If thresh.DoIt Then
            Console.WriteLine("Thresh failed")
            Console.WriteLine(thresh.ErrorString)
        End If

        ' The image is displayed after the first threshold; the threshold then runs again on the
        ' result and the image is displayed a second time.
        vsEnviron.Display(vsCamImage.oCamImage, 0, -1)

        ' Get first time
        If thresh.DoIt Then
            Console.WriteLine("Thresh failed")
            Console.WriteLine(thresh.ErrorString)
        End If

        ' Get second time
        vsEnviron.Display(vsCamImage.oCamImage, 0, -1)

        ' The saved region is copied back from vsSubimages to undo the thresholding; this must
        ' happen before vsSubimages is disposed.
        Dim vbcopy2 As New Copy(vsSubimages.oCamImage, -1, ToolRect, _
                0, _
                vsCamImage.oCamImage)
        vbcopy2.DoIt()
        vbcopy2.Dispose()


        thresh.Dispose()
        vsSubimages.Dispose()
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        'create object

        Dim tCalib As New Calibrate(vsCamImage.oCamImage, 4)
        Dim i As Integer
        ' World points are image points scaled by 0.27 mm per pixel in X and 0.35 in Y.
        Dim mmPerPixelXExample3 As Double = 0.27
        Dim mmPerPixelYExample3 As Double = 0.35

        'set calibration
        Dim tCalibNo As New Calibrate(vsCamImage.oCamImage, 0)
        ' The existing calibration is erased with a 0-point Calibrate before the 4-point one runs.
        If tCalibNo.DoIt Then Console.WriteLine("Erasing the calibration failed")

        ' The four image points are the corners of a unit pixel square: (0,0), (1,0), (1,1),
        ' (0,1).
        tCalib.dImagePts(0, 0) = 0
        tCalib.dImagePts(0, 1) = 0
        tCalib.dImagePts(1, 0) = 1
        tCalib.dImagePts(1, 1) = 0
        tCalib.dImagePts(2, 0) = 1
        tCalib.dImagePts(2, 1) = 1
        tCalib.dImagePts(3, 0) = 0
        tCalib.dImagePts(3, 1) = 1

        ' E.g. image point (1, 1) maps to world point (0.27, 0.35).
        For i = 0 To 3
            tCalib.dWorldPts(i, 0) = tCalib.dImagePts(i, 0) * mmPerPixelXExample3
            tCalib.dWorldPts(i, 1) = tCalib.dImagePts(i, 1) * mmPerPixelYExample3
        Next

        ' No ErrorString is printed when this calibration fails.
        If tCalib.DoIt Then
            Console.WriteLine("Calibrate failed")
        End If
    End Sub
End Class
