' Minimizes all windows through the Windows Shell automation object, then waits one second before
' returning. No result or action error is reported to the caller.
Option Strict On
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXProject
Imports FOXEnum
Imports System.Reflection

Imports Shell32
Imports FOXTimer


Partial Public Class CTarget_NoTarget

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Shows the desktop.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Sub Execute_ShowDesktop(ByRef objAction As CAction)

        Dim objShell As Shell32.Shell = Nothing
        Dim objTimer As CHighPerformanceTimer = Nothing

        On Error GoTo ErrorHandler

        objShell = New Shell32.Shell
        objTimer = New CHighPerformanceTimer

        objShell.MinimizeAll()
        objTimer.Pause(1000, 0)

Function_Exit:
        On Error Resume Next
        objShell = Nothing
        objTimer = Nothing
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Errors are only printed, and Resume Next continues at the statement after the failing
        ' one.
        Resume Next
    End Sub

End Class
