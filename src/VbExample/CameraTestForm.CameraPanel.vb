' Windows Forms handlers for a camera test form: one-shot acquisition with per-camera color gains,
' live video on and off, camera selection, triggered mode, a multi-camera live thread, toggling
' between two images and enabling or disabling a camera in the vision environment. Camera and
' environment settings follow one pattern: build an info object on the target, call Inq to read
' the current settings, edit fields, then call Set to apply them. The yLiveVideo flag is shared
' state; handlers that change the camera or acquire call StopLiveVideo first, which keeps that
' flag and the LiveVideo checkbox in step. The private geometry helpers turn edge locator,
' rectangle and arc line fitter definitions into pixel drag handles and back, and OnPaint draws
' the handles held in dDispHandles.
Imports ObmeRel

Partial Public Class CameraTestForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Draws directly on VisionPicture through CreateGraphics rather than on e.Graphics, so the
    ''' squares land on the picture control; the Graphics it creates is disposed here.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = VisionPicture.CreateGraphics
        Dim i As Integer
        Dim rect As New Rectangle

        ' Each handle becomes a 5 by 5 red outline whose corner is the handle minus 2, since -2.5
        ' + 0.5 is -2; a handle at (100, 50) gives a corner at (98, 48). Only the first
        ' iNumHandles rows of dDispHandles are read.
        For i = 0 To iNumHandles - 1
            rect.X = dDispHandles(i, 0) - 2.5 + 0.5
            rect.Y = dDispHandles(i, 1) - 2.5 + 0.5
            rect.Width = 5
            rect.Height = 5

            g.DrawRectangle(System.Drawing.Pens.Red, rect)
        Next
        g.Dispose()
        Update()

    End Sub
    ''' <summary>
    ''' Stops live video, applies stored gains, times one blocking acquisition and displays the
    ''' acquired image.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Acquire.Click
        Dim iRet As Integer

        Dim sw As Object

        StopLiveVideo()

        ' Gains are looked up by the physical camera number that Inq reports, so dGainRedLocal,
        ' dGainGreenLocal and dGainBlueLocal need an entry at every camera index in use.
        Dim tCamData As New CamImage.CamImageInfo(vsCamImage.oCamImage)

        'load gains for current camera
        tCamData.Inq()
        Dim iCam As Integer
        iCam = tCamData.sPhysCamNum
        tCamData.dGainRed = dGainRedLocal(iCam)
        tCamData.dGainGreen = dGainGreenLocal(iCam)
        tCamData.dGainBlue = dGainBlueLocal(iCam)
        tCamData.Set()

        ' sw is declared Object, so Stop and ElapsedMilliseconds are late bound; the timing covers
        ' only the Acquire call, which waits for completion.
        sw = Stopwatch.StartNew()
        iRet = vsCamImage.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE)
        sw.Stop()

        ' A negative return counts as failure here; the image is displayed whether or not
        ' acquisition succeeded.
        If iRet < 0 Then
            Console.WriteLine("Image acquire failed")
            Console.WriteLine(vsCamImage.ErrorString())
        Else
            Console.WriteLine("Acquire time: " + sw.ElapsedMilliseconds.ToString + " msec")
        End If
        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)

    End Sub

    ''' <summary>
    ''' Runs on every checkbox change, including the uncheck done by StopLiveVideo; it reapplies
    ''' camera, binning and AOI settings to the live image before starting or stopping it.
    ''' </summary>
    Private Sub LiveVideo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LiveVideo.CheckedChanged
        Dim iLastState As Integer
        Dim iRet As Integer

        iLastState = yLiveVideo

        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        Dim tCamInfo As New CamImage.CamImageInfo(vsCamImageLive.oCamImage)

        tCamInfo.Inq()

        vsEnviron.Display(vsCamImageLive.oCamImage, 0, -1)

        ' CamNumber is 1-based and sPhysCamNum 0-based, so a selector value of 1 picks camera 0.
        tCamInfo.sPhysCamNum = Convert.ToInt16(Me.CamNumber.Value - 1)
        tCamInfo.yBinX = yBinX
        tCamInfo.yBinY = yBinY


        ' AOI bounds come straight from the text boxes; CInt throws if a box holds text that is
        ' not a number, and then the rest of this handler does not run.
        If EnableAOICheckBox.Checked Then
            tCamInfo.yEnableCaptureAOI = 1
            tCamInfo.tCaptureAOI.lXMin = CInt(TopLeftXTextBox.Text)
            tCamInfo.tCaptureAOI.lXMax = CInt(BotRightXTextBox.Text)
            tCamInfo.tCaptureAOI.lYMin = CInt(TopLeftYTextBox.Text)
            tCamInfo.tCaptureAOI.lYMax = CInt(BotRightYTextBox.Text)
        Else
            tCamInfo.yEnableCaptureAOI = 0
        End If

        tCamInfo.Set()

        ' An environment Inq or Set failure is only logged; LiveAcquire below still runs.
        If vsEnvInfo.Inq() <> 0 Then
            Console.WriteLine("vsEnvInfo.Inq() failed")
        Else

            'Shutter tends to stay at max as camera starts streaming, with EPIX camera, it drops a lot as camera starts streaming
            'So starting the camera restarts streaming and sets the shutter to max
            vsEnvInfo.DirectShowCameras(tCamInfo.sPhysCamNum).tProperties(11).lCurrentValue = vsEnvInfo.DirectShowCameras(tCamInfo.sPhysCamNum).tProperties(11).lMax

            If vsEnvInfo.Set() <> 0 Then
                Console.WriteLine("vsEnvInfo.Set() failed")

            End If
        End If

        ' LiveAcquire receives the new checkbox state, starting on True and stopping on False.
        yLiveVideo = LiveVideo.Checked

        If yLiveVideo Then
            Console.WriteLine("Live Acquisition starting")
        Else
            Console.WriteLine("Live Acquisition ending")
        End If

        iRet = vsCamImageLive.LiveAcquire(yLiveVideo)
        ' Any nonzero return counts as failure here, unlike the negative check in Acquire, and the
        ' message appears only if live video was running before this change.
        If iRet AndAlso iLastState Then
            'if live video was not running anyway don't print failure message
            Console.WriteLine("Live video stopping failed")
            Console.WriteLine(vsCamImageLive.ErrorString)
        End If

    End Sub

    ''' <summary>
    ''' Clearing yLiveVideo before unchecking matters: setting Checked to False raises
    ''' LiveVideo_CheckedChanged, which calls LiveAcquire(False) again, and because iLastState is
    ''' then 0 no failure message is printed. If the flag is already 0 nothing happens.
    ''' </summary>
    Public Sub StopLiveVideo()
        If yLiveVideo Then
            yLiveVideo = 0
            vsCamImageLive.LiveAcquire(0)
            LiveVideo.Checked = False
        End If

    End Sub
    ''' <summary>
    ''' Graphics are erased on both vsCamImage and vsCamImageB, both through vsCamImage's method.
    ''' </summary>
    Private Sub EraseGraphics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EraseGraphics.Click
        vsCamImage.EraseToolGraphics(vsCamImage.oCamImage)
        vsCamImage.EraseToolGraphics(vsCamImageB.oCamImage)
    End Sub

    ''' <summary>
    ''' Live video stops first, then the same 0-based camera number goes to both the acquisition
    ''' image and the live image so that both follow the selector. Each failure is only logged and
    ''' the remaining steps still run.
    ''' </summary>
    Private Sub CamNumber_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CamNumber.ValueChanged
        StopLiveVideo()

        Dim iRet As Integer

        Dim tCamData As New CamImage.CamImageInfo(vsCamImage.oCamImage)
        iRet = tCamData.Inq()
        If iRet Then
            Console.WriteLine("tCamData.Inq() failed")
        End If


        tCamData.sPhysCamNum = Convert.ToInt16(Me.CamNumber.Value - 1)

        iRet = tCamData.Set()
        If iRet Then
            Console.WriteLine("tCamData.Set() failed")
        End If


        Dim tCamDataLive As New CamImage.CamImageInfo(vsCamImageLive.oCamImage)
        iRet = tCamDataLive.Inq()
        If iRet Then
            Console.WriteLine("tCamDataLive.Inq() failed")
        End If

        tCamDataLive.sPhysCamNum = Convert.ToInt16(Me.CamNumber.Value - 1)
        iRet = tCamDataLive.Set()
        If iRet Then
            Console.WriteLine("tCamDataLive.Set() failed")
        End If
    End Sub

    ''' <summary>
    ''' Only vsCamImage gets the trigger and timeout settings; the live image keeps its own.
    ''' </summary>
    Private Sub Triggered_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Triggered.CheckedChanged
        Dim tCamData As New CamImage.CamImageInfo(vsCamImage.oCamImage)

        tCamData.Inq()

        tCamData.yAsyncTriggered = Triggered.Checked
        If Triggered.Checked Then
            tCamData.dTimeout = 30.0
        Else
            tCamData.dTimeout = 1.0
        End If

        tCamData.Set()
    End Sub

    ''' <summary>
    ''' Single-camera live video is stopped before the multi-camera thread starts or stops, so the
    ''' two are not left running together.
    ''' </summary>
    Private Sub Live4Cam_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Live4Cam.CheckedChanged


        StopLiveVideo()

        If Live4Cam.Checked Then
            Console.WriteLine("Live4Cam acquisition starting")
            Live4Video.StartThread(iNumCams)
        Else
            Live4Video.StopThread()
            Console.WriteLine("Live4Cam acquisition ending")
        End If

    End Sub

    ''' <summary>
    ''' The first click runs two edge locators, one on each image, and shows vsCamImage; later
    ''' clicks switch between vsCamImageB and vsCamImage according to iToggleWhich.
    ''' </summary>
    Private Sub ToggleDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleDisplay.Click
        'ToggleDisplayImage shows how a toggle display can be created
        Dim i As Integer
        Dim tEdgeLocator(1) As EdgeLocator

        If yToggleDisplayInited = 0 Then
            tEdgeLocator(0) = New EdgeLocator(vsCamImage.oCamImage, 200, 5)
            tEdgeLocator(1) = New EdgeLocator(vsCamImageB.oCamImage, 200, 5)


            For i = 0 To 1
                tEdgeLocator(i).dStart(0) = 300.0
                tEdgeLocator(i).dStart(1) = 280.0
                tEdgeLocator(i).dLength = 100.0
                ' i * 90 makes the locator on vsCamImage horizontal (0) and the one on vsCamImageB
                ' vertical (90), both starting at (300, 280).
                tEdgeLocator(i).dAngle = i * 90
                tEdgeLocator(i).sThresh = 30
                tEdgeLocator(i).eDisplayMode = DisplayMode.DRAW_GRAPHICS
                tEdgeLocator(i).LocateEdges()
            Next
            vsEnviron.Display(vsCamImage.oCamImage, -1, -1)

            yToggleDisplayInited = 1
        Else

            If iToggleWhich = 0 Then
                vsEnviron.Display(vsCamImageB.oCamImage, -1, -1)
                iToggleWhich = 1
            Else
                vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
                iToggleWhich = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Disables the DirectShow camera whose index equals vsCamImage's physical camera number. A
    ''' failed tCamData.Inq is logged, but the environment is still updated using the sPhysCamNum it
    ''' holds.
    ''' </summary>
    Private Sub DetachCam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetachCam.Click
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)


        If vsEnvInfo.Inq() <> 0 Then

            Console.WriteLine("vsEnvInfo.Inq() failed")
            Exit Sub
        End If

        Dim tCamData As New CamImage.CamImageInfo(vsCamImage.oCamImage)

        If tCamData.Inq() <> 0 Then
            Console.WriteLine("tCamData.Inq() failed")
        End If

        vsEnvInfo.DirectShowCameras(tCamData.sPhysCamNum).yEnabled = False

        If vsEnvInfo.Set() <> 0 Then
            Console.WriteLine("vsEnvInfo.Set() failed")
        End If


    End Sub

    ''' <summary>
    ''' Mirror of DetachCam_Click, setting yEnabled to True for the same camera index.
    ''' </summary>
    Private Sub AttachCam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AttachCam.Click
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

        If vsEnvInfo.Inq() <> 0 Then
            Console.WriteLine("vsEnvInfo.Inq() failed")
            Exit Sub
        End If
        Dim tCamData As New CamImage.CamImageInfo(vsCamImage.oCamImage)

        If tCamData.Inq() <> 0 Then
            Console.WriteLine("tCamData.Inq() failed")
        End If

        vsEnvInfo.DirectShowCameras(tCamData.sPhysCamNum).yEnabled = True

        If vsEnvInfo.Set() <> 0 Then
            Console.WriteLine("vsEnvInfo.Set() failed")
        End If


    End Sub


    ''' <summary>
    ''' Handle 0 is the start point in pixels. Handle 1 is the end point, found in mm as start +
    ''' length * (cos, sin) and then converted; start (300, 280), length 100 and angle 90 give an mm
    ''' end of about (300, 380). dHandles needs at least two rows.
    ''' </summary>
    Private Sub CalcEdgeLocatorHandles(ByVal vsCamImage As CamImage, ByVal tEdgeLocator As EdgeLocator, ByRef dHandles(,) As Double)
        Dim dAngleRad As Double
        Dim dCoordPixel(1) As Double

        vsCamImage.MMToPixel(tEdgeLocator.dStart, dCoordPixel)
        dHandles(0, 0) = dCoordPixel(0)
        dHandles(0, 1) = dCoordPixel(1)


        'Compute MM Coord of one end of edge locator
        'Convert from degrees to radians
        dAngleRad = (tEdgeLocator.dAngle * Math.PI) / 180

        dCoordPixel(0) = tEdgeLocator.dStart(0) + tEdgeLocator.dLength * Math.Cos(dAngleRad)
        dCoordPixel(1) = tEdgeLocator.dStart(1) + tEdgeLocator.dLength * Math.Sin(dAngleRad)

        vsCamImage.MMToPixel(dCoordPixel, dCoordPixel)
        dHandles(1, 0) = dCoordPixel(0)
        dHandles(1, 1) = dCoordPixel(1)

    End Sub

    ''' <summary>
    ''' Reverses CalcEdgeLocatorHandles: handle 0 becomes dStart in mm, and length and angle come
    ''' from the mm offset to handle 1. An offset of (0, 100) gives length 100 and angle 90; Atan2
    ''' keeps the angle between -180 and 180 degrees.
    ''' </summary>
    Private Sub RedefineEdgeLocator(ByVal vsCamImage As CamImage, ByVal dHandles(,) As Double, ByRef tEdgeLocator As EdgeLocator)
        Dim dCoordPixel(1) As Double
        Dim dCoordMM(1) As Double

        dCoordPixel(0) = dHandles(0, 0)
        dCoordPixel(1) = dHandles(0, 1)

        vsCamImage.PixelToMM(dCoordPixel, tEdgeLocator.dStart)

        dCoordPixel(0) = dHandles(1, 0)
        dCoordPixel(1) = dHandles(1, 1)

        vsCamImage.PixelToMM(dCoordPixel, dCoordMM)

        Dim dDeltaXMM As Double
        Dim dDeltaYMM As Double

        dDeltaXMM = dCoordMM(0) - tEdgeLocator.dStart(0)
        dDeltaYMM = dCoordMM(1) - tEdgeLocator.dStart(1)

        'compute length and angle in MM

        tEdgeLocator.dLength = Math.Sqrt(dDeltaXMM * dDeltaXMM + dDeltaYMM * dDeltaYMM)
        tEdgeLocator.dAngle = (Math.Atan2(dDeltaYMM, dDeltaXMM) * 180) / Math.PI


    End Sub


    ''' <summary>
    ''' Uses inclusive pixel edges, so the last column is iX + iWidth - 1. Row 0 is the center of
    ''' the iY edge, row 1 the center of the opposite edge, row 2 the left middle and row 3 the
    ''' right middle. iX 10 and iWidth 21 give x 20 for rows 0 and 1 and x 30 for row 3.
    ''' </summary>
    Private Sub CalcEdgeRectangleHandles(ByVal vsCamImage As CamImage, ByVal tToolRect As vbVsToolRect, ByRef dHandles(,) As Double)
        Dim tImRect As New vbVsImRect
        vsCamImage.ConvertRect(CamImage.ConvType.VSRECT_TO_IMRECT, tToolRect, tImRect)

        dHandles(0, 0) = tImRect.iX + (tImRect.iWidth - 1) * 0.5
        dHandles(0, 1) = tImRect.iY

        dHandles(1, 0) = dHandles(0, 0)
        dHandles(1, 1) = tImRect.iY + tImRect.iHeight - 1

        'handles for ends, left end; store in 3d handles
        dHandles(2, 0) = tImRect.iX
        dHandles(2, 1) = tImRect.iY + (tImRect.iHeight - 1) * 0.5

        'handles for ends, right end; store with left end
        dHandles(3, 0) = tImRect.iX + tImRect.iWidth - 1
        dHandles(3, 1) = dHandles(2, 1)
    End Sub


    ''' <summary>
    ''' X comes from the left handle and Y from handle 0, so only handles 2 and 3 set the width and
    ''' only handles 0 and 1 set the height.
    ''' </summary>
    Private Sub RedefineRectangle(ByVal vsCamImage As CamImage, ByVal dHandles(,) As Double, ByRef tToolRect As vbVsToolRect)
        Dim tImRect As New vbVsImRect

        tImRect.iX = dHandles(2, 0)
        tImRect.iY = dHandles(0, 1)

        ' The +1 undoes the -1 used in CalcEdgeRectangleHandles for inclusive edges. For
        ' example, left 10 and right 30 give 20 + 1 = 21, plus the extra 0.5 that Int rounds down.
        tImRect.iWidth = Int(dHandles(3, 0) - dHandles(2, 0) + 1.5)
        tImRect.iHeight = Int(dHandles(1, 1) - dHandles(0, 1) + 1.5)

        ' The same ConvertRect call as in CalcEdgeRectangleHandles, with the argument order
        ' unchanged; only the conversion type sets the direction.
        vsCamImage.ConvertRect(CamImage.ConvType.IMRECT_TO_VSRECT, tToolRect, tImRect)


    End Sub

    ''' <summary>
    ''' Builds the four corners of a width by height rectangle around dCenter in mm, rotated by
    ''' dAngle, and converts them to pixels. Rows 0 and 1 are the bottom and top edge centers, rows
    ''' 2 and 3 the left and right ends, and row 4 the bottom-left corner, so dHandles needs five
    ''' rows. dEdgeCenterMM receives the center in pixels.
    ''' </summary>
    Private Sub CalcArcLineFitterHandles(ByVal vsCamImage As CamImage, ByVal dCenter() As Double, ByVal dAngle As Double, ByVal dWidth As Double, ByVal dHeight As Double, ByRef dHandles(,) As Double)
        Dim dAngleRad, dMMtoPixX, dMMtoPixY, dMMtoPix(1) As Double
        Dim dWidthDiv2SinAngle, dHeightDiv2SinAngle, dWidthDiv2CosAngle, dHeightDiv2CosAngle As Double
        Dim dEdgeCenterMM(1), dTR(1), dTL(1), dBL(1), dBR(1) As Double

        'Compute Angle in Radians, Reverse direction
        dAngleRad = (dAngle * Math.PI) / -180

        'compute pixel per mm scale at the center
        vsCamImage.PixelPerMM(dCenter, dMMtoPix)

        'Need to account for Y direction of travel being opposite between pixel and MM coords

        dMMtoPixX = dMMtoPix(0)
        dMMtoPixY = -dMMtoPix(1)

        'Get MM CTR in Pixels
        vsCamImage.MMToPixel(dCenter, dEdgeCenterMM)

        'Compute some useful variables
        dWidthDiv2SinAngle = 0.5 * dWidth * Math.Sin(dAngleRad)
        dHeightDiv2SinAngle = 0.5 * dHeight * Math.Sin(dAngleRad)
        dWidthDiv2CosAngle = 0.5 * dWidth * Math.Cos(dAngleRad)
        dHeightDiv2CosAngle = 0.5 * dHeight * Math.Cos(dAngleRad)

        ' Worked case: angle 0, width 10, height 4, 2 pixels per mm and center pixel (100, 100)
        ' give BR (110, 96), BL (90, 96), TR (110, 104) and TL (90, 104). The handles are then
        ' (100, 96), (100, 104), (90, 100), (110, 100) and (90, 96).
        dBR(0) = (dWidthDiv2CosAngle - dHeightDiv2SinAngle) * dMMtoPixX + dEdgeCenterMM(0)
        dBR(1) = (dWidthDiv2SinAngle + dHeightDiv2CosAngle) * dMMtoPixY + dEdgeCenterMM(1)

        dBL(0) = (-dWidthDiv2CosAngle - dHeightDiv2SinAngle) * dMMtoPixX + dEdgeCenterMM(0)
        dBL(1) = (-dWidthDiv2SinAngle + dHeightDiv2CosAngle) * dMMtoPixY + dEdgeCenterMM(1)

        dTR(0) = (dWidthDiv2CosAngle - -dHeightDiv2SinAngle) * dMMtoPixX + dEdgeCenterMM(0)
        dTR(1) = (dWidthDiv2SinAngle + -dHeightDiv2CosAngle) * dMMtoPixY + dEdgeCenterMM(1)

        dTL(0) = (-dWidthDiv2CosAngle - -dHeightDiv2SinAngle) * dMMtoPixX + dEdgeCenterMM(0)
        dTL(1) = (-dWidthDiv2SinAngle + -dHeightDiv2CosAngle) * dMMtoPixY + dEdgeCenterMM(1)


        dHandles(0, 0) = 0.5 * (dBR(0) + dBL(0))
        dHandles(0, 1) = 0.5 * (dBR(1) + dBL(1))
        dHandles(1, 0) = 0.5 * (dTL(0) + dTR(0))
        dHandles(1, 1) = 0.5 * (dTL(1) + dTR(1))


        dHandles(2, 0) = 0.5 * (dBL(0) + dTL(0))
        dHandles(2, 1) = 0.5 * (dBL(1) + dTL(1))
        dHandles(3, 0) = 0.5 * (dBR(0) + dTR(0))
        dHandles(3, 1) = 0.5 * (dBR(1) + dTR(1))
        dHandles(4, 0) = dBL(0)
        dHandles(4, 1) = dBL(1)

    End Sub

    ''' <summary>
    ''' Center x is the midpoint of the two end handles and center y the midpoint of the two
    ''' edge-center handles. Width is twice the mm distance from the left end to the center, and
    ''' height twice the distance from the bottom center. In the CalcArcLineFitterHandles example,
    ''' with 0.5 mm per pixel, handle 2 at (90, 100) gives width 10 and handle 0 at (100, 96) gives
    ''' height 4. The angle is kept, and all handles are rewritten from the new shape.
    ''' </summary>
    Private Sub RedefineArcLineFitter(ByVal vsCamImage As CamImage, ByRef dHandles(,) As Double, ByRef dCenter() As Double, ByRef dAngle As Double, ByRef dWidth As Double, ByRef dHeight As Double)
        Dim dCenterPixel(1), dMMPerPixel(1), dTempX, dTempY, dWidthDiv2sq, dHeightDiv2sq As Double

        ' Using Left End And Bottom Center handles, compute center in pixels
        dCenterPixel(0) = 0.5 * (dHandles(2, 0) + dHandles(3, 0))
        dCenterPixel(1) = 0.5 * (dHandles(0, 1) + dHandles(1, 1))

        'Compute ctr in MM
        vsCamImage.PixelToMM(dCenterPixel, dCenter)

        'Compute MM per pixel scale factor
        vsCamImage.MMPerPixel(dCenterPixel, dMMPerPixel)

        'Need to account for Y direction of travel being opposite between pixel and MM coords

        dMMPerPixel(1) = -dMMPerPixel(1)

        'Compute width from Left End Handle
        dTempX = (dHandles(2, 0) - dCenterPixel(0)) * dMMPerPixel(0)
        dTempY = (dHandles(2, 1) - dCenterPixel(1)) * dMMPerPixel(1)
        dWidthDiv2sq = Math.Sqrt(dTempX * dTempX + dTempY * dTempY)
        dWidth = 2 * dWidthDiv2sq

        'Compute height from Bottom Center Handle 
        dTempX = (dHandles(0, 0) - dCenterPixel(0)) * dMMPerPixel(0)
        dTempY = (dHandles(0, 1) - dCenterPixel(1)) * dMMPerPixel(1)
        dHeightDiv2sq = Math.Sqrt(dTempX * dTempX + dTempY * dTempY)
        dHeight = 2 * dHeightDiv2sq

        'At this point, we have a new center, width, and height
        'Angle remains the same

        'Calc the handle locations in pixels
        CalcArcLineFitterHandles(vsCamImage, dCenter, dAngle, dWidth, dHeight, dHandles)

    End Sub


End Class
