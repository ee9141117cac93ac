''' <summary>
''' Measures wall-clock time between calls: each Seconds() gives the seconds since the previous call.
''' </summary>
Public Class ElapsedTime
    Private Shared ReadOnly Clock As Stopwatch = Stopwatch.StartNew()
    Private Shared LastSeconds As Double = 0

    ''' <summary>
    ''' The seconds since the previous call (since the program started, for the first call).
    ''' </summary>
    Public Shared Function Seconds() As Double
        SyncLock Clock
            Dim now As Double = Clock.Elapsed.TotalSeconds
            Dim result As Double = now - LastSeconds
            LastSeconds = now
            Return result
        End SyncLock
    End Function
End Class
