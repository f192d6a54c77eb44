' Carries out three actions of a run, each driven by an action's extended properties: waiting for
' a process to start or stop, waiting for a service to start or stop, and writing a custom message
' to one or more logs. Both wait methods work the same way. They turn the timing setting into a
' millisecond budget, then poll the helper, update the run's status text and pump UI messages
' until the target state is reached, the budget runs out, or the user breaks. The log writer
' splits a list of log names and writes the translated message through each file template. It
' stops at the first failure and reports it through the run's error action. Errors in every method
' go to an On Error handler that traces, prints and resumes at the next statement.
Imports FOXDiag.modDiag

Partial Public Class CTarget_NoTarget
    Implements IDisposable

    ''' <summary>
    ''' Polls for a process until it reaches the requested state. Returns True when that state is
    ''' reached, and also when the user breaks or kills the run. Returns False for a null action, a
    ''' NOWAIT check that misses, or a timeout.
    ''' </summary>
    Public Function Execute_WaitForProcess(ByRef objAction As FOXProject.CAction) As Boolean

        Dim strProcess As String = String.Empty
        ' Assigning Nothing gives the enum's zero value when the WAITFORPROCESS_WAITFOR property
        ' is absent.
        Dim eWaitForProcessWaitFor As FOXEnum.genmWaitForProcessWaitFor = Nothing
        ' The -1 sentinels match no case below. Without a TIMING property the budget stays 0 ms,
        ' so the first poll that misses the target state times out.
        Dim eTiming As FOXEnum.genmTiming = -1
        Dim eCustomWaitUnit As FOXEnum.genmCustomWaitUnit = -1
        Dim hWnd As IntPtr = IntPtr.Zero

        Dim objTotalTime As FOXTimer.CHighPerformanceTimer = Nothing
        Dim objStepTime As FOXTimer.CHighPerformanceTimer = Nothing

        Dim strMessage As String = String.Empty
        Dim dblCustomWaitMS As Double = 0
        Dim dblCustomWaitTime As Double = 0
        Dim dblRemainingSeconds As Double = 0
        Dim dblRemainingMinutes As Double = 0
        Dim dblRemainingHours As Double = 0
        Dim dblMillisecondsElapsed As Double = 0
        Dim blnRunIndefinitely As Boolean = False
        Dim dblMinsRemaining As Double = 0
        Dim dblSecondsRemaining As Double = 0

        Dim dblSecondsElapsed As Double = 0
        Dim dblMinsElapsed As Double = 0

        Dim dblHoursElapsed As Double = 0

        On Error GoTo ErrHandler
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.BLACK, -1)

        ' Defaults to failure so that every GoTo ExitRoutine reports False; only leaving the Do
        ' loop sets True.
        Execute_WaitForProcess = False

        If objAction Is Nothing Then GoTo ExitRoutine

        With objAction.ExtProp
            If .PropertyExists("WAITFORPROCESS_PROCESS") Then strProcess = .Value("WAITFORPROCESS_PROCESS")
            If .PropertyExists("WAITFORPROCESS_WAITFOR") Then eWaitForProcessWaitFor = DirectCast(.Value("WAITFORPROCESS_WAITFOR"), FOXEnum.genmWaitForProcessWaitFor)
            If .PropertyExists("TIMING") Then eTiming = DirectCast(.Value("TIMING"), FOXEnum.genmTiming)
            ' Wait time and unit are read only for custom timing; the other timings get their
            ' values in the Select below.
            If eTiming = FOXEnum.genmTiming.TIMING_CUSTOM Then
                If .PropertyExists("CUSTOMWAITTIME") Then dblCustomWaitTime = .Value("CUSTOMWAITTIME")
                If .PropertyExists("CUSTOMWAITUNIT") Then eCustomWaitUnit = DirectCast(.Value("CUSTOMWAITUNIT"), FOXEnum.genmCustomWaitUnit)
            End If
        End With

        ' The name is translated once, before polling, so every poll and message uses the same
        ' translated name.
        strProcess = mobjCore.TranslateEntireString(strProcess)

        'if wait=immediate then wait 3 seconds
        Select Case eTiming
            ' Immediate timing becomes a fixed 3000 ms budget, with the unit set to SECONDS so the
            ' remaining-time display takes the seconds branch.
            Case FOXEnum.genmTiming.TIMING_IMMEDIATE
                eCustomWaitUnit = FOXEnum.genmCustomWaitUnit.SECONDS
                dblCustomWaitTime = 3
                dblCustomWaitMS = dblCustomWaitTime * 1000
            ' No budget is set; the loop ends only on the target state or a break, and the status
            ' shows elapsed rather than remaining time.
            Case FOXEnum.genmTiming.TIMING_INDEFINITE
                'wait indefinitely
                blnRunIndefinitely = True
            ' For example, 2 MINUTES gives 2 * 1000 * 60 = 120000 ms. An unrecognised unit leaves
            ' the budget at 0, so the wait ends on the first miss. NOWAIT has no case here because
            ' the loop leaves through its own NOWAIT checks.
            Case FOXEnum.genmTiming.TIMING_CUSTOM
                Select Case eCustomWaitUnit
                    Case FOXEnum.genmCustomWaitUnit.HOURS
                        dblCustomWaitMS = dblCustomWaitTime * 1000 * 60 * 60
                    Case FOXEnum.genmCustomWaitUnit.MINUTES
                        dblCustomWaitMS = dblCustomWaitTime * 1000 * 60
                    Case FOXEnum.genmCustomWaitUnit.SECONDS
                        dblCustomWaitMS = dblCustomWaitTime * 1000
                End Select
        End Select

        If eWaitForProcessWaitFor = FOXEnum.genmWaitForProcessWaitFor.START Then
            strMessage = "Waiting for " & strProcess & " to start "
        Else
            strMessage = "Waiting for " & strProcess & " to stop "
        End If

        ' objTotalTime measures from the start of the wait for the timeout and the display;
        ' objStepTime is used only for the pause between polls.
        objTotalTime = New FOXTimer.CHighPerformanceTimer
        objStepTime = New FOXTimer.CHighPerformanceTimer
        objTotalTime.StartTimer()
        Do
            ' hWnd is passed to the helper on each poll and its value is then shown in the trace
            ' line.
            Dim blnIsProcessRunning As Boolean = mobjWin32Helper.IsProcessRunning(strProcess, hWnd)
            If blnIsProcessRunning Then
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strProcess & " is Running the window handle is [" & hWnd.ToInt32.ToString & "]", 0, 0, False, FOXEnum.genmTraceLineColor.BLACK, True, False, -1)

                ' A running process satisfies START, so the loop ends with success. When waiting
                ' for KILL under NOWAIT, only one check is made and it fails here.
                If eWaitForProcessWaitFor = FOXEnum.genmWaitForProcessWaitFor.START Then
                    Exit Do
                Else
                    If eTiming = FOXEnum.genmTiming.TIMING_NOWAIT Then GoTo ExitRoutine
                End If
            Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strProcess & " is NOT Running!", 0, 0, False, FOXEnum.genmTraceLineColor.BLACK, True, False, -1)

                ' A process that is not running satisfies KILL. Under NOWAIT, waiting for START
                ' fails after this single check.
                If eWaitForProcessWaitFor = FOXEnum.genmWaitForProcessWaitFor.KILL Then
                    Exit Do
                Else
                    If eTiming = FOXEnum.genmTiming.TIMING_NOWAIT Then GoTo ExitRoutine
                End If
            End If


            'refresh timings
            dblMillisecondsElapsed = objTotalTime.GetElapsedMillisecs(False, "")
            ' The prefix is rebuilt on every pass so the time text is appended to a fresh string
            ' rather than piling up.
            If eWaitForProcessWaitFor = FOXEnum.genmWaitForProcessWaitFor.START Then
                strMessage = "Waiting for " & strProcess & " to start: "
            Else
                strMessage = "Waiting for " & strProcess & " to stop: "
            End If
            If Not blnRunIndefinitely Then
                ' The timeout is checked only after the state check, so the last poll before
                ' expiry can still succeed. Reaching the budget leaves the function with False.
                If dblMillisecondsElapsed >= dblCustomWaitMS Then GoTo ExitRoutine 'if time exceeds the custom wait time, stop waiting

                ' All three totals come from the same remaining milliseconds. Seconds are rounded
                ' up, so a partial second counts as a whole one; minutes and hours are rounded
                ' down.
                Select Case eCustomWaitUnit
                    Case FOXEnum.genmCustomWaitUnit.SECONDS
                        dblRemainingSeconds = Math.Ceiling((dblCustomWaitTime * 1000 - dblMillisecondsElapsed) / 1000)
                        dblRemainingMinutes = Math.Floor((dblCustomWaitTime * 1000 - dblMillisecondsElapsed) / 60000)
                        dblRemainingHours = Math.Floor((dblCustomWaitTime * 1000 - dblMillisecondsElapsed) / 3600000)
                    Case FOXEnum.genmCustomWaitUnit.MINUTES
                        dblRemainingSeconds = Math.Ceiling((dblCustomWaitTime * 1000 * 60 - dblMillisecondsElapsed) / 1000)
                        dblRemainingMinutes = Math.Floor((dblCustomWaitTime * 1000 * 60 - dblMillisecondsElapsed) / 60000)
                        dblRemainingHours = Math.Floor((dblCustomWaitTime * 1000 * 60 - dblMillisecondsElapsed) / 3600000)
                    Case FOXEnum.genmCustomWaitUnit.HOURS
                        dblRemainingSeconds = Math.Ceiling((dblCustomWaitTime * 1000 * 60 * 60 - dblMillisecondsElapsed) / 1000)
                        dblRemainingMinutes = Math.Floor((dblCustomWaitTime * 1000 * 60 * 60 - dblMillisecondsElapsed) / 60000)
                        dblRemainingHours = Math.Floor((dblCustomWaitTime * 1000 * 60 * 60 - dblMillisecondsElapsed) / 3600000)
                End Select

                ' Turns the totals into hour, minute and second parts. With 89500 ms left in a
                ' 2-minute wait, totals are 90 s, 1 min and 0 h, which gives 1 minute and 90 - 60
                ' = 30 seconds.
                dblMinsRemaining = dblRemainingMinutes - dblRemainingHours * 60
                dblSecondsRemaining = dblRemainingSeconds - dblMinsRemaining * 60 - dblRemainingHours * 60 * 60
                ' Rounding seconds up can give 60. For example, 59500 ms gives 60 s and 0 min,
                ' which is shown as 1 minute 0 seconds.
                If dblSecondsRemaining = 60 Then
                    dblMinsRemaining += 1
                    dblSecondsRemaining = 0
                End If
                ' A seconds carry can push minutes to 60. For example, 3599500 ms gives 59 min and
                ' 60 s, then 60 min, then 1 hour 0 minutes.
                If dblMinsRemaining = 60 Then
                    dblRemainingHours += 1
                    dblMinsRemaining = 0
                End If

                ' Zero parts are left out, and each unit is plural unless it is exactly 1.
                If dblRemainingHours > 0 Then strMessage &= dblRemainingHours & " hour" & IIf(dblRemainingHours <> 1, "s ", " ")
                If dblMinsRemaining > 0 Then strMessage &= dblMinsRemaining & " minute" & IIf(dblMinsRemaining <> 1, "s ", " ")
                If dblSecondsRemaining > 0 Then strMessage &= dblSecondsRemaining & " second" & IIf(dblSecondsRemaining <> 1, "s ", " ")

                ' The "remaining" suffix is added only when some part was shown; otherwise the
                ' message ends at the colon.
                If dblRemainingHours > 0 OrElse dblMinsRemaining > 0 OrElse dblSecondsRemaining > 0 Then strMessage &= "remaining"
            Else 'return elapsed

                ' Elapsed time is shown in whole seconds, rounded down.
                dblSecondsElapsed = Math.Floor(dblMillisecondsElapsed / 1000)

                ' Under one second the status is blanked instead of showing the bare prefix.
                If dblSecondsElapsed < 1 Then
                    strMessage = ""
                ElseIf dblSecondsElapsed >= 60 Then
                    dblMinsElapsed = Math.Floor(dblSecondsElapsed / 60)
                    dblSecondsElapsed = Math.Floor(dblSecondsElapsed Mod 60)

                    ' Hours are split out only once minutes exceed 60. For example, 3725 s gives
                    ' 62 min 5 s, then 1 hour 2 minutes 5 seconds elapsed.
                    If dblMinsElapsed > 60 Then
                        dblHoursElapsed = Math.Floor(dblMinsElapsed / 60)
                        dblMinsElapsed = Math.Floor(dblMinsElapsed Mod 60)
                        strMessage &= dblHoursElapsed & " hour" & IIf(dblHoursElapsed <> 1, "s ", " ") & dblMinsElapsed & " minute" & IIf(dblMinsElapsed <> 1, "s ", " ") & dblSecondsElapsed & " second" & IIf(dblSecondsElapsed <> 1, "s", "") & " elapsed"
                    Else
                        strMessage &= dblMinsElapsed & " minute" & IIf(dblMinsElapsed <> 1, "s ", " ") & dblSecondsElapsed & " second" & IIf(dblSecondsElapsed <> 1, "s", "") & " elapsed"
                    End If
                Else
                    strMessage &= dblSecondsElapsed & " second" & IIf(dblSecondsElapsed <> 1, "s", "") & " elapsed"
                End If

            End If

            ' The status is refreshed on every poll, so the countdown or elapsed time changes each
            ' pass.
            mobjRunSettings.UpdateExecutionStatus(strMessage)

            ' Processes pending UI messages, so a break click can be registered while this loop
            ' runs.
            System.Windows.Forms.Application.DoEvents()
            ' A break or a kill of the run leaves the loop through the success path, so the
            ' function returns True even though the state was not reached.
            If mobjRunSettings.BreakButtonClicked OrElse mobjRunSettings.RunState = FOXEnum.genmRunState.KILL_RUN Then Exit Do
            ' Spaces out the polls; each pass checks the process once and then pauses.
            objStepTime.Pause(500, 0)

        Loop

        Execute_WaitForProcess = True
ExitRoutine:
        ' Cleanup runs on every exit path; clearing the status stops a stale countdown from
        ' staying on screen.
        On Error Resume Next 'don't raise errors during cleanup
        objTotalTime = Nothing
        objStepTime = Nothing
        mobjRunSettings.UpdateExecutionStatus("")

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.BLACK, -1)
        End If
        Exit Function
ErrHandler:
        ' Err is copied before the trace and print calls so they report the original error.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrMessage As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage, 0, FOXEnum.genmTraceLineColor.RED, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage)
        ' Resume Next continues at the statement after the one that failed, so an error does not
        ' end the wait. The return value keeps whatever it held at that point.
        Resume Next
    End Function

    ''' <summary>
    ''' Works like Execute_WaitForProcess but polls a service: START is met when the helper reports
    ''' it running, STOP when it does not. It returns True on the target state or a break, and False
    ''' otherwise.
    ''' </summary>
    Public Function Execute_WaitForService(ByRef objAction As FOXProject.CAction) As Boolean

        Dim strService As String = String.Empty
        Dim eWaitForServiceWaitFor As FOXEnum.genmWaitForServiceWaitFor = Nothing
        Dim eTiming As FOXEnum.genmTiming = -1
        Dim eCustomWaitUnit As FOXEnum.genmCustomWaitUnit = -1
        ' Filled by the helper on each poll; it is used only in the trace lines.
        Dim strStatus As String = String.Empty

        Dim objTotalTime As FOXTimer.CHighPerformanceTimer = Nothing
        Dim objStepTime As FOXTimer.CHighPerformanceTimer = Nothing

        Dim strMessage As String = String.Empty
        Dim dblCustomWaitMS As Double = 0
        Dim dblCustomWaitTime As Double = 0
        Dim dblRemainingSeconds As Double = 0
        Dim dblRemainingMinutes As Double = 0
        Dim dblRemainingHours As Double = 0
        Dim dblMillisecondsElapsed As Double = 0
        Dim blnRunIndefinitely As Boolean = False
        Dim dblMinsRemaining As Double = 0
        Dim dblSecondsRemaining As Double = 0

        Dim dblSecondsElapsed As Double = 0
        Dim dblMinsElapsed As Double = 0
        Dim dblHoursElapsed As Double = 0

        On Error GoTo ErrHandler
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.BLACK, -1)

        ' Defaults to failure; only leaving the Do loop sets True.
        Execute_WaitForService = False

        If objAction Is Nothing Then GoTo ExitRoutine

        With objAction.ExtProp
            If .PropertyExists("WAITFORSERVICE_SERVICE") Then strService = .Value("WAITFORSERVICE_SERVICE")
            If .PropertyExists("WAITFORSERVICE_WAITFOR") Then eWaitForServiceWaitFor = DirectCast(.Value("WAITFORSERVICE_WAITFOR"), FOXEnum.genmWaitForServiceWaitFor)
            If .PropertyExists("TIMING") Then eTiming = DirectCast(.Value("TIMING"), FOXEnum.genmTiming)
            If eTiming = FOXEnum.genmTiming.TIMING_CUSTOM Then
                If .PropertyExists("CUSTOMWAITTIME") Then dblCustomWaitTime = .Value("CUSTOMWAITTIME")
                If .PropertyExists("CUSTOMWAITUNIT") Then eCustomWaitUnit = DirectCast(.Value("CUSTOMWAITUNIT"), FOXEnum.genmCustomWaitUnit)
            End If
        End With

        ' The service name is translated once before polling, so every poll checks the same name.
        strService = mobjCore.TranslateEntireString(strService)

        'if wait=immediate then wait 3 seconds
        Select Case eTiming
            ' Timing is turned into a millisecond budget exactly as for processes: 3 s for
            ' immediate, none for indefinite, and unit-scaled custom time. Other timings leave 0.
            Case FOXEnum.genmTiming.TIMING_IMMEDIATE
                eCustomWaitUnit = FOXEnum.genmCustomWaitUnit.SECONDS
                dblCustomWaitTime = 3
                dblCustomWaitMS = dblCustomWaitTime * 1000
            Case FOXEnum.genmTiming.TIMING_INDEFINITE
                'wait indefinitely
                blnRunIndefinitely = True
            Case FOXEnum.genmTiming.TIMING_CUSTOM
                Select Case eCustomWaitUnit
                    Case FOXEnum.genmCustomWaitUnit.HOURS
                        dblCustomWaitMS = dblCustomWaitTime * 1000 * 60 * 60
                    Case FOXEnum.genmCustomWaitUnit.MINUTES
                        dblCustomWaitMS = dblCustomWaitTime * 1000 * 60
                    Case FOXEnum.genmCustomWaitUnit.SECONDS
                        dblCustomWaitMS = dblCustomWaitTime * 1000
                End Select
        End Select

        If eWaitForServiceWaitFor = FOXEnum.genmWaitForServiceWaitFor.START Then
            strMessage = "Waiting for " & strService & " to start "
        Else
            strMessage = "Waiting for " & strService & " to stop "
        End If

        ' objTotalTime drives the timeout and the display; objStepTime only paces the polls.
        objTotalTime = New FOXTimer.CHighPerformanceTimer
        objStepTime = New FOXTimer.CHighPerformanceTimer
        objTotalTime.StartTimer()

        Do
            Dim blnIsServiceRunning As Boolean = mobjWin32Helper.IsServiceRunning(strService, strStatus)
            If blnIsServiceRunning Then
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strService & "The current service status is [" & strStatus & "]", 0, 0, False, FOXEnum.genmTraceLineColor.BLACK, True, False, -1)

                ' A running service satisfies START. Under NOWAIT, waiting for STOP fails after
                ' this single check.
                If eWaitForServiceWaitFor = FOXEnum.genmWaitForServiceWaitFor.START Then
                    Exit Do
                Else
                    If eTiming = FOXEnum.genmTiming.TIMING_NOWAIT Then GoTo ExitRoutine
                End If
            Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strService & "The current service status is [" & strStatus & "]", 0, 0, False, FOXEnum.genmTraceLineColor.BLACK, True, False, -1)

                ' A service that is not running satisfies STOP. Under NOWAIT, waiting for START
                ' fails here.
                If eWaitForServiceWaitFor = FOXEnum.genmWaitForServiceWaitFor.STOP Then
                    Exit Do
                Else
                    If eTiming = FOXEnum.genmTiming.TIMING_NOWAIT Then GoTo ExitRoutine
                End If
            End If

            'refresh timings
            dblMillisecondsElapsed = objTotalTime.GetElapsedMillisecs(False, "")
            If eWaitForServiceWaitFor = FOXEnum.genmWaitForServiceWaitFor.START Then
                strMessage = "Waiting for " & strService & " to start: "
            Else
                strMessage = "Waiting for " & strService & " to stop: "
            End If

            If Not blnRunIndefinitely Then
                ' The timeout is checked after the state check, and reaching the budget returns
                ' False.
                If dblMillisecondsElapsed >= dblCustomWaitMS Then GoTo ExitRoutine 'if time exceeds the custom wait time, stop waiting

                Select Case eCustomWaitUnit
                    Case FOXEnum.genmCustomWaitUnit.SECONDS
                        ' Seconds are rounded up, and minutes and hours rounded down, from the
                        ' same remaining milliseconds.
                        dblRemainingSeconds = Math.Ceiling((dblCustomWaitTime * 1000 - dblMillisecondsElapsed) / 1000)
                        dblRemainingMinutes = Math.Floor((dblCustomWaitTime * 1000 - dblMillisecondsElapsed) / 60000)
                        dblRemainingHours = Math.Floor((dblCustomWaitTime * 1000 - dblMillisecondsElapsed) / 3600000)
                    Case FOXEnum.genmCustomWaitUnit.MINUTES
                        dblRemainingSeconds = Math.Ceiling((dblCustomWaitTime * 1000 * 60 - dblMillisecondsElapsed) / 1000)
                        dblRemainingMinutes = Math.Floor((dblCustomWaitTime * 1000 * 60 - dblMillisecondsElapsed) / 60000)
                        dblRemainingHours = Math.Floor((dblCustomWaitTime * 1000 * 60 - dblMillisecondsElapsed) / 3600000)
                    Case FOXEnum.genmCustomWaitUnit.HOURS
                        dblRemainingSeconds = Math.Ceiling((dblCustomWaitTime * 1000 * 60 * 60 - dblMillisecondsElapsed) / 1000)
                        dblRemainingMinutes = Math.Floor((dblCustomWaitTime * 1000 * 60 * 60 - dblMillisecondsElapsed) / 60000)
                        dblRemainingHours = Math.Floor((dblCustomWaitTime * 1000 * 60 * 60 - dblMillisecondsElapsed) / 3600000)
                End Select

                ' Parts and carries follow the same arithmetic as the process wait. For example,
                ' 59500 ms left is shown as 1 minute.
                dblMinsRemaining = dblRemainingMinutes - dblRemainingHours * 60
                dblSecondsRemaining = dblRemainingSeconds - dblMinsRemaining * 60 - dblRemainingHours * 60 * 60
                If dblSecondsRemaining = 60 Then
                    dblMinsRemaining += 1
                    dblSecondsRemaining = 0
                End If
                If dblMinsRemaining = 60 Then
                    dblRemainingHours += 1
                    dblMinsRemaining = 0
                End If

                If dblRemainingHours > 0 Then strMessage &= dblRemainingHours & " hour" & IIf(dblRemainingHours <> 1, "s ", " ")
                If dblMinsRemaining > 0 Then strMessage &= dblMinsRemaining & " minute" & IIf(dblMinsRemaining <> 1, "s ", " ")
                If dblSecondsRemaining > 0 Then strMessage &= dblSecondsRemaining & " second" & IIf(dblSecondsRemaining <> 1, "s ", " ")

                If dblRemainingHours > 0 OrElse dblMinsRemaining > 0 OrElse dblSecondsRemaining > 0 Then strMessage &= "remaining"

            Else            'return elapsed
                ' In indefinite mode, time is shown as elapsed and the status is blanked for the
                ' first second.
                dblSecondsElapsed = Math.Floor(dblMillisecondsElapsed / 1000)

                If dblSecondsElapsed < 1 Then
                    strMessage = ""

                ElseIf dblSecondsElapsed >= 60 Then
                    dblMinsElapsed = Math.Floor(dblSecondsElapsed / 60)
                    dblSecondsElapsed = Math.Floor(dblSecondsElapsed Mod 60)

                    ' Hours appear only once minutes exceed 60.
                    If dblMinsElapsed > 60 Then
                        dblHoursElapsed = Math.Floor(dblMinsElapsed / 60)
                        dblMinsElapsed = Math.Floor(dblMinsElapsed Mod 60)

                        strMessage &= dblHoursElapsed & " hour" & IIf(dblHoursElapsed <> 1, "s ", " ") & dblMinsElapsed & " minute" & IIf(dblMinsElapsed <> 1, "s ", " ") & dblSecondsElapsed & " second" & IIf(dblSecondsElapsed <> 1, "s", "") & " elapsed"
                    Else
                        strMessage &= dblMinsElapsed & " minute" & IIf(dblMinsElapsed <> 1, "s ", " ") & dblSecondsElapsed & " second" & IIf(dblSecondsElapsed <> 1, "s", "") & " elapsed"
                    End If
                Else
                    strMessage &= dblSecondsElapsed & " second" & IIf(dblSecondsElapsed <> 1, "s", "") & " elapsed"
                End If
            End If

            mobjRunSettings.UpdateExecutionStatus(strMessage)

            ' Pumps UI messages so a break click is seen between polls.
            System.Windows.Forms.Application.DoEvents()
            ' A break or run kill exits through the success path, so the function returns True.
            If mobjRunSettings.BreakButtonClicked OrElse mobjRunSettings.RunState = FOXEnum.genmRunState.KILL_RUN Then Exit Do
            objStepTime.Pause(500, 0)

        Loop

        Execute_WaitForService = True
