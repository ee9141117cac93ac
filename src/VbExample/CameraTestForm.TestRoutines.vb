Imports ObmeRel

Partial Public Class CameraTestForm
    Inherits Form

#Region "Dimensioning and instancing the VisionTasks"

    Public Const IMAGE_WIDTH As Integer = 1920
    Public Const IMAGE_HEIGHT As Integer = 1080

#End Region

#Region "Test Routines"

    Private Sub TestFitLine_Click( _
         ByVal sender As System.Object, _
         ByVal e As System.EventArgs _
    ) Handles TestFitLine.Click
        ' Fit a line to the edges found inside the tool rectangle

        tLineFitter.tToolRect.dCenter(0) = 280
        tLineFitter.tToolRect.dCenter(1) = 750
        tLineFitter.tToolRect.dAngle = 270
        tLineFitter.tToolRect.dWidth = 160
        tLineFitter.tToolRect.dHeight = 130
        tLineFitter.sThresh = 10
        tLineFitter.sUseWhichEdges = LineFitter.UseWhichEdges.BlackToWhite
        tLineFitter.sMaxEdgePoints = 70
        tLineFitter.eDisplayMode = DisplayMode.EXTVISION5_OVRL_DISP_VIS1
        tLineFitter.yDrawFittedLineOnly = 0
        tLineFitter.eDrawEdgePoints = LineFitter.DrawEdgePoints.Diamonds

        ' FitLine returns 0 on success; for any other value the found centre and angle are not
        ' printed.
        If (tLineFitter.FitLine() = 0) Then
            Console.WriteLine("FitLine found loc is (" & tLineFitter.dFoundCenter(0) & ", " & tLineFitter.dFoundCenter(1) & ") with angle " & tLineFitter.dFoundAngle)
        Else
            Console.WriteLine("FitLine failed")
            Console.WriteLine(tLineFitter.ErrorString)
        End If
        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
    End Sub

    Private Sub TestHandles_Click( _
         ByVal sender As System.Object, _
         ByVal e As System.EventArgs _
    ) Handles TestHandles.Click
        ' Create a calibration object to convert from pixels to physical space
        ' and back again
        Dim vbCalibLoadStore As New CalibLoadStore

        ' Every tool provides handles for dragging its inputs and outputs.
        ' The handle positions are calculated from the tool's parameters,
        ' and after the handles are moved, the Redefine methods compute the
        ' tool's parameters back from the new handle positions.
        '
        ' Note that the handle definitions are in the image pixel space.
        '
        ' Let's begin by creating a small array to use for handle definitions:
        Dim yHandleDefs2(5, 1) As Double

        ' ... and a fresh set of handle positions
        iNumHandles = 0

        ' Start doing various test setups. Begin with the EdgeLocator:
        tEdgeLocator.dStart(0) = 853
        tEdgeLocator.dStart(1) = -27
        tEdgeLocator.dLength = 84
        tEdgeLocator.dAngle = -16
        tEdgeLocator.sThresh = 20
        tEdgeLocator.eDisplayMode = DisplayMode.EXTVISION5_OVRL_DISP_VIS2
        tEdgeLocator.yPerspectiveAngle = -1
        tEdgeLocator.LocateEdges()

        ' Query the tool for the handle positions of its inputs (i.e. the
        ' tEdgeLocator.dStart and tEdgeLocator.dLength and tEdgeLocator.dAngle properties)
        CalcEdgeLocatorHandles(vsCamImage, tEdgeLocator, dDispHandles)
        ' The call above was given dDispHandles itself, so its two handles are counted here by
        ' hand; every later append goes to row iNumHandles.
        iNumHandles += 2

        ' Take a look at another example of this. This time, move the start point,
        ' collect a new set of handles in array yHandleDefs2, drag them and redefine
        ' the tool according to where those handles are dragged.
        tEdgeLocator.dStart(0) = 94
        tEdgeLocator.dStart(1) = 585
        tEdgeLocator.LocateEdges()

        CalcEdgeLocatorHandles(vsCamImage, tEdgeLocator, yHandleDefs2)
        Dim i As Integer
        ' The undragged handles are appended before yHandleDefs2 is edited, so the display keeps
        ' both the original and the moved positions.
        For i = 0 To 1
            dDispHandles(iNumHandles, 0) = yHandleDefs2(i, 0)
            dDispHandles(iNumHandles, 1) = yHandleDefs2(i, 1)
            iNumHandles += 1
        Next i

        ' Drag both handles of the line beginning at (94, 585)
        ' down and to the right.
        yHandleDefs2(0, 0) = yHandleDefs2(0, 0) + 10
        yHandleDefs2(0, 1) = yHandleDefs2(0, 1) + 5
        yHandleDefs2(1, 0) = yHandleDefs2(1, 0) + 10
        yHandleDefs2(1, 1) = yHandleDefs2(1, 1) + 5
        ' Both handles move by the same (+10, +5), so the tool is redefined from a shifted copy of
        ' its own handles.
        RedefineEdgeLocator(vsCamImage, yHandleDefs2, tEdgeLocator)

        ' Relocate the edges
        tEdgeLocator.LocateEdges()

        ' Now copy the handles into the display array dDispHandles
        For i = 0 To 1
            dDispHandles(iNumHandles, 0) = yHandleDefs2(i, 0)
            dDispHandles(iNumHandles, 1) = yHandleDefs2(i, 1)
            iNumHandles += 1
        Next i

        ' Try a rectangle now, using the Convolve tool.
        '
        ' First, set up the rectangle to be convolved.
        Dim tToolRect As vbVsToolRect
        ' tToolRect is declared without New, so its dCenter array starts as Nothing and must be
        ' sized before the centre is set; ReDim (2) gives three elements, of which 0 and 1 are
        ' used.
        ReDim tToolRect.dCenter(2)
        tToolRect.dCenter(0) = 400
        tToolRect.dCenter(1) = 300
        tToolRect.dAngle = 0
        tToolRect.dWidth = 300
        tToolRect.dHeight = 200
        ' Input and output are both vsCamImage.oCamImage, so the sharpening rewrites the displayed
        ' image in place; the second DoIt further down sharpens again on top of this result.
        Dim vbConvolve1 As New Convolve( _
             vsCamImage.oCamImage, 7, tToolRect, vsCamImage.oCamImage _
        )
        vbConvolve1.vbFilterType = Convolve.FilterType.CONV_FILTER_SHARP
        vbConvolve1.eInDisplayMode = DisplayMode.EXTVISION5_OVRL_DISP_VIS2
        vbConvolve1.DoIt()
        ' Redraw the image to show the effects
        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)

        ' Ok. Get those handles.
        CalcEdgeRectangleHandles(vsCamImage, tToolRect, yHandleDefs2)

        ' Save all of the edge rectangle handles in dDispHandles for future drawing
        For i = 0 To 3
            dDispHandles(iNumHandles, 0) = yHandleDefs2(i, 0)
            dDispHandles(iNumHandles, 1) = yHandleDefs2(i, 1)
            iNumHandles += 1
        Next i

        ' Each handle moves by a different amount, so the redefined rectangle differs from the
        ' original by more than a shift.
        yHandleDefs2(0, 0) = yHandleDefs2(0, 0) + 12
        yHandleDefs2(0, 1) = yHandleDefs2(0, 1) + 20
        yHandleDefs2(1, 0) = yHandleDefs2(1, 0) + 15
        yHandleDefs2(1, 1) = yHandleDefs2(1, 1) + 10
        yHandleDefs2(2, 0) = yHandleDefs2(2, 0) + 8
        yHandleDefs2(2, 1) = yHandleDefs2(2, 1) + 17
        yHandleDefs2(3, 0) = yHandleDefs2(3, 0) + 12
        yHandleDefs2(3, 1) = yHandleDefs2(3, 1) + 18

        ' Redefine the rectangle. This puts the tool rectangle back in the tToolRect
        ' form instead of encapsulating handles
        RedefineRectangle(vsCamImage, yHandleDefs2, vbConvolve1.tToolRect)

        ' Convolve it again to see if the new values work!
        vbConvolve1.DoIt()

        ' And stick those handle points into the display
        For i = 0 To 3
            ' The dragged positions are appended after the four original ones, so both sets are
            ' drawn.
            dDispHandles(iNumHandles, 0) = yHandleDefs2(i, 0)
            dDispHandles(iNumHandles, 1) = yHandleDefs2(i, 1)
            iNumHandles += 1
        Next i

        ' Now test for 2 more handle creation routines: The LineFitter AND the ArcFitter
        ' First the LineFitter.
        tLineFitter.tToolRect.dCenter(0) = 530
        tLineFitter.tToolRect.dCenter(1) = 300
        tLineFitter.tToolRect.dAngle = 30
        tLineFitter.tToolRect.dWidth = 320
        tLineFitter.tToolRect.dHeight = 260
        tLineFitter.eDisplayMode = DisplayMode.EXTVISION5_OVRL_DISP_VIS2
        tLineFitter.FitLine()

        ' Ok now we can have handles
        CalcArcLineFitterHandles(vsCamImage, tLineFitter.tToolRect.dCenter, _
             tLineFitter.tToolRect.dAngle, _
             tLineFitter.tToolRect.dWidth, tLineFitter.tToolRect.dHeight, yHandleDefs2 _
        )

        ' And grab those handles
        For i = 0 To 4
            ' The line fitter box gives five handles, rows 0 to 4 of yHandleDefs2, which has six
            ' rows, 0 to 5.
            dDispHandles(iNumHandles, 0) = yHandleDefs2(i, 0)
            dDispHandles(iNumHandles, 1) = yHandleDefs2(i, 1)
            iNumHandles += 1
        Next i

        yHandleDefs2(0, 0) = yHandleDefs2(0, 0) + 12
        yHandleDefs2(0, 1) = yHandleDefs2(0, 1) + 20
        yHandleDefs2(1, 0) = yHandleDefs2(1, 0) + 15
        yHandleDefs2(1, 1) = yHandleDefs2(1, 1) + 10
        yHandleDefs2(2, 0) = yHandleDefs2(2, 0) + 8
        yHandleDefs2(2, 1) = yHandleDefs2(2, 1) + 17
        yHandleDefs2(3, 0) = yHandleDefs2(3, 0) + 12
        yHandleDefs2(3, 1) = yHandleDefs2(3, 1) + 18

        ' Redefine the rectangle. This puts the tool rectangle back in the tToolRect
        ' form instead of encapsulating handles
        RedefineArcLineFitter(vsCamImage, yHandleDefs2, tLineFitter.tToolRect.dCenter, _
             tLineFitter.tToolRect.dAngle, _
             tLineFitter.tToolRect.dWidth, tLineFitter.tToolRect.dHeight)

        ' Fit the line again with the redefined rectangle
        tLineFitter.FitLine()

        ' And stick those handle points into the display
        For i = 0 To 3
            ' Only handles 0 to 3 were moved above; the fifth one is not appended a second time.
            dDispHandles(iNumHandles, 0) = yHandleDefs2(i, 0)
            dDispHandles(iNumHandles, 1) = yHandleDefs2(i, 1)
            iNumHandles += 1
        Next i

        ' Now set up the ArcFitter, fit it, move its handles and fit it again
        tArcFitter.dNominalCenter(0) = 304
        tArcFitter.dNominalCenter(1) = 253
        tArcFitter.dNominalRadius = 67
        tArcFitter.dSearchMinAngle = 60
        tArcFitter.dSearchRadiusRange = 90
        tArcFitter.eDisplayMode = DisplayMode.EXTVISION5_OVRL_DISP_VIS2
        tArcFitter.sMaxEdgePoints = 200
        tArcFitter.FitArc()

        ' The arc is handled as a square box of side twice the nominal radius, with the search
        ' start angle as its rotation; a radius of 67 gives a 134 x 134 box.
        CalcArcLineFitterHandles(vsCamImage, tArcFitter.dNominalCenter, _
             tArcFitter.dSearchMinAngle, _
             tArcFitter.dNominalRadius * 2, tArcFitter.dNominalRadius * 2, yHandleDefs2 _
        )

        ' And grab those handles
        For i = 0 To 3
            dDispHandles(iNumHandles, 0) = yHandleDefs2(i, 0)
            dDispHandles(iNumHandles, 1) = yHandleDefs2(i, 1)
            iNumHandles += 1
        Next i

        yHandleDefs2(0, 0) = yHandleDefs2(0, 0) - 12
        ' The net y shift is -200 + 20 = -180, and -190, -183 and -182 for the other three
        ' handles, so the arc box moves well up the image.
        yHandleDefs2(0, 1) = yHandleDefs2(0, 1) - 200 + 20
        yHandleDefs2(1, 0) = yHandleDefs2(1, 0) - 15
        yHandleDefs2(1, 1) = yHandleDefs2(1, 1) - 200 + 10
        yHandleDefs2(2, 0) = yHandleDefs2(2, 0) - 8
        yHandleDefs2(2, 1) = yHandleDefs2(2, 1) - 200 + 17
        yHandleDefs2(3, 0) = yHandleDefs2(3, 0) - 12
        yHandleDefs2(3, 1) = yHandleDefs2(3, 1) - 200 + 18


        ' The box size is kept in locals because the ArcFitter has no width or height of its own;
        ' the redefine call below fills them with the dragged size.
        Dim sWidth As Double = (2 * tArcFitter.dNominalRadius)
        Dim sHeight As Double = sWidth

        RedefineArcLineFitter(vsCamImage, yHandleDefs2, tArcFitter.dNominalCenter, _
             tArcFitter.dSearchMinAngle, _
             sWidth, sHeight)

        ' The ArcFitter has only a radius, so the dragged box is turned back into one by averaging
        ' its half-width and half-height: 0.25 * (150 + 130) = 70. An undragged 134 x 134 box
        ' gives back 67.
        tArcFitter.dNominalRadius = 0.25 * (sWidth + sHeight)

        tArcFitter.FitArc()

        ' Draw the handles on the display
        For i = 0 To 3
            dDispHandles(iNumHandles, 0) = yHandleDefs2(i, 0)
            dDispHandles(iNumHandles, 1) = yHandleDefs2(i, 1)
            iNumHandles += 1
        Next i

    End Sub

    Private Sub TestMotionDetection_Click( _
         ByVal sender As System.Object, _
         ByVal e As System.EventArgs _
    ) Handles TestMotionDetection.Click
        Dim t As Integer
        Dim a As Integer

        ' Create the images we'll try to use
        Dim vsCamImageA(1) As CamImage
        Dim vsCamImageDiffs As CamImage

        ' And the arithmetic function to get us the differences
        ' between the images
        Dim vbArith1 As Arithmetic

        ' And edge filter object to remove the un-wanted stuff
        ' and prepare the data for motion detection
        Dim vbEdgeFilter1 As EdgeFilter

        ' And a blob morph object to help us focus on what's
        ' important and clean up extraneous stuff
        Dim vbBMorph1 As BMorph

        ' and the pixel counter to check the end result of the
        ' morph object
        Dim yCounter As CountPixels

        ' Set up a rectangle for using later
        Dim tToolRect As vbVsToolRect

        ' Initialize the rectangle's center point.
        ReDim tToolRect.dCenter(2)

        vsCamImageA(0) = New CamImage( _
             vsEnviron.oVisionEnv, 0, 0, _
             IMAGE_WIDTH, IMAGE_HEIGHT, _
             BufferType, CamImage.ImagePixelSize.BUFFER_HOST_BYTE, -1)

        vsCamImageA(1) = New CamImage( _
             vsEnviron.oVisionEnv, vsCamImageA(0).oCamImage, 0, _
             IMAGE_WIDTH, IMAGE_HEIGHT, BufferType, _
             CamImage.ImagePixelSize.BUFFER_HOST_BYTE, -1)

        vsCamImageDiffs = New CamImage( _
             vsEnviron.oVisionEnv, vsCamImageA(0).oCamImage, 0, _
             IMAGE_WIDTH, IMAGE_HEIGHT, BufferType, _
             CamImage.ImagePixelSize.BUFFER_HOST_BYTE, -1 _
        )

        ' Only the 640 x 480 region centred at (319.5, 239.5) is processed, not the full 1920 x
        ' 1080 buffers; every stage below shares this rectangle.
        tToolRect.dCenter(0) = 319.5
        tToolRect.dCenter(1) = 239.5
        tToolRect.dAngle = 0.0
        tToolRect.dWidth = 640.0
        tToolRect.dHeight = 480.0

        ' Create the tool to find the differences
        vbArith1 = New Arithmetic( _
             vsCamImageA(0).oCamImage, vsCamImageA(1).oCamImage, _
             tToolRect, Arithmetic.Operation.Difference, vsCamImageDiffs.oCamImage _
        )

        ' And the tool to remove the background Noise
        vbEdgeFilter1 = New EdgeFilter( _
             vsCamImageDiffs.oCamImage, 7, tToolRect, _
             EdgeFilter.Method.EFILTER_SOBEL, -1, vsCamImageDiffs.oCamImage, _
             7, 0 _
        )

        ' The edge filter leaves only the outlines of what changed in the difference
        ' image; fill them back in so they're more obviously motion.

        vbEdgeFilter1.iThreshold = 15

        ' Arithmetic, EdgeFilter and BMorph all write into vsCamImageDiffs, each reading the
        ' previous stage's output, so they must run in this order; CountPixels then reads the
        ' final result.
        vbBMorph1 = New BMorph( _
             vsCamImageDiffs.oCamImage, 7, tToolRect, _
             BMorph.Operation.Close, vsCamImageDiffs.oCamImage, _
             7, 0 _
        )

        ' Then count what is still left after that.

        yCounter = New CountPixels( _
             vsCamImageDiffs.oCamImage, CountPixels.Mode.PIXCNTR_BINARY_STATS, _
             7, tToolRect, -1 _
        )

        ' This acquires the initial image. DON'T wait this time. Get the image
        ' on its way in from the camera, and then while its coming in, start
        ' processing (This is buffered acquisition)
        If (vsCamImageA(0).Acquire(CamImage.Wait.ACQUIRE_NOWAIT) < 0) Then
            Console.WriteLine("Image acquire failed")
            Console.WriteLine(vsCamImageA(0).ErrorString)
        Else
            ' Up to 1000 frames alternate between A(1) and A(0), so each difference pairs
            ' consecutive frames; the loop exits early on the first frame judged as motion.
            For t = 1 To 1000
                ' This shows a way to double buffer our data. A = 1 % 2 = 1, then
                ' A = 2 % 2 = 0.
                a = (t Mod 2)

                ' This takes our image on its way in. When it comes in, we'll do image processing
                ' on the image NOW. After we are done processing, THEN we'll wait for the next
                ' image to be acquired (we queued up the acquisition during the previous iteration).
                If (vsCamImageA(a).Acquire(CamImage.Wait.ACQUIRE_NOWAIT) < 0) Then
                    Console.WriteLine("Image acquire failed")
                    Console.WriteLine(vsCamImageA(a).ErrorString)
                    ' Leaving here skips the display but still releases the tools and both frame
                    ' buffers.
                    GoTo Cleanup
                End If

                ' Find the differences
                If (vbArith1.DoIt <> 0) Then
                    ' A failing stage is only reported; the later stages still run on whatever
                    ' vsCamImageDiffs holds.
                    Console.WriteLine("Arithmetic failed")
                    Console.WriteLine(vbArith1.ErrorString)
                End If
                ' Remove the background noise and just leave the relevant edges
                If (vbEdgeFilter1.DoIt <> 0) Then
                    Console.WriteLine("EdgeFilter failed")
                    Console.WriteLine(vbEdgeFilter1.ErrorString)
                End If

                ' Close the gaps between the edges
                If (vbBMorph1.DoIt <> 0) Then
                    Console.WriteLine("BMorph failed")
                    Console.WriteLine(vbBMorph1.ErrorString)
                End If

                ' Count what's left
                If (yCounter.DoIt <> 0) Then
                    Console.WriteLine("Pixel counter failed")
                    Console.WriteLine(yCounter.ErrorString)
                Else
                    ' Look for more than 100 pixels which "could be" motion - call that motion
                    If (yCounter.iPixelCount > 100) Then
                        ' More than 100 bright pixels out of 640 x 480 = 307,200, about 0.03% of
                        ' the region, counts as motion.
                        Console.WriteLine("Motion detected!")
                        Exit For
                    End If

                End If
            Next t
            ' This shows the last difference image: the frame that tripped motion, or the one from
            ' the 1000th pass.
            vsEnviron.Display(vsCamImageDiffs.oCamImage, -1, -1)
        End If

