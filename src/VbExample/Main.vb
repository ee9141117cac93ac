' Runs the camera test form inside a loop, so that an exception escaping its message loop lets the
' user retry with a new form or quit.
Imports System.Drawing.Printing

Module Main
    '<summary>
    '  The main entry point for the application.
    '</summary>
    <STAThread()>
    Public Sub Main()
        Console.WriteLine("VbExample Main started...")

        While True
            Try
                Application.Run(New CameraTestForm())
            Catch e As Exception
                Console.WriteLine("VbExample Unexpected Error" & e.ToString())
                Dim result As DialogResult = MessageBox.Show(e.ToString(),"VbExample Unexpected Error", MessageBoxButtons.RetryCancel, MessageBoxIcon.Stop)

                If result = System.Windows.Forms.DialogResult.Retry Then
                    Continue While
                Else
                    Exit While
                End If
            End Try
            ' Reached only when the form closes without an exception, so a normal close ends the
            ' program instead of restarting.
            Exit While
        End While
    End Sub

End Module
