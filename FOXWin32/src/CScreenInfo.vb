''' <summary>The working area (screen without task bars) of the screen that shows a window.</summary>
Public Class CScreenInfo
    Implements IDisposable

    Public Property Diag As FOXDiag.CDiag
    Public ReadOnly Property WorkAreaWidth As Integer
    Public ReadOnly Property WorkAreaHeight As Integer

    ''' <summary>Reads the working area of the screen that holds the window (the primary screen for no window).</summary>
    Public Sub SetupScreenInfo(ByVal hWnd As IntPtr)
        Dim objScreen As Screen = If(hWnd = IntPtr.Zero, Screen.PrimaryScreen, Screen.FromHandle(hWnd))
        _WorkAreaWidth = objScreen.WorkingArea.Width
        _WorkAreaHeight = objScreen.WorkingArea.Height
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Diag = Nothing
    End Sub

End Class
