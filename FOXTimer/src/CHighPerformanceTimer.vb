''' <summary>
''' Measures elapsed time with a Stopwatch, and pauses while the calling thread's window
''' messages go on being processed.
''' </summary>
Public Class CHighPerformanceTimer

    Private ReadOnly mobjStopwatch As New Stopwatch

    Public Sub StartTimer()
        mobjStopwatch.Restart()
    End Sub

    Public Sub StopTimer()
        mobjStopwatch.Stop()
    End Sub

    ''' <summary>
    ''' Milliseconds since StartTimer, up to StopTimer once stopped (0 before StartTimer).
    ''' blnStopTimer stops the timer at this reading. strError is left as given: no error can occur.
    ''' </summary>
    Public Function GetElapsedMillisecs(Optional ByVal blnStopTimer As Boolean = False, Optional ByRef strError As String = "") As Double
        If blnStopTimer Then mobjStopwatch.Stop()
        Return mobjStopwatch.Elapsed.TotalMilliseconds
    End Function

    ''' <summary>
    ''' Waits dblMillisecs without touching the timer's own reading. On a thread that made
    ''' controls the window messages are processed meanwhile (Mono reports no message loop in
    ''' Application.MessageLoop, so the thread's WinForms context tells it); between passes the
    ''' thread sleeps intSleepMillisecs (at least 1).
    ''' </summary>
    Public Sub Pause(ByVal dblMillisecs As Double, Optional ByVal intSleepMillisecs As Integer = 0)
        Dim objWait As Stopwatch = Stopwatch.StartNew()
        Do While objWait.Elapsed.TotalMilliseconds < dblMillisecs
            If TypeOf System.Threading.SynchronizationContext.Current Is WindowsFormsSynchronizationContext Then Application.DoEvents()
            System.Threading.Thread.Sleep(Math.Max(1, intSleepMillisecs))
        Loop
    End Sub

    Public Sub Pause_Seconds(ByVal dblSeconds As Double, Optional ByVal intSleepMillisecs As Integer = 0)
        Pause(dblSeconds * 1000, intSleepMillisecs)
    End Sub

End Class