' Reached after a failed first acquire, a failed acquire inside the loop, or normal completion.
Cleanup:
        vbBMorph1.Dispose()
        yCounter.Dispose()
        vbEdgeFilter1.Dispose()
        vbArith1.Dispose()
        vsCamImageA(0).Dispose()
        vsCamImageA(1).Dispose()
        vsCamImageDiffs.Dispose()

    End Sub

    Private Sub TestClearGrip_Click( _
         ByVal sender As System.Object, _
         ByVal e As System.EventArgs _
    ) Handles TestClearGrip.Click
        Dim iShowStage As ClearGrip.ShowOptions = 0
        ' An upper bound of 307200 gives 307,201 bytes, one more than the 640 x 480 = 307,200
        ' pixels ReadRect takes from the rectangle below.
        Dim xRay(307200) As Byte
        Dim tToolRect As vbVsToolRect ' A Rectangle in the setup world
        Dim tUpperVbToolRect2 As vbVsToolRect ' A rectangle up in the upper world
        Dim vbCalibrate As Calibrate
        Dim dUpCenterY As Double
        Dim dLowCenterY As Double

        ReDim tToolRect.dCenter(1)
        ReDim tUpperVbToolRect2.dCenter(1)

        dLowCenterY = 300
        dUpCenterY = 280

        ' Clear Grip tests
        vbCalibrate = New Calibrate(vsCamImage.oCamImage, 0)
        ' Calibrate with 0 erases the calibration, so both images start uncalibrated before
        ' anything is drawn or read.
        If (vbCalibrate.DoIt <> 0) Then
            Console.WriteLine("Erasing the calibration failed")
        End If

        vbCalibrate = New Calibrate(vsCamImageB.oCamImage, 0)
        If (vbCalibrate.DoIt <> 0) Then
            Console.WriteLine("Erasing the calibration failed")
        End If

        ' Place the rectangle in the setup world
        tUpperVbToolRect2.dCenter(0) = 200
        tUpperVbToolRect2.dCenter(1) = 280
        tUpperVbToolRect2.dAngle = 10
        tUpperVbToolRect2.dWidth = 80
        tUpperVbToolRect2.dHeight = 120

        ' Draw a rectangle in the upperworld
        If (vsCamImageB.DrawRectangle(tUpperVbToolRect2, 255, 0, -1, 0) <> 0) Then
            Console.WriteLine("DrawRectangle failed")
        End If

        ' Next, draw a second box to the right of the first.
        tUpperVbToolRect2.dCenter(0) = 400

        If (vsCamImageB.DrawRectangle(tUpperVbToolRect2, 255, 0, 0, -1) <> 0) Then
            Console.WriteLine("DrawRectangle failed")
        End If

        ' Read the rectangle back in
        tToolRect.dCenter(0) = 319.5
        tToolRect.dCenter(1) = 239.5
        tToolRect.dAngle = 0
        tToolRect.dWidth = 640
        tToolRect.dHeight = 480

        ' Copies the 640 x 480 region of vsCamImageB, including the two boxes drawn above, into
        ' xRay for ClearGrip.
        If (vsCamImageB.ReadRect(tToolRect, 1, xRay) <> 0) Then
            Console.WriteLine("ReadRect failed")
        End If

        ' Test clear grip
        ' Dispose of tClearGrip if it has already been created in the past by this method.
        If (tClearGrip IsNot Nothing) Then
            ' tClearGrip is a field that outlives the click, so the previous one is released
            ' before a new one is built from this click's xRay.
            tClearGrip.Dispose()
            tClearGrip = Nothing
        End If

        ' And create a new tClearGrip
        tClearGrip = New ClearGrip(vsCamImage.oCamImage, xRay, dLowCenterY, dUpCenterY)

        tClearGrip.dAngle = 30
        tClearGrip.dCenterX = 360
        tClearGrip.dCenterY = 300
        tClearGrip.iEdgeThreshold = 20
        tClearGrip.eDisplayMode = DisplayMode.EXTVISION5_OVRL_DISP_VIS2
        tClearGrip.yShowBox = -1
        tClearGrip.iFootPrintShow = 4
        tClearGrip.iShowStage = iShowStage

        ' Cycle through the show stages, one per click.

        Static _cycleIndex As Integer = 0
        ' _cycleIndex is Static and survives between clicks, giving stages 1, 2, 3, 4 and then 1
        ' again. It overrides the iShowStage set just above.
        Dim i As Integer() = {1, 2, 3, 4}
        tClearGrip.iShowStage = i(_cycleIndex)
        _cycleIndex += 1
        If (_cycleIndex > 3) Then
            _cycleIndex = 0
        End If

        ' Call Clear Grip's DoIt to perform its processing.
        If (tClearGrip.DoIt <> 0) Then
            Console.WriteLine("ClearGrip failed")
            Console.WriteLine(tClearGrip.ErrorString)
            ' On failure the edge count and area are not printed.
            Exit Sub
        Else
            ' A successful DoIt can still set result flags; they are printed and the counts are
            ' reported anyway.
            If (tClearGrip.iResultFlags <> 0) Then
                Console.WriteLine(tClearGrip.ErrorString)
            End If
        End If

        Console.WriteLine( _
             "ClearGrip returned an edge count of " & tClearGrip.iEdgeCount & _
             " in an area of " & tClearGrip.iArea _
        )
    End Sub

    Private Sub TestCalibAndFinder_Click( _
         ByVal sender As System.Object, _
         ByVal e As System.EventArgs _
    ) Handles TestCalibAndFinder.Click
        Dim tCalibToolRect As vbVsToolRect
        Dim vbFinderToolRect As vbVsToolRect

        ' Do a target calibration
        tFileIO.pcFileName = "CalibrationSheet.gif"
        If (tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0) Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString)
        End If

        ' Calibrate
        Dim vbTargetCal As New TargetCalibrate(vsCamImage.oCamImage)
        Dim vbCamImageAuto As CamImage.AutoThreshold
        vbCamImageAuto = New CamImage.AutoThreshold()

        vbTargetCal.tToolRect.dCenter(0) = 319.5
        vbTargetCal.tToolRect.dCenter(1) = 239.5
        vbTargetCal.tToolRect.dAngle = 0.0
        vbTargetCal.tToolRect.dWidth = IMAGE_WIDTH
        vbTargetCal.tToolRect.dHeight = IMAGE_HEIGHT
        vbCamImageAuto.oCamImage = vsCamImage.oCamImage
        vbCamImageAuto.tToolRect = vbTargetCal.tToolRect

        ' AutoThreshold signals success with a positive return, unlike the other tools here, which
        ' return 0.
        If (vbCamImageAuto.DoIt > 0) Then
            Console.WriteLine("AutoThreshold thinks best threshold is " & vbCamImageAuto.iThresholds(0))
        Else
            Console.WriteLine("AutoThreshold failed")
            Console.WriteLine(vbCamImageAuto.ErrorString)
        End If
        vbTargetCal.iThreshold = vbCamImageAuto.iThresholds(0)
        vbTargetCal.yDarkSquares = -1
        vbTargetCal.iMinBlobArea = 50
        vbTargetCal.dSquareSize = 50
        vbTargetCal.dSquareSpacing = 75
        vbTargetCal.dFilterDistFraction = 0.5
        vbTargetCal.yDrawGraphics = -1

        If (vbTargetCal.SquaresCalibrate() = 0) Then
            Console.WriteLine("Target calibration:")
            Console.WriteLine( _
                 "   RMS = " & vbTargetCal.RMS & ", Max Error = " & vbTargetCal.MaxError _
            )
        Else
            Console.WriteLine("Target calibration failed")
            Console.WriteLine(vbTargetCal.ErrorString)
        End If

        Dim vbCalibLoadStore As New CalibLoadStore
        ' Saved now so the same calibration can be reloaded for the second find after the first
        ' Finder and template are disposed.
        vbCalibLoadStore.SaveCalib(vsCamImage.oCamImage, "TestCalib.dat")

        ' Convert an image rectangle into physical space for the template.
        Dim dTrans(1) As Double
        Dim dScale(1) As Double
        ReDim tCalibToolRect.dCenter(1)
        Dim tCalibImRect As vbVsImRect
        tCalibImRect.iX = 200
        tCalibImRect.iY = 200
        tCalibImRect.iWidth = 100
        tCalibImRect.iHeight = 100

        ' The template rectangle is converted with the calibration just made on vsCamImage, so
        ' this must follow SquaresCalibrate.
        If (vsCamImage.ConvertRect(CamImage.ConvType.IMRECT_TO_VSRECT, tCalibToolRect, _
             tCalibImRect) <> 0) Then
            Console.WriteLine("ConvertRect failed")
        End If

        ' Train an image template
        tFileIO.pcFileName = "Office1.gif"
        If (tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0) Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString)
        End If
        dTrans(0) = 1.0
        dTrans(1) = 1.0
        dScale(0) = 1.0
        dScale(1) = 1.0
        Dim vbTemplate1 As New FTemplate( _
             vsCamImage.oCamImage, tCalibToolRect, 4, _
             -180.0, 180.0, dTrans, dScale _
        )

        If (vbTemplate1.iResultFlags <> 0) Then
            Console.WriteLine(vbTemplate1.ErrorString)
            ' Only the low 16 bits mark a failure; a flag such as &H10000 prints ErrorString but
            ' is not reported as a failed creation.
            If ((vbTemplate1.iResultFlags And &HFFFF) <> 0) Then
                Console.WriteLine("FTemplate creation failed")
            End If
        End If

        ' Now set up to find that template in the same image
        Dim vbTemps(1) As FTemplate
        vbTemps(0) = vbTemplate1
        ReDim vbFinderToolRect.dCenter(1)
        tCalibImRect.iX = 0
        tCalibImRect.iY = 0
        tCalibImRect.iWidth = IMAGE_WIDTH
        tCalibImRect.iHeight = IMAGE_HEIGHT

        If (vsCamImage.ConvertRect( _
             CamImage.ConvType.IMRECT_TO_VSRECT, vbFinderToolRect, tCalibImRect _
        ) <> 0) Then
            Console.WriteLine("ConvertRect failed")
        End If

        ' Find the things
        Dim vbFinder1 As New Finder( _
             vsCamImage.oCamImage, vbFinderToolRect, 1, _
             vbTemps, 20.0 _
        )
        If (vbFinder1.iResultFlags <> 0) Then
            Console.WriteLine(vbFinder1.ErrorString)
            If ((vbFinder1.iResultFlags And &HFFFF) <> 0) Then
                Console.WriteLine("Finder creation failed")
                Console.WriteLine(vbFinder1.ErrorString)
                ' This skips the find and the template save; the reload below then uses whatever
                ' TestTemplate.tpl an earlier click left behind, if any.
                GoTo AllDone
            End If
        End If

        If (vbFinder1.Obsessing()) Then
            Console.WriteLine("Finder is obsessing???")
        End If

        ' Clear any pending abort for the Finder
        vbFinder1.Abort()

        ' Show the original template
        vbFinder1.eDisplayMode = DisplayMode.EXTVISION5_OVRL_DISP_VIS1
        vsCamImage.EraseToolGraphics(vsCamImage.oCamImage)
        If (vbTemplate1.ShowFTemplate <> 0) Then
            Console.WriteLine("ShowFTemplate failed")
            Console.WriteLine(vbTemplate1.ErrorString)
        End If

        ' Find the template.
        If (vbFinder1.Find(1, vbTemps) <= 0) Then
            ' A result of zero or less counts as failure; otherwise ptFPoint(0) is read as the
            ' best match.
            Console.WriteLine("Finder failed")
            Console.WriteLine(vbFinder1.ErrorString)
        Else
            Console.WriteLine("Finder Time =" & vbFinder1.dRecogTime & " ms")
            Console.WriteLine("Matches: " & vbTemps(0).iNumResultPoints)
            Console.WriteLine("Best loc: (" & vbTemps(0).ptFPoint(0).dLoc(0) & ", " & vbTemps(0).ptFPoint(0).dLoc(1) & ")")
            Console.WriteLine("Angle: " & vbTemps(0).ptFPoint(0).dOrientation)
            Console.WriteLine("Scales: " & vbTemps(0).ptFPoint(0).dScale(0) & ", " & vbTemps(0).ptFPoint(0).dScale(1))
            Console.WriteLine("Score: " & vbTemps(0).ptFPoint(0).dScore)
        End If

        ' Show it to us
        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)

        ' Save the template for the second run
        If (vbTemplate1.SaveFTemplate("TestTemplate.tpl") <> 0) Then
            ' TestTemplate.tpl is read back as vbTemplate2 further down, so this save must happen
            ' first.
            Console.WriteLine("SaveFTemplate failed")
            Console.WriteLine(vbTemplate1.ErrorString)
        End If

        ' Get rid of the Finder and the Template.
