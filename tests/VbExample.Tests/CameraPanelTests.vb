''' <summary>
''' The start and the camera panel (CameraTestForm.vb, CameraTestForm.Lifetime.vb, CameraTestForm.CameraPanel.vb,
''' uEyeCameraSupportForm.vb, Main.vb).
''' </summary>
Public Class CameraPanelTests

    ''' <summary>
    ''' Only what the form prints to the console during start-up, collected in run.Printed, is
    ''' checked, plus two pixels of the captured picture; the camera count of 2 is also what limits
    ''' the Live4Cam tiles later in this class.
    ''' </summary>
    <Fact>
    Public Sub StartPrintsTheCamerasAndShowsTheTitle()
        Using run As New FormRun()
            Assert.Contains("DirectShow camera type specified", run.Printed)
            Assert.Contains("iNumCams = 2", run.Printed)
            Using shown = run.Picture()
                ' Thresholds on the red channel alone separate dark from light, so small colour
                ' shifts in rendering do not break the check.
                Assert.True(shown.GetPixel(204, 153).R < 80)     ' the title's dark disc
                Assert.True(shown.GetPixel(900, 700).R > 180)    ' its light ground
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CloseReleasesImagesAndEnvironment()
        ' The test does not use Using, because it must still reach the image handle and the shared
        ' environment after Dispose has run.
        Dim run As New FormRun()
        Dim image = run.Image("vsCamImage").oCamImage
        run.Dispose()
        ' Inq is expected to return something other than 0, the form's PV_OK, once the handle is
        ' released; vsEnviron stays reachable after disposal only because it is Shared.
        Assert.NotEqual(0, New CamImage.CamImageInfo(image).Inq())
        Assert.NotEqual(0, New VisionEnviron.EnvironInfo(CameraTestForm.vsEnviron.oVisionEnv).Inq())
    End Sub

    <Fact>
    Public Sub AcquireTakesANewFrameWithTheCameraGains()
        Using run As New FormRun()
            ' The field is read through reflection and cast to Double(), so the form must already
            ' have sized the array at start-up or this index would throw; zeroing the first red
            ' gain should drive the red plane to 0.
            CType(run.Field("dGainRedLocal"), Double())(0) = 0
            Dim image = run.Image("vsCamImage")
            ' PerformClick runs the click handler synchronously on the test thread, so its output
            ' and image changes are in place when the next line runs.
            run.Form.Acquire.PerformClick()
            Assert.Matches("Acquire time: \d+ msec", run.Printed)
            Assert.Equal(0, image.ReadColorPoint(image.oRedImage, 300, 300))
            Assert.True(image.ReadColorPoint(image.oGreenImage, 300, 300) > 0)
            Using shown = run.Picture()
                ' Equal green values at (1000, 20) in the buffer and on screen show the display
                ' maps buffer pixels one to one at that point.
                Assert.Equal(image.ReadColorPoint(image.oGreenImage, 1000, 20), CInt(shown.GetPixel(1000, 20).G))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Two checksums 300 ms apart must differ while live and match once stopped, so the sleeps must
    ''' be longer than the live frame interval.
    ''' </summary>
    <Fact>
    Public Sub LiveVideoKeepsFramesComingUntilUnchecked()
        Using run As New FormRun()
            Dim live = run.Image("vsCamImageLive")
            run.Form.LiveVideo.Checked = True
            Threading.Thread.Sleep(300)
            Dim first = FormRun.Checksum(live)
            Threading.Thread.Sleep(300)
            Assert.NotEqual(first, FormRun.Checksum(live))
            run.Form.LiveVideo.Checked = False
            ' This checksum is taken right after unchecking, so the equality below holds only if
            ' no frame is written after the checkbox handler returns.
            Dim stopped = FormRun.Checksum(live)
            Threading.Thread.Sleep(300)
            Assert.Equal(stopped, FormRun.Checksum(live))
            Assert.Contains("Live Acquisition starting", run.Printed)
            Assert.Contains("Live Acquisition ending", run.Printed)
        End Using
    End Sub

    <Fact>
    Public Sub LiveVideoCapturesTheAreaOfInterest()
        Using run As New FormRun()
            Dim live = run.Image("vsCamImageLive")
            ' The value 7 marks every pixel the capture does not overwrite.
            live.Fill(7)
            run.Form.EnableAOICheckBox.Checked = True
            run.Form.LiveVideo.Checked = True
            Threading.Thread.Sleep(300)
            run.Form.LiveVideo.Checked = False
            Dim info = run.Info("vsCamImageLive")
            Assert.Equal(1, info.yEnableCaptureAOI)
            ' The image info reports the AOI enabled with an X maximum of 79, while the pixel
            ' checks below show writes reaching (39, 39) but not (40, 40).
            Assert.Equal(79, info.tCaptureAOI.lXMax)
            Assert.NotEqual(7, live.ReadPoint(39, 39))      ' the 40 x 40 window lands in the top left corner
            Assert.Equal(7, live.ReadPoint(40, 40))
        End Using
    End Sub

    <Fact>
    Public Sub CameraNumberPointsBothImagesAtThatCamera()
        Using run As New FormRun()
            ' A control value of 2 gives physical camera 1 on both images, so the control counts
            ' from one and the stored number from zero.
            run.Form.CamNumber.Value = 2
            Assert.Equal(1S, run.Info("vsCamImage").sPhysCamNum)
            Assert.Equal(1S, run.Info("vsCamImageLive").sPhysCamNum)
        End Using
    End Sub

    <Fact>
    Public Sub TriggeredSetsTheTriggerAndItsTimeout()
        Using run As New FormRun()
            ' Checking sets a nonzero trigger flag and a 30-second timeout; unchecking must
            ' restore both the flag and the 1-second timeout.
            run.Form.Triggered.Checked = True
            Assert.NotEqual(0, run.Info("vsCamImage").yAsyncTriggered)
            Assert.Equal(30.0, run.Info("vsCamImage").dTimeout)
            run.Form.Triggered.Checked = False
            Assert.Equal(0, run.Info("vsCamImage").yAsyncTriggered)
            Assert.Equal(1.0, run.Info("vsCamImage").dTimeout)
        End Using
    End Sub

    <Fact>
    Public Sub LiveFourCamsTilesEveryCameraAtHalfSize()
        Using run As New FormRun()
            Dim live4 = run.Field("Live4Video")
            ' vsShowImage is private, so it is read with the NonPublic and Instance binding flags;
            ' if the field did not exist, GetField would return Nothing and GetValue would throw.
            Dim shown = CType(live4.GetType().GetField("vsShowImage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(live4), CamImage)
            run.Form.Live4Cam.Checked = True
            ' A longer wait than in the single-camera test gives each camera time to deliver a
            ' frame into its tile.
            Threading.Thread.Sleep(1500)
            run.Form.Live4Cam.Checked = False
            Assert.Contains("Live4Cam acquisition starting", run.Printed)
            Assert.Contains("Live4Cam acquisition ending", run.Printed)
            Assert.True(shown.ReadPoint(100, 300) > 0)          ' camera 0's tile
            Assert.True(shown.ReadPoint(400, 300) > 0)          ' camera 1's tile
            ' With two cameras found at start-up, the slot checked here stays at zero.
            Assert.Equal(0, shown.ReadPoint(100, 100))          ' no third camera
            Assert.Equal(0, shown.ReadPoint(700, 300))          ' outside the tiles
        End Using
    End Sub

    <Fact>
    Public Sub ToggleDisplayLocatesEdgesThenSwapsTheShownImage()
        Using run As New FormRun()
            ' Three clicks make one full cycle: tool graphics over the image, then the
            ' intermediate image, then the original again.
            run.Form.ToggleDisplay.PerformClick()
            Using shown = run.Picture()
                Dim mark = shown.GetPixel(350, 280)                ' the edge locator's line over the title's box
                ' A grey pixel has equal red, green and blue, so any difference means coloured
                ' tool graphics were drawn there.
                Assert.False(mark.R = mark.G AndAlso mark.G = mark.B)
            End Using
            run.Form.ToggleDisplay.PerformClick()
            Using shown = run.Picture()
                Assert.Equal(0, CInt(shown.GetPixel(900, 700).R))   ' the intermediate image
            End Using
            run.Form.ToggleDisplay.PerformClick()
            Using shown = run.Picture()
                Assert.True(shown.GetPixel(900, 700).R > 180)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EraseGraphicsClearsTheToolGraphics()
        Using run As New FormRun()
            run.Form.ToggleDisplay.PerformClick()
            run.Form.EraseGraphics.PerformClick()
            ' The image is displayed again after erasing so that the sampled picture reflects the
            ' erase and not the earlier overlay.
            CameraTestForm.vsEnviron.Display(run.Image("vsCamImage").oCamImage, -1, -1)
            Using shown = run.Picture()
                Dim mark = shown.GetPixel(350, 280)
                Assert.True(mark.R = mark.G AndAlso mark.G = mark.B)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DetachAndAttachSwitchTheCamera()
        Using run As New FormRun()
            ' Acquiring while camera 0 is detached prints a failure instead of throwing, and
            ' attaching re-enables the camera so the next acquire succeeds.
            run.Form.DetachCam.PerformClick()
            Assert.Equal(0, run.Environ().DirectShowCameras(0).yEnabled)
            run.Form.Acquire.PerformClick()
            Assert.Contains("Image acquire failed", run.Printed)
            run.Form.AttachCam.PerformClick()
            Assert.NotEqual(0, run.Environ().DirectShowCameras(0).yEnabled)
            run.Form.Acquire.PerformClick()
            Assert.Contains("Acquire time:", run.Printed)
        End Using
    End Sub

    <Fact>
    Public Sub AOISequencePrintsItsTimingAndShowsTheImage()
        Using run As New FormRun()
            ' The frame count is read from this text box; the same 5 appears in the timing line
            ' and in the final iAcqNum.
            run.Form.NumFramesTextBox.Text = "5"
            run.Form.AOITest.PerformClick()
            Assert.Contains("Current exposure value: -6", run.Printed)
            Assert.Contains("Current pixelclock value: 43", run.Printed)
            ' The pattern accepts digits and dots, so a fractional milliseconds-per-image figure
            ' matches.
            Assert.Matches("5 pictures taken: [\d.]+ ms/image", run.Printed)
            Assert.Contains("Final iAcqNum = 5", run.Printed)
            Assert.Equal(20, run.Environ().DirectShowCameras(0).tProperties(11).lCurrentValue)
        End Using
    End Sub

    <Fact>
    Public Sub BufferResolutionSetsTheCameraAndANewBuffer()
        Using run As New FormRun()
            run.Form.ImageBufferSizeXTextBox.Text = "800"
            run.Form.ImageBufferSizeYTextBox.Text = "600"
            run.Form.CameraResolutionXTextBox.Text = "1280"
            run.Form.CameraResolutionYTextBox.Text = "720"
            run.Form.SetCameraAndImageBufferResolutionButton.PerformClick()
            Assert.Equal(800, run.Info("vsCamImageAOI").iBufWidth)
            Assert.Equal(600, run.Info("vsCamImageAOI").iBufHeight)
            Assert.Equal(1280, run.Environ().DirectShowCameras(0).iWidth)
            Assert.Equal(1, run.Environ().DirectShowCameras(0).iSelectedResolution)
            run.Form.ImageBufferSizeXTextBox.Text = "wide"
            ' Non-numeric text makes the click throw InvalidCastException, which PerformClick
            ' passes to the caller; the check after it shows that the failed conversion leaves the
            ' earlier 800 by 600 buffer in place.
            Assert.Throws(Of InvalidCastException)(Sub() run.Form.SetCameraAndImageBufferResolutionButton.PerformClick())
            Assert.Equal(800, run.Info("vsCamImageAOI").iBufWidth)        ' the buffer stays usable
        End Using
    End Sub

    <Fact>
    Public Sub TriggerPolaritySetsTheEdge()
        Using run As New FormRun()
            run.Form.TriggerEnableCheckBox.Checked = True
            ' With the trigger enabled, the text "1" is stored unchanged as the AOI image's edge
            ' polarity.
            run.Form.TriggerPolarityTextBox.Text = "1"
            run.Form.TrigPolSetButton.PerformClick()
            Assert.Equal(1, run.Info("vsCamImageAOI").iHWTriggerEdgePolarity)
        End Using
    End Sub

    <Fact>
    Public Sub CameraPropertiesAreReadIntoTheBoxesAndWrittenBack()
        Using run As New FormRun()
            ' The info button prints the camera name and fills txtBrightness from the camera's
            ' current value; editing the box and clicking Set writes 90 back to property 0.
            run.Form.IDSuEyeCamInfoButton.PerformClick()
            Assert.Contains("DS Camera Name: Stand-in colour camera 0", run.Printed)
            Assert.Equal("128", run.Form.txtBrightness.Text)
            run.Form.txtBrightness.Text = "90"
            run.Form.CamPropertiesSetButton.PerformClick()
            Assert.Contains("vsEnvInfo.Set() complete", run.Printed)
            Assert.Equal(90, run.Environ().DirectShowCameras(0).tProperties(0).lCurrentValue)
        End Using
    End Sub

    <Fact>
    Public Sub ResolutionButtonsPrintAndSetAOISetsTheWindow()
        Using run As New FormRun()
            ' The AOI capability button has no assertion of its own, so it only has to run without
            ' throwing; the three resolution buttons must each print their end marker.
            run.Form.GetResolutionsButton.PerformClick()
            run.Form.SetResolutionButton.PerformClick()
            run.Form.ListAllResolutionsButton.PerformClick()
            run.Form.GetAOICapabilityButton.PerformClick()
            Assert.Contains("IDS uEye Camera GET RESOLUTION (END)", run.Printed)
            Assert.Contains("IDS uEye Camera SET RESOLUTION (END)", run.Printed)
            Assert.Contains("IDS uEye Camera LIST ALL RESOLUTIONS (END)", run.Printed)
            run.Form.uEyeEnableAOICheckBox.Checked = True
            run.Form.uEyeSetAOIButton.PerformClick()
            Assert.Equal(1, run.Info("vsCamImage").yEnableCaptureAOI)
            ' Setting the uEye AOI with its checkbox ticked enables capture AOI on vsCamImage with
            ' a Y maximum of 480.
            Assert.Equal(480, run.Info("vsCamImage").tCaptureAOI.lYMax)
        End Using
    End Sub

    <Fact>
    Public Sub IncreaseFPSDoublesTheLiveFrameRate()
        Using run As New FormRun()
            ' The second click must give exactly twice the rate set by the first; for example, 30
            ' after the first click must become 60 after the second.
            run.Form.IncreaseFPS.PerformClick()
            Dim first = run.Environ().iMaxLiveFrameRate
            run.Form.IncreaseFPS.PerformClick()
            Assert.Equal(2 * first, run.Environ().iMaxLiveFrameRate)
        End Using
    End Sub

End Class
