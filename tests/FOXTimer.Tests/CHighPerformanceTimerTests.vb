Imports FOXTimer

Public Class CHighPerformanceTimerTests

    <Fact>
    Public Sub MeasuresThePauseAndStopsCounting()
        Dim objTimer As New CHighPerformanceTimer
        objTimer.StartTimer()
        ' The 60 ms pause falls inside the timed span, so the reading is at least 60. The upper
        ' bound of 2000 leaves room for slow machines.
        objTimer.Pause(60, 0)
        objTimer.StopTimer()

        Dim dblElapsed As Double = objTimer.GetElapsedMillisecs(False, "")
        Assert.InRange(dblElapsed, 60, 2000)
        ' After StopTimer, a further pause leaves the elapsed reading unchanged.
        objTimer.Pause(30)
        Assert.Equal(dblElapsed, objTimer.GetElapsedMillisecs())
    End Sub

End Class