AllDone:
        vbFinder1.Dispose()
        vbTemplate1.Dispose()

        ' Load the calibration we saved earlier to redo the test, but with the loaded
        ' calibration and template.
        If (vbCalibLoadStore.LoadCalib(vsCamImage.oCamImage, "TestCalib.dat") <> 0) Then
            Console.WriteLine("File TestCalib.dat not present")
            Console.WriteLine(vbCalibLoadStore.ErrorString)
        End If

        ' Calibration eraser, run at the end of the test
        Dim vbCalibErase As New Calibrate(vsCamImage.oCamImage, 0)


        ' Load the template once again, and set up the Finder to use the template
        Dim vbTemplate2 As New FTemplate(vsCamImage.oCamImage, "TestTemplate.tpl")
        If (vbTemplate2.iResultFlags <> 0) Then
            Console.WriteLine(vbTemplate2.ErrorString)
            If ((vbTemplate2.iResultFlags And &HFFFF) <> 0) Then
                Console.WriteLine("LoadFTemplate creation failed")
            End If
        End If

        ' The same one-element array is reused, and slot 0 now holds the loaded template in place
        ' of the disposed one.
        vbTemps(0) = vbTemplate2

        ' NOW we can set up to do the find.
        Dim vbFinder2 As New Finder( _
             vsCamImage.oCamImage, vbFinderToolRect, 1, _
             vbTemps _
        )

        If (vbFinder2.iResultFlags <> 0) Then
            Console.WriteLine(vbFinder2.ErrorString)
        End If

        vbFinder2.eDisplayMode = DisplayMode.EXTVISION5_OVRL_DISP_VIS1
        vsCamImage.EraseToolGraphics(vsCamImage.oCamImage)

        ' Try again to find the template in the image.
        If (vbFinder2.Find(1, vbTemps) <= 0) Then
            Console.WriteLine("Finder failed")
            Console.WriteLine(vbFinder2.ErrorString)
        Else
            Console.WriteLine("Finder Time =" & vbFinder2.dRecogTime & " ms")
            Console.WriteLine("Matches: " & vbTemps(0).iNumResultPoints)
            Console.WriteLine("Best loc: (" & vbTemps(0).ptFPoint(0).dLoc(0) & ", " & vbTemps(0).ptFPoint(0).dLoc(1) & ")")
            Console.WriteLine("Angle: " & vbTemps(0).ptFPoint(0).dOrientation)
            Console.WriteLine("Scales: " & vbTemps(0).ptFPoint(0).dScale(0) & ", " & vbTemps(0).ptFPoint(0).dScale(1))
            Console.WriteLine("Score: " & vbTemps(0).ptFPoint(0).dScore)
        End If

        ' Show it on us. DRAW IT
        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)

        ' Show the results ALSO over in the second image buffer.
        If (vbTemplate2.ShowFTemplate(vsCamImageB.oCamImage) <> 0) Then
            Console.WriteLine("ShowFTemplate failed")
            Console.WriteLine(vbTemplate2.ErrorString)
        End If

        ' Show the results over in buffer 2...
        vsEnviron.Display(vsCamImageB.oCamImage, -1, -1)

        ' The calibration eraser made earlier only runs after this, so the reloaded calibration
        ' stays in force for the whole second find.
        vbFinder2.Dispose()
        vbTemplate2.Dispose()

        ' Clean up the calibration
        If (vbCalibErase.DoIt <> 0) Then
            Console.WriteLine("Erasing the calibration failed")
        End If

    End Sub

    Private Sub Test1CameraAcquires_Click( _
         ByVal sender As System.Object, _
         ByVal e As System.EventArgs _
    ) Handles Test1CameraAcquires.Click
        Dim vbEnvironInfo As VisionEnviron.EnvironInfo
        vbEnvironInfo = New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

        Dim vbCamImageInfo As CamImage.CamImageInfo

        Dim i As Integer

        StopLiveVideo()

        vbCamImageInfo = New CamImage.CamImageInfo(vsCamImage.oCamImage)
        vbCamImageInfo.Inq()

        vsEnviron.Display(vsCamImage.oCamImage, 0, -1)

        vbCamImageInfo.sPhysCamNum = 0 ' Camera Number 0
        vbCamImageInfo.dExposureTime = -14
        ' Binning follows the BinningX check box through yBinX.
        vbCamImageInfo.yBinX = yBinX
        vbCamImageInfo.yBinY = yBinY
        vbCamImageInfo.Set()

        If (vbEnvironInfo.Inq() <> 0) Then
            Console.WriteLine("vsEnvInfo.Inq() failed")
        Else
            vbEnvironInfo.DirectShowCameras(0).tProperties(11).lCurrentValue = vbEnvironInfo.DirectShowCameras(0).tProperties(11).lMax
            vbEnvironInfo.DirectShowCameras(iCamIndex).iFrameRate = 15
            If (vbEnvironInfo.Set <> 0) Then
                Console.WriteLine("vsEnvInfo.Set() failed")
            End If
        End If
        ' The returned value is discarded; this call marks the start of the interval read in the
        ' report below.
        ElapsedTime.Seconds()
        For i = 1 To 100
            If (vsCamImage.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE) < 0) Then
                Console.WriteLine("Image acquire failed")
                Console.WriteLine(vsCamImage.ErrorString)
            End If
        Next
        ' Seconds for 100 grabs, divided by 100 and multiplied by 1000, gives ms per image: 5 s
        ' gives 50 ms/image. Failed grabs still count toward the 100.
        Console.WriteLine("100 pictures taken: " & (ElapsedTime.Seconds() / 100.0 * 1000.0) & " ms/image")

        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)

        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)

    End Sub


    Private Sub Test2CameraAcquires_Click( _
         ByVal sender As System.Object, _
         ByVal e As System.EventArgs _
    ) Handles Test2CameraAcquires.Click
        Dim vsCamImageMulti(3) As CamImage
        Dim iReason As Integer


        Dim vbEnvironInfo As VisionEnviron.EnvironInfo
        vbEnvironInfo = New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        Dim iTstAcqs As Integer
        Dim iTstImgs As Integer

        StopLiveVideo()

        For iTstImgs = 0 To 1
            ' Two buffers are made, one for each of physical cameras 0 and 1; slots 2 and 3 of the
            ' array stay unused.
            vsCamImageMulti(iTstImgs) = New CamImage( _
                 vsEnviron.oVisionEnv, 0, 0, _
                 IMAGE_WIDTH, IMAGE_HEIGHT, _
                 BufferType, CamImage.ImagePixelSize.BUFFER_HOST_BYTE, -1 _
            )

            Dim vbCamImageInfo As CamImage.CamImageInfo
            vbCamImageInfo = New CamImage.CamImageInfo(vsCamImageMulti(iTstImgs).oCamImage)
            vbCamImageInfo.Inq()
            vbCamImageInfo.sPhysCamNum = CShort(iTstImgs)
            vbCamImageInfo.dExposureTime = 0
            vbCamImageInfo.yBinX = yBinX
            vbCamImageInfo.yBinY = yBinY
            vbCamImageInfo.Set()

            If (vbEnvironInfo.Inq() <> 0) Then
                Console.WriteLine("vsEnvInfo.Inq() failed")
            Else
                vbEnvironInfo.DirectShowCameras(iTstImgs).tProperties(10).lCurrentValue = -13
                If (vbEnvironInfo.Set <> 0) Then
                    Console.WriteLine("vsEnvInfo.Set() failed")
                End If
            End If
        Next iTstImgs

        ElapsedTime.Seconds()
        ' 500 rounds over two cameras queue 1000 acquires without waiting; only the last one, on
        ' camera 1, is waited on below before the clock is read, using the iReason it returned.
        For iTstAcqs = 1 To 500
            For iTstImgs = 0 To 1
                iReason = vsCamImageMulti(iTstImgs).Acquire(CamImage.Wait.ACQUIRE_NOWAIT)
                If (iReason < 0) Then
                    Console.WriteLine("Image acquire failed")
                    Console.WriteLine(vsCamImageMulti(iTstImgs).ErrorString)
                    ' This skips the timing report but still releases both buffers.
                    GoTo EndTst
                End If
            Next iTstImgs
        Next iTstAcqs

        If (vsCamImageMulti(1).WaitAcquire(iReason, CamImage.Wait.ACQUIRE_WAIT_COMPLETE) <> 0) Then
            Console.WriteLine("WaitAcquire failed")
            Console.WriteLine(vsCamImageMulti(1).ErrorString)
        Else
            ' Elapsed seconds over 2 x 500 = 1000 images, in ms: 20 s gives 20 ms/image.
            Console.WriteLine("1000 pictures taken: " & (ElapsedTime.Seconds() / (2.0 * 500) * 1000) & " ms/image")
            vsEnviron.Display(vsCamImageMulti(1).oCamImage, -1, -1)
        End If
