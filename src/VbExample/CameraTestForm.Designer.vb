Partial Class CameraTestForm
    Inherits System.Windows.Forms.Form

End Class
