' Camera-specific handlers for the test form drive the vision library through two settings
' objects: VisionEnviron.EnvironInfo holds environment-wide and per-camera DirectShow and uEye
' values, and CamImage.CamImageInfo holds the acquisition attributes of one image buffer. The
' handlers that change settings follow one pattern: build a fresh info object, read current values
' with Inq, change fields from form controls, and write them back with Set, logging failed return
' codes to the console. vsCamImageAOI is shared by the AOI test and the trigger setup, and the
' resolution button reallocates it. vsCamImage backs the property handlers and the uEye AOI
' handler. Live4CamClass runs a foreground thread that fills up to four camera buffers and tiles
' half-size copies of them into one display image; StartThread and StopThread control that thread
' through two integer flags.
Imports ObmeRel

Partial Public Class CameraTestForm
    Inherits Form

#Region "Camera Specific Code"

    ''' <summary>
    ''' Each click doubles the live frame-rate cap held in a Static counter and writes it through
    ''' EnvironInfo.
    ''' </summary>
    Private Sub IncreaseFPS_Click(sender As Object, e As EventArgs) Handles IncreaseFPS.Click
        ' Static keeps the value across clicks, so the first click writes 2, not 1.
        Static iFPS As Integer = 1


        'Get the environment information
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

        'Get the current settings
        Dim res As Integer = vsEnvInfo.Inq()
        ' Returning here comes before the doubling, so a failed Inq leaves the counter where it
        ' was.
        If (res <> 0) Then
            Console.WriteLine("vsEnvInfo.Inq() failed")
            Exit Sub
        End If

        'Double current FPS and check against upper limit.
        iFPS = 2 * iFPS
        ' Worked cycle: clicks give 2, 4, 8, 16, 32; the sixth click computes 64, which is over
        ' 32, so the cap wraps back to 1.
        If (iFPS > 32) Then iFPS = 1 'for uEye Color can use up to 64, for uEye Mono can use up to 128
        vsEnvInfo.iMaxLiveFrameRate = iFPS

        'Set environment info back with new FPS
        res = vsEnvInfo.Set()

        ' The counter has already advanced when Set fails, so the next click doubles from the
        ' value that was not applied.
        If (res <> 0) Then
            Console.WriteLine("vsEnvInfo.Set() failed")
        End If

    End Sub

    'Test AOI (Area of Interest) functionality
    Private Sub AOITest_Click(sender As Object, e As EventArgs) Handles AOITest.Click
        ' Stops live video, applies the AOI to vsCamImageAOI, updates DirectShow exposure and
        ' pixel clock if they changed, times a run of acquisitions, then shows the result. iIndex
        ' keeps the acquisition number of the last Acquire call for the final WaitAcquire; with
        ' zero frames the loop never runs and iIndex stays 0.
        Dim iIndex As Integer
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

        Dim vsCamImgRoll As CamImage
        Dim vsCamImgInfoRoll As CamImage.CamImageInfo

        Dim i As Integer
        ' The default of 100 is replaced from NumFramesTextBox before the loop runs.
        Dim iTotalFrames As Integer = 100

        'Stop live video
        StopLiveVideo()

        ' This is an alias, not a copy: after SetCameraAndImageBufferResolutionButton reallocates
        ' vsCamImageAOI, the next click here uses the new buffer.
        vsCamImgRoll = vsCamImageAOI
        vsCamImgInfoRoll = New CamImage.CamImageInfo(vsCamImgRoll.oCamImage)

        'Get current acq attributes
        vsCamImgInfoRoll.Inq()

        vsEnviron.Display(vsCamImgRoll.oCamImage, 0, -1)
        'make sure that we are looking at the correct physical camera
        vsCamImgInfoRoll.sPhysCamNum = 0

        'Set AOI
        If (EnableAOICheckBox.Checked) Then
            ' A value of &H1 turns the capture AOI on. CInt throws on non-numeric box text before
            ' Set runs, so the buffer keeps its old AOI.
            vsCamImgInfoRoll.yEnableCaptureAOI = &H1
            vsCamImgInfoRoll.tCaptureAOI.lXMin = CInt(TopLeftXTextBox.Text)
            vsCamImgInfoRoll.tCaptureAOI.lXMax = CInt(BotRightXTextBox.Text)
            vsCamImgInfoRoll.tCaptureAOI.lYMin = CInt(TopLeftYTextBox.Text)
            vsCamImgInfoRoll.tCaptureAOI.lYMax = CInt(BotRightYTextBox.Text)
        Else
            vsCamImgInfoRoll.yEnableCaptureAOI = &H0
        End If

        ' The AOI is applied before the environment query, so a later Inq failure does not undo
        ' it.
        vsCamImgInfoRoll.Set()

        ' We need to check the return value of EnvironInfo.Inq() is 0 indicating success 
        ' then try to change the camera parameters.
        If (vsEnvInfo.Inq() <> 0) Then
            Console.WriteLine("vsEnvInfo.Inq() failed")
        Else
            ' Property slots 10 and 11 are the ones the later comments mark as exposure and pixel
            ' clock, the same slots DSCamPropertiesGet shows in ExposureTextBox and
            ' PixelclockTextBox.
            Console.WriteLine("Current exposure value: " + CStr(vsEnvInfo.DirectShowCameras(0).tProperties(10).lCurrentValue))
            Console.WriteLine("Current pixelclock value: " + CStr(vsEnvInfo.DirectShowCameras(0).tProperties(11).lCurrentValue))
            Dim didset As Boolean = False
            ' A slot is written only when it differs from the box. For example, a current value of
            ' 500 and text "500" compare equal, so no write is made and didset stays False for
            ' that slot.
            If (vsEnvInfo.DirectShowCameras(0).tProperties(11).lCurrentValue <> CDbl(DSPClkTextBox.Text)) Then
                vsEnvInfo.DirectShowCameras(0).tProperties(11).lCurrentValue = CInt(DSPClkTextBox.Text()) 'pixelclock
                didset = True
            End If

            If (vsEnvInfo.DirectShowCameras(0).tProperties(10).lCurrentValue <> CDbl(DSExposureTextBox.Text)) Then
                vsEnvInfo.DirectShowCameras(0).tProperties(10).lCurrentValue = CInt(DSExposureTextBox.Text()) 'exposure
                didset = True
            End If
            ' Set is skipped when neither value changed, so an unchanged click sends no
            ' environment write.
            If didset Then
                If (vsEnvInfo.Set() <> 0) Then
                    Console.WriteLine("vsEnvInfo.Set() failed")
                End If
            End If
        End If
        'Get Number of Frames
        iTotalFrames = CInt(NumFramesTextBox.Text)

        'Note initial time for capture program to source
        ElapsedTime.Seconds()

        ' The ms/image printed after the loop is the second ElapsedTime.Seconds() value divided by
        ' iTotalFrames and times 1000. For example, 2.5 over 100 frames prints 25. The final
        ' WaitAcquire falls inside that timing.
        For i = 1 To iTotalFrames
            'Get image, need to check for error
            If AcqWaitCheckBox.Checked Then
                ' With a complete wait, each frame finishes before the next starts. A failure is
                ' logged and the loop carries on with the next frame.
                iIndex = vsCamImgRoll.Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE)
                If (iIndex < 0) Then
                    Console.WriteLine("Image acquire failed")
                    Console.WriteLine(vsCamImgRoll.ErrorString())
                End If
            Else
                ' With a start-only wait, the call returns once capture begins. The first failure
                ' jumps to ShowImage, skipping WaitAcquire, the timing line and the AOI readback.
                iIndex = vsCamImgRoll.Acquire(CamImage.Wait.ACQUIRE_WAIT_START)
                If (iIndex < 0) Then
                    Console.WriteLine("Image acquire failed")
                    Console.WriteLine(vsCamImgRoll.ErrorString())
                    GoTo ShowImage
                End If
            End If
        Next

        'Wait for last image, even if started with ACQ_WAIT, need to make sure it's done
        'Should check returned value for success
        If (vsCamImgRoll.WaitAcquire(iIndex, CamImage.Wait.ACQUIRE_WAIT_COMPLETE) <> 0) Then
            ' On this path the timing and readback are skipped and control falls through to the
            ' Display at ShowImage.
            Console.WriteLine("WaitAcquire failed")
            Console.WriteLine(vsCamImgRoll.ErrorString())
        Else
            'Done, print out sample, note ending time and print results

            Console.WriteLine(CStr(iTotalFrames) + " pictures taken: " + CStr(ElapsedTime.Seconds() / iTotalFrames * 1000.0) + " ms/image")

            ' This is the number returned by the last Acquire in the loop, the same one passed to
            ' WaitAcquire.
            Console.WriteLine("Final iAcqNum = " + CStr(iIndex))

            'Display Cam image.
            If (vsEnviron.Display(vsCamImgRoll.oCamImage, -1, -1) <> 0) Then
                Console.WriteLine("Display failed")
                Console.WriteLine(vsCamImgRoll.ErrorString())
            End If

            'Reload AOI after long Acq sequence to ensure AOI did not change
            vsCamImgInfoRoll.Inq()
            ' The boxes are refreshed only when AOI is enabled. With AOI off, they keep what the
            ' user typed.
            If (EnableAOICheckBox.Checked) Then
                TopLeftXTextBox.Text = CStr(vsCamImgInfoRoll.tCaptureAOI.lXMin)
                BotRightXTextBox.Text = CStr(vsCamImgInfoRoll.tCaptureAOI.lXMax)
                TopLeftYTextBox.Text = CStr(vsCamImgInfoRoll.tCaptureAOI.lYMin)
                BotRightYTextBox.Text = CStr(vsCamImgInfoRoll.tCaptureAOI.lYMax)
            End If

        End If
