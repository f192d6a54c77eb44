' Event-handling part of CTarget_NoTarget. It turns asynchronous ping completions into a pass/fail
' value in mvenmPingResult, with the error text kept in mstrPingErrMsg. It also forwards events
' from mobjBox and mobjScriptEngine, and it declares the delegate signatures for the class's
' events. Each handler follows the same pattern: trace only when mobjDiag exists and tracing is
' on, send faults to HandleError, log them through AddTraceErr and MyPrintErr, then Resume Next.
Option Strict Off
Option Explicit On

Imports System.Net.NetworkInformation
Imports System.Management.Automation
Imports System.Reflection
Imports FOXCore
Imports FOXCore.modCoreUtils
Imports FOXEnum.modEnumUtils
Imports FOXTimer
Imports FOXProject
Imports FOXProject.modProjectUtils
Imports FOXTargetTech
Imports FOXDiag
Imports FOXTarget.modTargetUtils
Imports FOXBrowser
Imports FOXTechBrowser
Imports FOXEnum
Imports FOXLanguage

Partial Public Class CTarget_NoTarget
    Implements IDisposable

    ''' <summary>
    ''' Matches the PingCompleted signature. It sorts a completed ping into three cases: an
    ''' exception gives Failure and stores the message, a reply with any non-Success status gives
    ''' Failure, and only IPStatus.Success gives Success. mstrPingErrMsg is written only in the
    ''' exception case, so in the other cases it keeps whatever value it held before.
    ''' </summary>
    Private Sub HandlePingResult(ByVal sender As Object, ByVal e As System.Net.NetworkInformation.PingCompletedEventArgs)

        On Error GoTo HandleError

        ' Trace depth 1 is used throughout this method, while the relay handlers below pass 0.
        If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 1, genmTraceLineColor.Black, -1)

        ' If UserState is Nothing, ToString raises. HandleError logs the fault and Resume Next
        ' continues at the If below, so the result is still classified.
        If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping result received: " & e.UserState.ToString(), 1, 0, False, genmTraceLineColor.Black, True, False, -1)

        ' Error is tested before Reply is read, so the status branches only run for pings that
        ' finished without an exception.
        If e.Error IsNot Nothing Then

            'had an issue

            mstrPingErrMsg = e.Error.Message

            If (Not mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping ERRORED.", 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping error: " & mstrPingErrMsg, 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                    ' The inner exception often holds the underlying socket or host-resolution
                    ' detail that the outer message wraps.
                    If e.Error.InnerException IsNot Nothing Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping error (more): " & e.Error.InnerException.Message, 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                    End If
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Setting mvenmPingResult = genmPingResult.Failure", 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                End If
            End If

            ' Assigned after the tracing, so the last trace line announces the value about to be
            ' set.
            mvenmPingResult = genmPingResult.Failure
        Else

            ' Timeouts and unreachable destinations arrive as replies with a non-Success status
            ' rather than as exceptions, so they reach this branch and also count as Failure.
            If e.Reply.Status <> IPStatus.Success Then

                If (Not mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping returned UNSUCCESSFUL.", 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping status: " & e.Reply.Status.ToString(), 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping round trip time: " & e.Reply.RoundtripTime.ToString() & "ms", 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping response buffer length: " & e.Reply.Buffer.Length.ToString, 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Setting mvenmPingResult = genmPingResult.Failure", 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                    End If
                End If

                mvenmPingResult = genmPingResult.Failure

            Else

                If (Not mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping SUCCESSFUL!", 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping status: " & e.Reply.Status.ToString(), 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping round trip time: " & e.Reply.RoundtripTime.ToString() & "ms", 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Ping response buffer length: " & e.Reply.Buffer.Length.ToString, 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Setting mvenmPingResult = genmPingResult.Success", 1, 0, False, genmTraceLineColor.Black, True, False, -1)
                    End If
                End If

                mvenmPingResult = genmPingResult.Success

            End If

        End If

        ' Switching to Resume Next here means a fault in the exit trace is ignored instead of
        ' jumping back into HandleError.
        On Error Resume Next

        If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 1, genmTraceLineColor.Black, -1)

        Exit Sub
' Err.Number and Err.Description are copied first because the later calls could reset Err. Resume
' Next then carries on after the failing statement. For example, if a trace call in the error
' branch faults, mvenmPingResult is still set to Failure.
HandleError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 1, genmTraceLineColor.Red, -1)
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Event signatures raised by this class. ByRef parameters let a handler pass values back to
    ''' the raiser; ShowPromptEventHandler, for instance, returns strValue, Response and blnSuccess.
    ''' </summary>
    Public Delegate Sub DisplayReportEventHandler(ByVal venmReportType As genmReportType, ByVal blnPrintThenClose As Boolean, ByVal strSavePath As String)
    Public Delegate Sub RequestDisplayMsgBoxEventHandler(ByVal strMessage As String, ByVal venmMessageStyle As MsgBoxStyle, ByVal strTitle As String)
    Public Delegate Sub ShowPromptEventHandler(ByRef objAction As CAction, ByRef strValue As String, ByRef Response As genmMsgBoxResult, ByRef blnSuccess As Boolean)
    Public Delegate Sub ShowPromptCredentialEventHandler(ByRef objAction As CAction, ByRef strCredential As String, ByRef strUsername As String, ByRef strPassword As String, ByRef Response As genmMsgBoxResult, ByRef blnSuccess As Boolean)
    Public Delegate Sub UpdateRecordsReadyEventHandler(ByVal intTotalRecords As Integer, ByVal intCurrentRecord As Integer)

    ''' <summary>
    ''' Re-raises mobjBox's BringTinyFormToFront as this class's own event, so listeners attached to
    ''' the target receive it without subscribing to mobjBox.
    ''' </summary>
    Private Sub mobjBox_ShowTiny() Handles mobjBox.BringTinyFormToFront

        On Error GoTo HandleError

        RaiseEvent BringTinyFormToFront()

        On Error Resume Next

        Exit Sub

HandleError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Forwards each status string from the script engine to mobjRunSettings. If mobjRunSettings is
    ''' Nothing, the call faults and is only logged, and the status is dropped.
    ''' </summary>
    Private Sub mobjScriptEngine_UpdateExecutionStatusEvent(ByVal strStatus As String) Handles mobjScriptEngine.UpdateExecutionStatusEvent

        On Error GoTo HandleError

        mobjRunSettings.UpdateExecutionStatus(strStatus)

        On Error Resume Next

        Exit Sub

HandleError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Parameterless signature for the BringTinyFormToFront event raised in mobjShowTiny above.
    ''' </summary>
    Public Delegate Sub BringTinyFormToFrontEventHandler()
    Public Delegate Sub ChangeSpeedEventHandler(ByVal strNewSpeed As String)

    Public Delegate Sub SendDDECommandEventHandler(ByVal strCommand As String, ByVal strChannel As String)

    ''' <summary>
    ''' Message, title and response are ByRef so a handler can change them and return the button
    ''' chosen; btnDefault is input only.
    ''' </summary>
    Public Delegate Sub FTQueryEventHandler(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, ByVal btnDefault As genmMsgBoxResult)

    ''' <summary>
    ''' The two flags tell the handler whether to prompt about unsaved changes or to save
    ''' automatically before ending the session.
    ''' </summary>
    Public Delegate Sub TerminateSessionEventHandler(ByVal blnPromptForDirtySave As Boolean, ByVal blnAutoSave As Boolean)
    ''' <summary>
    ''' The handler reports its outcome through the ByRef blnReturnValue.
    ''' </summary>
    Public Delegate Sub WaitForBrowsersAfterLaunchEventEventHandler(ByVal strExePath As String, ByRef blnReturnValue As Boolean)
    Public Delegate Sub WinLogEventHandler(ByVal strMsg As String, ByVal intAPIRetCode As Integer, ByVal strCallerName As String)
    Public Delegate Sub WinLogSimpleEntryEventHandler(ByVal strMsg As String, ByVal intNumOfBlankLines As Integer)

End Class
