' Waits, as one script action, until pinging a host gives the wanted result: a reply when waiting
' for the interface to come up, or a failure when waiting for it to go down. Execute_WaitForPing
' reads the host, the per-ping timeout, the wait direction and the overall timing from the
' action's extended properties. It then repeatedly sends an asynchronous ping and polls the
' class-level mvenmPingResult, which is reset before each send and changed only outside the
' polling loop, by the PingCompleted handler or by ErrHandler. Between attempts it pauses, shows a
' countdown or elapsed time as the run status, and honours Break and Pause. Every exit path runs
' the shared cleanup at ExitFunctionNow.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports FOXEnum

Partial Public Class CTarget_NoTarget

    Implements IDisposable


    ''' <summary>
    ''' Returns True only when the awaited outcome was seen: a successful reply, a failed reply, or
    ''' a local ping timeout while waiting for failure. Break, Pause, running out of action time and
    ''' errors all return False.
    ''' </summary>
    Public Function Execute_WaitForPing(ByRef objAction As FOXProject.CAction) As Boolean

        Dim mstrHost As String = String.Empty
        Dim mstrTimeoutText As String = String.Empty
        Dim mintTimeout As Integer = 0
        Dim mdblActionTimeout_Milliseconds As Double = 0
        Dim mvenmTimeoutUnits As genmWaitForPingTimeoutUnits = 0
        Dim mvenmWaitFor As genmWaitForPingWaitFor = 0

        Dim mstrErrMsg As String = String.Empty
        Dim mobjTimer_Main As FOXTimer.CHighPerformanceTimer = Nothing

        ' Payload sent with every ping request.
        Dim mvarBuffer As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24, 25, 26, 27, 28, 29, 30, 31, 32}
        Dim mobjTimer_Ping As FOXTimer.CHighPerformanceTimer = Nothing

        Dim mobjPing As System.Net.NetworkInformation.Ping = Nothing
        Dim mstrBytes As String = String.Empty
        Dim mstrTime As String = String.Empty
        Dim mstrTTL As String = String.Empty

        ' Tracks whether PingCompleted is attached, so the cleanup at ExitFunctionNow detaches it
        ' at most once, whichever path got there.
        Dim mblnPingCompletedHandlerConnected As Boolean = False
        Dim mblnError As Boolean = False

        ' True means the wait ends on a successful ping; False means it ends on a failed one.
        Dim mblnWaitForPingResult As Boolean = True

        Dim mdblElapsedTime_Milliseconds As Double = 0
        Dim mobjActionTimeoutTimer As FOXTimer.CHighPerformanceTimer = Nothing
        Dim mstrWaitMessage As String = String.Empty

        Dim mdblRemainingSeconds As Double = 0
        Dim mdblRemainingMinutes As Double = 0
        Dim mdblTotalRemainingSeconds As Double = 0
        Dim mdblTotalRemainingMinutes As Double = 0
        Dim mdblRemainingHours As Double = 0
        Dim mdblElapsedSeconds As Double = 0

        Dim mblnReturn As Boolean = False

        ' Milliseconds slept after every run of this action, including validation and error exits.
        Const PostPingDelay As Int32 = 250


        ' Any unhandled error jumps to ErrHandler, which either resumes after a socket failure or
        ' sends control to the cleanup.
        On Error GoTo ErrHandler


        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, )
        End If

        ' With no action, nothing is timed or pinged; control falls straight through to the
        ' cleanup, which reports the error.
        If (objAction Is Nothing) Then
            mstrErrMsg = "No Action provided."
            mblnError = True
        Else

            mobjTimer_Main = New FOXTimer.CHighPerformanceTimer()
            mobjTimer_Main.StartTimer()

            mobjTimer_Ping = New FOXTimer.CHighPerformanceTimer()
            mobjActionTimeoutTimer = New FOXTimer.CHighPerformanceTimer()

            With objAction.ExtProp

                mstrHost = .Value("WAITFORPING_HOST").ToString
                ' Host and timeout may contain tokens, so both are expanded before use; the
                ' timeout is checked for being numeric only after expansion.
                mstrHost = mobjEngine_Tokens.TranslateEntireString(mstrHost, False)

                mstrTimeoutText = .Value("WAITFORPING_TIMEOUT").ToString
                mstrTimeoutText = mobjEngine_Tokens.TranslateEntireString(mstrTimeoutText, False)

                If (Not IsNumeric(mstrTimeoutText)) Then

                    mstrErrMsg = "The timeout value is invalid."
                    mblnError = True
                    GoTo ExitFunctionNow

                Else

                    ' Timeout units are applied in Integer arithmetic, so a large value overflows:
                    ' 40000 minutes gives 40000 * 1000 * 60 = 2,400,000,000, past the Integer
                    ' limit, and the overflow ends in ErrHandler as an action error.
                    mintTimeout = CInt(mstrTimeoutText)
                    mvenmTimeoutUnits = .Value("WAITFORPING_TIMEOUTUNITS")
                    Select Case mvenmTimeoutUnits

                        Case genmWaitForPingTimeoutUnits.Seconds
                            mintTimeout = mintTimeout * 1000
                        Case genmWaitForPingTimeoutUnits.Minutes
                            mintTimeout = mintTimeout * 1000 * 60
                        Case genmWaitForPingTimeoutUnits.Milliseconds
                            '-- No conversion needed.
                        Case Else

                            mstrErrMsg = "Unexpected timeout units."
                            mblnError = True
                            GoTo ExitFunctionNow
                    End Select

                    ' A negative timeout is raised to 0, which makes each ping count as timed out
                    ' on the first poll.
                    mintTimeout = Math.Max(mintTimeout, 0)
                    mvenmWaitFor = .Value("WAITFORPING_WAITFOR")
                    ' Down-then-up means waiting for the host to answer again; up-then-down means
                    ' waiting for it to stop answering.
                    Select Case mvenmWaitFor

                        Case genmWaitForPingWaitFor.NetworkInterfaceDownThenUp
                            mblnWaitForPingResult = True
                        Case genmWaitForPingWaitFor.NetworkInterfaceUpThenDown
                            mblnWaitForPingResult = False
                        Case Else

                            mstrErrMsg = "Unexpected Wait For value."
                            mblnError = True
                            GoTo ExitFunctionNow
                    End Select

                    ' The overall action timeout is only used for timed waits; for other timings
                    ' it stays 0. A custom unit outside these three also leaves it at 0, so a
                    ' timed wait then ends after the first attempt.
                    If CType(objAction.ExtProp.Value("TIMING"), genmTiming) = genmTiming.FOX_UIA_WAITTIME Then
                        Select Case CType(objAction.ExtProp.Value("CUSTOMWAITUNIT"), genmCustomWaitUnit)
                            Case genmCustomWaitUnit.Seconds
                                mdblActionTimeout_Milliseconds = CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000
                            Case genmCustomWaitUnit.Minutes
                                mdblActionTimeout_Milliseconds = CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 * 60
                            Case genmCustomWaitUnit.Hours
                                mdblActionTimeout_Milliseconds = CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 * 60 * 60
                        End Select

                    End If

                End If
            End With

            If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then

                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Host: " & mstrHost)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Ping Timeout (ms): " & mintTimeout)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Action Timeout (ms): " & mdblActionTimeout_Milliseconds)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Wait for: " & IIf(mblnWaitForPingResult, "Success", "Failure").ToString)

            End If

            mobjRunSettings.UpdateExecutionStatus("Pinging...")

            mobjPing = New System.Net.NetworkInformation.Ping

            If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE connecting .PingCompleted event handler.")
            End If

            ' The handler is attached once and reused by every send on this Ping object, rather
            ' than attached per attempt.
            AddHandler mobjPing.PingCompleted, AddressOf HandlePingResult
            mblnPingCompletedHandlerConnected = True

            If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER connecting .PingCompleted event handler.")
            End If

            Do 'until ping succeeds, or action timeout is reached.

                If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE send an asynchronous ping.")
                End If

                ' Both shared fields are cleared before each send, so a result left from the
                ' previous attempt cannot be mistaken for this one.
                mvenmPingResult = genmPingResult.NoResult
                mstrPingErrMsg = String.Empty

                ' The host string is also passed as the user token that comes back with the
                ' completion event. If the send throws a SocketException, ErrHandler marks the
                ' result as Failure and resumes on the next line, so the poll below sees that
                ' failure.
                mobjPing.SendAsync(mstrHost, mintTimeout, mvarBuffer, mstrHost)

                If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER starting an asynchronous ping.")
                End If

                ' The local ping timer restarts for every attempt; together with mintTimeout it
                ' bounds how long one attempt is polled.
                mobjTimer_Ping.StartTimer()

                Do

                    ' A local timeout counts as no reply. When waiting for success it just starts
                    ' another attempt; when waiting for failure it is itself the awaited outcome
                    ' and ends the action with True.
                    If mobjTimer_Ping.GetElapsedMillisecs() >= mintTimeout Then

                        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Ping FAILED -> Ping timeout was reached.")
                        End If

                        If mblnWaitForPingResult = True Then

                            If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Continue waiting for ping to succeed.")
                            End If

                            Exit Do  'exit and send a new ping request.
                        End If

                        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Stop waiting now that the ping failed.")
                        End If

                        mblnReturn = True
                        GoTo ExitFunctionNow
                    End If

                    ' Break and Pause are checked on every poll so the user can stop a long wait;
                    ' AbortScript is called and the method returns False.
                    If mobjRunSettings.BreakButtonClicked = True Then

                        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Abort -> User pressed the Break button.")
                        End If

                        mobjAbort.AbortScript(genmAbortCondition.UserBreak, False)
                        GoTo ExitFunctionNow
                    End If

                    If mobjRunSettings.RunState = genmRunState.Paused Then

                        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Abort -> User pressed the Pause button.")
                        End If

                        mobjAbort.AbortScript(genmAbortCondition.UserPause, False)
                        GoTo ExitFunctionNow
                    End If

                    ' The first branch keeps polling; the next two are the awaited outcomes; the
                    ' last is the opposite outcome, which is discarded in favour of a fresh ping.
                    If mvenmPingResult = genmPingResult.NoResult Then
                        'No response to the ping has been returned.
                        'Do nothing.
                    ElseIf (mblnWaitForPingResult = True) AndAlso (mvenmPingResult = genmPingResult.Success) Then

                        'The ping has succeeded.

                        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Stop waiting now that the ping succeeded.")
                        End If

                        mblnReturn = True
                        GoTo ExitFunctionNow
                    ElseIf (mblnWaitForPingResult = False) AndAlso (mvenmPingResult = genmPingResult.Failure) Then
                        'The ping failed.  This is the expected value.

                        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Stop waiting now that the ping failed.")
                        End If

                        mblnReturn = True
                        GoTo ExitFunctionNow
                    Else

                        'mvenmPingResult contains a result other than for the expected result.
                        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The ping did NOT return the desired result. Continue sending pings.")
                        End If

                        Exit Do  'exit and send a new ping request.
                    End If

                    ' Pumps window messages. When this runs on a UI thread, PingCompleted is
                    ' posted to that thread, so without this call the result could not arrive
                    ' while the loop spins.
                    Application.DoEvents()

                Loop

                ' Elapsed time is measured from the start of the whole action, not from the
                ' current ping, so the action timeout covers all attempts together.
                mdblElapsedTime_Milliseconds = mobjTimer_Main.GetElapsedMillisecs()

                Select Case CType(objAction.ExtProp.Value("TIMING"), genmTiming)

                    ' No-wait timing gives a single attempt. Until-found timing, and any other
                    ' value, has no exit here and ends only on the awaited result, Break or Pause.
                    Case genmTiming.FOX_UIA_NOWAIT

                        GoTo ExitLoop

                    Case genmTiming.FOX_UIA_WAITTIME

                        If mdblElapsedTime_Milliseconds >= mdblActionTimeout_Milliseconds Then

                            GoTo ExitLoop

                        End If

                    Case genmTiming.FOX_UIA_UNTILFOUND

                    Case Else

                End Select

                ' Half a second between attempts keeps the host from being flooded with
                ' back-to-back pings.
                mobjActionTimeoutTimer.Pause(500)


                If mblnWaitForPingResult = True Then
                    mstrWaitMessage = "Waiting for ping success:  "
                Else
                    mstrWaitMessage = "Waiting for ping failure:  "
                End If

                Select Case CType(objAction.ExtProp.Value("TIMING"), genmTiming)

                    Case genmTiming.FOX_UIA_WAITTIME
                        Select Case CType(objAction.ExtProp.Value("CUSTOMWAITUNIT"), genmCustomWaitUnit)
                            Case genmCustomWaitUnit.Seconds
                                ' Remaining time is split into parts from one value. Example: 90
                                ' seconds with 25300 ms elapsed leaves 64700 ms, so total seconds
                                ' = ceiling(64.7) = 65, total minutes = 1, hours = 0.
                                mdblTotalRemainingSeconds = Math.Ceiling((CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 - mdblElapsedTime_Milliseconds) / 1000)
                                mdblTotalRemainingMinutes = Math.Floor((CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 - mdblElapsedTime_Milliseconds) / 60000)
                                mdblRemainingHours = Math.Floor((CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 - mdblElapsedTime_Milliseconds) / 3600000)

                            Case genmCustomWaitUnit.Minutes
                                mdblTotalRemainingSeconds = Math.Ceiling((CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 * 60 - mdblElapsedTime_Milliseconds) / 1000)
                                mdblTotalRemainingMinutes = Math.Floor((CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 * 60 - mdblElapsedTime_Milliseconds) / 60000)
                                mdblRemainingHours = Math.Floor((CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 * 60 - mdblElapsedTime_Milliseconds) / 3600000)

                            Case genmCustomWaitUnit.Hours
                                mdblTotalRemainingSeconds = Math.Ceiling((CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 * 60 * 60 - mdblElapsedTime_Milliseconds) / 1000)
                                mdblTotalRemainingMinutes = Math.Floor((CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 * 60 * 60 - mdblElapsedTime_Milliseconds) / 60000)
                                mdblRemainingHours = Math.Floor((CDbl(objAction.ExtProp.Value("CUSTOMWAITTIME")) * 1000 * 60 * 60 - mdblElapsedTime_Milliseconds) / 3600000)

                        End Select
                        ' Continuing the example, minutes = 1 - 0 = 1 and seconds = 65 - 60 - 0 =
                        ' 5, so the status reads "1 minute 5 seconds remaining".
                        mdblRemainingMinutes = mdblTotalRemainingMinutes - (mdblRemainingHours * 60)
                        mdblRemainingSeconds = mdblTotalRemainingSeconds - (mdblRemainingMinutes * 60) - (mdblRemainingHours * 60 * 60)

                        ' Rounding seconds up can give exactly 60. With 119500 ms left, total
                        ' seconds = 120 and total minutes = 1, so seconds = 60; it carries to 2
                        ' minutes 0 seconds. Minutes carry into hours in the same way.
                        If mdblRemainingSeconds = 60 Then
                            mdblRemainingMinutes += 1
                            mdblRemainingSeconds = 0
                        End If
                        If mdblRemainingMinutes = 60 Then
                            mdblRemainingHours += 1
                            mdblRemainingMinutes = 0
                        End If

                        '-- Add remaining hours.
                        If mdblRemainingHours > 0 Then
                            ' Each unit is added only when positive, with a singular or plural
                            ' suffix; a part that is zero is left out.
                            mstrWaitMessage = mstrWaitMessage & mdblRemainingHours & " hour" & CStr(IIf(mdblRemainingHours = 1, " ", "s "))
                        End If
                        '-- Add remaining minutes.
                        If mdblRemainingMinutes > 0 Then
                            mstrWaitMessage = mstrWaitMessage & mdblRemainingMinutes & " minute" & CStr(IIf(mdblRemainingMinutes = 1, " ", "s "))
                        End If
                        '-- Add remaining seconds.
                        If mdblRemainingSeconds > 0 Then
                            mstrWaitMessage = mstrWaitMessage & mdblRemainingSeconds & " second" & CStr(IIf(mdblRemainingSeconds = 1, " ", "s "))
                        End If

                        ' "remaining" is appended only when some part was shown, so at zero the
                        ' message is just the prefix.
                        If mdblRemainingHours > 0 OrElse mdblRemainingMinutes > 0 OrElse mdblRemainingSeconds > 0 Then
                            mstrWaitMessage = mstrWaitMessage & "remaining"
                        End If

                    Case genmTiming.FOX_UIA_UNTILFOUND

                        ' Until-found shows whole seconds elapsed; under one second the status is
                        ' blanked rather than showing "0 seconds".
                        mdblElapsedSeconds = Math.Floor((mdblElapsedTime_Milliseconds / 1000))
                        If mdblElapsedSeconds < 1 Then
                            mstrWaitMessage = ""
                        Else
                            mstrWaitMessage = mstrWaitMessage & mdblElapsedSeconds & " second" & CStr(IIf(mdblElapsedSeconds = 1, "", "s")) & " elapsed"
                        End If

                    Case Else

                End Select

                mobjRunSettings.UpdateExecutionStatus(mstrWaitMessage)
                Application.DoEvents()

                ' This second check leaves without calling AbortScript, and mblnReturn stays
                ' False.
                If (mobjRunSettings.BreakButtonClicked = True) OrElse (mobjRunSettings.RunState = genmRunState.Paused) Then

                    GoTo ExitLoop

                End If

            Loop

ExitLoop:

            If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE disconnecting .PingCompleted event handler.")
            End If

            ' Detached here on the normal exit, and the flag is cleared so the cleanup below does
            ' not detach it again.
            RemoveHandler mobjPing.PingCompleted, AddressOf HandlePingResult
            mblnPingCompletedHandlerConnected = False

            If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER disconnecting .PingCompleted event handler.")
            End If

        End If

ExitFunctionNow:

        ' From here on errors are ignored, so every cleanup step runs even if an earlier one
        ' fails.
        On Error Resume Next

        ' Only paths that jumped straight to ExitFunctionNow with the handler still attached take
        ' this branch.
        If (mblnPingCompletedHandlerConnected = True) Then

            If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE disconnecting .PingCompleted event handler.")
            End If

            RemoveHandler mobjPing.PingCompleted, AddressOf HandlePingResult
            mblnPingCompletedHandlerConnected = False

            If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER disconnecting .PingCompleted event handler.")
            End If

        End If

        'Per SDS 5.32 in ID_1303740, the target needs to wait a default of 250 milliseconds (ms),
        '                            which will be imposed after the ping is complete.
        '                            This is done to slow down the execution of the action.
        '                            This is done to provide a more reasonable period of
        '                            time in order to allow the environment to be impacted by the
        '                            ping execution.  Otherwise, too many consecutive actions to be
        '                            performed running too quickly.

        mobjTimer_Main = New FOXTimer.CHighPerformanceTimer()
        ' A fresh timer is used only to sleep for the fixed delay; the main timer's elapsed time
        ' is no longer needed.
        mobjTimer_Main.Pause(PostPingDelay)
        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Post ping delay complete (" & PostPingDelay.ToString & " ms).")
        End If

        ' Clears the countdown or "Pinging..." text left in the run status.
        mobjRunSettings.UpdateExecutionStatus("")

        ' Logs whatever message was collected whenever the final result is not a successful reply;
        ' on a plain timeout that message is empty.
        If mvenmPingResult <> genmPingResult.Success Then
            If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, mstrErrMsg)
            End If
        End If

        ' Only the validation failures above and ErrHandler set mblnError. A wait that ends
        ' without the awaited result does not fail the script here.
        If (mblnError = True) Then
            ' Errors from validation or ErrHandler fail the script, and mblnReturn is still False
            ' on those paths.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.FailScript, System.Reflection.MethodBase.GetCurrentMethod, mstrErrMsg, )
        End If

        mobjTimer_Main = Nothing
        mobjTimer_Ping = Nothing
        mobjActionTimeoutTimer = Nothing
        ' The Ping object is disposed only after its handler has been detached.
        If (mobjPing IsNot Nothing) Then
            mobjPing.Dispose()
            mobjPing = Nothing
        End If


        Execute_WaitForPing = mblnReturn

        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, )
        End If
        Exit Function

' Any other error is logged and execution resumes at ExitFunctionNow, so the cleanup runs, the
' error is set as the action error and the method returns False.
ErrHandler:

        ' A host name that does not resolve is thrown by Mono's SendAsync, where .NET reports it
        ' through PingCompleted: either way it is a failed ping, and the wait goes on from it.
        If TypeOf Err.GetException() Is System.Net.Sockets.SocketException Then mvenmPingResult = genmPingResult.Failure : Resume Next

        ' Number and description are copied before tracing, so both the trace and the printout
        ' report the original error.
        Dim num As Integer = Err.Number
        Dim Desc As String = Err.Description

        If (Not mobjDiag Is Nothing) AndAlso (mobjDiag.IsTraceOn = True) Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, num, Desc)
        End If


        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, num, Desc)

        ' The description becomes the action error message set during cleanup; Resume then leaves
        ' the handler for ExitFunctionNow.
        mstrErrMsg = Desc
        mblnError = True
        Resume ExitFunctionNow

    End Function

End Class
