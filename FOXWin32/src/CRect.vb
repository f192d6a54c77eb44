''' <summary>A rectangle in screen pixels (a window's position), as the Win32 RECT.</summary>
Public Class CRect
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
End Class