EndTst:
        For iTstImgs = 0 To 1
            vsCamImageMulti(iTstImgs).Dispose()
        Next iTstImgs
        Console.WriteLine("Finished with camera switching test")

    End Sub


    Private Sub BinningX_CheckedChanged( _
         ByVal sender As System.Object, _
         ByVal e As System.EventArgs _
    ) Handles BinningX.CheckedChanged
        Dim vbCamImageInfo1 As CamImage.CamImageInfo
        Dim vbCamImageInfo2 As CamImage.CamImageInfo
        vbCamImageInfo1 = New CamImage.CamImageInfo(vsCamImage.oCamImage)
        vbCamImageInfo2 = New CamImage.CamImageInfo(vsCamImageLive.oCamImage)

        vbCamImageInfo1.Inq()
        vbCamImageInfo2.Inq()

        ' yBinX keeps the choice for the acquire tests, which copy it into their own image
        ' settings; the still and live images are updated right away.
        If (BinningX.Checked = True) Then
            yBinX = 1
            vbCamImageInfo1.yBinX = 1
            vbCamImageInfo2.yBinX = 1
        Else
            yBinX = 0
            vbCamImageInfo1.yBinX = 0
            vbCamImageInfo2.yBinX = 0
        End If

        vbCamImageInfo1.Set()
        vbCamImageInfo2.Set()

    End Sub

#End Region

End Class
