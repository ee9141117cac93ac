<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A CameraTestForm created as the program creates it, in the program's output folder, with what its jobs print.
''' </summary>
Friend Class FormRun
    Implements IDisposable

    Public ReadOnly Form As CameraTestForm
    Private ReadOnly Output As New IO.StringWriter()
    Private ReadOnly OldOut As IO.TextWriter

    Public Sub New()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        OldOut = Console.Out
        Console.SetOut(Output)
        Form = New CameraTestForm()
        ' Shown as Application.Run shows it: a button clicks only while its form is visible.
        Form.Show()
        Application.DoEvents()
    End Sub

    Public ReadOnly Property Printed As String
        Get
            Return Output.ToString()
        End Get
    End Property

    ''' <summary>The number the first match of a pattern's group 1 gives in what was printed.</summary>
    Public Function Number(pattern As String) As Double
        Dim found = Text.RegularExpressions.Regex.Match(Printed, pattern)
        Assert.True(found.Success, "not printed: " & pattern)
        Return Double.Parse(found.Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>One of the form's private fields (WithEvents fields live in their underscore field).</summary>
    Public Function Field(name As String) As Object
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim info = GetType(CameraTestForm).GetField(name, flags)
        If info Is Nothing Then info = GetType(CameraTestForm).GetField("_" & name, flags)
        Return info.GetValue(Form)
    End Function

    Public Function Image(name As String) As CamImage
        Return CType(Field(name), CamImage)
    End Function

    Public Function Info(name As String) As CamImage.CamImageInfo
        Dim result As New CamImage.CamImageInfo(Image(name).oCamImage)
        result.Inq()
        Return result
    End Function

    Public Function Environ() As VisionEnviron.EnvironInfo
        Dim result As New VisionEnviron.EnvironInfo(CameraTestForm.vsEnviron.oVisionEnv)
        result.Inq()
        Return result
    End Function

    ''' <summary>The picture as it is drawn on the screen.</summary>
    Public Function Picture() As Bitmap
        Dim box = CType(Field("VisionPicture"), Control)
        Dim bmp As New Bitmap(box.Width, box.Height)
        box.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        Return bmp
    End Function

    ''' <summary>A sum over a grid of an image's pixels, to tell frames apart.</summary>
    Public Shared Function Checksum(image As CamImage) As Integer
        Dim sum = 0
        For y = 0 To 1079 Step 8
            For x = 0 To 1919 Step 8
                sum += image.ReadPoint(x, y)
            Next
        Next
        Return sum
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Console.SetOut(OldOut)
    End Sub
End Class
