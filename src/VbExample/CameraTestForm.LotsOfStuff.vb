' Runs, from one button click, a long scripted tour of the ObmeRel vision library against the
' form's camera image, printing each result or error string to the console. It reports the vision
' environment and cameras, then sets the display mode and calibrates from a target sheet. After
' that it runs filters, counters, blob analysis, geometry helpers, template finders, correlators,
' and camera and robot calibrations in turn. Almost every tool follows the same order: construct
' it on vsCamImage's buffer, set fields, call DoIt or a similar method, check the status, read
' results, then Dispose. Many tools write their output back into that same buffer, so the image is
' reloaded from a file before steps that need the unaltered picture. Calibration is shared state
' on the image: it is saved to Calib.dat, replaced, restored, replaced again and finally erased.
Partial Public Class CameraTestForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Most calls return an Integer status that the code treats as success when zero. The
    ''' exceptions are AutoThreshold.DoIt (success when positive), LineLineIntersect (success when
    ''' nonzero), LocateEdges (negative on error, zero when nothing is found) and Finder.Find
    ''' (failure when zero or less). A failure is printed and the method carries on with the next
    ''' step instead of returning.
    ''' </summary>
    Private Sub TestLotsOfStuff_Click(sender As Object, e As EventArgs) Handles TestLotsOfStuff.Click
        ' templateRect, corrRect and finderRect are only filled in once the template, correlation
        ' and finder steps are reached.
        Dim templateRect, corrRect, finderRect As ObmeRel.vbVsToolRect
        Dim idx, i, j, status As Integer
        Dim toolRect As ObmeRel.vbVsToolRect
        Dim toolRectB As ObmeRel.vbVsToolRect
        Dim imRect As ObmeRel.vbVsImRect
        ' toolRect is the region most tools below work on: 500 by 400, centred at (319.5, 239.5),
        ' the middle of a 640 by 480 pixel grid whose indices run 0 to 639 and 0 to 479. It keeps
        ' this size until the blob step widens it to the full frame.
        toolRect.dCenter = New Double(2) {}
        toolRect.dCenter(0) = 319.5
        toolRect.dCenter(1) = 239.5
        toolRect.dAngle = 0
        toolRect.dWidth = 500
        toolRect.dHeight = 400
        ' toolRectB only gets its centre array here; its values come from the IMRECT_TO_VSRECT
        ' conversion further down.
        toolRectB.dCenter = New Double(1) {}
        ' Clears tool overlays left on the display before anything new is drawn.
        vsCamImage.EraseToolGraphics(vsCamImage.oCamImage)
        Dim envInfo As New ObmeRel.VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        ' Inq fills envInfo from the vision environment. A nonzero status skips all camera
        ' reporting, but the rest of the method still runs.
        status = envInfo.Inq()
        Dim displayInfo As ObmeRel.VisionEnviron.DisplayInfo
        Dim calibStore As ObmeRel.CalibLoadStore
        Dim targetCalib As ObmeRel.TargetCalibrate
        Dim autoThresh As ObmeRel.CamImage.AutoThreshold
        Dim scale(), scalePoint() As Double
        Dim autoGain As ObmeRel.AutoGainOffset
        Dim imageInfo As ObmeRel.CamImage.CamImageInfo
        Dim localPt(), globalPt() As Double
        Dim convolver As ObmeRel.Convolve
        Dim kernel() As Short
        Dim copier As ObmeRel.Copy
        Dim thresholdTool1 As ObmeRel.Threshold
        Dim pixelCounter As ObmeRel.CountPixels
        Dim thresholdTool2 As ObmeRel.Threshold
        Dim grayMorph As ObmeRel.GMorph
        Dim histTool As ObmeRel.Histogram
        Dim projTool As ObmeRel.Projection
        Dim blobTool As ObmeRel.Connectivity
        Dim edgeTool As ObmeRel.EdgeFilter
        Dim morphTable() As Byte
        Dim binaryMorph As ObmeRel.BMorph
        Dim boxcarTool As ObmeRel.Boxcar
        Dim rectData() As Byte
        Dim transformer As ObmeRel.Transform
        Dim arithTool As ObmeRel.Arithmetic
        Dim geom As ObmeRel.Geometry
        Dim pointA(), pointB() As Double
        Dim lineA(,) As Double
        Dim resultPt() As Double
        Dim lineB(,), line3dA(,), line3dB(,) As Double
        Dim result3d(), pointC(), circleCenterA() As Double
        Dim intersections(,) As Double
        Dim circleCenterB() As Double
        Dim leastSquares As ObmeRel.LinearLeastSquares
        Dim scaleMin(), scaleMax() As Double
        Dim fTemplate As ObmeRel.FTemplate
        Dim fTemplates() As ObmeRel.FTemplate
        Dim template2D As ObmeRel.CTemplate2D
        Dim template1D As ObmeRel.CTemplate1D
        Dim templates1D() As ObmeRel.CTemplate1D
        Dim correlator1D As ObmeRel.Correlate1D
        Dim calibrator As ObmeRel.Calibrate
        Dim cosA, sinA As Double
        Dim robotCalib As ObmeRel.RobotVisionCalib
        Dim pixelPt(), mmPt(), robotLoc(), robotAngles(), visionLoc(), visionAngles() As Double
        If status <> 0 Then
            Console.WriteLine("vsEnvInfo.Inq() failed")
        Else
            Console.WriteLine("Vision version: " & ObmeRel.VisionEnviron.EnvironInfo.pcVersionString())
            ' Only the first iPort device entry, index 0, is reported.
            Console.WriteLine("iPort 2-cam device connected? " & envInfo.iPortDevice(0).iIPort2Connected)
            Console.WriteLine("iPort 6-cam device connected? " & envInfo.iPortDevice(0).iIPort6Connected)
            Console.WriteLine("iPort MAC addr: " & envInfo.iPortDevice(0).MACname)
            Console.WriteLine("iPort IP addr: " & envInfo.iPortDevice(0).IPname)
            Console.WriteLine("# Genie cameras detected: " & envInfo.iNumGenieCamsDetected)
            ' When no cameras are detected the upper bound is -1 and the loop body does not run;
            ' the same holds for the DirectShow, resolution and property loops.
            For i = 0 To envInfo.iNumGenieCamsDetected - 1
                Console.WriteLine("Genie MAC addr: " & envInfo.GenieCameras(i).MACname)
                Console.WriteLine("   Genie cam resolution: " & envInfo.GenieCameras(i).iWidth & " x " & envInfo.GenieCameras(i).iHeight & ", Color? = " & envInfo.GenieCameras(i).yColorCamera)
            Next
            Console.WriteLine("# DirectShow cameras detected: " & envInfo.iNumDSCamsDetected)
            For i = 0 To envInfo.iNumDSCamsDetected - 1
                Console.WriteLine("#" & i & " DS device name: " & envInfo.DirectShowCameras(i).DeviceName)
                Console.WriteLine(" Cam resolution: " & envInfo.DirectShowCameras(i).iWidth & " x " & envInfo.DirectShowCameras(i).iHeight & ", Color? = " & envInfo.DirectShowCameras(i).yColorCamera)
                ' Each DirectShow camera lists iNumResolutions capture modes, each printed with
                ' size limits, granularity, frame-rate range, bit count and subtype.
                For j = 0 To envInfo.DirectShowCameras(i).iNumResolutions - 1
                    Console.Write("  iResolution: " & envInfo.DirectShowCameras(i).tResolutions(j).iResolution)
                    Console.Write("  yUsable: " & envInfo.DirectShowCameras(i).tResolutions(j).yUsable)
                    Console.Write("  iMinSizeX: " & envInfo.DirectShowCameras(i).tResolutions(j).iMinSizeX)
                    Console.Write(", iMinSizeY: " & envInfo.DirectShowCameras(i).tResolutions(j).iMinSizeY)
                    Console.Write(", iMaxSizeX: " & envInfo.DirectShowCameras(i).tResolutions(j).iMaxSizeX)
                    Console.WriteLine(", iMaxSizeY: " & envInfo.DirectShowCameras(i).tResolutions(j).iMaxSizeY)
                    Console.Write("  iGranularityX: " & envInfo.DirectShowCameras(i).tResolutions(j).iGranularityX)
                    Console.WriteLine(", iGranularityY: " & envInfo.DirectShowCameras(i).tResolutions(j).iGranularityY)
                    Console.Write("  iMinFrameRate: " & envInfo.DirectShowCameras(i).tResolutions(j).iMinFrameRate)
                    Console.WriteLine(", iMaxFrameRate: " & envInfo.DirectShowCameras(i).tResolutions(j).iMaxFrameRate)
                    Console.Write("  iBitCount: " & envInfo.DirectShowCameras(i).tResolutions(j).iBitCount)
                    Console.WriteLine(",  SubType: " & envInfo.DirectShowCameras(i).tResolutions(j).SubType)
                    Console.WriteLine("")
                Next
                ' Then each of the camera's iNumProperties properties, with default, current,
                ' minimum, maximum and step values.
                For j = 0 To envInfo.DirectShowCameras(i).iNumProperties - 1
                    Console.WriteLine("Property " & j & ": " & envInfo.DirectShowCameras(i).tProperties(j).PropertyName)
                    Console.WriteLine("Supported by camera: " & envInfo.DirectShowCameras(i).tProperties(j).ySupported)
                    Console.WriteLine("Default value: " & envInfo.DirectShowCameras(i).tProperties(j).lDefault)
                    Console.WriteLine("Current value: " & envInfo.DirectShowCameras(i).tProperties(j).lCurrentValue)
                    Console.WriteLine("Minimum value: " & envInfo.DirectShowCameras(i).tProperties(j).lMin)
                    Console.WriteLine("Maximum value: " & envInfo.DirectShowCameras(i).tProperties(j).lMax)
                    Console.WriteLine("Delta for value: " & envInfo.DirectShowCameras(i).tProperties(j).lDelta)
                    Console.WriteLine("")
                Next
            Next
            ' iNumImagesToToss is set only when Inq succeeded.
            envInfo.iNumImagesToToss = 2
        End If
        ' Reads the current display settings first and prints the old mode as an integer. Then it
        ' switches to dynamic binary display with thresholds 32 and 192 and hands the fields over
        ' with Set.
        displayInfo = New ObmeRel.VisionEnviron.DisplayInfo(vsEnviron.oVisionEnv)
        displayInfo.Inq()
        Console.WriteLine("Display mode: " & CInt(displayInfo.eDisplayMode))
        displayInfo.eDisplayMode = ObmeRel.VisionEnviron.DisplayInfo.DisplayMode.DISPLAY_DYNAMIC_BINARY
        displayInfo.iLowThreshold = 32
        displayInfo.iHighThreshold = 192
        ' The y-prefixed flags in this method are given -1 (VB's True) or 0 (False).
        displayInfo.yDeferred = 0
        displayInfo.Set()
        ' tFileIO is a form-level loader reused for every image load below, and only its file name
        ' changes between loads. On a successful load the GIF is written back out as a BMP by
        ' switching the file type and name before SaveImageData. eFileType stays FFORMAT_BMP
        ' afterwards because no later line resets it.
        tFileIO.pcFileName = "CalibrationSheet.gif"
        If tFileIO.LoadImageData(vsCamImage.oCamImage) = 0 Then
            tFileIO.eFileType = ObmeRel.LoadStoreImage.FileType.FFORMAT_BMP
            tFileIO.pcFileName = "CalibrationSheet.bmp"
            tFileIO.SaveImageData(vsCamImage.oCamImage)
            Console.WriteLine("Saved CalibrationSheet.gif as CalibrationSheet.bmp")
        Else
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString())
        End If
        status = vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
        ' Saves the image's calibration before target calibration replaces it. LoadCalib further
        ' down restores it from the same Calib.dat.
        calibStore = New ObmeRel.CalibLoadStore()
        calibStore.SaveCalib(vsCamImage.oCamImage, "Calib.dat")
        ' The target calibrator and AutoThreshold get one region covering the whole image: centred
        ' at (319.5, 239.5), IMAGE_WIDTH by IMAGE_HEIGHT.
        targetCalib = New ObmeRel.TargetCalibrate(vsCamImage.oCamImage)
        autoThresh = New ObmeRel.CamImage.AutoThreshold()
        targetCalib.tToolRect.dCenter(0) = 319.5
        targetCalib.tToolRect.dCenter(1) = 239.5
        targetCalib.tToolRect.dAngle = 0
        targetCalib.tToolRect.dWidth = IMAGE_WIDTH
        targetCalib.tToolRect.dHeight = IMAGE_HEIGHT
        autoThresh.oCamImage = vsCamImage.oCamImage
        autoThresh.tToolRect = targetCalib.tToolRect
        ' AutoThreshold reports success with a positive return, unlike most tools here. Its first
        ' threshold is the one the target calibration uses.
        If autoThresh.DoIt() > 0 Then
            Console.WriteLine("AutoThreshold thinks best threshold is " & autoThresh.iThresholds(0))
        Else
            Console.WriteLine("AutoThreshold failed")
            Console.WriteLine(autoThresh.ErrorString())
        End If
        targetCalib.iThreshold = autoThresh.iThresholds(0)
        targetCalib.yDarkSquares = -1
        targetCalib.iMinBlobArea = 50
        targetCalib.dSquareSize = 50
        targetCalib.dSquareSpacing = 75
        targetCalib.dFilterDistFraction = 0.5
        targetCalib.yDrawGraphics = -1
        ' SquaresCalibrate returns zero on success, after which RMS and MaxError give the fit
        ' errors. On failure ErrorString gives the reason.
        If targetCalib.SquaresCalibrate() = 0 Then
            Console.WriteLine("Target calibration:")
            Console.WriteLine("   RMS = " & targetCalib.RMS & ", Max Error = " & targetCalib.MaxError)
        Else
            Console.WriteLine("Target calibration failed")
            Console.WriteLine(targetCalib.ErrorString())
        End If
        ' scale is a two-element output reused by both queries at pixel (200, 300). The first
        ' result is printed before the second call overwrites it.
        scale = New Double(1) {}
        scalePoint = New Double() {200, 300}
        vsCamImage.PixelPerMM(scalePoint, scale)
        Console.WriteLine("Pixel/mm scaling at (200,300) is " & scale(0) & " and " & scale(1))
        vsCamImage.MMPerPixel(scalePoint, scale)
        Console.WriteLine("MM/Pixel scaling at (200,300) is " & scale(0) & " and " & scale(1))
        ' AutoGainOffset works on toolRect. bAvoidLow 10 and bAvoidHigh 245 lie just inside the 0
        ' to 255 range the histogram step also uses. The tool is disposed whether or not DoIt
        ' succeeded.
        autoGain = New ObmeRel.AutoGainOffset(vsCamImage.oCamImage, toolRect, 7, 100, 100, 0)
        autoGain.bAvoidLow = 10
        autoGain.bAvoidHigh = 245
        If autoGain.DoIt() <> 0 Then
            Console.WriteLine("AutoGainOffset failed")
            Console.WriteLine(autoGain.ErrorString())
        End If
        autoGain.Dispose()
        ' CamImageInfo supplies the buffer size, colour flag, pixel-to-mm and mm-to-pixel
        ' transforms and pixel sizes. Each transform is a 3 by 3 matrix, printed one row per line.
        imageInfo = New ObmeRel.CamImage.CamImageInfo(vsCamImage.oCamImage)
        imageInfo.Inq()
        Console.WriteLine("Image size is " & imageInfo.iBufWidth & "x" & imageInfo.iBufHeight & ", yColorImage = " & imageInfo.yColorImage)
        Console.WriteLine("PixelToMM transform:")
        For i = 0 To 2
            Console.WriteLine(imageInfo.dPixelToMM(i, 0) & ", " & imageInfo.dPixelToMM(i, 1) & ", " & imageInfo.dPixelToMM(i, 2))
        Next
        Console.WriteLine("MMToPixel transform:")
        For i = 0 To 2
            Console.WriteLine(imageInfo.dMMToPixel(i, 0) & ", " & imageInfo.dMMToPixel(i, 1) & ", " & imageInfo.dMMToPixel(i, 2))
        Next
        Console.WriteLine("X and Y pixel sizes in mm are " & imageInfo.dXPixelSize & " and " & imageInfo.dYPixelSize)
        ' Gain and offset values are written, then sent with Set. The Inq afterwards refreshes
        ' imageInfo with what the image now holds.
        imageInfo.dGain = 1.1
        imageInfo.dGainRed = 1
        imageInfo.dGainGreen = 0
        imageInfo.dGainBlue = 4
        imageInfo.dOffset = 3
        imageInfo.Set()
        imageInfo.Inq()
        ' Replaces the buffer with a live frame, waiting until acquisition completes.
        vsCamImage.Acquire(ObmeRel.CamImage.Wait.ACQUIRE_WAIT_COMPLETE)
        ' Round trip of toolRect into the image-rectangle form and back into toolRectB. The second
        ' conversion only runs when the first returned zero, and both failures print the same
        ' message.
        If vsCamImage.ConvertRect(ObmeRel.CamImage.ConvType.VSRECT_TO_IMRECT, toolRect, imRect) <> 0 Then
            Console.WriteLine("ConvertRect failed")
        ElseIf vsCamImage.ConvertRect(ObmeRel.CamImage.ConvType.IMRECT_TO_VSRECT, toolRectB, imRect) <> 0 Then
            Console.WriteLine("ConvertRect failed")
        End If
        ' Local-to-global round trip under the temporary transform set by SetCoordXform(30, 40,
        ' 10). globalPt is fed back and the answer overwrites localPt, so a working pair prints
        ' (256, 240) again, within rounding.
        localPt = New Double() {256, 240}
        globalPt = New Double(1) {}
        If vsCamImage.SetCoordXform(30, 40, 10) <> 0 Then
            Console.WriteLine("SetCoordXform failed")
        End If
        If vsCamImage.LocalToGlobal(localPt, globalPt) <> 0 Then
            Console.WriteLine("LocalToGlobal() failed")
        Else
            Console.WriteLine("LocalToGlobal: (" & localPt(0) & ", " & localPt(1) & " transforms to (" & globalPt(0) & ", " & globalPt(1) & ")")
        End If
        If vsCamImage.GlobalToLocal(globalPt, localPt) <> 0 Then
            Console.WriteLine("GlobalToLocal() failed")
        Else
            Console.WriteLine("GlobalToLocal: (" & globalPt(0) & ", " & globalPt(1) & " transforms to (" & localPt(0) & ", " & localPt(1) & ")")
        End If
        ' Resets the transform to zeros so later tools use plain image coordinates; its status is
        ' not checked.
        vsCamImage.SetCoordXform(0, 0, 0)
        ' Restores the calibration saved before the target calibration. Pixel-to-mm results from
        ' here on therefore come from Calib.dat, not from the sheet fit.
        If calibStore.LoadCalib(vsCamImage.oCamImage, "Calib.dat") <> 0 Then
            Console.WriteLine("File Calib.dat not present")
            Console.WriteLine(calibStore.ErrorString())
        End If
        ' Convolve reads and writes the same buffer over toolRect, so every later step before the
        ' next reload sees filtered pixels. The first pass uses the predefined Laplacian.
        convolver = New ObmeRel.Convolve(vsCamImage.oCamImage, 7, toolRect, vsCamImage.oCamImage)
        convolver.vbFilterType = ObmeRel.Convolve.FilterType.CONV_FILTER_LAPLACIAN
        If convolver.DoIt() <> 0 Then
            Console.WriteLine("Convolve failed")
            Console.WriteLine(convolver.ErrorString())
        End If
        ' Nine values for a 3 by 3 kernel registered in slot 2. The second DoIt runs only if
        ' registration worked, after turning off the predefined kernel and pointing iKernelIndex
        ' at slot 2.
        kernel = New Short() {1, 1, 1, 0, 0, 0, -1, -1, -1}
        If convolver.DefineConvolveKernel(2, 3, 3, kernel) <> 0 Then
            Console.WriteLine("tConvolve.DefineConvolveKernel() failed")
        Else
            convolver.yPreDefinedKernel = 0
            convolver.iKernelIndex = 2
            If convolver.DoIt() <> 0 Then
                Console.WriteLine("Convolve with user-defined kernel failed")
                Console.WriteLine(convolver.ErrorString())
            End If
        End If
        convolver.Dispose()
        ' Copy and then Threshold (128 to 255) also target vsCamImage itself, each working on the
        ' previous step's result.
        copier = New ObmeRel.Copy(vsCamImage.oCamImage, -1, toolRect, 0, vsCamImage.oCamImage)
        If copier.DoIt() <> 0 Then
            Console.WriteLine("Copy failed")
            Console.WriteLine(copier.ErrorString())
        End If
        copier.Dispose()
        thresholdTool1 = New ObmeRel.Threshold(vsCamImage.oCamImage, 7, 128, 255, toolRect, vsCamImage.oCamImage, 7, 0)
        If thresholdTool1.DoIt() <> 0 Then
            Console.WriteLine("Thresh failed")
            Console.WriteLine(thresholdTool1.ErrorString())
        End If
        thresholdTool1.Dispose()
        ' Reloads the sheet because the convolve, copy and threshold steps altered the buffer, and
        ' the grayscale statistics are meant for the loaded picture.
        tFileIO.pcFileName = "CalibrationSheet.gif"
        If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString())
        End If
        pixelCounter = New ObmeRel.CountPixels(vsCamImage.oCamImage, ObmeRel.CountPixels.Mode.PIXCNTR_GRAYSCALE_STATS, 7, toolRect, -1)
        If pixelCounter.DoIt() <> 0 Then
            Console.WriteLine("Pixel counter failed")
            Console.WriteLine(pixelCounter.ErrorString())
        Else
            Console.WriteLine("Pixel counter: Average = " & pixelCounter.dMean & ", Min = " & pixelCounter.iMinPixelVal & ", Max = " & pixelCounter.iMaxPixelVal & ", Std dev = " & pixelCounter.dStdDev)
        End If
        ' The image is thresholded again so the binary statistics below run on the thresholded
        ' picture. pixelCounter is reused, with only its mode and white-pixel flag changed between
        ' runs.
        thresholdTool2 = New ObmeRel.Threshold(vsCamImage.oCamImage, 7, 128, 255, toolRect, vsCamImage.oCamImage, 7, 0)
        If thresholdTool2.DoIt() <> 0 Then
            Console.WriteLine("Thresh failed")
            Console.WriteLine(thresholdTool2.ErrorString())
        End If
        thresholdTool2.Dispose()
        pixelCounter.eMode = ObmeRel.CountPixels.Mode.PIXCNTR_BINARY_STATS
        ' The first binary run has yCountWhitePixels True (-1) and the second False (0); each
        ' prints the count and centroid it gets.
        pixelCounter.yCountWhitePixels = -1
        If pixelCounter.DoIt() <> 0 Then
            Console.WriteLine("Pixel counter failed")
            Console.WriteLine(pixelCounter.ErrorString())
        Else
            Console.WriteLine("Pixel binary counter: Count = " & pixelCounter.iPixelCount & ", Centroid = (" & pixelCounter.dCentroid(0) & ", " & pixelCounter.dCentroid(1) & ")")
        End If
        pixelCounter.yCountWhitePixels = 0
        If pixelCounter.DoIt() <> 0 Then
            Console.WriteLine("Pixel counter failed")
            Console.WriteLine(pixelCounter.ErrorString())
        Else
            Console.WriteLine("Pixel binary counter: Count = " & pixelCounter.iPixelCount & ", Centroid = (" & pixelCounter.dCentroid(0) & ", " & pixelCounter.dCentroid(1) & ")")
        End If
        pixelCounter.Dispose()
        ' Grey erosion, the histogram and the projection all work on the thresholded buffer, since
        ' no reload happens in between.
        grayMorph = New ObmeRel.GMorph(vsCamImage.oCamImage, 7, toolRect, ObmeRel.GMorph.Operation.Erode, vsCamImage.oCamImage)
        If grayMorph.DoIt() <> 0 Then
            Console.WriteLine("GMorph failed")
            Console.WriteLine(grayMorph.ErrorString())
        End If
        grayMorph.Dispose()
        histTool = New ObmeRel.Histogram(vsCamImage.oCamImage, 7, toolRect)
        If histTool.DoIt() <> 0 Then
            Console.WriteLine("Histogram failed")
            Console.WriteLine(histTool.ErrorString())
        Else
            Console.WriteLine("Histogram counts:")
            ' Prints the 256 histogram bins as 32 rows of 8: idx steps 0, 8, ..., 248 and i adds 0
            ' to 7, so the last row is bins 248 to 255.
            For idx = 0 To 255 Step 8
                For i = 0 To 7
                    Console.Write(histTool.plData(idx + i) & " ")
                Next
                Console.WriteLine("")
            Next
        End If
        histTool.Dispose()
        projTool = New ObmeRel.Projection(vsCamImage.oCamImage, toolRect, 0)
        ' iShift is set before DoIt; the projection result itself is not read here.
        projTool.iShift = -2
        If projTool.DoIt() <> 0 Then
            Console.WriteLine("Projection failed")
            Console.WriteLine(projTool.ErrorString())
        End If
        projTool.Dispose()
        ' A Calibrate built with zero points and run at once is the code's way of clearing the
        ' calibration. The object is used inline and not kept.
        If (New ObmeRel.Calibrate(vsCamImage.oCamImage, 0)).DoIt() <> 0 Then
            Console.WriteLine("Erasing the calibration failed")
        End If
        ' LittleBlob.bmp feeds the blob analysis, and toolRect is widened to the full 640 by 480
        ' frame centred at (319.5, 239.5).
        tFileIO.pcFileName = "LittleBlob.bmp"
        If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString())
        End If
        toolRect.dCenter(0) = 319.5
        toolRect.dCenter(1) = 239.5
        toolRect.dAngle = 0
        toolRect.dWidth = 640
        toolRect.dHeight = 480
        ' Connectivity over the whole frame with grayscale input; its numeric settings are fixed
        ' at construction.
        blobTool = New ObmeRel.Connectivity(vsCamImage.oCamImage, toolRect, 1, 1000, 5000, 10000)
        blobTool.yGrayscaleInput = -1
        vsCamImage.EraseToolGraphics(vsCamImage.oCamImage)
        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
        If blobTool.DoIt() <> 0 Then
            Console.WriteLine("Connectivity analysis failed")
            Console.WriteLine(blobTool.ErrorString())
        Else
            Console.WriteLine("tBlobEnv.DoIt found " & blobTool.iNumTotalBlobs & " blobs")
            ' FindConnectivityBlob walks the blob list and returns zero while a blob is found. A
            ' nonzero first call means the list is empty.
            If blobTool.FindConnectivityBlob(ObmeRel.Connectivity.Relation.CONN_FIRST_BLOB) <> 0 Then
                Console.WriteLine("No blobs found")
            Else
                Dim maxArea, area As Double
                Dim maxBlobIndex As Integer
                ' Buffers for the border and chain queries: borderData has one byte per image
                ' column, and chain holds up to 20001 direction codes.
                Dim borderData(IMAGE_WIDTH - 1) As Byte
                Dim blobCenter(1) As Double
                Dim borderRange(1) As Integer
                Dim chain(20000) As ObmeRel.Connectivity.ChainDirections
                Dim chainLength As Integer
                Dim chainStart(1) As Double
                Dim chainPt(1) As Double
                Dim chainSteps(4, 2) As Double
                maxArea = 0
                maxBlobIndex = 0
                ' Visits every blob once, keeping the area, index and centroid of the largest. The
                ' comparison is strict, so when two blobs tie for largest the first one visited
                ' wins. If every area is zero, the index stays 0 and the centre stays (0, 0).
                Do
                    area = blobTool.GetConnectivityDoubleFeature(ObmeRel.Connectivity.Feature.CONN_BLOB_AREA)
                    If area > maxArea Then
                        maxArea = area
                        maxBlobIndex = blobTool.GetConnectivityLongFeature(ObmeRel.Connectivity.Feature.CONN_BLOB_INDEX)
                        blobCenter(0) = blobTool.GetConnectivityDoubleFeature(ObmeRel.Connectivity.Feature.CONN_X_CENTROID)
                        blobCenter(1) = blobTool.GetConnectivityDoubleFeature(ObmeRel.Connectivity.Feature.CONN_Y_CENTROID)
                    End If
                Loop While blobTool.FindConnectivityBlob(ObmeRel.Connectivity.Relation.CONN_NEXT_BLOB) = 0
                Console.WriteLine("The largest blob has index #" & maxBlobIndex & " with area " & maxArea)
                ' After the loop the list has been walked to its end. The largest blob is looked
                ' up by its saved centroid before the border and chain queries.
                blobTool.FindConnectivityBlobAtLoc(blobCenter(0), blobCenter(1))
                Console.WriteLine("  # border pixels on right of blob = " & blobTool.GetConnectivityBlobImageBorder(ObmeRel.Connectivity.WhichSide.CONN_IMAGE_RIGHT, borderData, borderRange))
                ' chainLength is the number of direction codes written into chain; the walk starts
                ' at the point returned in chainStart.
                chainLength = blobTool.GetConnectivityBorderChain(chain, chainStart)
                Console.WriteLine("  Got the chain encoding of length " & chainLength)
                ' Maps each chain code to a unit step: 1 is +x, 2 is +y, 3 is -x, 4 is -y. Row 0
                ' stays zero, so a code of 0 would not move the point.
                chainSteps(1, 0) = 1
                chainSteps(1, 1) = 0
                chainSteps(2, 0) = 0
                chainSteps(2, 1) = 1
                chainSteps(3, 0) = -1
                chainSteps(3, 1) = 0
                chainSteps(4, 0) = 0
                chainSteps(4, 1) = -1
                chainPt(0) = chainStart(0)
                chainPt(1) = chainStart(1)
                Console.Write("Chain coordinates: ")
                ' Walks the chain from chainStart, printing each point before stepping and the
                ' final point after the loop, so chainLength plus one points appear. For example,
                ' start (10, 20) with codes 1, 2 prints (10,20), (11,20), (11,21).
                For idx = 0 To chainLength - 1
                    Console.Write("(" & chainPt(0) & "," & chainPt(1) & "), ")
                    chainPt(0) = chainPt(0) + chainSteps(chain(idx), 0)
                    chainPt(1) = chainPt(1) + chainSteps(chain(idx), 1)
                Next
                Console.WriteLine("(" & chainPt(0) & "," & chainPt(1) & ")")
            End If
        End If
        blobTool.Dispose()
        ' Sobel edge filtering, dilation and boxcar smoothing continue in place on the blob image.
        edgeTool = New ObmeRel.EdgeFilter(vsCamImage.oCamImage, 7, toolRect, ObmeRel.EdgeFilter.Method.EFILTER_SOBEL, 0, vsCamImage.oCamImage, 7, 0)
        If edgeTool.DoIt() <> 0 Then
            Console.WriteLine("EdgeFilter failed")
            Console.WriteLine(edgeTool.ErrorString())
        End If
        edgeTool.Dispose()
        ' morphTable has 512 entries, all zeroed, with only entry 186 set to 255. It is registered
        ' as user table 2 and used by switching eOperation to BMORPH_USER. That second pass runs
        ' only when the dilation succeeded.
        morphTable = New Byte(511) {}
        binaryMorph = New ObmeRel.BMorph(vsCamImage.oCamImage, 7, toolRect, ObmeRel.BMorph.Operation.BMORPH_DILATE, vsCamImage.oCamImage, 7, 0)
        If binaryMorph.DoIt() <> 0 Then
            Console.WriteLine("BMorph (dilation) failed")
            Console.WriteLine(binaryMorph.ErrorString())
        Else
            For idx = 0 To 511
                morphTable(idx) = 0
            Next
            morphTable(186) = 255
            binaryMorph.DefineBMorph(2, morphTable)
            binaryMorph.eOperation = ObmeRel.BMorph.Operation.BMORPH_USER
            If binaryMorph.DoIt() <> 0 Then
                Console.WriteLine("BMorph (user-defined) failed")
                Console.WriteLine(binaryMorph.ErrorString())
            End If
        End If
        binaryMorph.Dispose()
        boxcarTool = New ObmeRel.Boxcar(vsCamImage.oCamImage, toolRect, vsCamImage.oCamImage)
        boxcarTool.iKernelRadius = 5
        If boxcarTool.DoIt() <> 0 Then
            Console.WriteLine("Boxcar failed")
            Console.WriteLine(boxcarTool.ErrorString())
        End If
        boxcarTool.Dispose()
        ' Reloads the sheet so the point and rectangle reads see unfiltered pixels.
        tFileIO.pcFileName = "CalibrationSheet.gif"
        If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString())
        End If
        ' status holds the pixel value read at (200, 300) here, not an error code. Writing the
        ' same value back leaves that pixel as it was.
        status = vsCamImage.ReadPoint(200, 300)
        Console.WriteLine("ReadPoint at (200,300) returned " & status)
        If vsCamImage.WritePoint(200, 300, status) <> 0 Then
            Console.WriteLine("WritePoint failed")
        End If
        rectData = New Byte(150) {}
        ' toolRect keeps its centre at (319.5, 239.5) and only changes size: 20 by 30 for
        ' ReadRect, then 10 by 15 for WriteRect.
        toolRect.dWidth = 20
        toolRect.dHeight = 30
        If vsCamImage.ReadRect(toolRect, 2, rectData) <> 0 Then
            Console.WriteLine("ReadRect failed")
        End If
        toolRect.dWidth = 10
        toolRect.dHeight = 15
        If vsCamImage.WriteRect(toolRect, rectData) <> 0 Then
            Console.WriteLine("WriteRect failed")
        End If
        ' The nested loop builds the 3 by 3 identity matrix (ones where i = j, zeros elsewhere),
        ' so the transform maps each point to itself.
        transformer = New ObmeRel.Transform(vsCamImage.oCamImage, -1, toolRect, vsCamImage.oCamImage)
        For i = 0 To 2
            For j = 0 To 2
                If i = j Then
                    transformer.dTrans(i, j) = 1
                Else
                    transformer.dTrans(i, j) = 0
                End If
            Next
        Next
        If transformer.DoIt() <> 0 Then
            Console.WriteLine("Transform failed")
            Console.WriteLine(transformer.ErrorString())
        End If
        transformer.Dispose()
        ' toolRect is still the 10 by 15 rectangle from WriteRect, so this subtraction and the
        ' identity transform cover only that area. vsCamImageB is both the second input and the
        ' output, and is then displayed.
        arithTool = New ObmeRel.Arithmetic(vsCamImage.oCamImage, vsCamImageB.oCamImage, toolRect, ObmeRel.Arithmetic.Operation.ARITH_SUBTRACT, vsCamImageB.oCamImage)
        If arithTool.DoIt() <> 0 Then
            Console.WriteLine("Arithmetic failed")
            Console.WriteLine(arithTool.ErrorString())
        End If
        status = vsEnviron.Display(vsCamImageB.oCamImage, -1, -1)
        arithTool.Dispose()
        ' tArcFitter is a form-level tool searching around a nominal circle at (204, 153) with
        ' radius 67 and a radius search range of 117. FitArc returns zero on success and fills
        ' dFoundCenter and dFoundRadius.
        tArcFitter.dNominalCenter(0) = 204
        tArcFitter.dNominalCenter(1) = 153
        tArcFitter.dNominalRadius = 67
        tArcFitter.dSearchRadiusRange = 117
        tArcFitter.dSearchMinAngle = 0
        tArcFitter.dSearchMaxAngle = 0
        tArcFitter.yBrightCircle = 0
        tArcFitter.sMaxEdgePoints = 200
        If tArcFitter.FitArc() = 0 Then
            Console.WriteLine("FitArc found circle at (" & tArcFitter.dFoundCenter(0) & ", " & tArcFitter.dFoundCenter(1) & ") with radius " & tArcFitter.dFoundRadius)
        Else
            Console.WriteLine("FitArc failed")
            Console.WriteLine(tArcFitter.ErrorString())
        End If
        ' Reloads the sheet because the earlier blob, filter and arithmetic steps worked on other
        ' pictures.
        tFileIO.pcFileName = "CalibrationSheet.gif"
        If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString())
        End If
        ' Edge search along a line of length 100 from (300, 280) at angle 0 with threshold 30.
        ' LocateEdges' return splits three ways: negative is an error, zero means no edges,
        ' positive means at least one edge. The first edge's x and y are the first two entries of
        ' pdEdgeCoords.
        tEdgeLocator.dStart(0) = 300
        tEdgeLocator.dStart(1) = 280
        tEdgeLocator.dLength = 100
        tEdgeLocator.dAngle = 0
        tEdgeLocator.sThresh = 30
        idx = tEdgeLocator.LocateEdges()
        If idx < 0 Then
            Console.WriteLine("Edge locator failed")
            Console.WriteLine(tEdgeLocator.ErrorString())
        ElseIf idx = 0 Then
            Console.WriteLine("Edge locator found no edges")
        Else
            Console.WriteLine("Edge locator found " & tEdgeLocator.iNumEdges & " edge(s). First is at (" & tEdgeLocator.pdEdgeCoords(0) & "," & tEdgeLocator.pdEdgeCoords(1) & ")")
        End If
        geom = New ObmeRel.Geometry()
        Console.WriteLine("S.D.: " & geom.StandardDeviation(18, 134, 3))
        ' pointA (0, 0) and pointB (1, 1) differ by 1 on each axis, so their straight-line
        ' distance is the square root of 2, about 1.414.
        pointA = New Double(1) {}
        pointB = New Double(1) {}
        pointA(0) = 0
        pointA(1) = 0
        pointB(0) = 1
        pointB(1) = 1
        Console.WriteLine("Pt-pt Dist: " & geom.PointPointDist(pointA, pointB))
        ' lineA runs from (0, 0) to (100, 100), one endpoint per row. pointB at (1, 1) lies on it.
        ' resultPt is preset to (20, 30) and printed after PointLine fills it.
        lineA = New Double(1, 1) {}
        resultPt = New Double(1) {}
        lineA(0, 0) = 0
        lineA(0, 1) = 0
        lineA(1, 0) = 100
        lineA(1, 1) = 100
        resultPt(0) = 20
        resultPt(1) = 30
        geom.PointLine(pointB, lineA, resultPt)
        Console.WriteLine("PointLine: " & resultPt(0) & ", " & resultPt(1))
        ' lineB runs from (100, 0) to (0, 100) and crosses lineA at (50, 50). Here a nonzero
        ' return is treated as success.
        lineB = New Double(1, 1) {}
        lineB(0, 0) = 100
        lineB(0, 1) = 0
        lineB(1, 0) = 0
        lineB(1, 1) = 100
        If geom.LineLineIntersect(lineA, lineB, resultPt) <> 0 Then
            Console.WriteLine("LineLineIntersect: " & resultPt(0) & ", " & resultPt(1))
        Else
            Console.WriteLine("LineLineIntersect failed")
        End If
        ' 3-D lines: A from the origin to (100, 100, 100), B from (100, 0, 100) to (0, 100, 0).
        ' Both pass through (50, 50, 50), halfway along each. The return value is not checked.
        line3dA = New Double(1, 2) {}
        line3dB = New Double(1, 2) {}
        result3d = New Double(2) {}
        line3dA(0, 0) = 0
        line3dA(0, 1) = 0
        line3dA(0, 2) = 0
        line3dA(1, 0) = 100
        line3dA(1, 1) = 100
        line3dA(1, 2) = 100
        line3dB(0, 0) = 100
        line3dB(0, 1) = 0
        line3dB(0, 2) = 100
        line3dB(1, 0) = 0
        line3dB(1, 1) = 100
        line3dB(1, 2) = 0
        geom.ThreeDLineLineIntersect(line3dA, line3dB, result3d)
        Console.WriteLine("3dLineLineIntersect: (" & result3d(0) & ", " & result3d(1) & ", " & result3d(2) & ")")
        pointC = New Double(1) {}
        ' pointA and pointB are reused with new values; EquiDistTo3Points writes its answer into
        ' resultPt.
        pointA(0) = 0.1
        pointA(1) = 100
        pointB(0) = 0.3
        pointB(1) = 20
        pointC(0) = 0.5
        pointC(1) = 1
        geom.EquiDistTo3Points(pointA, pointB, pointC, resultPt)
        Console.WriteLine("EquiDistTo3Points: " & resultPt(0) & ", " & resultPt(1))
        ' A circle of radius 50 about the origin meets the line through lineA's endpoints at about
        ' (35.36, 35.36) and (-35.36, -35.36), since 50 divided by the square root of 2 is 35.36.
        ' Each row of intersections holds one point.
        circleCenterA = New Double(1) {}
        intersections = New Double(1, 1) {}
        circleCenterA(0) = 0
        circleCenterA(1) = 0
        geom.LineCircleIntersect(lineA, circleCenterA, 50, intersections)
        Console.WriteLine("LineCircleIntersect: (" & intersections(0, 0) & ", " & intersections(0, 1) & "), (" & intersections(1, 0) & ", " & intersections(1, 1) & ")")
        ' Two circles of radius 50 centred at (0, 0) and (10, 10) meet at (40, -30) and (-30, 40).
        ' Each point is 50 from both centres; for example, 40 squared plus 30 squared is 2500, and
        ' so is 30 squared plus 40 squared.
        circleCenterB = New Double(1) {}
        circleCenterB(0) = 10
        circleCenterB(1) = 10
        geom.CircleCircleIntersect(circleCenterA, 50, circleCenterB, 50, intersections)
        Console.WriteLine("CircleCircleIntersect: (" & intersections(0, 0) & ", " & intersections(0, 1) & "), (" & intersections(1, 0) & ", " & intersections(1, 1) & ")")
        ' Sized for 10 points, but lNumPoints limits the fit to the first four rows. Those points,
        ' (0,0), (1,1.1), (2,2) and (3,3), all lie close to y = x, which matches the nominal angle
        ' of 45.
        leastSquares = New ObmeRel.LinearLeastSquares(10)
        leastSquares.dNominalAngle = 45
        leastSquares.lNumPoints = 4
        leastSquares.dPoints(0, 0) = 0
        leastSquares.dPoints(0, 1) = 0
        leastSquares.dPoints(1, 0) = 1
        leastSquares.dPoints(1, 1) = 1.1
        leastSquares.dPoints(2, 0) = 2
        leastSquares.dPoints(2, 1) = 2
        leastSquares.dPoints(3, 0) = 3
        leastSquares.dPoints(3, 1) = 3
        If leastSquares.Fit() <> 0 Then
            Console.WriteLine("FitLinearLeastSquares failed")
        Else
            Console.WriteLine("FitLinearLeastSquares:")
            Console.WriteLine("  FoundPoint = (" & leastSquares.dFoundPoint(0) & "," & leastSquares.dFoundPoint(1) & ", Angle = " & leastSquares.dFoundAngle & ", RMS = " & leastSquares.dFoundRMS & ", Max Dev = " & leastSquares.dFoundMaxDev)
        End If
        scaleMin = New Double(1) {}
        scaleMax = New Double(1) {}
        ' templateRect is a 100 by 100 square centred at (200, 200) in Office1.gif. It serves the
        ' FTemplate, the 2-D template and, with height 1, the 1-D template.
        templateRect.dCenter = New Double(1) {}
        templateRect.dCenter(0) = 200
        templateRect.dCenter(1) = 200
        templateRect.dWidth = 100
        templateRect.dHeight = 100
        tFileIO.pcFileName = "Office1.gif"
        If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString())
        End If
        ' Equal minimum and maximum scales of 1 on both axes give this template no scale range.
        scaleMin(0) = 1
        scaleMin(1) = 1
        scaleMax(0) = 1
        scaleMax(1) = 1
        fTemplate = New ObmeRel.FTemplate(vsCamImage.oCamImage, templateRect, 4, 0, 0, scaleMin, scaleMax)
        ' iResultFlags is checked twice. Any nonzero flag prints the error string, but only
        ' nonzero low 16 bits (mask 65535) count as a failed creation. Flags only in the upper
        ' bits are reported and the code carries on.
        If fTemplate.iResultFlags <> 0 Then
            Console.WriteLine(fTemplate.ErrorString())
        End If
        If (fTemplate.iResultFlags And 65535) <> 0 Then
            Console.WriteLine("FTemplate creation failed")
        Else
            ' fTemplates has two slots, but only slot 0 is filled and the finder is given a count
            ' of 1.
            fTemplates = New ObmeRel.FTemplate(1) {}
            fTemplates(0) = fTemplate
            ' Loads Office.tpl into the template, saves it as TestTemplate.tpl and loads that
            ' back, so both the save and the load paths run. Failures of the last two are printed
            ' without stopping.
            status = fTemplate.LoadFTemplate("Office.tpl")
            If status <> 0 Then
                Console.WriteLine("LoadFTemplate failed")
                Console.WriteLine(fTemplate.ErrorString())
            Else
                status = fTemplate.SaveFTemplate("TestTemplate.tpl")
                If status <> 0 Then
                    Console.WriteLine("SaveFTemplate failed")
                    Console.WriteLine(fTemplate.ErrorString())
                End If
                status = fTemplate.LoadFTemplate("TestTemplate.tpl")
                If status <> 0 Then
                    Console.WriteLine("LoadFTemplate failed")
                    Console.WriteLine(fTemplate.ErrorString())
                End If
                status = fTemplate.ShowFTemplate()
                Dim finder As ObmeRel.Finder
                If status <> 0 Then
                    Console.WriteLine("ShowFTemplate failed")
                    Console.WriteLine(fTemplate.ErrorString())
                Else
                    Console.WriteLine("Top level pixel coords:")
                    ' iNPoints holds running totals per level, so each level's own points run from
                    ' the previous total up to its own. With totals 10, 25 and 60, the top level
                    ' prints points 0 to 9, the mid level 10 to 24 and level 1 points 25 to 59.
                    For i = 0 To fTemplate.iNPoints(0) - 1
                        Console.WriteLine(fTemplate.iUsedPoints(i, 0) & ", " & fTemplate.iUsedPoints(i, 1))
                    Next
                    Console.WriteLine("Additional pixel coords for mid level:")
                    For i = fTemplate.iNPoints(0) To fTemplate.iNPoints(1) - 1
                        Console.WriteLine(fTemplate.iUsedPoints(i, 0) & ", " & fTemplate.iUsedPoints(i, 1))
                    Next
                    Console.WriteLine("Additional pixel coords for level 1:")
                    For i = fTemplate.iNPoints(1) To fTemplate.iNPoints(2) - 1
                        Console.WriteLine(fTemplate.iUsedPoints(i, 0) & ", " & fTemplate.iUsedPoints(i, 1))
                    Next
                End If
                ' The finder searches a full-size rectangle centred at (320, 240), unlike the
                ' 319.5, 239.5 centre used for the tool rectangles above.
                finderRect.dCenter = New Double(1) {}
                finderRect.dCenter(0) = 320
                finderRect.dCenter(1) = 240
                finderRect.dWidth = IMAGE_WIDTH
                finderRect.dHeight = IMAGE_HEIGHT
                finder = New ObmeRel.Finder(vsCamImage.oCamImage, finderRect, 1, fTemplates, 20)
                If finder.iResultFlags <> 0 Then
                    Console.WriteLine(finder.ErrorString())
                End If
                If (finder.iResultFlags And 65535) <> 0 Then
                    Console.WriteLine("Finder creation failed")
                    Console.WriteLine(finder.ErrorString())
                Else
                    ' ShowAll display with a centre cross. Earlier overlays are erased and
                    ' Office1.gif is reloaded before Find runs.
                    finder.eDisplayMode = ObmeRel.DisplayMode.ShowAll
                    finder.yDisplayCross = -1
                    vsCamImage.EraseToolGraphics(vsCamImage.oCamImage)
                    tFileIO.pcFileName = "Office1.gif"
                    If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
                        Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
                        Console.WriteLine(tFileIO.ErrorString())
                    End If
                    ' Find reports success with a positive return. Results land in the template
                    ' array passed in, and ptFPoint(0) is read as the first match.
                    status = finder.Find(1, fTemplates)
                    If status <= 0 Then
                        Console.WriteLine("Finder failed")
                        Console.WriteLine(finder.ErrorString())
                    Else
                        Console.WriteLine("Finder Time =" & finder.dRecogTime & " ms")
                        Console.WriteLine("Matches: " & fTemplates(0).iNumResultPoints)
                        Console.WriteLine("Best loc: (" & fTemplates(0).ptFPoint(0).dLoc(0) & ", " & fTemplates(0).ptFPoint(0).dLoc(1) & ")")
                        Console.WriteLine("Angle: " & fTemplates(0).ptFPoint(0).dOrientation)
                        Console.WriteLine("Scales: " & fTemplates(0).ptFPoint(0).dScale(0) & ", " & fTemplates(0).ptFPoint(0).dScale(1))
                        Console.WriteLine("Score: " & fTemplates(0).ptFPoint(0).dScore)
                    End If
                    status = vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
                End If
                ' finder is disposed inside the branch where the template was created, and before
                ' fTemplate itself.
                finder.Dispose()
            End If
        End If
        fTemplate.Dispose()
        tFileIO.pcFileName = "Office1.gif"
        If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString())
        End If
        corrRect.dCenter = New Double(1) {}
        ' The 2-D template comes from the same 100 by 100 region. The correlator gets a
        ' one-element array holding it and searches the whole frame centred at (320, 240).
        template2D = New ObmeRel.CTemplate2D(vsCamImage.oCamImage, templateRect, 3, 0)
        If (template2D.iResultFlags And 65535) <> 0 Then
            Console.WriteLine("2DTemplate creation failed")
            Console.WriteLine(template2D.ErrorString())
        Else
            Dim templates2D(0) As ObmeRel.CTemplate2D
            templates2D(0) = template2D
            corrRect.dCenter(0) = 320
            corrRect.dCenter(1) = 240
            corrRect.dWidth = IMAGE_WIDTH
            corrRect.dHeight = IMAGE_HEIGHT
            Dim correlator2D As New ObmeRel.Correlate2D(vsCamImage.oCamImage, corrRect, templates2D)
            If (correlator2D.iResultFlags And 65535) <> 0 Then
                Console.WriteLine("2DCorrelate creation failed")
                Console.WriteLine(correlator2D.ErrorString())
            Else
                ' A zero return means ptCPoint(0) is read as a match; its location and score are
                ' printed along with the number of points found.
                If correlator2D.DoIt() <> 0 Then
                    Console.WriteLine("2-D Correlation failed")
                    Console.WriteLine(correlator2D.ErrorString())
                Else
                    Console.WriteLine("2-D correlation found " & correlator2D.iNumResultPoints & " points")
                    Console.WriteLine("Match at (" & correlator2D.ptCPoint(0).dLoc(0) & ", " & correlator2D.ptCPoint(0).dLoc(1) & "), with score " & correlator2D.ptCPoint(0).dScore)
                End If
            End If
            correlator2D.Dispose()
        End If
        template2D.Dispose()
        tFileIO.pcFileName = "Office1.gif"
        If tFileIO.LoadImageData(vsCamImage.oCamImage) <> 0 Then
            Console.WriteLine("Failed to load image file " & tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString())
        End If
        ' Height 1 turns the 100-wide template region into a single row through y = 200. corrRect
        ' becomes a 300 by 1 row on the same centre, so the 1-D search runs along one image line.
        templateRect.dHeight = 1
        template1D = New ObmeRel.CTemplate1D(vsCamImage.oCamImage, templateRect, 3, 0)
        templates1D = New ObmeRel.CTemplate1D(0) {}
        templates1D(0) = template1D
        corrRect.dCenter(0) = 200
        corrRect.dCenter(1) = 200
        corrRect.dWidth = 300
        corrRect.dHeight = 1
        correlator1D = New ObmeRel.Correlate1D(vsCamImage.oCamImage, corrRect, templates1D)
        ' Neither 1-D object is flag-checked; DoIt's status alone decides which branch prints.
        If correlator1D.DoIt() <> 0 Then
            Console.WriteLine("1-D Correlation failed")
            Console.WriteLine(correlator1D.ErrorString())
        Else
            Console.WriteLine("1-D correlation found " & correlator1D.iNumResultPoints & " points")
            Console.WriteLine("Match at (" & correlator1D.ptCPoint(0).dLoc(0) & ", " & correlator1D.ptCPoint(0).dLoc(1) & "), with score " & correlator1D.ptCPoint(0).dScore)
        End If
        template1D.Dispose()
        correlator1D.Dispose()
        ' Four-point calibration. angleRad is 0, so cosA is 1, sinA is 0, and the rotation leaves
        ' the world points at (30,30), (60,30), (60,60) and (30,60). These pair with image points
        ' (0,479), (100,479), (100,379) and (0,379): 100 pixels to 30 units in each direction, 0.3
        ' per pixel, with world y rising as image y falls. A nonzero angle in degrees would rotate
        ' the world square about the origin.
        calibrator = New ObmeRel.Calibrate(vsCamImage.oCamImage, 4)
        Dim angleRad As Double = 0 * Math.PI / 180
        cosA = Math.Cos(angleRad)
        sinA = Math.Sin(angleRad)
        calibrator.dImagePts(0, 0) = 0
        calibrator.dImagePts(0, 1) = 479
        calibrator.dWorldPts(0, 0) = 30 * cosA - 30 * sinA
        calibrator.dWorldPts(0, 1) = 30 * sinA + 30 * cosA
        calibrator.dImagePts(1, 0) = 100
        calibrator.dImagePts(1, 1) = 479
        calibrator.dWorldPts(1, 0) = 60 * cosA - 30 * sinA
        calibrator.dWorldPts(1, 1) = 60 * sinA + 30 * cosA
        calibrator.dImagePts(2, 0) = 100
        calibrator.dImagePts(2, 1) = 379
        calibrator.dWorldPts(2, 0) = 60 * cosA - 60 * sinA
        calibrator.dWorldPts(2, 1) = 60 * sinA + 60 * cosA
        calibrator.dImagePts(3, 0) = 0
        calibrator.dImagePts(3, 1) = 379
        calibrator.dWorldPts(3, 0) = 30 * cosA - 60 * sinA
        calibrator.dWorldPts(3, 1) = 30 * sinA + 60 * cosA
        If calibrator.DoIt() <> 0 Then
            Console.WriteLine("Calibrate failed")
        Else
            Console.WriteLine("Calibrate:")
            ' Re-queries imageInfo so the printed transforms are those the calibration just
            ' installed.
            imageInfo.Inq()
            Console.WriteLine("PixelToMM transform:")
            For i = 0 To 2
                Console.WriteLine(imageInfo.dPixelToMM(i, 0) & ", " & imageInfo.dPixelToMM(i, 1) & ", " & imageInfo.dPixelToMM(i, 2))
            Next
            Console.WriteLine("MMToPixel transform:")
            For i = 0 To 2
                Console.WriteLine(imageInfo.dMMToPixel(i, 0) & ", " & imageInfo.dMMToPixel(i, 1) & ", " & imageInfo.dMMToPixel(i, 2))
            Next
            Console.WriteLine("    RMS: " & calibrator.RMS & ", Max Error: " & calibrator.MaxError)
        End If
        ' Each calibration image point is converted to mm with the new calibration to form the
        ' vision side. The robot side reuses the world points, with heights 10, 20, 30 and 20 as a
        ' third coordinate.
        robotCalib = New ObmeRel.RobotVisionCalib(vsCamImage.oCamImage, 4)
        pixelPt = New Double(1) {}
        mmPt = New Double(1) {}
        For i = 0 To 3
            pixelPt(0) = calibrator.dImagePts(i, 0)
            pixelPt(1) = calibrator.dImagePts(i, 1)
            vsCamImage.PixelToMM(pixelPt, mmPt)
            robotCalib.dImagePts(i, 0) = mmPt(0)
            robotCalib.dImagePts(i, 1) = mmPt(1)
            robotCalib.dRobotPts(i, 0) = calibrator.dWorldPts(i, 0)
            robotCalib.dRobotPts(i, 1) = calibrator.dWorldPts(i, 1)
        Next
        robotCalib.dRobotPts(0, 2) = 10
        robotCalib.dRobotPts(1, 2) = 20
        robotCalib.dRobotPts(2, 2) = 30
        robotCalib.dRobotPts(3, 2) = 20
        Console.WriteLine("Robot calib. Image pts = ")
        For i = 0 To 3
            Console.WriteLine("(" & robotCalib.dImagePts(i, 0) & ", " & robotCalib.dImagePts(i, 1) & ")")
        Next
        Console.WriteLine("     Robot pts = ")
        For i = 0 To 3
            Console.WriteLine("(" & robotCalib.dRobotPts(i, 0) & ", " & robotCalib.dRobotPts(i, 1) & ", " & robotCalib.dRobotPts(i, 2) & ")")
        Next
        ' On success the two 4 by 4 transforms run in opposite directions. RMS and MaxError go
        ' with vision-to-robot, RmsA and MaxErrorA with robot-to-vision.
        If robotCalib.DoIt() <> 0 Then
            Console.WriteLine("Robot-vision calibration failed")
        Else
            Console.WriteLine("Vision-to-robot Calibration:")
            For i = 0 To 3
                Console.WriteLine(robotCalib.VisionToRobotTrans(i, 0) & ", " & robotCalib.VisionToRobotTrans(i, 1) & ", " & robotCalib.VisionToRobotTrans(i, 2) & ", " & robotCalib.VisionToRobotTrans(i, 3))
            Next
            Console.WriteLine("  RMS: " & robotCalib.RMS & ", Max Error: " & robotCalib.MaxError)
            Console.WriteLine("Robot-to-vision Calibration:")
            For i = 0 To 3
                Console.WriteLine(robotCalib.RobotToVisionTrans(i, 0) & ", " & robotCalib.RobotToVisionTrans(i, 1) & ", " & robotCalib.RobotToVisionTrans(i, 2) & ", " & robotCalib.RobotToVisionTrans(i, 3))
            Next
            Console.WriteLine("  RMS: " & robotCalib.RmsA & ", Max Error: " & robotCalib.MaxErrorA)
        End If
        robotLoc = New Double(2) {}
        robotAngles = New Double(2) {}
        visionLoc = New Double(2) {}
        visionAngles = New Double(2) {}
        visionLoc(0) = robotCalib.dImagePts(0, 0)
        visionLoc(1) = robotCalib.dImagePts(0, 1)
        visionLoc(2) = 0
        ' visionLoc ends at the origin (0, 0, 0) for the transforms below.
        visionLoc(0) = 0
        visionLoc(1) = 0
        visionLoc(2) = 0
        ' TransPt maps the vision origin through the vision-to-robot matrix into robotLoc.
        robotCalib.TransPt(robotCalib.VisionToRobotTrans, visionLoc, robotLoc)
        Console.WriteLine("Vision pt (" & visionLoc(0) & ", " & visionLoc(1) & ") transforms to robot pt (" & robotLoc(0) & ", " & robotLoc(1) & ", " & robotLoc(2) & ")")
        ' Steps the vision angle from 0 to 360 by 20, 19 angles including both ends, transforming
        ' the same origin each time. Only the first angle component is set; the other two stay 0.
        For i = 0 To 360 Step 20
            visionAngles(0) = i
            status = robotCalib.TransLoc(robotCalib.VisionToRobotTrans, visionLoc, visionAngles, robotLoc, robotAngles)
            If status <> 0 Then
                Console.WriteLine("TransLoc failed")
            Else
                Console.WriteLine("Vision loc (" & visionLoc(0) & "," & visionLoc(1) & ") and angle " & visionAngles(0) & " transforms to (" & robotLoc(0) & "," & robotLoc(1) & "," & robotLoc(2) & ")  with angles (" & robotAngles(0) & "," & robotAngles(1) & "," & robotAngles(2) & ")")
            End If
        Next
        ' Maps back with the robot-to-vision matrix, starting from robotLoc and robotAngles as
        ' left by the last loop pass (vision angle 360). This overwrites visionLoc and
        ' visionAngles.
        status = robotCalib.TransLoc(robotCalib.RobotToVisionTrans, robotLoc, robotAngles, visionLoc, visionAngles)
        If status <> 0 Then
            Console.WriteLine("TransLoc failed")
        Else
            Console.WriteLine("Robot loc (" & robotLoc(0) & "," & robotLoc(1) & "," & robotLoc(2) & ") and angle " & robotAngles(0) & " transforms to (" & visionLoc(0) & "," & visionLoc(1) & ")  with angle " & visionAngles(0))
        End If
        ' Clears the calibration again with a zero-point Calibrate, so the image is left
        ' uncalibrated when the method ends.
        If (New ObmeRel.Calibrate(vsCamImage.oCamImage, 0)).DoIt() <> 0 Then
            Console.WriteLine("Erasing the calibration failed")
        End If
    End Sub

End Class
