Partial Public Class CameraTestForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents Acquire As System.Windows.Forms.Button
    Friend WithEvents LiveVideo As System.Windows.Forms.CheckBox
    Friend WithEvents EraseGraphics As System.Windows.Forms.Button
    Friend WithEvents CamNumber As System.Windows.Forms.NumericUpDown
    Friend WithEvents CamNum As System.Windows.Forms.Label
    Friend WithEvents Triggered As System.Windows.Forms.CheckBox
    Friend WithEvents Live4Cam As System.Windows.Forms.CheckBox
    Friend WithEvents ToggleDisplay As System.Windows.Forms.Button
    Friend WithEvents DetachCam As System.Windows.Forms.Button
    Friend WithEvents AttachCam As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents TestLotsOfStuff As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemThreshold As System.Windows.Forms.MenuItem
    Friend WithEvents TestFitArc As System.Windows.Forms.MenuItem
    Friend WithEvents TestFitLine As System.Windows.Forms.MenuItem
    Friend WithEvents TestHandles As System.Windows.Forms.MenuItem
    Friend WithEvents TestMotionDetection As System.Windows.Forms.MenuItem
    Friend WithEvents TestClearGrip As System.Windows.Forms.MenuItem
    Friend WithEvents TestCalibAndFinder As System.Windows.Forms.MenuItem
    Friend WithEvents Test1CameraAcquires As System.Windows.Forms.MenuItem
    Friend WithEvents Test2CameraAcquires As System.Windows.Forms.MenuItem
    Friend WithEvents RediscoverCams As System.Windows.Forms.MenuItem
    Friend WithEvents RotatedPixelCounter As System.Windows.Forms.MenuItem
    Friend WithEvents SaveImage As System.Windows.Forms.MenuItem
    Friend WithEvents SaveMonochrome As System.Windows.Forms.MenuItem
    Friend WithEvents SaveRed As System.Windows.Forms.MenuItem
    Friend WithEvents SaveGreen As System.Windows.Forms.MenuItem
    Friend WithEvents SaveBlue As System.Windows.Forms.MenuItem
    Friend WithEvents LoadImage As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSelfInspect As System.Windows.Forms.MenuItem
    Friend WithEvents DirectShowDiscover As System.Windows.Forms.MenuItem
    Friend WithEvents TestRGBgains As System.Windows.Forms.MenuItem
    Friend WithEvents LotsOfCamImages As System.Windows.Forms.MenuItem
    Friend WithEvents RotatedFinder As System.Windows.Forms.MenuItem
    Friend WithEvents Smoothing_in_X_or_Y As System.Windows.Forms.MenuItem
    Friend WithEvents BarCodeTest As System.Windows.Forms.MenuItem
    Friend WithEvents IncreaseFPS As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents DisplayGrayscale As System.Windows.Forms.MenuItem
    Friend WithEvents DisplayColor As System.Windows.Forms.MenuItem
    Friend WithEvents BinningX As System.Windows.Forms.CheckBox
    Friend WithEvents BinningY As System.Windows.Forms.CheckBox
    Friend WithEvents TempTest As System.Windows.Forms.Button
    Friend WithEvents TempTest2 As System.Windows.Forms.Button
    Friend WithEvents DisplayRedImage As System.Windows.Forms.Button
    Friend WithEvents DisplayGreenImage As System.Windows.Forms.Button
    Friend WithEvents DisplayBlueImage As System.Windows.Forms.Button
    Friend WithEvents TiltTest As System.Windows.Forms.Button
    Friend WithEvents TimeIt As System.Windows.Forms.Button
    Public WithEvents DSBrightness As System.Windows.Forms.Button
    Public WithEvents AOITest As System.Windows.Forms.Button
    Public WithEvents AOITestsGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents DSPClkTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label18 As System.Windows.Forms.Label
    Public WithEvents Label17 As System.Windows.Forms.Label
    Public WithEvents DSExposureTextBox As System.Windows.Forms.TextBox
    Public WithEvents TrigPolSetButton As System.Windows.Forms.Button
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents TriggerPolarityTextBox As System.Windows.Forms.TextBox
    Public WithEvents TriggerEnableCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents AcqWaitCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents SetCameraAndImageBufferResolutionButton As System.Windows.Forms.Button
    Public WithEvents ColorCameraCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents ColorBufferCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents CameraResolutionYTextBox As System.Windows.Forms.TextBox
    Public WithEvents CameraResolutionXTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents ImageBufferSizeYTextBox As System.Windows.Forms.TextBox
    Public WithEvents ImageBufferSizeXTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents EnableAOICheckBox As System.Windows.Forms.CheckBox
    Public WithEvents BotRightYTextBox As System.Windows.Forms.TextBox
    Public WithEvents BotRightXTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents TopLeftYTextBox As System.Windows.Forms.TextBox
    Public WithEvents TopLeftXTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents NumFramesTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents GainBoostCheckBox As System.Windows.Forms.GroupBox
    Public WithEvents ThroughputTextBox As System.Windows.Forms.TextBox
    Public WithEvents GammaTextBox As System.Windows.Forms.TextBox
    Public WithEvents ThroughputLabel As System.Windows.Forms.Label
    Public WithEvents Label14 As System.Windows.Forms.Label
    Public WithEvents BlueGainTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label13 As System.Windows.Forms.Label
    Public WithEvents GreenGainTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents RedGainTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents MasterGainTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents OffsetTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents GBCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents PixelclockTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents CamPropertiesSetButton As System.Windows.Forms.Button
    Public WithEvents ExposureTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents IDSuEyeCamInfoButton As System.Windows.Forms.Button
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents uEyeSetAOIButton As System.Windows.Forms.Button
    Public WithEvents uEyeAOIBotRightYTextBox As System.Windows.Forms.TextBox
    Public WithEvents uEyeAOIBotRightXTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents uEyeAOITopLeftYTextBox As System.Windows.Forms.TextBox
    Public WithEvents uEyeAOITopLeftXTextBox As System.Windows.Forms.TextBox
    Public WithEvents Label15 As System.Windows.Forms.Label
    Public WithEvents uEyeEnableAOICheckBox As System.Windows.Forms.CheckBox
    Public WithEvents GetAOICapabilityButton As System.Windows.Forms.Button
    Public WithEvents ListAllResolutionsButton As System.Windows.Forms.Button
    Public WithEvents SetResolutionButton As System.Windows.Forms.Button
    Public WithEvents CameraResolutionTextBox As System.Windows.Forms.TextBox
    Public WithEvents GetResolutionsButton As System.Windows.Forms.Button
    Public WithEvents txtBrightness As TextBox
    Public WithEvents lblBrightness As Label
    Public WithEvents txtContrast As TextBox
    Public WithEvents lblContrast As Label
    Public WithEvents txtHue As TextBox
    Public WithEvents lblHue As Label
    Public WithEvents txtSaturation As TextBox
    Public WithEvents lblSaturation As Label
    Public WithEvents txtSharpness As TextBox
    Public WithEvents lblSharpness As Label
    Public WithEvents txtWhiteBal As TextBox
    Public WithEvents lblWhiteBal As Label
    Public WithEvents chkColorEnable As CheckBox
    Public WithEvents txtTestArg As TextBox

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.VisionPicture = New System.Windows.Forms.PictureBox()
        Me.Acquire = New System.Windows.Forms.Button()
        Me.LiveVideo = New System.Windows.Forms.CheckBox()
        Me.EraseGraphics = New System.Windows.Forms.Button()
        Me.CamNumber = New System.Windows.Forms.NumericUpDown()
        Me.CamNum = New System.Windows.Forms.Label()
        Me.Triggered = New System.Windows.Forms.CheckBox()
        Me.Live4Cam = New System.Windows.Forms.CheckBox()
        Me.ToggleDisplay = New System.Windows.Forms.Button()
        Me.DetachCam = New System.Windows.Forms.Button()
        Me.AttachCam = New System.Windows.Forms.Button()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.TestLotsOfStuff = New System.Windows.Forms.MenuItem()
        Me.MenuItemThreshold = New System.Windows.Forms.MenuItem()
        Me.TestFitArc = New System.Windows.Forms.MenuItem()
        Me.TestFitLine = New System.Windows.Forms.MenuItem()
        Me.TestHandles = New System.Windows.Forms.MenuItem()
        Me.TestMotionDetection = New System.Windows.Forms.MenuItem()
        Me.TestClearGrip = New System.Windows.Forms.MenuItem()
        Me.TestCalibAndFinder = New System.Windows.Forms.MenuItem()
        Me.Test1CameraAcquires = New System.Windows.Forms.MenuItem()
        Me.Test2CameraAcquires = New System.Windows.Forms.MenuItem()
        Me.RediscoverCams = New System.Windows.Forms.MenuItem()
        Me.RotatedPixelCounter = New System.Windows.Forms.MenuItem()
        Me.SaveImage = New System.Windows.Forms.MenuItem()
        Me.SaveMonochrome = New System.Windows.Forms.MenuItem()
        Me.SaveRed = New System.Windows.Forms.MenuItem()
        Me.SaveGreen = New System.Windows.Forms.MenuItem()
        Me.SaveBlue = New System.Windows.Forms.MenuItem()
        Me.LoadImage = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuItemSelfInspect = New System.Windows.Forms.MenuItem()
        Me.DirectShowDiscover = New System.Windows.Forms.MenuItem()
        Me.TestRGBgains = New System.Windows.Forms.MenuItem()
        Me.LotsOfCamImages = New System.Windows.Forms.MenuItem()
        Me.RotatedFinder = New System.Windows.Forms.MenuItem()
        Me.Smoothing_in_X_or_Y = New System.Windows.Forms.MenuItem()
        Me.BarCodeTest = New System.Windows.Forms.MenuItem()
        Me.IncreaseFPS = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.DisplayGrayscale = New System.Windows.Forms.MenuItem()
        Me.DisplayColor = New System.Windows.Forms.MenuItem()
        Me.BinningX = New System.Windows.Forms.CheckBox()
        Me.BinningY = New System.Windows.Forms.CheckBox()
        Me.TempTest = New System.Windows.Forms.Button()
        Me.TempTest2 = New System.Windows.Forms.Button()
        Me.DisplayRedImage = New System.Windows.Forms.Button()
        Me.DisplayGreenImage = New System.Windows.Forms.Button()
        Me.DisplayBlueImage = New System.Windows.Forms.Button()
        Me.TiltTest = New System.Windows.Forms.Button()
        Me.TimeIt = New System.Windows.Forms.Button()
        Me.DSBrightness = New System.Windows.Forms.Button()
        Me.AOITest = New System.Windows.Forms.Button()
        Me.AOITestsGroupBox = New System.Windows.Forms.GroupBox()
        Me.DSPClkTextBox = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.DSExposureTextBox = New System.Windows.Forms.TextBox()
        Me.TrigPolSetButton = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TriggerPolarityTextBox = New System.Windows.Forms.TextBox()
        Me.TriggerEnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.AcqWaitCheckBox = New System.Windows.Forms.CheckBox()
        Me.SetCameraAndImageBufferResolutionButton = New System.Windows.Forms.Button()
        Me.ColorCameraCheckBox = New System.Windows.Forms.CheckBox()
        Me.ColorBufferCheckBox = New System.Windows.Forms.CheckBox()
        Me.CameraResolutionYTextBox = New System.Windows.Forms.TextBox()
        Me.CameraResolutionXTextBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ImageBufferSizeYTextBox = New System.Windows.Forms.TextBox()
        Me.ImageBufferSizeXTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.EnableAOICheckBox = New System.Windows.Forms.CheckBox()
        Me.BotRightYTextBox = New System.Windows.Forms.TextBox()
        Me.BotRightXTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TopLeftYTextBox = New System.Windows.Forms.TextBox()
        Me.TopLeftXTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NumFramesTextBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GainBoostCheckBox = New System.Windows.Forms.GroupBox()
        Me.ThroughputTextBox = New System.Windows.Forms.TextBox()
        Me.GammaTextBox = New System.Windows.Forms.TextBox()
        Me.ThroughputLabel = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.BlueGainTextBox = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GreenGainTextBox = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.RedGainTextBox = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.MasterGainTextBox = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.OffsetTextBox = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GBCheckBox = New System.Windows.Forms.CheckBox()
        Me.PixelclockTextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CamPropertiesSetButton = New System.Windows.Forms.Button()
        Me.ExposureTextBox = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.IDSuEyeCamInfoButton = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.uEyeSetAOIButton = New System.Windows.Forms.Button()
        Me.uEyeAOIBotRightYTextBox = New System.Windows.Forms.TextBox()
        Me.uEyeAOIBotRightXTextBox = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.uEyeAOITopLeftYTextBox = New System.Windows.Forms.TextBox()
        Me.uEyeAOITopLeftXTextBox = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.uEyeEnableAOICheckBox = New System.Windows.Forms.CheckBox()
        Me.GetAOICapabilityButton = New System.Windows.Forms.Button()
        Me.ListAllResolutionsButton = New System.Windows.Forms.Button()
        Me.SetResolutionButton = New System.Windows.Forms.Button()
        Me.CameraResolutionTextBox = New System.Windows.Forms.TextBox()
        Me.GetResolutionsButton = New System.Windows.Forms.Button()
        Me.txtBrightness = New System.Windows.Forms.TextBox()
        Me.lblBrightness = New System.Windows.Forms.Label()
        Me.txtContrast = New System.Windows.Forms.TextBox()
        Me.lblContrast = New System.Windows.Forms.Label()
        Me.txtHue = New System.Windows.Forms.TextBox()
        Me.lblHue = New System.Windows.Forms.Label()
        Me.txtSaturation = New System.Windows.Forms.TextBox()
        Me.lblSaturation = New System.Windows.Forms.Label()
        Me.txtSharpness = New System.Windows.Forms.TextBox()
        Me.lblSharpness = New System.Windows.Forms.Label()
        Me.txtWhiteBal = New System.Windows.Forms.TextBox()
        Me.lblWhiteBal = New System.Windows.Forms.Label()
        Me.chkColorEnable = New System.Windows.Forms.CheckBox()
        Me.txtTestArg = New System.Windows.Forms.TextBox()
        CType(Me.VisionPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CamNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AOITestsGroupBox.SuspendLayout()
        Me.GainBoostCheckBox.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'VisionPicture
        '
        Me.VisionPicture.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.VisionPicture.Location = New System.Drawing.Point(15, 296)
        Me.VisionPicture.Name = "VisionPicture"
        Me.VisionPicture.Size = New System.Drawing.Size(100, 50)
        Me.VisionPicture.TabIndex = 1
        Me.VisionPicture.TabStop = False
        '
        'Acquire
        '
        Me.Acquire.Location = New System.Drawing.Point(144, 72)
        Me.Acquire.Name = "Acquire"
        Me.Acquire.Size = New System.Drawing.Size(75, 23)
        Me.Acquire.TabIndex = 2
        Me.Acquire.Text = "Acquire"
        '
        'LiveVideo
        '
        Me.LiveVideo.Location = New System.Drawing.Point(144, 8)
        Me.LiveVideo.Name = "LiveVideo"
        Me.LiveVideo.Size = New System.Drawing.Size(80, 24)
        Me.LiveVideo.TabIndex = 6
        Me.LiveVideo.Text = "Live Video"
        '
        'EraseGraphics
        '
        Me.EraseGraphics.Location = New System.Drawing.Point(416, 40)
        Me.EraseGraphics.Name = "EraseGraphics"
        Me.EraseGraphics.Size = New System.Drawing.Size(96, 23)
        Me.EraseGraphics.TabIndex = 7
        Me.EraseGraphics.Text = "Erase Graphics"
        '
        'CamNumber
        '
        Me.CamNumber.Location = New System.Drawing.Point(48, 40)
        Me.CamNumber.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.CamNumber.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.CamNumber.Name = "CamNumber"
        Me.CamNumber.Size = New System.Drawing.Size(36, 20)
        Me.CamNumber.TabIndex = 1
        Me.CamNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CamNumber.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CamNum
        '
        Me.CamNum.Location = New System.Drawing.Point(32, 16)
        Me.CamNum.Name = "CamNum"
        Me.CamNum.Size = New System.Drawing.Size(64, 16)
        Me.CamNum.TabIndex = 11
        Me.CamNum.Text = "Camera #"
        Me.CamNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Triggered
        '
        Me.Triggered.Location = New System.Drawing.Point(40, 72)
        Me.Triggered.Name = "Triggered"
        Me.Triggered.Size = New System.Drawing.Size(72, 24)
        Me.Triggered.TabIndex = 12
        Me.Triggered.Text = "Triggered"
        '
        'Live4Cam
        '
        Me.Live4Cam.Location = New System.Drawing.Point(144, 40)
        Me.Live4Cam.Name = "Live4Cam"
        Me.Live4Cam.Size = New System.Drawing.Size(88, 24)
        Me.Live4Cam.TabIndex = 14
        Me.Live4Cam.Text = "Live 4 Cams"
        '
        'ToggleDisplay
        '
        Me.ToggleDisplay.Location = New System.Drawing.Point(416, 72)
        Me.ToggleDisplay.Name = "ToggleDisplay"
        Me.ToggleDisplay.Size = New System.Drawing.Size(96, 23)
        Me.ToggleDisplay.TabIndex = 15
        Me.ToggleDisplay.Text = "Toggle Display"
        '
        'DetachCam
        '
        Me.DetachCam.Location = New System.Drawing.Point(520, 40)
        Me.DetachCam.Name = "DetachCam"
        Me.DetachCam.Size = New System.Drawing.Size(96, 23)
        Me.DetachCam.TabIndex = 16
        Me.DetachCam.Text = "Detach Cam"
        '
        'AttachCam
        '
        Me.AttachCam.Location = New System.Drawing.Point(520, 72)
        Me.AttachCam.Name = "AttachCam"
        Me.AttachCam.Size = New System.Drawing.Size(96, 24)
        Me.AttachCam.TabIndex = 17
        Me.AttachCam.Text = "Attach Cam"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.TestLotsOfStuff, Me.MenuItemThreshold, Me.TestFitArc, Me.TestFitLine, Me.TestHandles, Me.TestMotionDetection, Me.TestClearGrip, Me.TestCalibAndFinder, Me.Test1CameraAcquires, Me.Test2CameraAcquires, Me.RediscoverCams, Me.RotatedPixelCounter, Me.SaveImage, Me.LoadImage, Me.MenuItem3, Me.MenuItemSelfInspect, Me.DirectShowDiscover, Me.TestRGBgains, Me.LotsOfCamImages, Me.RotatedFinder, Me.Smoothing_in_X_or_Y, Me.BarCodeTest, Me.IncreaseFPS})
        Me.MenuItem1.Text = "Test"
        '
        'TestLotsOfStuff
        '
        Me.TestLotsOfStuff.Index = 0
        Me.TestLotsOfStuff.Text = "Lots of stuff"
        '
        'MenuItemThreshold
        '
        Me.MenuItemThreshold.Index = 1
        Me.MenuItemThreshold.Text = "Threshold"
        '
        'TestFitArc
        '
        Me.TestFitArc.Index = 2
        Me.TestFitArc.Text = "FitArc"
        '
        'TestFitLine
        '
        Me.TestFitLine.Index = 3
        Me.TestFitLine.Text = "FitLine"
        '
        'TestHandles
        '
        Me.TestHandles.Index = 4
        Me.TestHandles.Text = "Handles"
        '
        'TestMotionDetection
        '
        Me.TestMotionDetection.Index = 5
        Me.TestMotionDetection.Text = "Motion Detection"
        '
        'TestClearGrip
        '
        Me.TestClearGrip.Index = 6
        Me.TestClearGrip.Text = "ClearGrip"
        '
        'TestCalibAndFinder
        '
        Me.TestCalibAndFinder.Index = 7
        Me.TestCalibAndFinder.Text = "Calibration and Finder"
        '
        'Test1CameraAcquires
        '
        Me.Test1CameraAcquires.Index = 8
        Me.Test1CameraAcquires.Text = "Time 1-Camera Acquires"
        '
        'Test2CameraAcquires
        '
        Me.Test2CameraAcquires.Index = 9
        Me.Test2CameraAcquires.Text = "Time 2-Camera Acquires"
        '
        'RediscoverCams
        '
        Me.RediscoverCams.Index = 10
        Me.RediscoverCams.Text = "Rediscover Cameras"
        '
        'RotatedPixelCounter
        '
        Me.RotatedPixelCounter.Index = 11
        Me.RotatedPixelCounter.Text = "Rotated Pixel Counter"
        '
        'SaveImage
        '
        Me.SaveImage.Index = 12
        Me.SaveImage.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.SaveMonochrome, Me.SaveRed, Me.SaveGreen, Me.SaveBlue})
        Me.SaveImage.Text = "Save Image"
        '
        'SaveMonochrome
        '
        Me.SaveMonochrome.Index = 0
        Me.SaveMonochrome.Text = "Color/Monochrome"
        '
        'SaveRed
        '
        Me.SaveRed.Index = 1
        Me.SaveRed.Text = "Red"
        '
        'SaveGreen
        '
        Me.SaveGreen.Index = 2
        Me.SaveGreen.Text = "Green"
        '
        'SaveBlue
        '
        Me.SaveBlue.Index = 3
        Me.SaveBlue.Text = "Blue"
        '
        'LoadImage
        '
        Me.LoadImage.Index = 13
        Me.LoadImage.Text = "Load Image"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 14
        Me.MenuItem3.Text = "Scaling Calibration"
        '
        'MenuItemSelfInspect
        '
        Me.MenuItemSelfInspect.Index = 15
        Me.MenuItemSelfInspect.Text = "SelfInspect"
        '
        'DirectShowDiscover
        '
        Me.DirectShowDiscover.Index = 16
        Me.DirectShowDiscover.Text = "DirectShow Discover"
        '
        'TestRGBgains
        '
        Me.TestRGBgains.Index = 17
        Me.TestRGBgains.Text = "Test RGB gains"
        '
        'LotsOfCamImages
        '
        Me.LotsOfCamImages.Index = 18
        Me.LotsOfCamImages.Text = "Create lots of CamImages"
        '
        'RotatedFinder
        '
        Me.RotatedFinder.Index = 19
        Me.RotatedFinder.Text = "Rotated Finder"
        '
        'Smoothing_in_X_or_Y
        '
        Me.Smoothing_in_X_or_Y.Index = 20
        Me.Smoothing_in_X_or_Y.Text = "Smoothing in X or Y"
        '
        'BarCodeTest
        '
        Me.BarCodeTest.Index = 21
        Me.BarCodeTest.Text = "BarCode"
        '
        'IncreaseFPS
        '
        Me.IncreaseFPS.Index = 22
        Me.IncreaseFPS.Text = "IncreaseFPS"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.DisplayGrayscale, Me.DisplayColor})
        Me.MenuItem2.Text = "View"
        '
        'DisplayGrayscale
        '
        Me.DisplayGrayscale.Index = 0
        Me.DisplayGrayscale.Text = "Grayscale"
        '
        'DisplayColor
        '
        Me.DisplayColor.Index = 1
        Me.DisplayColor.Text = "Color"
        '
        'BinningX
        '
        Me.BinningX.Location = New System.Drawing.Point(236, 48)
        Me.BinningX.Name = "BinningX"
        Me.BinningX.Size = New System.Drawing.Size(72, 24)
        Me.BinningX.TabIndex = 19
        Me.BinningX.Text = "Binning X"
        '
        'BinningY
        '
        Me.BinningY.Location = New System.Drawing.Point(236, 72)
        Me.BinningY.Name = "BinningY"
        Me.BinningY.Size = New System.Drawing.Size(80, 24)
        Me.BinningY.TabIndex = 20
        Me.BinningY.Text = "Binning Y"
        '
        'TempTest
        '
        Me.TempTest.Location = New System.Drawing.Point(416, 8)
        Me.TempTest.Name = "TempTest"
        Me.TempTest.Size = New System.Drawing.Size(96, 24)
        Me.TempTest.TabIndex = 21
        Me.TempTest.Text = "Temp Test"
        '
        'TempTest2
        '
        Me.TempTest2.Location = New System.Drawing.Point(520, 8)
        Me.TempTest2.Name = "TempTest2"
        Me.TempTest2.Size = New System.Drawing.Size(96, 23)
        Me.TempTest2.TabIndex = 22
        Me.TempTest2.Text = "Temp Test 2"
        '
        'DisplayRedImage
        '
        Me.DisplayRedImage.Location = New System.Drawing.Point(240, 8)
        Me.DisplayRedImage.Name = "DisplayRedImage"
        Me.DisplayRedImage.Size = New System.Drawing.Size(24, 24)
        Me.DisplayRedImage.TabIndex = 23
        Me.DisplayRedImage.Text = "R"
        '
        'DisplayGreenImage
        '
        Me.DisplayGreenImage.Location = New System.Drawing.Point(272, 8)
        Me.DisplayGreenImage.Name = "DisplayGreenImage"
        Me.DisplayGreenImage.Size = New System.Drawing.Size(24, 24)
        Me.DisplayGreenImage.TabIndex = 24
        Me.DisplayGreenImage.Text = "G"
        '
        'DisplayBlueImage
        '
        Me.DisplayBlueImage.Location = New System.Drawing.Point(304, 8)
        Me.DisplayBlueImage.Name = "DisplayBlueImage"
        Me.DisplayBlueImage.Size = New System.Drawing.Size(24, 24)
        Me.DisplayBlueImage.TabIndex = 25
        Me.DisplayBlueImage.Text = "B"
        '
        'TiltTest
        '
        Me.TiltTest.Location = New System.Drawing.Point(368, 73)
        Me.TiltTest.Name = "TiltTest"
        Me.TiltTest.Size = New System.Drawing.Size(32, 23)
        Me.TiltTest.TabIndex = 26
        Me.TiltTest.Text = "Tilt"
        '
        'TimeIt
        '
        Me.TimeIt.Location = New System.Drawing.Point(314, 72)
        Me.TimeIt.Name = "TimeIt"
        Me.TimeIt.Size = New System.Drawing.Size(48, 23)
        Me.TimeIt.TabIndex = 27
        Me.TimeIt.Text = "TimeIt"
        '
        'DSBrightness
        '
        Me.DSBrightness.Location = New System.Drawing.Point(335, 40)
        Me.DSBrightness.Name = "DSBrightness"
        Me.DSBrightness.Size = New System.Drawing.Size(75, 24)
        Me.DSBrightness.TabIndex = 28
        Me.DSBrightness.Text = "DS Bright"
        '
        'AOITest
        '
        Me.AOITest.Location = New System.Drawing.Point(8, 48)
        Me.AOITest.Name = "AOITest"
        Me.AOITest.Size = New System.Drawing.Size(80, 23)
        Me.AOITest.TabIndex = 29
        Me.AOITest.Text = "AOI Seq Acq"
        '
        'AOITestsGroupBox
        '
        Me.AOITestsGroupBox.Controls.Add(Me.DSPClkTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.Label18)
        Me.AOITestsGroupBox.Controls.Add(Me.Label17)
        Me.AOITestsGroupBox.Controls.Add(Me.DSExposureTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.TrigPolSetButton)
        Me.AOITestsGroupBox.Controls.Add(Me.Label6)
        Me.AOITestsGroupBox.Controls.Add(Me.TriggerPolarityTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.TriggerEnableCheckBox)
        Me.AOITestsGroupBox.Controls.Add(Me.AcqWaitCheckBox)
        Me.AOITestsGroupBox.Controls.Add(Me.SetCameraAndImageBufferResolutionButton)
        Me.AOITestsGroupBox.Controls.Add(Me.ColorCameraCheckBox)
        Me.AOITestsGroupBox.Controls.Add(Me.ColorBufferCheckBox)
        Me.AOITestsGroupBox.Controls.Add(Me.CameraResolutionYTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.CameraResolutionXTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.Label5)
        Me.AOITestsGroupBox.Controls.Add(Me.ImageBufferSizeYTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.ImageBufferSizeXTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.Label4)
        Me.AOITestsGroupBox.Controls.Add(Me.EnableAOICheckBox)
        Me.AOITestsGroupBox.Controls.Add(Me.BotRightYTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.BotRightXTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.Label3)
        Me.AOITestsGroupBox.Controls.Add(Me.TopLeftYTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.TopLeftXTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.Label2)
        Me.AOITestsGroupBox.Controls.Add(Me.NumFramesTextBox)
        Me.AOITestsGroupBox.Controls.Add(Me.Label1)
        Me.AOITestsGroupBox.Controls.Add(Me.AOITest)
        Me.AOITestsGroupBox.Location = New System.Drawing.Point(16, 96)
        Me.AOITestsGroupBox.Name = "AOITestsGroupBox"
        Me.AOITestsGroupBox.Size = New System.Drawing.Size(648, 104)
        Me.AOITestsGroupBox.TabIndex = 30
        Me.AOITestsGroupBox.TabStop = False
        Me.AOITestsGroupBox.Text = "DirectShow AOI Tests"
        '
        'DSPClkTextBox
        '
        Me.DSPClkTextBox.Location = New System.Drawing.Point(200, 72)
        Me.DSPClkTextBox.Name = "DSPClkTextBox"
        Me.DSPClkTextBox.Size = New System.Drawing.Size(24, 20)
        Me.DSPClkTextBox.TabIndex = 56
        Me.DSPClkTextBox.Text = "20"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(168, 72)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(32, 23)
        Me.Label18.TabIndex = 55
        Me.Label18.Text = "PClk"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(104, 72)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(24, 23)
        Me.Label17.TabIndex = 54
        Me.Label17.Text = "Exp"
        '
        'DSExposureTextBox
        '
        Me.DSExposureTextBox.Location = New System.Drawing.Point(136, 72)
        Me.DSExposureTextBox.Name = "DSExposureTextBox"
        Me.DSExposureTextBox.Size = New System.Drawing.Size(24, 20)
        Me.DSExposureTextBox.TabIndex = 53
        Me.DSExposureTextBox.Text = "-6"
        '
        'TrigPolSetButton
        '
        Me.TrigPolSetButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TrigPolSetButton.Location = New System.Drawing.Point(504, 72)
        Me.TrigPolSetButton.Name = "TrigPolSetButton"
        Me.TrigPolSetButton.Size = New System.Drawing.Size(88, 23)
        Me.TrigPolSetButton.TabIndex = 52
        Me.TrigPolSetButton.Text = "TrigPolSet"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(232, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(216, 16)
        Me.Label6.TabIndex = 51
        Me.Label6.Text = "TriggerPolarity (0:LoHi, 1:HiLo, 2:Invalid)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'TriggerPolarityTextBox
        '
        Me.TriggerPolarityTextBox.Location = New System.Drawing.Point(448, 72)
        Me.TriggerPolarityTextBox.Name = "TriggerPolarityTextBox"
        Me.TriggerPolarityTextBox.Size = New System.Drawing.Size(24, 20)
        Me.TriggerPolarityTextBox.TabIndex = 50
        Me.TriggerPolarityTextBox.Text = "2"
        '
        'TriggerEnableCheckBox
        '
        Me.TriggerEnableCheckBox.Location = New System.Drawing.Point(8, 72)
        Me.TriggerEnableCheckBox.Name = "TriggerEnableCheckBox"
        Me.TriggerEnableCheckBox.Size = New System.Drawing.Size(96, 24)
        Me.TriggerEnableCheckBox.TabIndex = 49
        Me.TriggerEnableCheckBox.Text = "TriggerEnable"
        '
        'AcqWaitCheckBox
        '
        Me.AcqWaitCheckBox.Checked = True
        Me.AcqWaitCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AcqWaitCheckBox.Location = New System.Drawing.Point(104, 48)
        Me.AcqWaitCheckBox.Name = "AcqWaitCheckBox"
        Me.AcqWaitCheckBox.Size = New System.Drawing.Size(72, 24)
        Me.AcqWaitCheckBox.TabIndex = 48
        Me.AcqWaitCheckBox.Text = "AcqWait"
        '
        'SetCameraAndImageBufferResolutionButton
        '
        Me.SetCameraAndImageBufferResolutionButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SetCameraAndImageBufferResolutionButton.Location = New System.Drawing.Point(552, 21)
        Me.SetCameraAndImageBufferResolutionButton.Name = "SetCameraAndImageBufferResolutionButton"
        Me.SetCameraAndImageBufferResolutionButton.Size = New System.Drawing.Size(88, 23)
        Me.SetCameraAndImageBufferResolutionButton.TabIndex = 47
        Me.SetCameraAndImageBufferResolutionButton.Text = "SET"
        '
        'ColorCameraCheckBox
        '
        Me.ColorCameraCheckBox.Enabled = False
        Me.ColorCameraCheckBox.Location = New System.Drawing.Point(456, 20)
        Me.ColorCameraCheckBox.Name = "ColorCameraCheckBox"
        Me.ColorCameraCheckBox.Size = New System.Drawing.Size(96, 24)
        Me.ColorCameraCheckBox.TabIndex = 46
        Me.ColorCameraCheckBox.Text = "ColorCamera"
        '
        'ColorBufferCheckBox
        '
        Me.ColorBufferCheckBox.Enabled = False
        Me.ColorBufferCheckBox.Location = New System.Drawing.Point(176, 20)
        Me.ColorBufferCheckBox.Name = "ColorBufferCheckBox"
        Me.ColorBufferCheckBox.Size = New System.Drawing.Size(88, 24)
        Me.ColorBufferCheckBox.TabIndex = 45
        Me.ColorBufferCheckBox.Text = "ColorBuffer"
        '
        'CameraResolutionYTextBox
        '
        Me.CameraResolutionYTextBox.Location = New System.Drawing.Point(416, 22)
        Me.CameraResolutionYTextBox.Name = "CameraResolutionYTextBox"
        Me.CameraResolutionYTextBox.Size = New System.Drawing.Size(32, 20)
        Me.CameraResolutionYTextBox.TabIndex = 44
        Me.CameraResolutionYTextBox.Text = "1920"
        '
        'CameraResolutionXTextBox
        '
        Me.CameraResolutionXTextBox.Location = New System.Drawing.Point(376, 22)
        Me.CameraResolutionXTextBox.Name = "CameraResolutionXTextBox"
        Me.CameraResolutionXTextBox.Size = New System.Drawing.Size(32, 20)
        Me.CameraResolutionXTextBox.TabIndex = 43
        Me.CameraResolutionXTextBox.Text = "2560"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(272, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(104, 16)
        Me.Label5.TabIndex = 42
        Me.Label5.Text = "CameraResolution:"
        '
        'ImageBufferSizeYTextBox
        '
        Me.ImageBufferSizeYTextBox.Location = New System.Drawing.Point(136, 22)
        Me.ImageBufferSizeYTextBox.Name = "ImageBufferSizeYTextBox"
        Me.ImageBufferSizeYTextBox.Size = New System.Drawing.Size(32, 20)
        Me.ImageBufferSizeYTextBox.TabIndex = 41
        Me.ImageBufferSizeYTextBox.Text = "1920"
        '
        'ImageBufferSizeXTextBox
        '
        Me.ImageBufferSizeXTextBox.Location = New System.Drawing.Point(96, 22)
        Me.ImageBufferSizeXTextBox.Name = "ImageBufferSizeXTextBox"
        Me.ImageBufferSizeXTextBox.Size = New System.Drawing.Size(32, 20)
        Me.ImageBufferSizeXTextBox.TabIndex = 40
        Me.ImageBufferSizeXTextBox.Text = "2560"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(96, 16)
        Me.Label4.TabIndex = 39
        Me.Label4.Text = "ImageBufferSize:"
        '
        'EnableAOICheckBox
        '
        Me.EnableAOICheckBox.Location = New System.Drawing.Point(544, 48)
        Me.EnableAOICheckBox.Name = "EnableAOICheckBox"
        Me.EnableAOICheckBox.Size = New System.Drawing.Size(88, 24)
        Me.EnableAOICheckBox.TabIndex = 38
        Me.EnableAOICheckBox.Text = "Enable AOI"
        '
        'BotRightYTextBox
        '
        Me.BotRightYTextBox.Location = New System.Drawing.Point(504, 48)
        Me.BotRightYTextBox.Name = "BotRightYTextBox"
        Me.BotRightYTextBox.Size = New System.Drawing.Size(24, 20)
        Me.BotRightYTextBox.TabIndex = 37
        Me.BotRightYTextBox.Text = "59"
        '
        'BotRightXTextBox
        '
        Me.BotRightXTextBox.Location = New System.Drawing.Point(472, 48)
        Me.BotRightXTextBox.Name = "BotRightXTextBox"
        Me.BotRightXTextBox.Size = New System.Drawing.Size(24, 20)
        Me.BotRightXTextBox.TabIndex = 36
        Me.BotRightXTextBox.Text = "79"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(416, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "BotRight:"
        '
        'TopLeftYTextBox
        '
        Me.TopLeftYTextBox.Location = New System.Drawing.Point(376, 48)
        Me.TopLeftYTextBox.Name = "TopLeftYTextBox"
        Me.TopLeftYTextBox.Size = New System.Drawing.Size(24, 20)
        Me.TopLeftYTextBox.TabIndex = 34
        Me.TopLeftYTextBox.Text = "20"
        '
        'TopLeftXTextBox
        '
        Me.TopLeftXTextBox.Location = New System.Drawing.Point(344, 48)
        Me.TopLeftXTextBox.Name = "TopLeftXTextBox"
        Me.TopLeftXTextBox.Size = New System.Drawing.Size(24, 20)
        Me.TopLeftXTextBox.TabIndex = 33
        Me.TopLeftXTextBox.Text = "40"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(296, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 16)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "TopLeft:"
        '
        'NumFramesTextBox
        '
        Me.NumFramesTextBox.Location = New System.Drawing.Point(248, 48)
        Me.NumFramesTextBox.Name = "NumFramesTextBox"
        Me.NumFramesTextBox.Size = New System.Drawing.Size(32, 20)
        Me.NumFramesTextBox.TabIndex = 31
        Me.NumFramesTextBox.Text = "1"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(176, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "NumFrames:"
        '
        'GainBoostCheckBox
        '
        Me.GainBoostCheckBox.Controls.Add(Me.ThroughputTextBox)
        Me.GainBoostCheckBox.Controls.Add(Me.GammaTextBox)
        Me.GainBoostCheckBox.Controls.Add(Me.ThroughputLabel)
        Me.GainBoostCheckBox.Controls.Add(Me.Label14)
        Me.GainBoostCheckBox.Controls.Add(Me.BlueGainTextBox)
        Me.GainBoostCheckBox.Controls.Add(Me.Label13)
        Me.GainBoostCheckBox.Controls.Add(Me.GreenGainTextBox)
        Me.GainBoostCheckBox.Controls.Add(Me.Label12)
        Me.GainBoostCheckBox.Controls.Add(Me.RedGainTextBox)
        Me.GainBoostCheckBox.Controls.Add(Me.Label11)
        Me.GainBoostCheckBox.Controls.Add(Me.MasterGainTextBox)
        Me.GainBoostCheckBox.Controls.Add(Me.Label10)
        Me.GainBoostCheckBox.Controls.Add(Me.txtWhiteBal)
        Me.GainBoostCheckBox.Controls.Add(Me.txtSaturation)
        Me.GainBoostCheckBox.Controls.Add(Me.txtHue)
        Me.GainBoostCheckBox.Controls.Add(Me.txtContrast)
        Me.GainBoostCheckBox.Controls.Add(Me.txtSharpness)
        Me.GainBoostCheckBox.Controls.Add(Me.txtBrightness)
        Me.GainBoostCheckBox.Controls.Add(Me.OffsetTextBox)
        Me.GainBoostCheckBox.Controls.Add(Me.lblWhiteBal)
        Me.GainBoostCheckBox.Controls.Add(Me.lblSaturation)
        Me.GainBoostCheckBox.Controls.Add(Me.lblHue)
        Me.GainBoostCheckBox.Controls.Add(Me.lblContrast)
        Me.GainBoostCheckBox.Controls.Add(Me.lblSharpness)
        Me.GainBoostCheckBox.Controls.Add(Me.lblBrightness)
        Me.GainBoostCheckBox.Controls.Add(Me.Label9)
        Me.GainBoostCheckBox.Controls.Add(Me.chkColorEnable)
        Me.GainBoostCheckBox.Controls.Add(Me.GBCheckBox)
        Me.GainBoostCheckBox.Controls.Add(Me.PixelclockTextBox)
        Me.GainBoostCheckBox.Controls.Add(Me.Label8)
        Me.GainBoostCheckBox.Controls.Add(Me.CamPropertiesSetButton)
        Me.GainBoostCheckBox.Controls.Add(Me.ExposureTextBox)
        Me.GainBoostCheckBox.Controls.Add(Me.Label7)
        Me.GainBoostCheckBox.Controls.Add(Me.IDSuEyeCamInfoButton)
        Me.GainBoostCheckBox.Location = New System.Drawing.Point(16, 200)
        Me.GainBoostCheckBox.Name = "GainBoostCheckBox"
        Me.GainBoostCheckBox.Size = New System.Drawing.Size(840, 88)
        Me.GainBoostCheckBox.TabIndex = 31
        Me.GainBoostCheckBox.TabStop = False
        Me.GainBoostCheckBox.Text = "Camera Properties"
        '
        'ThroughputTextBox
        '
        Me.ThroughputTextBox.Location = New System.Drawing.Point(166, 63)
        Me.ThroughputTextBox.Name = "ThroughputTextBox"
        Me.ThroughputTextBox.Size = New System.Drawing.Size(48, 20)
        Me.ThroughputTextBox.TabIndex = 50
        Me.ThroughputTextBox.Text = "0"
        Me.ThroughputTextBox.Location = New System.Drawing.Point(166, 63)
        Me.ThroughputTextBox.Name = "ThroughputTextBox"
        Me.ThroughputTextBox.Size = New System.Drawing.Size(48, 20)
        Me.ThroughputTextBox.TabIndex = 50
        Me.ThroughputTextBox.Text = "0"
        '
        'GammaTextBox
        '
        Me.GammaTextBox.Location = New System.Drawing.Point(464, 60)
        Me.GammaTextBox.Name = "GammaTextBox"
        Me.GammaTextBox.Size = New System.Drawing.Size(32, 20)
        Me.GammaTextBox.TabIndex = 49
        Me.GammaTextBox.Text = "0"
        '
        'ThroughputLabel
        '
        Me.ThroughputLabel.Location = New System.Drawing.Point(101, 63)
        Me.ThroughputLabel.Name = "ThroughputLabel"
        Me.ThroughputLabel.Size = New System.Drawing.Size(67, 17)
        Me.ThroughputLabel.TabIndex = 48
        Me.ThroughputLabel.Text = "Throughput"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(416, 63)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(48, 16)
        Me.Label14.TabIndex = 48
        Me.Label14.Text = "Gamma:"
        '
        'BlueGainTextBox
        '
        Me.BlueGainTextBox.Location = New System.Drawing.Point(664, 8)
        Me.BlueGainTextBox.Name = "BlueGainTextBox"
        Me.BlueGainTextBox.Size = New System.Drawing.Size(32, 20)
        Me.BlueGainTextBox.TabIndex = 47
        Me.BlueGainTextBox.Text = "0"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(606, 12)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(96, 16)
        Me.Label13.TabIndex = 46
        Me.Label13.Text = "BlueGain:"
        '
        'GreenGainTextBox
        '
        Me.GreenGainTextBox.Location = New System.Drawing.Point(568, 8)
        Me.GreenGainTextBox.Name = "GreenGainTextBox"
        Me.GreenGainTextBox.Size = New System.Drawing.Size(32, 20)
        Me.GreenGainTextBox.TabIndex = 45
        Me.GreenGainTextBox.Text = "0"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(501, 11)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(96, 16)
        Me.Label12.TabIndex = 44
        Me.Label12.Text = "GreenGain:"
        '
        'RedGainTextBox
        '
        Me.RedGainTextBox.Location = New System.Drawing.Point(464, 8)
        Me.RedGainTextBox.Name = "RedGainTextBox"
        Me.RedGainTextBox.Size = New System.Drawing.Size(32, 20)
        Me.RedGainTextBox.TabIndex = 43
        Me.RedGainTextBox.Text = "0"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(406, 12)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(96, 16)
        Me.Label11.TabIndex = 42
        Me.Label11.Text = "RedGain:"
        '
        'MasterGainTextBox
        '
        Me.MasterGainTextBox.Location = New System.Drawing.Point(368, 8)
        Me.MasterGainTextBox.Name = "MasterGainTextBox"
        Me.MasterGainTextBox.Size = New System.Drawing.Size(32, 20)
        Me.MasterGainTextBox.TabIndex = 41
        Me.MasterGainTextBox.Text = "0"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(304, 12)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(96, 16)
        Me.Label10.TabIndex = 40
        Me.Label10.Text = "MasterGain:"
        '
        'OffsetTextBox
        '
        Me.OffsetTextBox.Location = New System.Drawing.Point(568, 60)
        Me.OffsetTextBox.Name = "OffsetTextBox"
        Me.OffsetTextBox.Size = New System.Drawing.Size(32, 20)
        Me.OffsetTextBox.TabIndex = 39
        Me.OffsetTextBox.Text = "0"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(522, 63)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(40, 16)
        Me.Label9.TabIndex = 38
        Me.Label9.Text = "Offset:"
        '
        'GBCheckBox
        '
        Me.GBCheckBox.Location = New System.Drawing.Point(224, 7)
        Me.GBCheckBox.Name = "GBCheckBox"
        Me.GBCheckBox.Size = New System.Drawing.Size(80, 24)
        Me.GBCheckBox.TabIndex = 37
        Me.GBCheckBox.Text = "GainBoost"
        '
        'PixelclockTextBox
        '
        Me.PixelclockTextBox.Location = New System.Drawing.Point(168, 42)
        Me.PixelclockTextBox.Name = "PixelclockTextBox"
        Me.PixelclockTextBox.Size = New System.Drawing.Size(46, 20)
        Me.PixelclockTextBox.TabIndex = 36
        Me.PixelclockTextBox.Text = "20"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(82, 42)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(94, 20)
        Me.Label8.TabIndex = 35
        Me.Label8.Text = "Pixelclock MHz:"
        '
        'CamPropertiesSetButton
        '
        Me.CamPropertiesSetButton.Location = New System.Drawing.Point(768, 16)
        Me.CamPropertiesSetButton.Name = "CamPropertiesSetButton"
        Me.CamPropertiesSetButton.Size = New System.Drawing.Size(64, 64)
        Me.CamPropertiesSetButton.TabIndex = 34
        Me.CamPropertiesSetButton.Text = "Cam Properties Set"
        '
        'ExposureTextBox
        '
        Me.ExposureTextBox.Location = New System.Drawing.Point(166, 19)
        Me.ExposureTextBox.Name = "ExposureTextBox"
        Me.ExposureTextBox.Size = New System.Drawing.Size(48, 20)
        Me.ExposureTextBox.TabIndex = 33
        Me.ExposureTextBox.Text = "33000"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(88, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 22)
        Me.Label7.TabIndex = 32
        Me.Label7.Text = "Exposure (uS):"
        '
        'IDSuEyeCamInfoButton
        '
        Me.IDSuEyeCamInfoButton.Location = New System.Drawing.Point(8, 16)
        Me.IDSuEyeCamInfoButton.Name = "IDSuEyeCamInfoButton"
        Me.IDSuEyeCamInfoButton.Size = New System.Drawing.Size(64, 64)
        Me.IDSuEyeCamInfoButton.TabIndex = 0
        Me.IDSuEyeCamInfoButton.Text = "Cam Properties Get"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.uEyeSetAOIButton)
        Me.GroupBox1.Controls.Add(Me.uEyeAOIBotRightYTextBox)
        Me.GroupBox1.Controls.Add(Me.uEyeAOIBotRightXTextBox)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.uEyeAOITopLeftYTextBox)
        Me.GroupBox1.Controls.Add(Me.uEyeAOITopLeftXTextBox)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.uEyeEnableAOICheckBox)
        Me.GroupBox1.Controls.Add(Me.GetAOICapabilityButton)
        Me.GroupBox1.Controls.Add(Me.ListAllResolutionsButton)
        Me.GroupBox1.Controls.Add(Me.SetResolutionButton)
        Me.GroupBox1.Controls.Add(Me.CameraResolutionTextBox)
        Me.GroupBox1.Controls.Add(Me.GetResolutionsButton)
        Me.GroupBox1.Location = New System.Drawing.Point(672, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(176, 184)
        Me.GroupBox1.TabIndex = 32
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "IDS AOI/Multires Tests"
        '
        'uEyeSetAOIButton
        '
        Me.uEyeSetAOIButton.Location = New System.Drawing.Point(8, 152)
        Me.uEyeSetAOIButton.Name = "uEyeSetAOIButton"
        Me.uEyeSetAOIButton.Size = New System.Drawing.Size(56, 24)
        Me.uEyeSetAOIButton.TabIndex = 46
        Me.uEyeSetAOIButton.Text = "Set AOI"
        '
        'uEyeAOIBotRightYTextBox
        '
        Me.uEyeAOIBotRightYTextBox.Location = New System.Drawing.Point(134, 136)
        Me.uEyeAOIBotRightYTextBox.Name = "uEyeAOIBotRightYTextBox"
        Me.uEyeAOIBotRightYTextBox.Size = New System.Drawing.Size(34, 20)
        Me.uEyeAOIBotRightYTextBox.TabIndex = 45
        Me.uEyeAOIBotRightYTextBox.Text = "480"
        Me.uEyeAOIBotRightYTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'uEyeAOIBotRightXTextBox
        '
        Me.uEyeAOIBotRightXTextBox.Location = New System.Drawing.Point(101, 136)
        Me.uEyeAOIBotRightXTextBox.Name = "uEyeAOIBotRightXTextBox"
        Me.uEyeAOIBotRightXTextBox.Size = New System.Drawing.Size(35, 20)
        Me.uEyeAOIBotRightXTextBox.TabIndex = 44
        Me.uEyeAOIBotRightXTextBox.Text = "640"
        Me.uEyeAOIBotRightXTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(57, 136)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(49, 16)
        Me.Label16.TabIndex = 43
        Me.Label16.Text = "BotRight:"
        '
        'uEyeAOITopLeftYTextBox
        '
        Me.uEyeAOITopLeftYTextBox.Location = New System.Drawing.Point(134, 112)
        Me.uEyeAOITopLeftYTextBox.Name = "uEyeAOITopLeftYTextBox"
        Me.uEyeAOITopLeftYTextBox.Size = New System.Drawing.Size(34, 20)
        Me.uEyeAOITopLeftYTextBox.TabIndex = 42
        Me.uEyeAOITopLeftYTextBox.Text = "0"
        Me.uEyeAOITopLeftYTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'uEyeAOITopLeftXTextBox
        '
        Me.uEyeAOITopLeftXTextBox.Location = New System.Drawing.Point(101, 112)
        Me.uEyeAOITopLeftXTextBox.Name = "uEyeAOITopLeftXTextBox"
        Me.uEyeAOITopLeftXTextBox.Size = New System.Drawing.Size(35, 20)
        Me.uEyeAOITopLeftXTextBox.TabIndex = 41
        Me.uEyeAOITopLeftXTextBox.Text = "0"
        Me.uEyeAOITopLeftXTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(60, 112)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(44, 20)
        Me.Label15.TabIndex = 40
        Me.Label15.Text = "TopLeft:"
        '
        'uEyeEnableAOICheckBox
        '
        Me.uEyeEnableAOICheckBox.Location = New System.Drawing.Point(8, 112)
        Me.uEyeEnableAOICheckBox.Name = "uEyeEnableAOICheckBox"
        Me.uEyeEnableAOICheckBox.Size = New System.Drawing.Size(64, 32)
        Me.uEyeEnableAOICheckBox.TabIndex = 39
        Me.uEyeEnableAOICheckBox.Text = "Enable AOI"
        '
        'GetAOICapabilityButton
        '
        Me.GetAOICapabilityButton.Location = New System.Drawing.Point(8, 80)
        Me.GetAOICapabilityButton.Name = "GetAOICapabilityButton"
        Me.GetAOICapabilityButton.Size = New System.Drawing.Size(160, 32)
        Me.GetAOICapabilityButton.TabIndex = 4
        Me.GetAOICapabilityButton.Text = "Get AOI Capability"
        '
        'ListAllResolutionsButton
        '
        Me.ListAllResolutionsButton.Location = New System.Drawing.Point(8, 16)
        Me.ListAllResolutionsButton.Name = "ListAllResolutionsButton"
        Me.ListAllResolutionsButton.Size = New System.Drawing.Size(160, 32)
        Me.ListAllResolutionsButton.TabIndex = 3
        Me.ListAllResolutionsButton.Text = "List All Resolutions"
        '
        'SetResolutionButton
        '
        Me.SetResolutionButton.Location = New System.Drawing.Point(112, 48)
        Me.SetResolutionButton.Name = "SetResolutionButton"
        Me.SetResolutionButton.Size = New System.Drawing.Size(56, 32)
        Me.SetResolutionButton.TabIndex = 2
        Me.SetResolutionButton.Text = "Set Res"
        '
        'CameraResolutionTextBox
        '
        Me.CameraResolutionTextBox.Location = New System.Drawing.Point(72, 56)
        Me.CameraResolutionTextBox.Name = "CameraResolutionTextBox"
        Me.CameraResolutionTextBox.Size = New System.Drawing.Size(32, 20)
        Me.CameraResolutionTextBox.TabIndex = 1
        Me.CameraResolutionTextBox.Text = "0"
        '
        'GetResolutionsButton
        '
        Me.GetResolutionsButton.Location = New System.Drawing.Point(8, 48)
        Me.GetResolutionsButton.Name = "GetResolutionsButton"
        Me.GetResolutionsButton.Size = New System.Drawing.Size(56, 32)
        Me.GetResolutionsButton.TabIndex = 0
        Me.GetResolutionsButton.Text = "Get Res"
        '
        'txtBrightness
        '
        Me.txtBrightness.Location = New System.Drawing.Point(368, 34)
        Me.txtBrightness.Name = "txtBrightness"
        Me.txtBrightness.Size = New System.Drawing.Size(32, 20)
        Me.txtBrightness.TabIndex = 39
        Me.txtBrightness.Text = "0"
        '
        'lblBrightness
        '
        Me.lblBrightness.Location = New System.Drawing.Point(307, 37)
        Me.lblBrightness.Name = "lblBrightness"
        Me.lblBrightness.Size = New System.Drawing.Size(61, 20)
        Me.lblBrightness.TabIndex = 38
        Me.lblBrightness.Text = "Brightness:"
        '
        'txtContrast
        '
        Me.txtContrast.Location = New System.Drawing.Point(464, 34)
        Me.txtContrast.Name = "txtContrast"
        Me.txtContrast.Size = New System.Drawing.Size(32, 20)
        Me.txtContrast.TabIndex = 39
        Me.txtContrast.Text = "0"
        '
        'lblContrast
        '
        Me.lblContrast.Location = New System.Drawing.Point(406, 37)
        Me.lblContrast.Name = "lblContrast"
        Me.lblContrast.Size = New System.Drawing.Size(56, 20)
        Me.lblContrast.TabIndex = 38
        Me.lblContrast.Text = "Contrast:"
        Me.lblContrast.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtHue
        '
        Me.txtHue.Location = New System.Drawing.Point(568, 34)
        Me.txtHue.Name = "txtHue"
        Me.txtHue.Size = New System.Drawing.Size(32, 20)
        Me.txtHue.TabIndex = 39
        Me.txtHue.Text = "0"
        '
        'lblHue
        '
        Me.lblHue.Location = New System.Drawing.Point(506, 37)
        Me.lblHue.Name = "lblHue"
        Me.lblHue.Size = New System.Drawing.Size(56, 20)
        Me.lblHue.TabIndex = 38
        Me.lblHue.Text = "Hue:"
        Me.lblHue.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtSaturation
        '
        Me.txtSaturation.Location = New System.Drawing.Point(664, 34)
        Me.txtSaturation.Name = "txtSaturation"
        Me.txtSaturation.Size = New System.Drawing.Size(32, 20)
        Me.txtSaturation.TabIndex = 39
        Me.txtSaturation.Text = "0"
        '
        'lblSaturation
        '
        Me.lblSaturation.Location = New System.Drawing.Point(606, 37)
        Me.lblSaturation.Name = "lblSaturation"
        Me.lblSaturation.Size = New System.Drawing.Size(56, 20)
        Me.lblSaturation.TabIndex = 38
        Me.lblSaturation.Text = "Saturation:"
        Me.lblSaturation.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtSharpness
        '
        Me.txtSharpness.Location = New System.Drawing.Point(368, 59)
        Me.txtSharpness.Name = "txtSharpness"
        Me.txtSharpness.Size = New System.Drawing.Size(32, 20)
        Me.txtSharpness.TabIndex = 39
        Me.txtSharpness.Text = "0"
        '
        'lblSharpness
        '
        Me.lblSharpness.Location = New System.Drawing.Point(307, 60)
        Me.lblSharpness.Name = "lblSharpness"
        Me.lblSharpness.Size = New System.Drawing.Size(61, 20)
        Me.lblSharpness.TabIndex = 38
        Me.lblSharpness.Text = "Sharpness"
        '
        'txtWhiteBal
        '
        Me.txtWhiteBal.Location = New System.Drawing.Point(664, 59)
        Me.txtWhiteBal.Name = "txtWhiteBal"
        Me.txtWhiteBal.Size = New System.Drawing.Size(32, 20)
        Me.txtWhiteBal.TabIndex = 39
        Me.txtWhiteBal.Text = "0"
        '
        'lblWhiteBal
        '
        Me.lblWhiteBal.Location = New System.Drawing.Point(606, 62)
        Me.lblWhiteBal.Name = "lblWhiteBal"
        Me.lblWhiteBal.Size = New System.Drawing.Size(56, 20)
        Me.lblWhiteBal.TabIndex = 38
        Me.lblWhiteBal.Text = "White Bal:"
        Me.lblWhiteBal.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chkColorEnable
        '
        Me.chkColorEnable.Location = New System.Drawing.Point(224, 32)
        Me.chkColorEnable.Name = "chkColorEnable"
        Me.chkColorEnable.Size = New System.Drawing.Size(88, 24)
        Me.chkColorEnable.TabIndex = 37
        Me.chkColorEnable.Text = "ColorEnable"
        Me.chkColorEnable.UseMnemonic = False
        '
        'txtTestArg
        '
        Me.txtTestArg.Location = New System.Drawing.Point(336, 11)
        Me.txtTestArg.Name = "txtTestArg"
        Me.txtTestArg.Size = New System.Drawing.Size(73, 20)
        Me.txtTestArg.TabIndex = 33
        Me.txtTestArg.Text = "Test Arg"
        '
        'CameraTestForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(864, 677)
        Me.Controls.Add(Me.txtTestArg)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GainBoostCheckBox)
        Me.Controls.Add(Me.AOITestsGroupBox)
        Me.Controls.Add(Me.DSBrightness)
        Me.Controls.Add(Me.TimeIt)
        Me.Controls.Add(Me.TiltTest)
        Me.Controls.Add(Me.DisplayBlueImage)
        Me.Controls.Add(Me.DisplayGreenImage)
        Me.Controls.Add(Me.DisplayRedImage)
        Me.Controls.Add(Me.TempTest2)
        Me.Controls.Add(Me.TempTest)
        Me.Controls.Add(Me.BinningY)
        Me.Controls.Add(Me.BinningX)
        Me.Controls.Add(Me.AttachCam)
        Me.Controls.Add(Me.DetachCam)
        Me.Controls.Add(Me.ToggleDisplay)
        Me.Controls.Add(Me.Live4Cam)
        Me.Controls.Add(Me.Triggered)
        Me.Controls.Add(Me.CamNum)
        Me.Controls.Add(Me.CamNumber)
        Me.Controls.Add(Me.EraseGraphics)
        Me.Controls.Add(Me.LiveVideo)
        Me.Controls.Add(Me.Acquire)
        Me.Controls.Add(Me.VisionPicture)
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Text = "VbExample"
        CType(Me.VisionPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CamNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AOITestsGroupBox.ResumeLayout(False)
        Me.AOITestsGroupBox.PerformLayout()
        Me.GainBoostCheckBox.ResumeLayout(False)
        Me.GainBoostCheckBox.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