ExitRoutine:
        ' Cleanup clears the status on every exit path and tolerates errors while doing so.
        On Error Resume Next 'don't raise errors during cleanup
        objTotalTime = Nothing
        objStepTime = Nothing
        mobjRunSettings.UpdateExecutionStatus("")

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.BLACK, -1)
        End If
        Exit Function
ErrHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrMessage As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage, 0, FOXEnum.genmTraceLineColor.RED, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage)
        ' Execution resumes after the failing statement instead of aborting the wait.
        Resume Next
    End Function

    ''' <summary>
    ''' Writes the action's custom message to every log named in its LogEntries property. It returns
    ''' True only if every non-blank name was written; the first failure stops the loop and is
    ''' recorded on the run's error action.
    ''' </summary>
    Public Function Execute_WriteLog(ByRef objAction As FOXProject.CAction) As Boolean

        On Error GoTo ErrHandler

        Dim strLogEntries() As String
        Dim strLogName As String
        ' Stays empty; it is passed as the source argument to every WriteEntry call.
        Dim strSource As String = ""
        Dim lngIndex As Integer
        Dim objFileTemplate As FOXCore.CFileTemplate
        Dim strCustomMessage As String
        Dim strErrMsg As String = ""
        Dim eMessageType As FOXEnum.genmMessageType = Nothing
        Dim strEventType As String = String.Empty

        Execute_WriteLog = False

        ' The list is split on the separator constant with no limit on the number of pieces.
        ' vbBinaryCompare makes the separator match case-sensitive.
        strLogEntries = Split(objAction.ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.LogEntries)), mobjConst.GetConst(FOXConstants.CConstants.genm.SEP_CHAR), -1, vbBinaryCompare)
        For lngIndex = 0 To UBound(strLogEntries)
            strLogName = strLogEntries(lngIndex)
            ' Blank and whitespace-only names are skipped without counting as failures.
            If Not strLogName.Trim = "" Then

                ' Each name gets its own template, and the template's Core is set before any
                ' write.
                objFileTemplate = mobjFileTemplates.FileTemplate(strLogName)

                With objFileTemplate
                    .Core = mobjCore

                    ' The message is read and translated again for each log name, so every log
                    ' gets a freshly translated copy.
                    strCustomMessage = objAction.ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.CustomMessage))

                    strCustomMessage = mobjEngine_Tokens.TranslateEntireString(strCustomMessage, False, False)

                    ' ErrorOccurred is checked right after translation. If it is set, the method
                    ' stops with "Invalid Custom message." and later logs are not written.
                    If mobjRunSettings.Error_Action.ErrorOccurred Then
                        strErrMsg = "Invalid Custom message."
                        GoTo ExitRoutine
                    End If
                    ' The message type becomes an event type string; any unlisted value is written
                    ' as INFORMATION.
                    eMessageType = DirectCast(objAction.ExtProp.Value("MESSAGETYPE"), FOXEnum.genmMessageType)

                    Select Case eMessageType
                        Case FOXEnum.genmMessageType.ERR
                            strEventType = "ERROR"
                        Case FOXEnum.genmMessageType.INFO
                            strEventType = "INFORMATION"
                        Case FOXEnum.genmMessageType.WARNING
                            strEventType = "WARNING"
                        Case Else
                            strEventType = "INFORMATION"
                    End Select


                    ' WriteEntry may fill strErrMsg itself. When it fails without a message, a
                    ' generic one is used, and either way the remaining logs are skipped.
                    If Not .WriteEntry(strSource, strEventType, strCustomMessage, strErrMsg) Then
                        If strErrMsg = "" Then
                            strErrMsg = "Unable to write to the data file."
                            GoTo ExitRoutine
                        Else
                            GoTo ExitRoutine
                        End If
                    End If

                End With

                objFileTemplate = Nothing
            End If
        Next


        ' Reached only after every non-blank name was written.
        Execute_WriteLog = True
ExitRoutine:
        On Error Resume Next
        objFileTemplate = Nothing


        ' On any failure, strErrMsg is recorded on the error action as an internal error, so the
        ' caller sees why the write stopped.
        If Not Execute_WriteLog Then
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.gintERROR_INTERNAL, System.Reflection.MethodBase.GetCurrentMethod, strErrMsg, False)
        End If


        Exit Function

ErrHandler:
        ' Err is copied first so the trace and print calls report the original error.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrMessage As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage, 0, FOXEnum.genmTraceLineColor.RED, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrMessage)
        ' Execution resumes after the failing statement, so the loop can go on to later log names.
        Resume Next
    End Function
End Class
