''' <summary>
''' The name 010's CDataImportDBServices writes (New CTimer, then Pause).
''' </summary>
Public Class CTimer
    Inherits CHighPerformanceTimer
End Class
