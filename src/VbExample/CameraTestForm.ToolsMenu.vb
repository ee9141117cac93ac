' Menu handlers for a camera test form that run vision-library tools against form-level objects:
' the camera images (vsCamImage, vsCamImageB), the file loader (tFileIO), the arc and line
' fitters, and the vision environment (vsEnviron). Most handlers follow the same order. They set a
' tool's fields, run it, check for a nonzero return or nonzero result flags and print the
' library's error string, and often redisplay the camera image at the end. The fitters and loader
' belong to the form, so settings made in one handler stay on those objects for the next handler
' that uses them. Two handlers keep Static locals that cycle or toggle between clicks, and
' CreateBitmap turns a grayscale byte array into an 8-bit indexed bitmap for the barcode test.
Imports ObmeRel

Partial Public Class CameraTestForm
   Inherits System.Windows.Forms.Form

   '*********************************************************************
   '* handle selecting Self Inspect selection from the Tools menu
   '*********************************************************************
   Private Sub MenuItemSelfInspect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles MenuItemSelfInspect.Click
      ' The region is built over both camera images and disposed at the end of the handler. Each
      ' arc and line below is added to it only after its own fit succeeds.
      Dim vsSelfInspectRegion As ObmeRel.SelfInspectRegion
      ' Static keeps the chosen display stage from one click to the next, so each click shows the
      ' next stage in the sequence. It starts at 0 on the first click.
      Static iShowStage As SelfInspectRegion.ShowOptions = 0
      ' Stage values visited in turn. The next one is picked by index (stage + 1) Mod 7, so after
      ' 6 the sequence wraps back to 0.
      Dim aiTestSequence() As Integer = {0, 1, 2, 3, 4, 5, 6}

      'create self inspect object
      vsSelfInspectRegion = New ObmeRel.SelfInspectRegion _
      (vsCamImage.oCamImage, vsCamImageB.oCamImage)

      'reset any previous sequence
      If vsSelfInspectRegion.ResetSelfInspectSequence() <> 0 Then
         ' A failed reset is only reported; the handler still goes on to build and run a new
         ' sequence.
         Console.WriteLine("ResetSelfInspectSequence() failed")
      End If

      'erase the calibration
      Dim vsCalibrate As ObmeRel.Calibrate
      ' Built on the primary image with Precision.None; running DoIt is the step the code uses to
      ' erase calibration before the fits.
      vsCalibrate = New ObmeRel.Calibrate _
      (vsCamImage.oCamImage, Precision.None)
      ' Only failure is reported, and the fits and inspection still run.
      If vsCalibrate.DoIt() <> 0 Then
         Console.WriteLine("Erasing the calibration failed")
      End If

      'load the image we want to inspect
      tFileIO.pcFileName = "SolarPanel example.bmp"
      ' All fitting and the inspection run only when the load returns 0. Otherwise only the load
      ' error is printed, and the region is disposed without running.
      If tFileIO.LoadImageData(vsCamImage.oCamImage) = 0 Then
         'add various elements to the Self Inspect
         'arc near the top
         tArcFitter.dNominalCenter(0) = 212
         ' The fitter starts its search from this nominal center (212, 160). Only the found
         ' center, not this value, is passed to the region.
         tArcFitter.dNominalCenter(1) = 160
         'dNominalRadius is middle of range
         tArcFitter.dNominalRadius = 14
         tArcFitter.dSearchRadiusRange = 96
         ' The search sweep from 173 to 269 degrees spans 96 degrees. The same two angles are
         ' later passed to the region as the arc's extent.
         tArcFitter.dSearchMinAngle = 173
         tArcFitter.dSearchMaxAngle = 269
         ' All four arcs use the same choice: the smallest candidate found on bright edges.
         tArcFitter.sFindWhat = ArcFitter.FindWhat.smallest
         tArcFitter.sUseWhichEdges = ArcFitter.UseWhichEdges.bright
         tArcFitter.yBrightCircle = 0
         tArcFitter.eDisplayMode = DisplayMode.Green
         ' A failed fit is printed and that arc is left out. The region can therefore end up with
         ' fewer than four arcs and four lines.
         If tArcFitter.FitArc() <> 0 Then
            Console.WriteLine("FitArc failed")
            Console.WriteLine(tArcFitter.ErrorString())
         Else
            ' Only the center and radius come from the fit; the angular limits are the search
            ' angles set above, not measured values.
            If vsSelfInspectRegion.AddArcToSelfInspect( _
            tArcFitter.dFoundCenter, tArcFitter.dFoundRadius, _
            tArcFitter.dSearchMinAngle, _
            tArcFitter.dSearchMaxAngle) <> 0 Then
               Console.WriteLine("AddArcToSelfInspect() failed")
               Console.WriteLine(vsSelfInspectRegion.ErrorString)
            End If
         End If

         'first line
         tLineFitter.tToolRect.dCenter(0) = 305
         ' The line is fitted inside a rectangle centered at (305, 135), 177 wide and 67 tall.
         ' Only the found center and angle are passed to the region.
         tLineFitter.tToolRect.dCenter(1) = 135
         ' The four line rectangles use angles 181, -90, 0 and 89, each roughly a quarter turn
         ' from the next.
         tLineFitter.tToolRect.dAngle = 181
         tLineFitter.tToolRect.dWidth = 177
         tLineFitter.tToolRect.dHeight = 67
         ' All four lines use the maximum-gradient edge choice.
         tLineFitter.sUseWhichEdges = ObmeRel.LineFitter.UseWhichEdges.FITLINE_MAX_GRADIENTS
         tLineFitter.eDisplayMode = DisplayMode.Green
         If tLineFitter.FitLine() <> 0 Then
            Console.WriteLine("FitLine failed")
            Console.WriteLine(tLineFitter.ErrorString())
         Else
            If vsSelfInspectRegion.AddLineToSelfInspect( _
            tLineFitter.dFoundCenter, tLineFitter.dFoundAngle) <> 0 Then
               ' Unlike the arc branches, this failure prints no region error string.
               Console.WriteLine("AddLineToSelfInspect() failed")
            End If
         End If

         'second arc
         tArcFitter.dNominalCenter(0) = 406
         tArcFitter.dNominalCenter(1) = 162
         'dNominalRadius is middle of range
         tArcFitter.dNominalRadius = 14
         tArcFitter.dSearchRadiusRange = 96
         ' A negative start lets the sweep cross 0 degrees: -84 to 12 is again a 96-degree span,
         ' the same as 173 to 269 and as 4 to 100 for the third arc.
         tArcFitter.dSearchMinAngle = -84
         tArcFitter.dSearchMaxAngle = 12
         tArcFitter.sFindWhat = ArcFitter.FindWhat.smallest
         tArcFitter.sUseWhichEdges = ArcFitter.UseWhichEdges.bright
         tArcFitter.yBrightCircle = 0
         tArcFitter.eDisplayMode = DisplayMode.Green
         If tArcFitter.FitArc() <> 0 Then
            Console.WriteLine("FitArc failed")
            Console.WriteLine(tArcFitter.ErrorString())
         Else
            If vsSelfInspectRegion.AddArcToSelfInspect( _
            tArcFitter.dFoundCenter, tArcFitter.dFoundRadius, _
            tArcFitter.dSearchMinAngle, _
            tArcFitter.dSearchMaxAngle) <> 0 Then
               Console.WriteLine("AddArcToSelfInspect() failed")
               Console.WriteLine(vsSelfInspectRegion.ErrorString)
            End If
         End If

         'second line
         tLineFitter.tToolRect.dCenter(0) = 429
         tLineFitter.tToolRect.dCenter(1) = 247
         tLineFitter.tToolRect.dAngle = -90
         tLineFitter.tToolRect.dWidth = 142
         tLineFitter.tToolRect.dHeight = 70
         tLineFitter.sUseWhichEdges = ObmeRel.LineFitter.UseWhichEdges.FITLINE_MAX_GRADIENTS
         tLineFitter.eDisplayMode = DisplayMode.Green
         If tLineFitter.FitLine() <> 0 Then
            Console.WriteLine("FitLine failed")
            Console.WriteLine(tLineFitter.ErrorString())
         Else
            If vsSelfInspectRegion.AddLineToSelfInspect( _
            tLineFitter.dFoundCenter, tLineFitter.dFoundAngle) <> 0 Then
               Console.WriteLine("AddLineToSelfInspect() failed")
            End If
         End If

         'third arc
         tArcFitter.dNominalCenter(0) = 405
         tArcFitter.dNominalCenter(1) = 325
         'dNominalRadius is middle of range
         tArcFitter.dNominalRadius = 10
         tArcFitter.dSearchRadiusRange = 96
         tArcFitter.dSearchMinAngle = 4
         tArcFitter.dSearchMaxAngle = 100
         tArcFitter.sFindWhat = ArcFitter.FindWhat.smallest
         tArcFitter.sUseWhichEdges = ArcFitter.UseWhichEdges.bright
         tArcFitter.yBrightCircle = 0
         tArcFitter.eDisplayMode = DisplayMode.Green
         If tArcFitter.FitArc() <> 0 Then
            Console.WriteLine("FitArc failed")
            Console.WriteLine(tArcFitter.ErrorString())
         Else
            If vsSelfInspectRegion.AddArcToSelfInspect( _
            tArcFitter.dFoundCenter, tArcFitter.dFoundRadius, _
            tArcFitter.dSearchMinAngle, _
            tArcFitter.dSearchMaxAngle) <> 0 Then
               Console.WriteLine("AddArcToSelfInspect() failed")
               Console.WriteLine(vsSelfInspectRegion.ErrorString)
            End If
         End If

         'third line
         tLineFitter.tToolRect.dCenter(0) = 307
         tLineFitter.tToolRect.dCenter(1) = 345
         tLineFitter.tToolRect.dAngle = 0
         tLineFitter.tToolRect.dWidth = 179
         tLineFitter.tToolRect.dHeight = 57
         tLineFitter.sUseWhichEdges = ObmeRel.LineFitter.UseWhichEdges.FITLINE_MAX_GRADIENTS
         tLineFitter.eDisplayMode = DisplayMode.Green
         If tLineFitter.FitLine() <> 0 Then
            Console.WriteLine("FitLine failed")
            Console.WriteLine(tLineFitter.ErrorString())
         Else
            If vsSelfInspectRegion.AddLineToSelfInspect( _
            tLineFitter.dFoundCenter, tLineFitter.dFoundAngle) <> 0 Then
               Console.WriteLine("AddLineToSelfInspect() failed")
            End If
         End If

         'last arc
         tArcFitter.dNominalCenter(0) = 210
         tArcFitter.dNominalCenter(1) = 325
         'dNominalRadius is middle of range
         tArcFitter.dNominalRadius = 20
         ' The last arc differs from the others: nominal radius 20, range 60, and a 90-degree
         ' sweep from 90 to 180.
         tArcFitter.dSearchRadiusRange = 60
         tArcFitter.dSearchMinAngle = 90
         tArcFitter.dSearchMaxAngle = 180
         tArcFitter.sFindWhat = ArcFitter.FindWhat.smallest
         tArcFitter.sUseWhichEdges = ArcFitter.UseWhichEdges.bright
         tArcFitter.yBrightCircle = 0
         tArcFitter.eDisplayMode = DisplayMode.Green
         If tArcFitter.FitArc() <> 0 Then
            Console.WriteLine("FitArc failed")
            Console.WriteLine(tArcFitter.ErrorString())
         Else
            If vsSelfInspectRegion.AddArcToSelfInspect( _
            tArcFitter.dFoundCenter, tArcFitter.dFoundRadius, _
            tArcFitter.dSearchMinAngle, _
            tArcFitter.dSearchMaxAngle) <> 0 Then
               Console.WriteLine("AddArcToSelfInspect() failed")
               Console.WriteLine(vsSelfInspectRegion.ErrorString)
            End If
         End If

         'last line
         tLineFitter.tToolRect.dCenter(0) = 189
         tLineFitter.tToolRect.dCenter(1) = 247
         tLineFitter.tToolRect.dAngle = 89
         tLineFitter.tToolRect.dWidth = 137
         tLineFitter.tToolRect.dHeight = 59
         tLineFitter.sUseWhichEdges = ObmeRel.LineFitter.UseWhichEdges.FITLINE_MAX_GRADIENTS
         tLineFitter.eDisplayMode = DisplayMode.Green
         If tLineFitter.FitLine() <> 0 Then
            Console.WriteLine("FitLine failed")
            Console.WriteLine(tLineFitter.ErrorString())
         Else
            If vsSelfInspectRegion.AddLineToSelfInspect( _
            tLineFitter.dFoundCenter, tLineFitter.dFoundAngle) <> 0 Then
               Console.WriteLine("AddLineToSelfInspect() failed")
            End If
         End If

         'specify operations to be done before searching self inspect
         vsSelfInspectRegion.yEdgeProcessing = SelfInspectRegion.Property.enabled
         ' These edge-processing settings are assigned before DoIt, so that run uses them when it
         ' searches the region.
         vsSelfInspectRegion.iEdgeThreshold = 50
         vsSelfInspectRegion.iBlackToWhite = 128
         vsSelfInspectRegion.iWhiteToBlack = 255
         vsSelfInspectRegion.iNumErosions = 2

         'specify which smaller image to display
         Console.WriteLine("iShowStage = {0}", CType(iShowStage, Integer))
         ' Copies the Static stage into the region; it selects which smaller image the run shows.
         vsSelfInspectRegion.iShowStage = iShowStage

         'next time through use a different show option
         If vsSelfInspectRegion.DoIt() <> 0 Then
            Console.WriteLine("SelfInspectRegion failed")
         End If
         ' The stage advances even when DoIt failed. For example, stage 6 gives index 7 Mod 7 = 0,
         ' so the next click uses stage 0.
         iShowStage = aiTestSequence((iShowStage + 1) Mod 7)
      Else
         Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
         Console.WriteLine(tFileIO.ErrorString())
      End If

      ' Only stage 0 redisplays the full camera image here. Other stages leave the display to the
      ' region's own output.
      If vsSelfInspectRegion.iShowStage = 0 Then
         vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
      End If

      ' Releases the region on every path, whether or not the image load succeeded.
      vsSelfInspectRegion.Dispose()
   End Sub

   '*********************************************************************
   '* handle selecting adjust brightness selection from the Tools menu
   '*********************************************************************
   Private Sub DSBrightness_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles DSBrightness.Click
      ' Static toggle shared across clicks. A value of 0 means this click writes 100; 1 means it
      ' writes 50.
      Static iCheckState As Integer = 0

      Dim vsEnvInfo As ObmeRel.VisionEnviron.EnvironInfo
      ' Inq fills this object from the environment, and Set at the end writes the edited values
      ' back. Changes made in between affect only the local copy until Set succeeds.
      vsEnvInfo = New ObmeRel.VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
      If vsEnvInfo.Inq() <> 0 Then
         Console.WriteLine("vsEnvInfo.Inq() failed")
         Exit Sub
      End If

      If iCheckState = 0 Then
         ' Property 0 of camera 0 is the value printed below as brightness.
         vsEnvInfo.DirectShowCameras(0).tProperties(0).lCurrentValue = 100
         iCheckState = 1
      Else
         vsEnvInfo.DirectShowCameras(0).tProperties(0).lCurrentValue = 50
         iCheckState = 0
      End If

      ' Reads property 10 of camera 0 directly, so the code needs at least one DirectShow camera
      ' with at least 11 properties.
      Console.WriteLine("Property 10 is {0}", vsEnvInfo.DirectShowCameras(0).tProperties(10).PropertyName)
      Console.WriteLine("Property 10 min and max are {0}, {1}", vsEnvInfo.DirectShowCameras(0).tProperties(10).lMin, _
                        vsEnvInfo.DirectShowCameras(0).tProperties(10).lMax)

      Console.WriteLine("Brightness = " & CStr(vsEnvInfo.DirectShowCameras(0).tProperties(0).lCurrentValue))
      ' The new brightness reaches the camera only if Set returns 0.
      If vsEnvInfo.Set() <> 0 Then
         Console.WriteLine("vsEnvInfo.Set() failed")
         Exit Sub
      End If
   End Sub
   '*********************************************************************
   '* handle selecting DirectShow Discover selection from the Tools menu
   '*********************************************************************
   Private Sub DirectShowDiscover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles DirectShowDiscover.Click
      Dim iDS As Integer
      Dim iResolution As Integer

      Dim vsEnvInfo As ObmeRel.VisionEnviron.EnvironInfo
      vsEnvInfo = New ObmeRel.VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)

      'inquire selected camera information to display resolution of resolution 0
      If vsEnvInfo.Inq() <> 0 Then
         Console.WriteLine("vsEnvInfo.Inq() failed")
         Exit Sub
      End If

      ' The version string is taken from the class itself, not from the inquired instance.
      Console.WriteLine("Vision version: " & ObmeRel.VisionEnviron.EnvironInfo.pcVersionString())
      Console.WriteLine("# DirectShow cameras detected: " & CStr(vsEnvInfo.iNumDSCamsDetected))
      ' With zero cameras detected, this loop body never runs and only the count is printed.
      For iDS = 0 To vsEnvInfo.iNumDSCamsDetected - 1
         Console.WriteLine("#" & iDS & " DS device name: " & vsEnvInfo.DirectShowCameras(iDS).DeviceName)
         Console.WriteLine(" Cam resolution: " & CStr(vsEnvInfo.DirectShowCameras(iDS).iWidth) & " x " & CStr(vsEnvInfo.DirectShowCameras(iDS).iHeight) & ", Color? = " & CStr(vsEnvInfo.DirectShowCameras(iDS).yColorCamera))
         ' Each camera reports its own number of resolution entries. Every entry is printed with
         ' its size limits, granularity, frame-rate range and pixel format.
         For iResolution = 0 To vsEnvInfo.DirectShowCameras(iDS).iNumResolutions - 1
            Console.Write("  iResolution: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iResolution))
            Console.Write("  yUsable: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).yUsable))
            Console.Write("  iMinSizeX: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iMinSizeX))
            Console.Write(", iMinSizeY: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iMinSizeY))
            Console.Write(", iMaxSizeX: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iMaxSizeX))
            Console.WriteLine(", iMaxSizeY: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iMaxSizeY))
            Console.Write("  iGranularityX: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iGranularityX))
            Console.WriteLine(", iGranularityY: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iGranularityY))
            Console.Write("  iMinFrameRate: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iMinFrameRate))
            Console.WriteLine(", iMaxFrameRate: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iMaxFrameRate))
            Console.Write("  iBitCount: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).iBitCount))
            Console.WriteLine(",  SubType: " & vsEnvInfo.DirectShowCameras(iDS).tResolutions(iResolution).SubType)
            Console.WriteLine("")
         Next

         ' The iResolution counter is reused here as the property index, bounded by this camera's
         ' property count.
         For iResolution = 0 To vsEnvInfo.DirectShowCameras(iDS).iNumProperties - 1
            Console.WriteLine("Property " & CStr(iResolution) & ": " & vsEnvInfo.DirectShowCameras(iDS).tProperties(iResolution).PropertyName)
            Console.WriteLine("Supported by camera: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tProperties(iResolution).ySupported))
            Console.WriteLine("Default value: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tProperties(iResolution).lDefault))
            Console.WriteLine("Current value: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tProperties(iResolution).lCurrentValue))
            Console.WriteLine("Minimum value: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tProperties(iResolution).lMin))
            Console.WriteLine("Maximum value: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tProperties(iResolution).lMax))
            Console.WriteLine("Delta for value: " & CStr(vsEnvInfo.DirectShowCameras(iDS).tProperties(iResolution).lDelta))
            Console.WriteLine("")
         Next
      Next


   End Sub

   '*********************************************************************
   '* handle selecting Test RGB gains selection from the Tools menu
   '*********************************************************************
   Private Sub TestRGBgains_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles TestRGBgains.Click
      Dim vsCamImageInfo As ObmeRel.CamImage.CamImageInfo = New ObmeRel.CamImage.CamImageInfo(vsCamImage.oCamImage)
      ' Loading the current settings first means Set writes back the existing values for every
      ' field except the three gains changed below.
      vsCamImageInfo.Inq()                               'first do an inquire

      'specify the gains (handy because they persist)
      vsCamImageInfo.dGainRed = 0.5        'specify red gain <2.0
      vsCamImageInfo.dGainGreen = 2.0      'specify green gain
      vsCamImageInfo.dGainBlue = 1.0       'specify blue gain
      vsCamImageInfo.Set()                  'update it
   End Sub

   '*********************************************************************
   '* handle selecting the "test fit arc" selection from the Tools menu
   '*********************************************************************
   Private Sub TestFitArc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles TestFitArc.Click
      ' Center (204, 153) with nominal radius 67 and search range 150. This handler does not set
      ' sFindWhat or sUseWhichEdges, so whatever the fitter already holds is used.
      tArcFitter.dNominalCenter(0) = 204
      tArcFitter.dNominalCenter(1) = 153
      tArcFitter.dNominalRadius = 67
      tArcFitter.dSearchRadiusRange = 150
      tArcFitter.dSearchMinAngle = 0
      tArcFitter.dSearchMaxAngle = 0
      tArcFitter.yBrightCircle = 0
      ' Caps the fit at 200 edge points. With EdgeGraphic and DRAW_ALL_EDGE_POINTS, the edge
      ' points used are drawn on the image.
      tArcFitter.sMaxEdgePoints = 200
      tArcFitter.eDisplayMode = ObmeRel.DisplayMode.EdgeGraphic
      tArcFitter.eDrawEdgePoints = ArcFitter.DrawEdgePoints.DRAW_ALL_EDGE_POINTS

      If tArcFitter.FitArc() <> 0 Then
         Console.WriteLine("FitArc failed")
         Console.WriteLine(tArcFitter.ErrorString())
      Else
         Console.WriteLine("FitArc found circle at (" & CStr(tArcFitter.dFoundCenter(0)) & ", " _
                           & CStr(tArcFitter.dFoundCenter(1)) & ") with radius " & CStr(tArcFitter.dFoundRadius))


      End If

      ' The image is redisplayed whether or not the fit succeeded, so the drawn graphics are shown
      ' in both cases.
      vsEnviron.Display(vsCamImage.oCamImage, -1, -1)  'display the image
   End Sub

   '*********************************************************************
   '* handle selecting the "lots of 32 Meg images" selection from the Tools menu
   '*********************************************************************
   Private Sub LotsOfCamImages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles LotsOfCamImages.Click
      ' Upper bounds 20 and 10 give 21 × 11 = 231 images.
      Dim vsImage(20, 10) As ObmeRel.CamImage
      Dim iFileX, iFileY, iWidth, iHeight As Integer
      Dim aFileRect As vbVsToolRect = New vbVsToolRect

      ' At 24 bits per pixel, each 1600 × 1200 image holds 1600 × 1200 × 3 = 5,760,000 bytes of
      ' pixel data.
      iWidth = 1600
      iHeight = 1200

      'set up tool rectangle that covers entire image
      'be sure to specify 3 element array
      aFileRect.dCenter = New Double(2) {}

      'use a half pixel accent since must specify center in middle of pixel
      aFileRect.dCenter(0) = iWidth / 2 - 0.5
      ' Subtracting half a pixel places the center on a pixel middle: 1600 / 2 - 0.5 = 799.5 and
      ' 1200 / 2 - 0.5 = 599.5.
      aFileRect.dCenter(1) = iHeight / 2 - 0.5 'the vertical center

      aFileRect.dAngle = 0                  'no rotation
      aFileRect.dWidth = iWidth            'specify interior width
      aFileRect.dHeight = iHeight         'and height

      For iFileY = 0 To 20
         For iFileX = 0 To 10
            ' Only element (0, 0) is created with 0 as its third argument. Every other image
            ' passes the handle of that first image in that position.
            If iFileY = 0 And iFileX = 0 Then
               vsImage(iFileY, iFileX) = New CamImage(vsEnviron.oVisionEnv, 0, 0, iWidth, iHeight, CamImage.ImageBufType.SINGLE_BUFFER, CamImage.ImagePixelSize.BpP24, -1)
            Else
               vsImage(iFileY, iFileX) = New CamImage(vsEnviron.oVisionEnv, 0, vsImage(0, 0).oCamImage, iWidth, iHeight, CamImage.ImageBufType.SINGLE_BUFFER, CamImage.ImagePixelSize.BpP24, -1)
            End If
         Next iFileX
      Next iFileY

      Console.WriteLine("LotsOfCamImages succeeded")
      ' For Each on a two-dimensional array visits every element, so all 231 images are disposed.
      For Each vsImg As CamImage In vsImage
         vsImg.Dispose()
      Next

   End Sub

   '*********************************************************************
   '* handle selecting the "Rotated Finder" selection from the Tools menu
   '*********************************************************************
   Private Sub RotatedFinder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles RotatedFinder.Click
      Dim fiTemplateTR As New vbVsToolRect
      Dim dLogicalChange(1) As Double
      Dim dScale(1) As Double

      fiTemplateTR.dCenter = New Double(1) {}
      ' The template is cut from a 66 × 73 rectangle centered at (220.5, 302).
      fiTemplateTR.dCenter(0) = 220.5
      fiTemplateTR.dCenter(1) = 302
      fiTemplateTR.dWidth = 66
      fiTemplateTR.dHeight = 73

      tFileIO.pcFileName = "Calib.bmp"
      ' A load failure is reported but does not stop the handler, so the template is built from
      ' whatever the camera image holds.
      If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
         Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
         Console.WriteLine(tFileIO.ErrorString())
      End If

      dLogicalChange(0) = 1
      dLogicalChange(1) = 1
      dScale(0) = 1
      dScale(1) = 1

      'create the finder
      Dim FiTemplate As ObmeRel.FTemplate = New ObmeRel.FTemplate(vsCamImage.oCamImage, fiTemplateTR, 4, -45, 45, dLogicalChange, dScale)
      ' Nonzero flags are not always fatal. Only the low 16 bits mean failure; for example,
      ' &H10000 And &HFFFF = 0, so that message is printed and the handler continues.
      If FiTemplate.iResultFlags <> 0 Then
         Console.WriteLine(FiTemplate.ErrorString)
         If (FiTemplate.iResultFlags And &HFFFF) <> 0 Then
            Console.WriteLine("FTemplate creation failed")
            Exit Sub
         End If
      End If

      'create a array of FTemplate() pointers (of size 2 in this case) 
      Dim FTemplateArray(1) As ObmeRel.FTemplate
      ' The array has two slots, but only slot 0 is filled, and the count 1 is passed to Finder
      ' and Find.
      Dim vsFinderRestrictTR As vbVsToolRect = New vbVsToolRect

      'Make sure that the FTemplate() pointer array has an FTemplate
      FTemplateArray(0) = FiTemplate

      'Then set up the tool rectangle to define the search area of the image (in image pixels)
      vsFinderRestrictTR.dCenter = New Double(1) {}
      ' The search area is centered on the template's own center and is 150 × 150 pixels.
      vsFinderRestrictTR.dCenter(0) = fiTemplateTR.dCenter(0)
      vsFinderRestrictTR.dCenter(1) = fiTemplateTR.dCenter(1)
      vsFinderRestrictTR.dWidth = 150
      vsFinderRestrictTR.dHeight = 150
      vsFinderRestrictTR.dAngle = 0

      'create the Finder
      Dim aFinder As ObmeRel.Finder = New ObmeRel.Finder(vsCamImage.oCamImage, vsFinderRestrictTR, 1, FTemplateArray, 20)
      ' Same rule as for the template: only the low 16 bits of the flags end the handler.
      If aFinder.iResultFlags <> 0 Then
         Console.WriteLine(aFinder.ErrorString)
         If (aFinder.iResultFlags And &HFFFF) <> 0 Then
            Console.WriteLine("Finder creation failed")
            Console.WriteLine(aFinder.ErrorString)
            Exit Sub
         End If
      End If

      aFinder.eDisplayMode = ObmeRel.DisplayMode.Green
      aFinder.yDisplayCross = 0

      'erase the graphics used for selecting coarse tool rectangle
      vsCamImage.EraseToolGraphics(vsCamImage.oCamImage)
      ' Widening to 300 before the first Find makes the search 300 wide by 150 tall.
      aFinder.tToolRect.dWidth = 300

      ' Find returns the number of matches; zero or less is treated as failure. Results are read
      ' from the first result point of template 0.
      If aFinder.Find(1, FTemplateArray) <= 0 Then
         Console.WriteLine("Finder failed")
         Console.WriteLine(aFinder.ErrorString)
      Else
         Console.WriteLine("Finder Time =" & CStr(aFinder.dRecogTime) & " ms")
         Console.WriteLine("Matches: " & CStr(FTemplateArray(0).iNumResultPoints))
         Console.WriteLine("Best loc: (" & CStr(FTemplateArray(0).ptFPoint(0).dLoc(0)) & ", " & CStr(FTemplateArray(0).ptFPoint(0).dLoc(1)) & ")")
         Console.WriteLine("Angle: " & CStr(FTemplateArray(0).ptFPoint(0).dOrientation))
         Console.WriteLine("Scales: " & CStr(FTemplateArray(0).ptFPoint(0).dScale(0)) & ", " & CStr(FTemplateArray(0).ptFPoint(0).dScale(1)))
         Console.WriteLine("Score: " & CStr(FTemplateArray(0).ptFPoint(0).dScore))
      End If

      aFinder.eDisplayMode = ObmeRel.DisplayMode.Green
      Dim iAngle As Integer
      ' This loop runs once. It subtracts 150 from the search center's y, adds 5 degrees to its
      ' angle, and searches again.
      For iAngle = 0 To 0
         aFinder.tToolRect.dCenter(1) = aFinder.tToolRect.dCenter(1) - 150
         aFinder.tToolRect.dAngle = aFinder.tToolRect.dAngle + 5
         If aFinder.Find(1, FTemplateArray) <= 0 Then
            Console.WriteLine("Finder failed")
            Console.WriteLine(aFinder.ErrorString)
         Else
            Console.WriteLine("Finder Time =" & CStr(aFinder.dRecogTime) & " ms")
            Console.WriteLine("Matches: " & CStr(FTemplateArray(0).iNumResultPoints))
            Console.WriteLine("Best loc: (" & CStr(FTemplateArray(0).ptFPoint(0).dLoc(0)) & ", " & CStr(FTemplateArray(0).ptFPoint(0).dLoc(1)) & ")")
            Console.WriteLine("Angle: " & CStr(FTemplateArray(0).ptFPoint(0).dOrientation))
            Console.WriteLine("Scales: " & CStr(FTemplateArray(0).ptFPoint(0).dScale(0)) & ", " & CStr(FTemplateArray(0).ptFPoint(0).dScale(1)))
            Console.WriteLine("Score: " & CStr(FTemplateArray(0).ptFPoint(0).dScore))
         End If
      Next

      vsEnviron.Display(vsCamImage.oCamImage, -1, -1)  'display the image
   End Sub

   '*********************************************************************
   '* selection to use convolve to smooth in X or Y specifically 
   '* rather than in separable X and Y smoothing
   '*   the image that is processed is the one that came from the camera
   '*********************************************************************
   Private Sub Smoothing_in_X_or_Y_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles Smoothing_in_X_or_Y.Click
      Dim vsOnRect As New ObmeRel.vbVsToolRect
      vsOnRect.dCenter = New Double(2) {}

      ' With width 300 and height 200, the rectangle spans x 250 to 550 and y 500 to 700.
      vsOnRect.dCenter(0) = 400      'specify center x at 400
      vsOnRect.dCenter(1) = 600      'specify center y in image at 600
      vsOnRect.dAngle = 0             'no rotation
      vsOnRect.dWidth = 300           'width 300 pixels
      vsOnRect.dHeight = 200          'and height 200 pixels

      Dim vsConvolve As ObmeRel.Convolve
      ' Source and destination are the same image, so the convolution overwrites the pixels it
      ' reads, within the rectangle.
      vsConvolve = New ObmeRel.Convolve(vsCamImage.oCamImage, 7, vsOnRect, vsCamImage.oCamImage)
      ' A vertical low-pass filter smooths along Y only, not in both directions.
      vsConvolve.vbFilterType = ObmeRel.Convolve.FilterType.CONV_FILTER_LOWPASS_V 'smooth in Y
      vsConvolve.eOutDisplayMode = ObmeRel.DisplayMode.Green
      vsConvolve.yAbsoluteValue = 0 'dont take absolute value

      Dim i As Integer                                  'loop so can watch smoothed image changing
      ' Three passes in place, each smoothing the result of the previous one.
      For i = 0 To 2
         If vsConvolve.DoIt() <> 0 Then
            Console.WriteLine("Convolve failed")
            Console.WriteLine(vsConvolve.ErrorString())
         End If
      Next i

      vsEnviron.Display(vsCamImage.oCamImage, -1, -1)  'display the image
   End Sub

   ''' <summary>
   ''' The first array index is X (bitmap width) and the second is Y (height), so a (400, 102) array
   ''' gives a 400 × 102 bitmap.
   ''' </summary>
   Private Shared Function CreateBitmap(ByVal pixels As Byte(,)) As System.Drawing.Bitmap

      ' Create a new bitmap object of the appropriate size
      Dim bitMap As New System.Drawing.Bitmap(pixels.GetLength(0), pixels.GetLength(1), _
         System.Drawing.Imaging.PixelFormat.Format8bppIndexed)

      ' Here we lock all the bits
      Dim bmData As System.Drawing.Imaging.BitmapData = bitMap.LockBits( _
         New System.Drawing.Rectangle(0, 0, pixels.GetLength(0), pixels.GetLength(1)), _
         System.Drawing.Imaging.ImageLockMode.ReadWrite, _
         System.Drawing.Imaging.PixelFormat.Format8bppIndexed)

      ' Now we write directly to the image data
      Dim X, Y As Integer
      Dim [offset] As Integer
      For Y = 0 To bmData.Height - 1

         ' Rows in locked bitmap data can be padded, so each row starts at Stride × Y rather than
         ' Width × Y.
         [offset] = bmData.Stride * Y
         For X = 0 To bmData.Width - 1
            ' Fills the buffer row with the color using our array
            Dim pixel As Byte = pixels(X, Y)

            ' Writes go straight into the locked buffer through Scan0. They are valid only between
            ' LockBits and UnlockBits.
            Runtime.InteropServices.Marshal.WriteByte(bmData.Scan0, [offset] + X, pixel)
         Next X
      Next Y

      ' Unlock the image data
      bitMap.UnlockBits(bmData)

      ' Next, set up a color palette so that R=G=B
      Dim palette As System.Drawing.Imaging.ColorPalette = bitMap.Palette
      Dim i As Integer
      ' An 8bpp indexed palette has 256 entries, so i stays within FromArgb's 0 to 255 range and
      ' each index maps to an equal gray.
      For i = 0 To palette.Entries.Length - 1
         palette.Entries(i) = System.Drawing.Color.FromArgb(i, i, i)
      Next i
      ' The Palette getter returns a copy, so the edited palette takes effect only when it is
      ' assigned back.
      bitMap.Palette = palette

      Return bitMap
   End Function

   Private Sub BarCodeTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles BarCodeTest.Click
      Dim vsBarCodeRct As ObmeRel.vbVsToolRect = New ObmeRel.vbVsToolRect
      Dim iXoffset, iYoffset As Integer
      ' Upper bound 40299 gives 40300 elements, enough for the 399 × 101 = 40299 bytes read below.
      Dim vbBytesPtr(40299) As System.Byte          'managed pointer to bytes
      vsBarCodeRct.dCenter = New Double(2) {}
      Dim bmpdraw As System.Drawing.Bitmap
      ' Bounds 399 and 101 give a 400 × 102 array. Column 399 and row 101 are never written, so
      ' they stay 0.
      Dim pixels(399, 101) As Byte

      ' Replaces the form's loader with a new object, so later handlers use this one.
      tFileIO = New ObmeRel.LoadStoreImage()
      tFileIO.pcFileName = "sample_barcode.gif"
      ' A load failure is reported, but the handler still reads and scans the rectangle.
      If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
         Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
         Console.WriteLine(tFileIO.ErrorString())
      Else
         vsEnviron.Display(vsCamImage.oCamImage, -1, -1)  'display the image
      End If

      'create the barcode reader
      Dim barcodeReader As SoftekBarcodeNet.BarcodeReader = New SoftekBarcodeNet.BarcodeReader
      barcodeReader.LicenseKey = "YOUR-LICENSE-KEY"

      'specify the rectangle that specifies the location of the bar code in the image
      'specify the center of the rectangle of interest
      vsBarCodeRct.dCenter(0) = 199
      ' A center of (199, 50) with width 399 and height 101 spans x -0.5 to 398.5 and y -0.5 to
      ' 100.5, which covers pixel columns 0 to 398 and rows 0 to 100.
      vsBarCodeRct.dCenter(1) = 50
      vsBarCodeRct.dAngle = 0         'rotate clockwise 0 degrees
      vsBarCodeRct.dWidth = 399
      vsBarCodeRct.dHeight = 101

      'get the data from the rectangle
      If vsCamImage.ReadRect(vsBarCodeRct, 1, vbBytesPtr) <> 0 Then
         Console.WriteLine("ReadRect failed")
      End If

      For iYoffset = 0 To 100                      'assign to the BMP    
         For iXoffset = 0 To 398
            ' The buffer is read row by row with 399 bytes per row. The last pixel (x 398, y 100)
            ' is at 100 × 399 + 398 = 40298.
            pixels(iXoffset, iYoffset) = vbBytesPtr((iYoffset * 399 + iXoffset))
         Next iXoffset
      Next iYoffset
      bmpdraw = CreateBitmap(pixels)
      ' DataBar decoding is switched on before the scan.
      barcodeReader.ReadDatabar = True
      barcodeReader.ScanBarCodeFromBitmap(bmpdraw)
      ' The bitmap is disposed right after the scan, since nothing else uses it.
      bmpdraw.Dispose()
   End Sub



End Class
