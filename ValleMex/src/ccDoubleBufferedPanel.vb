''' <summary>
''' A Panel that paints double-buffered, so dragging it does not flicker.
''' </summary>
Public Class ccDoubleBufferedPanel
    Inherits Panel

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub
End Class
