' Changes the display resolution on one of three targets: all monitors, the monitor holding the
' application window, or one monitor chosen by number. Width and height come from the action after
' token translation. Monitor enumeration and the change itself are handed to the Win32 helper.
' Each failure sets strErrDesc, from a localized engine message or the runtime description, and
' reaches Function_Exit. Function_Exit is the single place that records the action error, only
' when blnSet is False, and it returns blnSet. A successful change waits three seconds before
' returning True.
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXProject
Imports FOXEnum
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports FOXTimer
Imports FOXTokens
Imports FOXWin32
Imports FOXLanguage
Imports FOXCore

Partial Public Class CTarget_NoTarget
    Implements IDisposable

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the Set Resolution Action
    ''' </summary>
    ''' <returns>TRUE/FALSE indicates the success of the routine</returns>
    ''' --------------------------------------------------------------------------------
    Public Function Execute_SetResolution(ByRef objAction As CAction) As Boolean

        Dim blnSet As Boolean = False
        Dim strErrDesc As String = String.Empty
        Dim monSelect As genmMonitorSelection
        Dim strActiveMonitor As String = String.Empty
        Dim intWidth As Integer = 0
        Dim intHeight As Integer = 0
        Dim strWidth As String = String.Empty
        Dim strHeight As String = String.Empty
        Dim aryMonitors As List(Of String)
        Dim strExactMonitorVal As String = String.Empty
        Dim strExactMonitorName As String = String.Empty
        Dim strMonString As String = String.Empty
        Dim objTimer As CHighPerformanceTimer
        Dim objScreen As System.Windows.Forms.Screen
        Dim blnExactMonitorFound As Boolean = False

        ' The handler traces the error and resumes at Function_Exit, so a failing line fails the
        ' action with the error description.
        On Error GoTo ErrorHandler
        aryMonitors = New List(Of String)
        objTimer = New CHighPerformanceTimer

        ' MONITORVALUE picks the branch below; any value other than All or Active is treated as an
        ' exact monitor number.
        monSelect = CType(objAction.ExtProp.Value("MONITORVALUE"), genmMonitorSelection)

        strWidth = mobjEngine_Tokens.TranslateEntireString(objAction.ExtProp.Value("WIDTH").ToString(), False, False)
        ' IsNumeric accepts values that CInt then rounds, so "1024.6" becomes 1025. The ~#1
        ' placeholder in the localized text is replaced by the rejected value.
        If Not IsNumeric(strWidth) Then
            strErrDesc = mobjLanguage.Lang("ACTIONFORM_SETRESOLUTION_INVALIDWIDTHEXEC", genmLanguage.genmLanguageEngine).Replace("~#1", strWidth)
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, strErrDesc, 0, 0, True, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
            GoTo Function_Exit
        Else
            intWidth = CInt(strWidth)
        End If

        strHeight = mobjEngine_Tokens.TranslateEntireString(objAction.ExtProp.Value("HEIGHT").ToString(), False, False)
        If Not IsNumeric(strHeight) Then
            strErrDesc = mobjLanguage.Lang("ACTIONFORM_SETRESOLUTION_INVALIDHEIGHTEXEC", genmLanguage.genmLanguageEngine).Replace("~#1", strHeight)
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, strErrDesc, 0, 0, True, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
            GoTo Function_Exit
        Else
            intHeight = CInt(strHeight)
        End If

        'get active monitor
        objScreen = System.Windows.Forms.Screen.FromHandle(mobjSessionSettings.FTAppHandle)
        ' The device name of the screen holding the application window is found for every
        ' selection, but only the Active branch uses it.
        strActiveMonitor = objScreen.DeviceName

        Select Case monSelect
            Case genmMonitorSelection.genmMonitorSelectionAll  'ALL MONITORS
                aryMonitors = mobjWin32Helper.GetMonitors()
                ' Monitors are changed in order and the loop stops at the first failure, so
                ' monitors already changed keep the new resolution. With an empty monitor list
                ' nothing runs and control falls through to the success label.
                For Each strMonString In aryMonitors
                    blnSet = False

                    blnSet = mobjWin32Helper.SetResolution(strMonString, intWidth, intHeight)

                    If Not blnSet Then 'Fail
                        strErrDesc = mobjLanguage.Lang("ERRMSG_ACTION_SETRESOLUTION_FAILONONEORMORE", genmLanguage.genmLanguageEngine)
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, strErrDesc, 0, 0, True, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
                        GoTo Function_Exit
                    End If

                Next

            Case genmMonitorSelection.genmMonitorSelectionActive  'ACTIVE MONITOR

                blnSet = mobjWin32Helper.SetResolution(strActiveMonitor, intWidth, intHeight)

                If Not blnSet Then 'Fail
                    strErrDesc = mobjLanguage.Lang("ERRMSG_ACTION_SETRESOLUTION_FAILONACTIVEMONITOR", genmLanguage.genmLanguageEngine)
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, strErrDesc, 0, 0, True, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
                    GoTo Function_Exit
                Else
                    GoTo FunctionExitSuccess
                End If

            Case Else 'EXACT MONITOR

                strExactMonitorVal = mobjEngine_Tokens.TranslateEntireString(CStr(objAction.ExtProp.Value("EXACTMONITOR")), False, False)

                aryMonitors = mobjWin32Helper.GetMonitors()
                For Each strMonString In aryMonitors

                    ' Only the first run of digits in the monitor string is kept. A string such as
                    ' DISPLAY2 yields "2", which matches an exact value of "2" but not "02" or "
                    ' 2".
                    strExactMonitorName = Regex.Match(strMonString, "\d+").Value 'get the monitor number only to compare against exact monitor value

                    If strExactMonitorName = strExactMonitorVal Then

                        blnExactMonitorFound = True
                        blnSet = mobjWin32Helper.SetResolution(strMonString, intWidth, intHeight)

                        If Not blnSet Then 'Fail
                            strErrDesc = mobjLanguage.Lang("ERRMSG_ACTION_SETRESOLUTION_FAILONEXACTMONITOR", genmLanguage.genmLanguageEngine)
                            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, strErrDesc, 0, 0, True, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
                            GoTo Function_Exit
                        Else
                            ' The loop stops at the first matching monitor, so if two strings give
                            ' the same digits only the first is changed.
                            Exit For
                        End If

                    End If
                Next

                ' A match that failed has already left with its own message, so reaching here with
                ' the flag False means no monitor matched at all.
                If Not blnExactMonitorFound Then
                    strErrDesc = mobjLanguage.Lang("ERRMSG_ACTION_SETRESOLUTION_MISSINGMONITOR", genmLanguage.genmLanguageEngine).Replace("~#1", strExactMonitorVal)
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, strErrDesc, 0, 0, True, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
                    GoTo Function_Exit
                End If


        End Select

FunctionExitSuccess:
        ' Only success paths run this pause; every failure jumps to Function_Exit and skips it.
        objTimer.Pause(3000, 0)
        blnSet = True

Function_Exit:

        On Error Resume Next

        objTimer = Nothing
        objScreen = Nothing

        ' The client-type error carries whichever message was set last: a localized validation
        ' text, or the runtime description copied in by ErrorHandler.
        If Not blnSet Then mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeClient, MethodBase.GetCurrentMethod, strErrDesc, False)

        Return blnSet

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc2 As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc2, 0, genmTraceLineColor.genmTraceLineColorError, -1)
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc2)
        ' Copying the description lets Function_Exit record it as the action error, and clearing
        ' blnSet makes the function return False.
        strErrDesc = strErrDesc2
        blnSet = False
        Resume Function_Exit
    End Function

End Class
