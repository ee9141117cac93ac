' Holds the state of a camera test form as field declarations only: image buffers and their type,
' acquisition hardware, measurement tools, live-video settings, elapsed timing and display
' handles. No methods appear here.
Imports System
Imports System.Threading.Thread

Imports ObmeRel

Imports SoftekBarcodeNet

Imports Pv

Partial Public Class CameraTestForm
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

#End Region

    '********************************************************************************
    ' Local variables
    '********************************************************************************
    Public Const PV_OK = 0

    Dim BufferType As CamImage.ImageBufType
    Dim AcqHardware As VisionEnviron.AcquireHardware
    ''' <summary>
    ''' Shared, so a single environment is held for every instance of the form and can be reached as
    ''' CameraTestForm.vsEnviron without an instance.
    ''' </summary>
    Public Shared vsEnviron As VisionEnviron
    Dim vsCamImage As CamImage
    Dim vsCamImageB As CamImage
    Dim vsCamImageLive As CamImage
    Dim vsCamImageAOI As CamImage
    Dim aoiImageWidth As Integer
    Dim aoiImageHeight As Integer
    Dim aoiCamResWidth As Integer
    Dim aoiCamResHeight As Integer
    ''' <summary>
    ''' Declared without bounds, so these three arrays stay Nothing until they are sized or
    ''' assigned, and indexing them before then throws.
    ''' </summary>
    Dim dGainRedLocal() As Double
    Dim dGainGreenLocal() As Double
    Dim dGainBlueLocal() As Double

    Dim tClearGrip As ClearGrip
    Dim tCountRotPixels As CountRotPixels
    Dim tEdgeLocator As EdgeLocator
    Dim tLineFitter As LineFitter
    Dim tLineFitterB As LineFitter
    Dim tArcFitter As ArcFitter
    Dim tFileIO As LoadStoreImage

    Dim Live4Video As Live4CamClass
    Dim yLiveVideo As Integer
    Dim yToggleDisplayInited As Integer
    Dim iToggleWhich As Integer
    Dim iNumCams As Integer
    Dim iCamIndex As Integer
    Dim yBinX As Integer
    Dim yBinY As Integer
    Dim Elapsed As ElapsedTime

    Dim iNumHandles As Integer
    ''' <summary>
    ''' A two-dimensional array with no bounds, so it is Nothing until it is sized with ReDim or
    ''' assigned.
    ''' </summary>
    Dim dDispHandles(,) As Double

    Private components As System.ComponentModel.IContainer

End Class