' Every path through the method ends here, including the GoTo from a failed start-only acquire, so
' the buffer is displayed even after an error. On success it is displayed a second time.
ShowImage:
        vsEnviron.Display(vsCamImgRoll.oCamImage, -1, -1)
    End Sub

    ''' <summary>
    ''' If any size box holds non-numeric text, CInt throws before the old buffer is disposed, so
    ''' vsCamImageAOI stays as it was. AOITest and TrigPolSet use whatever buffer this leaves.
    ''' </summary>
    Private Sub SetCameraAndImageBufferResolutionButton_Click(sender As Object, e As EventArgs) Handles SetCameraAndImageBufferResolutionButton.Click

        ' These form fields are assigned one by one, so a bad Y box still leaves aoiImageWidth
        ' updated from the X box.
        aoiImageWidth = CInt(ImageBufferSizeXTextBox.Text)
        aoiImageHeight = CInt(ImageBufferSizeYTextBox.Text)
        aoiCamResWidth = CInt(CameraResolutionXTextBox.Text)
        aoiCamResHeight = CInt(CameraResolutionYTextBox.Text)

        ' The old buffer is released before the replacement is stored in the same field.
        vsCamImageAOI.Dispose()

        ' The same checkbox also sets yDisplayColorImages below, so the buffer type and the
        ' environment's colour display flag follow one choice.
        If (ColorBufferCheckBox.Checked) Then
            vsCamImageAOI = New CamImage(vsEnviron.oVisionEnv, 0, 0, aoiImageWidth, aoiImageHeight,
                                    CamImage.ImageBufType.COLOR_BUFFER, CamImage.ImagePixelSize.DEFAULT_FORMAT, -1)
        Else
            vsCamImageAOI = New CamImage(vsEnviron.oVisionEnv, 0, 0, aoiImageWidth, aoiImageHeight,
                                    CamImage.ImageBufType.SINGLE_BUFFER, CamImage.ImagePixelSize.DEFAULT_FORMAT, -1)
        End If


        'Get the environment information
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        Dim res As Integer = vsEnvInfo.Inq()
        ' This form-level index is reset to 0, so the camera settings below go to the first
        ' DirectShow camera.
        iCamIndex = 0

        ' the first uEye camera index is 0.
        vsEnvInfo.DirectShowCameras(iCamIndex).iSelectedResolution = 1
        ' The camera resolution comes from its own boxes and is set apart from the buffer size
        ' allocated above.
        vsEnvInfo.DirectShowCameras(iCamIndex).iWidth = aoiCamResWidth
        vsEnvInfo.DirectShowCameras(iCamIndex).iHeight = aoiCamResHeight
        vsEnvInfo.DirectShowCameras(iCamIndex).yStreaming = 0

        If (ColorBufferCheckBox.Checked) Then
            vsEnvInfo.yDisplayColorImages = -1
        Else
            vsEnvInfo.yDisplayColorImages = 0
        End If

        'Set environment info back with new resolution
        res = vsEnvInfo.Set()

        ' Only Set's return code is checked, because res from Inq is overwritten before any test.
        If (res <> 0) Then
            Console.WriteLine("vsEnvInfo.Set() failed")
        End If

    End Sub

    Private Sub EnableAOICheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles EnableAOICheckBox.CheckedChanged

    End Sub

    'Sets trigger polarity
    Private Sub TrigPolSetButton_Click(sender As Object, e As EventArgs) Handles TrigPolSetButton.Click
        'Get the environment information
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

        'Stop live video
        StopLiveVideo()

        ' Alias of vsCamImageAOI, so trigger settings land on the buffer that the AOI test and
        ' resolution button use.
        Dim vsCamImageRoll = vsCamImageAOI
        'Get camera info from image object
        Dim vsCamImageRollInfo As New CamImage.CamImageInfo(vsCamImageRoll.oCamImage)

        'Get current acq attributes
        vsCamImageRollInfo.Inq()

        vsEnviron.Display(vsCamImageRoll.oCamImage, 0, -1)
        'make sure that we are looking at the correct physical camera
        vsCamImageRollInfo.sPhysCamNum = 0

        'Set exposure time to -14 us (used only for trigger example setup below)
        vsCamImageRollInfo.dExposureTime = -14.0

        ' Set the bins
        vsCamImageRollInfo.yBinX = yBinX
        ' The bin factors come from form-level yBinX and yBinY, not from a control read in this
        ' handler.
        vsCamImageRollInfo.yBinY = yBinY

        ' When the trigger is not enabled, the polarity keeps the value read by Inq.
        If (TriggerEnableCheckBox.Checked) Then
            'set HW trigger polarity
            vsCamImageRollInfo.iHWTriggerEdgePolarity = CInt(TriggerPolarityTextBox.Text)
        End If

        ' One Set applies the camera number, exposure, bins and polarity together.
        vsCamImageRollInfo.Set()
    End Sub

    ''' <summary>
    ''' Logs every detected DirectShow camera and its property table, then fills the property text
    ''' boxes from the camera picked in CamNumber. It also fills the red, green and blue gain boxes
    ''' from vsCamImage. DSSetCamProperties writes the same slots back.
    ''' </summary>
    Private Sub DSCamPropertiesGet()

        Console.WriteLine("------------- DirectShow Camera GET PROPERTIES (START) --------------")
        'Get current camera properties
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        vsEnvInfo.Inq()

        Dim iNumDSCams As Integer = vsEnvInfo.iNumDSCamsDetected

        Console.WriteLine("iNumCams = " + CStr(iNumDSCams))

        ' With no cameras detected, the loop body never runs, and only the count is printed.
        For iCam As Integer = 0 To vsEnvInfo.iNumDSCamsDetected - 1


            Console.WriteLine("DS Camera Name: " + vsEnvInfo.DirectShowCameras(iCam).DeviceName)
            Console.WriteLine(vbTab + "DS cam resolution: " + CStr(vsEnvInfo.DirectShowCameras(iCam).iWidth) + " x " +
                              CStr(vsEnvInfo.DirectShowCameras(iCam).iHeight) + ", Color? = " +
                              CStr(vsEnvInfo.DirectShowCameras(iCam).yColorCamera))

            Console.WriteLine(vbTab + "DS cam number of properties: " +
                              CStr(vsEnvInfo.DirectShowCameras(iCam).iNumProperties))

            For iProp As Integer = 0 To vsEnvInfo.DirectShowCameras(iCam).iNumProperties - 1

                If vsEnvInfo.DirectShowCameras(iCam).tProperties(iProp).ySupported Then
                    ' The format right-aligns the property name in 25 characters and the status in
                    ' 8; "not supported" is longer than 8 and prints unpadded.
                    Console.Write("{0, 25} {1} {2, 8}",
                        vsEnvInfo.DirectShowCameras(iCam).tProperties(iProp).PropertyName, "-->", "supported")
                    Console.WriteLine(" (cur=" +
                        CStr(vsEnvInfo.DirectShowCameras(iCam).tProperties(iProp).lCurrentValue) + ",min=" +
                        CStr(vsEnvInfo.DirectShowCameras(iCam).tProperties(iProp).lMin) + ",max=" +
                        CStr(vsEnvInfo.DirectShowCameras(iCam).tProperties(iProp).lMax) + ",def=" +
                        CStr(vsEnvInfo.DirectShowCameras(iCam).tProperties(iProp).lDefault) + ",inc=" +
                        CStr(vsEnvInfo.DirectShowCameras(iCam).tProperties(iProp).lDelta) + ")")
                Else
                    Console.WriteLine("{0, 25} {1} {2, 8}",
                        vsEnvInfo.DirectShowCameras(iCam).tProperties(iProp).PropertyName, "-->", "not supported")
                End If
            Next
        Next

        ' CamNumber is one-based: a value of 1 reads DirectShowCameras(0).
        Dim vsProperty() = vsEnvInfo.DirectShowCameras(CInt(CamNumber.Value - 1)).tProperties

        ' This slot-to-box mapping must match DSSetCamProperties exactly; note that slot 8 feeds
        ' OffsetTextBox and slot 9 feeds MasterGainTextBox.
        txtBrightness.Text = CStr(vsProperty(0).lCurrentValue)
        txtContrast.Text = CStr(vsProperty(1).lCurrentValue)
        txtHue.Text = CStr(vsProperty(2).lCurrentValue)
        txtSaturation.Text = CStr(vsProperty(3).lCurrentValue)
        txtSharpness.Text = CStr(vsProperty(4).lCurrentValue)
        GammaTextBox.Text = CStr(vsProperty(5).lCurrentValue)
        txtWhiteBal.Text = CStr(vsProperty(7).lCurrentValue)
        MasterGainTextBox.Text = CStr(vsProperty(9).lCurrentValue)
        OffsetTextBox.Text = CStr(vsProperty(8).lCurrentValue)
        ExposureTextBox.Text = CStr(vsProperty(10).lCurrentValue)
        PixelclockTextBox.Text = CStr(vsProperty(11).lCurrentValue)
        ' Any non-zero value checks the box. DSSetCamProperties writes back -1 or 0, which reads
        ' back the same way.
        chkColorEnable.Checked = vsProperty(6).lCurrentValue <> 0
        Dim vsCamImageRollInfo As New CamImage.CamImageInfo(vsCamImage.oCamImage)

        ' The physical camera number is set before Inq so the gains are queried for the CamNumber
        ' camera.
        vsCamImageRollInfo.sPhysCamNum = CShort(CamNumber.Value - 1)
        vsCamImageRollInfo.Inq()
        RedGainTextBox.Text = CStr(vsCamImageRollInfo.dGainRed)
        GreenGainTextBox.Text = CStr(vsCamImageRollInfo.dGainGreen)
        BlueGainTextBox.Text = CStr(vsCamImageRollInfo.dGainBlue)
        Console.WriteLine("------------- Direct Show Camera GET PROPERTIES (END) --------------")

    End Sub


    ''' <summary>
    ''' This button only runs DSCamPropertiesGet; the same routine can run from elsewhere without a
    ''' click.
    ''' </summary>
    Private Sub IDSuEyeCamInfoButton_Click(sender As Object, e As EventArgs) Handles IDSuEyeCamInfoButton.Click
        DSCamPropertiesGet()
    End Sub


    ' camIndex counted from zero. 0 = physical Cam 1
    Private Sub DSSetCamProperties(ByVal camIndex As Integer)

        'set the DirectShow Camera property using EnvironInfo
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

        Console.WriteLine("------------- DirectShow Camera SET PROPERTIES (START) --------------")

        ' Inq comes first so the structure holds the camera's current values before the boxes
        ' overwrite them.
        Dim rc As Integer = vsEnvInfo.Inq()

        If (rc <> 0) Then
            Console.WriteLine("vsEnvInfo.Inq() failed")
        Else
            ' Change the values to the desired values
            Dim vsProperty() = vsEnvInfo.DirectShowCameras(camIndex).tProperties

            ' CInt throws on non-numeric text in any box before Set runs, so a bad entry leaves
            ' the camera unchanged.
            vsProperty(0).lCurrentValue = CInt(txtBrightness.Text)
            vsProperty(1).lCurrentValue = CInt(txtContrast.Text)
            vsProperty(2).lCurrentValue = CInt(txtHue.Text)
            vsProperty(3).lCurrentValue = CInt(txtSaturation.Text)
            vsProperty(4).lCurrentValue = CInt(txtSharpness.Text)
            vsProperty(5).lCurrentValue = CInt(GammaTextBox.Text)
            vsProperty(7).lCurrentValue = CInt(txtWhiteBal.Text)
            vsProperty(9).lCurrentValue = CInt(MasterGainTextBox.Text)
            vsProperty(8).lCurrentValue = CInt(OffsetTextBox.Text)
            vsProperty(10).lCurrentValue = CInt(ExposureTextBox.Text)
            vsProperty(11).lCurrentValue = CInt(PixelclockTextBox.Text)
            ' CInt of a Boolean yields -1 for True and 0 for False.
            vsProperty(6).lCurrentValue = CInt(chkColorEnable.Checked)

            rc = vsEnvInfo.Set()

            If (rc <> 0) Then
                Console.WriteLine("vsEnvInfo.Set() failed")
            Else
                Console.WriteLine("vsEnvInfo.Set() complete")
            End If

            ' Optional Code:
            ' Only needed if the DirectShow camera supports the software gain.
            dGainRedLocal(camIndex) = CDbl(RedGainTextBox.Text)
            ' The gains go into local per-camera arrays indexed by camIndex, not through Set. They
            ' are stored whenever Inq succeeded, even if Set failed.
            dGainGreenLocal(camIndex) = CDbl(GreenGainTextBox.Text)
            dGainBlueLocal(camIndex) = CDbl(BlueGainTextBox.Text)
        End If
        Console.WriteLine("------------- DirectShow Camera SET PROPERTIES (END) --------------")

    End Sub

    ''' <summary>
    ''' Reads the physical camera number from vsCamImage and uses it directly as the
    ''' DirectShowCameras index for DSSetCamProperties.
    ''' </summary>
    Private Sub CamPropertiesSet_Click(sender As Object, e As EventArgs) Handles CamPropertiesSetButton.Click
        ' get current physical camera number
        Dim rc As Integer
        Dim iPhysCamNum As Integer
        'get camera info from image object
        Dim vsCamImageInfo As New CamImage.CamImageInfo(vsCamImage.oCamImage)

        'get current acq attributes from image object
        rc = vsCamImageInfo.Inq()
        ' Returning here means no properties are written and no gains are stored.
        If (rc <> 0) Then
            Console.WriteLine("tCamData.Inq() failed")
            Exit Sub
        End If

        ' The Short field widens to Integer for the index.
        iPhysCamNum = vsCamImageInfo.sPhysCamNum


        'set properties in properties window
        DSSetCamProperties(iPhysCamNum)

    End Sub
    ''' <summary>
    ''' Lists each detected uEye camera's ID, resolution count, selected resolution and size.
    ''' </summary>
    Private Sub GetResolutionsButton_Click(sender As Object, e As EventArgs) Handles GetResolutionsButton.Click


        'Get the environment information
        Console.WriteLine("------------- IDS uEye Camera GET RESOLUTION (START) --------------")
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        vsEnvInfo.Inq()

        Dim iNumUEyeCams As Integer = vsEnvInfo.iNumUEyeCamsDetected
        Console.WriteLine("iNumCams = " + CStr(iNumUEyeCams))

        ' Loop through all the detected uEye cameras and list the detail informaton for each camera
        For i As Integer = 0 To vsEnvInfo.iNumUEyeCamsDetected - 1
            Console.WriteLine("IDS uEye Camera Name: " + vsEnvInfo.UEyeCameras(i).cameraID)
            Dim iNumResolutions As Integer = vsEnvInfo.UEyeCameras(i).iNumResolutions
            Console.WriteLine("Number of camera resolutions: " + CStr(iNumResolutions))

            Console.WriteLine("The selected resolution: " + CStr(vsEnvInfo.UEyeCameras(i).iSelectedResolution))

            Dim iSelectedResolution As Integer = vsEnvInfo.UEyeCameras(i).iSelectedResolution
            ' The box is overwritten on every pass, so it ends up showing the last camera's
            ' selection; with no cameras it keeps its old text.
            CameraResolutionTextBox.Text = CStr(iSelectedResolution)

            Console.WriteLine(vbTab + "ueye cam resolution: " + CStr(vsEnvInfo.UEyeCameras(i).iWidth) + " x " + CStr(vsEnvInfo.UEyeCameras(i).iHeight) + ", color? = " + CStr(vsEnvInfo.UEyeCameras(i).yColorCamera))

        Next
        Console.WriteLine("------------- IDS uEye Camera GET RESOLUTION (END) --------------")

    End Sub
    Private Sub SetResolutionButton_Click(sender As Object, e As EventArgs) Handles SetResolutionButton.Click
        Console.WriteLine("------------- IDS uEye Camera SET RESOLUTION (START) --------------")

        'Get the environment information
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

        Console.WriteLine("------------- IDS uEye Camera SET RESOLUTION (END) --------------")

    End Sub
    Private Sub ListAllResolutionsButton_Click(sender As Object, e As EventArgs) Handles ListAllResolutionsButton.Click

        'Get the environment information
        Console.WriteLine("------------- IDS uEye Camera LIST ALL RESOLUTIONS (START) --------------")
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

        Console.WriteLine("------------- IDS uEye Camera LIST ALL RESOLUTIONS (END) --------------")
    End Sub
    Private Sub GetAOICapabilityButton_Click(sender As Object, e As EventArgs) Handles GetAOICapabilityButton.Click
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

    End Sub

    ''' <summary>
    ''' Applies or clears a capture AOI on vsCamImage from the uEye boxes. Unlike AOITest, it
    ''' neither stops live video nor sets sPhysCamNum, so the camera number read by Inq is kept.
    ''' </summary>
    Private Sub uEyeSetAOIButton_Click(sender As Object, e As EventArgs) Handles uEyeSetAOIButton.Click

        'Get the environment information
        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

        Dim vsCamImageRoll As CamImage
        Dim vsCamImageRollInfo As CamImage.CamImageInfo

        vsCamImageRoll = vsCamImage
        vsCamImageRollInfo = New CamImage.CamImageInfo(vsCamImageRoll.oCamImage)

        'Get current acq attributes
        vsCamImageRollInfo.Inq()

        vsEnviron.Display(vsCamImageRoll.oCamImage, 0, -1)

        'Set AOI
        If (uEyeEnableAOICheckBox.Checked) Then
            ' CInt throws on non-numeric text before Set, leaving the buffer's AOI as it was.
            vsCamImageRollInfo.yEnableCaptureAOI = &H1
            vsCamImageRollInfo.tCaptureAOI.lXMin = CInt(uEyeAOITopLeftXTextBox.Text)
            vsCamImageRollInfo.tCaptureAOI.lXMax = CInt(uEyeAOIBotRightXTextBox.Text)
            vsCamImageRollInfo.tCaptureAOI.lYMin = CInt(uEyeAOITopLeftYTextBox.Text)
            vsCamImageRollInfo.tCaptureAOI.lYMax = CInt(uEyeAOIBotRightYTextBox.Text)
        Else
            vsCamImageRollInfo.yEnableCaptureAOI = &H0 'Set to 1 for AOI active, 0 for AOI not active
        End If

        vsCamImageRollInfo.Set()

    End Sub
    ''' <summary>
    ''' Prints every property of every instance of a WMI class whose name is passed in.
    ''' </summary>
    Private Sub ShowCPUInfo(stringIn As String)

        Console.WriteLine("Info for " + stringIn + ":")
        Try
            ' An unknown class name or a query error lands in the outer Catch, which ends the
            ' listing without output.
            Dim utility As New Management.ManagementClass(stringIn)
            Dim moc As Management.ManagementObjectCollection = utility.GetInstances()
            Dim propCol As Management.PropertyDataCollection = utility.Properties
            For Each mo As Management.ManagementObject In moc

                ' The property names come from the class definition and are looked up on each
                ' instance.
                For Each prop As Management.PropertyData In propCol
                    ' A failure on one property, such as a value that cannot be joined to a
                    ' string, skips only that property.
                    Try
                        Console.WriteLine(prop.Name + ":  " + mo.Properties(prop.Name).Value)

                    Catch
                    End Try
                Next
            Next
        Catch
        End Try

    End Sub

#End Region

End Class

''' <summary>
''' Owns four camera buffers and one display buffer and pairs them with Copy tools that tile each
''' camera into a quarter of the display at half size. A worker thread repeats acquire, copy and
''' display until StopThread clears the loop flag.
''' </summary>
Public Class Live4CamClass


    ''' <summary>
    ''' VB array bounds are upper indices, so this holds five slots; the constructor, StartThread
    ''' and Dispose use indices 0 to 3.
    ''' </summary>
    Private vsCamImg(4) As CamImage
    Private vsShowImage As CamImage
    Private iNumCams As Integer
    Public LiveThread As Threading.Thread
    ''' <summary>
    ''' Integer flags used as Booleans: -1 means True and 0 means False, matching how the thread
    ''' loop and StopThread test them against False.
    ''' </summary>
    Private yKeepLooping As Integer
    ''' <summary>
    ''' Set to -1 by StartThread before the thread starts and back to 0 by the thread as it leaves
    ''' its loop; StopThread waits on it.
    ''' </summary>
    Private yThreadActive As Integer = 0
    Private tCopy(4) As Copy
    ''' <summary>
    ''' Both the display buffer and the camera buffers default to colour, which the per-plane copies
    ''' in tColorCopy rely on.
    ''' </summary>
    Private DisplayBufferType As CamImage.ImageBufType = CamImage.ImageBufType.COLOR_BUFFER
    Private tColorCopy(4, 3) As Copy
    Private CamBufferType As CamImage.ImageBufType = CamImage.ImageBufType.COLOR_BUFFER
    ''' <summary>
    ''' Allocates all buffers and Copy tools once; StartThread can then be called many times without
    ''' reallocating.
    ''' </summary>
    Sub New()

        Dim vsToolRect(4) As vbVsToolRect


        Dim vsEnvInfo As New VisionEnviron.EnvironInfo(CameraTestForm.vsEnviron.oVisionEnv)
        Dim iCam As Integer
        Dim jCam As Integer
        Dim res As Integer = vsEnvInfo.Inq()
        ' Leaving here skips all allocation, so the buffers and Copy tools stay Nothing and
        ' iNumCams stays 0.
        If (res <> 0) Then
            Console.WriteLine("vsEnvInfo.Inq() failed")
            Exit Sub
        End If

        ' We will drive uEye cameras using the first four cameras by default.
        iNumCams = 4

        ' A single 1920x1080 display buffer receives the tiles from every camera.
        vsShowImage = New CamImage(CameraTestForm.vsEnviron.oVisionEnv, 0, 0, 1920, 1080,
                                   DisplayBufferType, CamImage.ImagePixelSize.DEFAULT_FORMAT, -1)

        For iCam = 0 To 3

            vsCamImg(iCam) = New CamImage(CameraTestForm.vsEnviron.oVisionEnv, 0, 0, 1920, 1080,
                                          CamBufferType, CamImage.ImagePixelSize.DEFAULT_FORMAT, -1)


            vsToolRect(iCam) = New vbVsToolRect
            vsToolRect(iCam).dCenter = New Double(2) {}
            ' 319.5 by 239.5 is the middle of a 640x480 region whose pixel centres run 0 to 639
            ' and 0 to 479.
            vsToolRect(iCam).dCenter(0) = 319.5
            vsToolRect(iCam).dCenter(1) = 239.5
            vsToolRect(iCam).dAngle = 0
            vsToolRect(iCam).dWidth = 640
            vsToolRect(iCam).dHeight = 480

            tCopy(iCam) = New Copy(
                vsCamImg(iCam).oCamImage, 0, vsToolRect(iCam), 0, vsShowImage.oCamImage)

            'downsample by 2 when copying
            tCopy(iCam).dXZoom = 0.5
            tCopy(iCam).dYZoom = 0.5
            tCopy(iCam).yPyramid = -1


            ' One extra copy per colour plane moves red, green and blue separately, using the same
            ' rectangle and zoom as the main copy.
            tColorCopy(iCam, 0) = New Copy(vsCamImg(iCam).oRedImage, 0, vsToolRect(iCam), 0, vsShowImage.oRedImage)
            tColorCopy(iCam, 1) = New Copy(vsCamImg(iCam).oGreenImage, 0, vsToolRect(iCam), 0, vsShowImage.oGreenImage)
            tColorCopy(iCam, 2) = New Copy(vsCamImg(iCam).oBlueImage, 0, vsToolRect(iCam), 0, vsShowImage.oBlueImage)

            For jCam = 0 To 2

                'downsample by 2 when copying
                tColorCopy(iCam, jCam).dXZoom = 0.5
                tColorCopy(iCam, jCam).dYZoom = 0.5
                tColorCopy(iCam, jCam).yPyramid = -1
            Next
        Next

        ' Tile centres: x 159.5 covers columns 0 to 319 and x 479.5 covers 320 to 639; y 359.5
        ' covers rows 240 to 479 and y 119.5 covers 0 to 239. Cameras 0 and 1 share one row band,
        ' and 2 and 3 the other.
        tCopy(0).dOutCenter(0) = 159.5
        tCopy(0).dOutCenter(1) = 359.5
        tCopy(1).dOutCenter(0) = 479.5
        tCopy(1).dOutCenter(1) = 359.5
        tCopy(2).dOutCenter(0) = 159.5
        tCopy(2).dOutCenter(1) = 119.5
        tCopy(3).dOutCenter(0) = 479.5
        tCopy(3).dOutCenter(1) = 119.5
        For jCam = 0 To 2

            tColorCopy(0, jCam).dOutCenter(0) = 159.5
            tColorCopy(0, jCam).dOutCenter(1) = 359.5
            tColorCopy(1, jCam).dOutCenter(0) = 479.5
            tColorCopy(1, jCam).dOutCenter(1) = 359.5
            tColorCopy(2, jCam).dOutCenter(0) = 159.5
            tColorCopy(2, jCam).dOutCenter(1) = 119.5
            tColorCopy(3, jCam).dOutCenter(0) = 479.5
            tColorCopy(3, jCam).dOutCenter(1) = 119.5
        Next

    End Sub

    ''' <summary>
    ''' StopThread runs first so the worker is no longer using the buffers and Copy tools when they
    ''' are released.
    ''' </summary>
    Public Sub Dispose(disposing As Boolean)
        If (disposing) Then
            Dim iCam As Integer
            Dim jCam As Integer

            'stop the live thread
            StopThread()

            ' Each camera's Copy tools are released before the camera buffer they read from.
            vsShowImage.Dispose()

            For iCam = 0 To 3

                tCopy(iCam).Dispose()
                For jCam = 0 To 2
                    tColorCopy(iCam, jCam).Dispose()
                Next

                vsCamImg(iCam).Dispose()

            Next
        End If

    End Sub


    ''' <summary>
    ''' Restarts the worker: stops any running thread, sets both flags, maps buffers to physical
    ''' cameras and sets exposure on all four, then starts the thread.
    ''' </summary>
    Public Sub StartThread(ByVal NumCams As Integer)

        Dim iCam As Integer
        Dim rc As Integer

        'get current attributes
        Dim VsCamImageInfo As CamImage.CamImageInfo


        ' Calling this first keeps only one worker using the buffers at a time.
        StopThread()

        LiveThread = New Threading.Thread(AddressOf Live4Thread)

        ' yes - keep the thread looping
        yKeepLooping = -1

        ' yes - thread is now active
        yThreadActive = -1

        ' As a foreground thread, it keeps the process alive until StopThread or Dispose ends the
        ' loop.
        LiveThread.IsBackground = False

        ' Only the first NumCams buffers are acquired and tiled by the loop. The remaining tiles
        ' keep whatever the display buffer last held.
        iNumCams = NumCams

        For iCam = 0 To 3
            'get current attributes
            VsCamImageInfo = New CamImage.CamImageInfo(vsCamImg(iCam).oCamImage)
            rc = VsCamImageInfo.Inq()

            'fill in some of the camera attributes
            If (iCam < iNumCams) Then

                ' Example with NumCams = 2: buffers 0 and 1 use cameras 0 and 1, and buffers 2 and
                ' 3 are pointed at camera 0.
                VsCamImageInfo.sPhysCamNum = CShort(iCam)

            Else

                VsCamImageInfo.sPhysCamNum = 0

            End If

            'set exposure time
            VsCamImageInfo.dExposureTime = 16.5

            rc = VsCamImageInfo.Set()

        Next

        ' The thread starts only after every buffer is configured, so its first acquisitions use
        ' the new settings.
        LiveThread.Start()
    End Sub

    ''' <summary>
    ''' Asks the worker to stop by clearing yKeepLooping, then blocks the caller until the worker
    ''' clears yThreadActive. With no thread object, it returns at once.
    ''' </summary>
    Public Sub StopThread()

        'kill the 4-cam live thread
        'ask it to exit on its own
        yKeepLooping = False

        'wait for it to go away - first make sure it even exists
        If (LiveThread IsNot Nothing) Then

            'wait for it to go away
            While (yThreadActive <> False)
                ' Polling at 1 ms lets the worker finish its current acquire, copy and display
                ' pass.
                Threading.Thread.Sleep(1)
            End While

            ' Dropping the reference marks the thread as gone, so a second StopThread returns
            ' immediately.
            LiveThread = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Worker body: it attaches to the vision environment, loops through acquire, copy and display
    ''' until yKeepLooping is 0, then clears yThreadActive and detaches.
    ''' </summary>
    Private Sub Live4Thread()

        Dim rc As Integer
        Dim iCam As Integer, iColor As Integer
        Dim iIndex As Integer

        'prepare attaching thread
        rc = CameraTestForm.vsEnviron.AttachThread()
        ' A failed attach is only logged; the loop still runs.
        If (rc < 0) Then

            Console.WriteLine("AttachThread() failed")

        End If

        'loop until asked to stop
        While (yKeepLooping <> False)

            'acquire images from one or more cameras
            For iCam = 0 To iNumCams - 1

                ' The complete wait means every camera's frame is finished before any copy reads
                ' the buffers; a failed acquire is logged and the loop carries on.
                iIndex = vsCamImg(iCam).Acquire(CamImage.Wait.ACQUIRE_WAIT_COMPLETE)
                If (iIndex < 0) Then
                    Console.WriteLine("Image acquire failed")
                    Console.WriteLine(vsCamImg(iCam).ErrorString())
                End If

            Next

            'copy from cam to display image
            For iCam = 0 To iNumCams - 1

                ' The full-image copy and the three plane copies all write the same tile of the
                ' display buffer.
                rc = tCopy(iCam).DoIt()
                If (rc <> 0) Then
                    Console.WriteLine("Copy failed")
                    Console.WriteLine(tCopy(iCam).ErrorString())
                End If

                'copy from individual color cameras
                For iColor = 0 To 2
                    rc = tColorCopy(iCam, iColor).DoIt()
                    If (rc <> 0) Then
                        Console.WriteLine("Copy failed")
                        Console.WriteLine(tColorCopy(iCam, iColor).ErrorString())
                    End If
                Next
            Next

            'display the final image (might also call this once per second to show statistics).
            rc = CameraTestForm.vsEnviron.Display(vsShowImage.oCamImage, -1, -1)
            ' A display failure is logged and the next pass continues.
            If (rc <> 0) Then
                Console.WriteLine("Display failed")
            End If
        End While

        ' thread is no longer active
        yThreadActive = 0

        ' Detach comes after yThreadActive is cleared, so StopThread may return before the detach
        ' finishes.
        rc = CameraTestForm.vsEnviron.DetachThread()
        If (rc < 0) Then

            Console.WriteLine("DetachThread() failed")

        End If


    End Sub

End Class
