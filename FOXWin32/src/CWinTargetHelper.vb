''' <summary>Helper for finding target windows by their class names.</summary>
Public Class CWinTargetHelper

    Public Property Diag As FOXDiag.CDiag

    ''' <summary>
    ''' The stable part of a window class name: the text is trimmed, and the run-specific tail of a
    ''' WinForms class ("WindowsForms10.Window.8.app.0.2bf8098_r11_ad1" gives
    ''' "WindowsForms10.Window.8.app") or an MFC class ("Afx:00400000:8:..." gives "Afx") is dropped.
    ''' </summary>
    Public Sub NormalizeClassName(ByVal strClassName As String, ByRef strNormalized As String)
        strNormalized = If(strClassName, "").Trim()
        Dim intApp As Integer = strNormalized.IndexOf(".app.", StringComparison.OrdinalIgnoreCase)
        If strNormalized.StartsWith("WindowsForms", StringComparison.OrdinalIgnoreCase) AndAlso intApp > 0 Then
            strNormalized = strNormalized.Substring(0, intApp + 4)
        ElseIf strNormalized.StartsWith("Afx:", StringComparison.OrdinalIgnoreCase) Then
            strNormalized = "Afx"
        End If
    End Sub

End Class
