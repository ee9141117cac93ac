Option Explicit On
Option Strict Off
Partial Public Class CameraTestForm
    Inherits System.Windows.Forms.Form


    Private WithEvents Form1 As Form
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Order matters: the environment must exist before cameras are counted, the camera settings
    ''' are applied before the image buffers are made, and InitializeComponent must run before
    ''' VisionPicture is sized or connected to the display.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        ' The buffer type set here is passed to every CamImage below, so all buffers share one
        ' kind.
        BufferType = ObmeRel.CamImage.ImageBufType.ly32OverlayImageBuf

        ' This one value picks both the environment constructor argument and the branch that sets
        ' the camera count, so the two Select Case blocks must list the same cases.
        AcqHardware = ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_DIRECT_SHOW ' Determines the camera to use - other Choices: Genie, ImagingSource or Vision Components

        ' The red, green and blue arrays each hold eight entries of 1 and must keep equal lengths.
        dGainRedLocal = New Double() {1, 1, 1, 1, 1, 1, 1, 1}
        dGainGreenLocal = New Double() {1, 1, 1, 1, 1, 1, 1, 1}
        dGainBlueLocal = New Double() {1, 1, 1, 1, 1, 1, 1, 1}
        yLiveVideo = 0
        yToggleDisplayInited = 0
        iToggleWhich = 0
        yBinX = 0
        yBinY = 0
        iNumHandles = 0
        ' VB array bounds are upper indices, so this holds 101 rows by 2 columns, 202 values in
        ' all.
        dDispHandles = New Double(100, 1) {}

        ' To connect to IDS, you must determine the serial number prior to connection
        Select Case AcqHardware
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_IPORT
                vsEnviron = New ObmeRel.VisionEnviron(ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_IPORT, "C:\iPortConfig.xml")
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_GENIE ' using the GigE camera
                Console.WriteLine("Genie camera type specified")
                vsEnviron = New ObmeRel.VisionEnviron(AcqHardware, "")
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_DIRECT_SHOW
                Console.WriteLine("DirectShow camera type specified")
                vsEnviron = New ObmeRel.VisionEnviron(AcqHardware, "")
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_UEYE
                Console.WriteLine("IDS uEye camera type specified")
                ' The fixed string passed here is the camera identifier for this hardware type.
                vsEnviron = New ObmeRel.VisionEnviron(AcqHardware, "<UI124xML-C 33>")
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_PEAK
                Console.WriteLine("IDS Peak camera type specified")
                vsEnviron = New ObmeRel.VisionEnviron(AcqHardware, "")
            Case Else
                Console.WriteLine("No camera type specified")
                vsEnviron = New ObmeRel.VisionEnviron(AcqHardware, "")
        End Select

        ' Determine the number of connected cameras
        Console.WriteLine("Determining the number of connected cameras")

        Dim vsEnvInfo As New ObmeRel.VisionEnviron.EnvironInfo(vsEnviron.oVisionEnv)
        ' Inq must run before any detected count or DirectShowCameras entry is read.
        vsEnvInfo.Inq()
        Console.WriteLine("vsEnvInfo.Inq() is complete")

        Select Case AcqHardware
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_IPORT
                ' The Aravis count is fixed at 2 rather than taken from detection.
                iNumCams = 2
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_GENIE ' using the GigE camera
                iNumCams = vsEnvInfo.iNumGenieCamsDetected
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_UEYE
                iNumCams = vsEnvInfo.iNumUEyeCamsDetected
                Console.WriteLine("iNumCams = " + CStr(iNumCams))
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_PEAK
                iNumCams = vsEnvInfo.iNumPeakCamsDetected
                Console.WriteLine("iNumCams = " + CStr(iNumCams))
            Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_DIRECT_SHOW
                iNumCams = vsEnvInfo.iNumDSCamsDetected ' This defines number of cams to accept in the XML
                Console.WriteLine("iNumCams = " + CStr(iNumCams))
            Case Else
                ' With 0 cameras the loop below runs from 0 to -1 and does nothing.
                iNumCams = 0
        End Select


        ' Only DirectShow cameras get new settings; other hardware keeps what Inq reported.
        For iCamIndex = 0 To iNumCams - 1
            Select Case AcqHardware
                Case ObmeRel.VisionEnviron.AcquireHardware.ACQUIRE_DIRECT_SHOW
                    vsEnvInfo.DirectShowCameras(iCamIndex).iSelectedResolution = 0
                    ' Width and height match the buffers created below at IMAGE_WIDTH by
                    ' IMAGE_HEIGHT.
                    vsEnvInfo.DirectShowCameras(iCamIndex).iWidth = IMAGE_WIDTH
                    vsEnvInfo.DirectShowCameras(iCamIndex).iHeight = IMAGE_HEIGHT
                    vsEnvInfo.DirectShowCameras(iCamIndex).yStreaming = VB_YVALUE.VB_TRUE
                    vsEnvInfo.DirectShowCameras(iCamIndex).iFrameRate = 10
                    vsEnvInfo.DirectShowCameras(iCamIndex).yReverseOrder = VB_YVALUE.VB_FALSE
            End Select
        Next

        vsEnvInfo.yDisplayColorImages = VB_YVALUE.VB_TRUE

        ' Set applies the edits made above; a failure is only logged and construction continues.
        Dim bErr As Int32 = vsEnvInfo.Set()
        If (bErr <> 0) Then
            Console.WriteLine("vsEnvInfo.Set() failed")
        End If

        ' Create instance of an image
        vsCamImage = New ObmeRel.CamImage(vsEnviron.oVisionEnv, 0, 0, IMAGE_WIDTH, IMAGE_HEIGHT, BufferType, ObmeRel.CamImage.ImagePixelSize.BUFFER_HOST_BYTE, -1) ' or iBit16YCbCr411 or iBit3BGR

        ' Create an image used for Area of Interests
        vsCamImageAOI = New ObmeRel.CamImage(vsEnviron.oVisionEnv, 0, 0, IMAGE_WIDTH, IMAGE_HEIGHT, BufferType, ObmeRel.CamImage.ImagePixelSize.BUFFER_HOST_BYTE, -1) ' or iBit16YCbCr411 or iBit3BGR

        ' Create instance of an intermediate image
        vsCamImageB = New ObmeRel.CamImage(vsEnviron.oVisionEnv, vsCamImage.oCamImage, 0, IMAGE_WIDTH, IMAGE_HEIGHT, BufferType, ObmeRel.CamImage.ImagePixelSize.BUFFER_HOST_BYTE, -1) ' or iBit16YCbCr411 or iBit3BGR

        ' Create an instance of an image for live video - One less buffer is used in flipflop if this is used.
        vsCamImageLive = New ObmeRel.CamImage(vsEnviron.oVisionEnv, 0, 0, IMAGE_WIDTH, IMAGE_HEIGHT, BufferType, ObmeRel.CamImage.ImagePixelSize.BUFFER_HOST_BYTE, -1) ' or iBit16YCbCr411 or iBit3BGR

        ' Create an instance of the Edge Locator
        tEdgeLocator = New ObmeRel.EdgeLocator(vsCamImage.oCamImage, 200, 5)

        'Create an instance of LineFitter for LineFitter sample code
        tLineFitter = New ObmeRel.LineFitter(vsCamImage.oCamImage)

        ' This second fitter works on vsCamImageB, while the other tools are bound to vsCamImage.
        tLineFitterB = New ObmeRel.LineFitter(vsCamImageB.oCamImage)

        ' Create an instance of an ArcFitter for locating circles - including partial circles
        tArcFitter = New ObmeRel.ArcFitter(vsCamImage.oCamImage)

        ' Create an instance of the LoadStoreImage Class
        tFileIO = New ObmeRel.LoadStoreImage

        Live4Video = New Live4CamClass

        Elapsed = New ElapsedTime

        'Required for Windows Form Designer support
        InitializeComponent()

        ' This call is paired with mterminate at the end of Dispose.
        ObmeRel.VisionEnviron.minitialize()

        ' Set image size to allow scroll bars to perform proper
        VisionPicture.Size = New Size(1924, 1084)

        ' Connect the camera image to display
        Dim ConnectDisplayVar As Int32 = vsEnviron.ConnectDisplay(VisionPicture.Handle.ToInt64, vsCamImage.oCamImage, IMAGE_WIDTH, IMAGE_HEIGHT)
        ' A failed connection is only logged, so the form still opens without a live display.
        If (ConnectDisplayVar <> 0) Then
            Console.WriteLine("Failed to connect the bitmap to an hWnd handle")
        End If

        ' Load initial image
        '===================================================================================
        tFileIO.pcFileName = "Title.gif"
        ' A load failure returns before Display, so no start image is shown, but every buffer and
        ' tool already exists.
        Dim LoadErr As Int32 = tFileIO.LoadImageData(vsCamImage.oCamImage)
        If (LoadErr <> 0) Then
            Console.WriteLine("Failed to load image file " + tFileIO.pcFileName)
            Console.WriteLine(tFileIO.ErrorString)
            Return
        End If
        '===================================================================================
        ' Display vsCamImage on the screen using the scale factor for the normal image size
        vsEnviron.Display(vsCamImage.oCamImage, -1, -1)
        '====================================================================================

    End Sub

    '----- OnMove() -----
    '
    '   Description:
    '       Override Form.OnMove(), which sends a WM_MOVE message
    '       arriving at the form.
    '
    '   Parameter:
    '       [in] e: the data about this event
    '
    '   Return value:
    '       none
    '
    Protected Overrides Sub OnMove(ByVal e As EventArgs)

        MyBase.OnMove(e)

    End Sub 'OnMove

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Live video is stopped first so no frame is written into a buffer while it is being
        ' freed, and the measuring tools are released before the images they were built on.
        If disposing Then
            StopLiveVideo()
            ' These two are checked for Nothing because this constructor never creates them; the
            ' other objects are all created before its only early return.
            If tClearGrip IsNot Nothing Then
                tClearGrip.Dispose()
            End If
            If tCountRotPixels IsNot Nothing Then
                tCountRotPixels.Dispose()
            End If
            tArcFitter.Dispose()
            tLineFitter.Dispose()
            tLineFitterB.Dispose()
            tEdgeLocator.Dispose()
            vsCamImageLive.Dispose()
            vsCamImageB.Dispose()
            vsCamImage.Dispose()
            vsCamImageAOI.Dispose()
            Live4Video.Dispose(True)
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The environment and the library are shut down last, after the images and tools that were
        ' made from them, and this runs whether or not disposing is True.
        MyBase.Dispose(disposing)
        vsEnviron.Dispose()
        ObmeRel.VisionEnviron.mterminate()
    End Sub

    Private WithEvents VisionPicture As System.Windows.Forms.PictureBox

#End Region


End Class
