' Polls the file system for a drive, named by the action's DRIVELETTER property after text
' translation, until the drive appears or disappears, the user breaks or cancels, or the
' configured time runs out. The action's extended properties set the target state and the timing
' mode. The timing mode becomes either a limit in milliseconds or an endless wait. Each pass
' checks the drive through the Win32 helper and writes a countdown or elapsed-time message to the
' run settings' execution status. It then pumps Windows messages, checks for a break or cancel,
' and pauses 500 ms. Exits go through CleanUp, which clears the status line and records the trace
' exit.
Option Strict Off
Option Explicit On

Imports FOXWin32
Imports FOXClientLicense
Imports System.Reflection
Imports System.Windows.Forms
Imports FOXDiag
Imports FOXTimer
Imports FOXProject
Imports FOXCore
Imports FOXEnum
Imports FOXWin32API

Partial Public Class CTarget_NoTarget
    Implements IDisposable

    'Variable that will reference the Win32 wrapper

    'Variable that will reference the global runsettings

    'Variable that will reference the global core

    Public Function Execute_WaitForDrive(ByRef objAction As FOXProject.CAction) As Boolean
        '-----------------------------------------------------------------------------------
        'Purpose: Wait for a drive to appear or disappear from the file system
        'Inputs:  ByRef objAction As FOXProject.Caction <- object containing the action to be executed
        'Returns: Boolean
        '-----------------------------------------------------------------------------------
        Dim strDriveName As String = String.Empty
        ' A missing DRIVEWAITFOR leaves this at 0. Any value other than AppearDialog gets the
        ' "disappear" wording in the status text, but the loop only ends on drive state for
        ' AppearDialog or DisappearDialog.
        Dim enmWaitFor As genmWaitForDriveWaitFor = 0
        ' -1 means the action had no TIMING property. No case below matches it, so dblWaitTime
        ' stays 0 and the loop gives up after the first drive check.
        Dim enmTiming As genmTiming = -1
        ' If Timeout is chosen but no unit is stored, this -1 matches no case, so dblWaitTime
        ' stays 0.
        Dim enmCustomWaitUnit As genmCustomWaitUnit = -1
        Dim hSourceWindow As IntPtr = IntPtr.Zero
        Dim objTimer As CHighPerformanceTimer = Nothing
        Dim objPauseTimer As CHighPerformanceTimer = Nothing


        Dim strStatusString As String = String.Empty

        ' Limit in milliseconds that is compared against the timer. It is only consulted when
        ' blnWaitForever is False.
        Dim dblWaitTime As Double = 0
        Dim dblCustomWaitTime As Double = 0
        Dim dblMinutes As Double = 0
        Dim dblSeconds As Double = 0
        Dim dblHours As Double = 0
        Dim dblElapsedMillisecs As Double = 0
        Dim blnWaitForever As Boolean = False

        Dim dblMinuteDiff As Double = 0
        Dim dblSecondDiff As Double = 0

        Dim dblElapsedSeconds As Double = 0
        Dim dblElapsedMinutes As Double = 0
        Dim dblElapsedHours As Double = 0

        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrorHandler

        'Trace
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod())
        End If

        'Defaults
        Execute_WaitForDrive = False

        'Check for object
        If objAction Is Nothing Then GoTo CleanUp

        'Get the properties of the core object
        With objAction.ExtProp
            'DriveName
            If .PropertyExists("DRIVELETTER") Then
                ' An absent DRIVELETTER leaves the name empty. It is still passed through
                ' translation and to DriveExists.
                strDriveName = CStr(.Value("DRIVELETTER"))
            End If

            'WaitForDriveWaitFor
            If .PropertyExists("DRIVEWAITFOR") Then
                enmWaitFor = DirectCast(.Value("DRIVEWAITFOR"), genmWaitForDriveWaitFor)
            End If

            'Waittimedelay
            If .PropertyExists("TIMING") Then
                enmTiming = DirectCast(.Value("TIMING"), genmTiming)
            End If

            'Action by Timing Type
            If enmTiming = genmTiming.Timeout Then
                'Wait Time
                If .PropertyExists("CUSTOMWAITTIME") Then
                    ' Wait time and unit are only read in Timeout mode. Other modes either set
                    ' their own values or ignore them.
                    dblCustomWaitTime = CDbl(.Value("CUSTOMWAITTIME"))
                End If

                'Custom/Timeout Unit
                If .PropertyExists("CUSTOMWAITUNIT") Then
                    enmCustomWaitUnit = DirectCast(.Value("CUSTOMWAITUNIT"), genmCustomWaitUnit)
                End If

            End If

        End With

        'Translate the data
        strDriveName = mobjCore.TranslateEntireString(strDriveName)

        'Compute the wait time from the timing type
        Select Case enmTiming

            ' Default mode is a fixed 3-second limit (3 * 1000 = 3000 ms). The unit is set to
            ' seconds so the countdown branch below has a case to match.
            Case genmTiming.Default
                enmCustomWaitUnit = genmCustomWaitUnit.genmWAITUNIT_SECONDS
                dblCustomWaitTime = 3
                dblWaitTime = dblCustomWaitTime * 1000

            Case genmTiming.WaitForever
                blnWaitForever = True

            Case genmTiming.Timeout
                Select Case enmCustomWaitUnit

                    Case genmCustomWaitUnit.genmWAITUNIT_HOURS
                        ' Converts the stored amount to milliseconds. For example, 1.5 hours gives
                        ' 1.5 * 1000 * 60 * 60 = 5,400,000 ms.
                        dblWaitTime = dblCustomWaitTime * 1000 * 60 * 60

                    Case genmCustomWaitUnit.genmWAITUNIT_MINUTES
                        dblWaitTime = dblCustomWaitTime * 1000 * 60

                    Case genmCustomWaitUnit.genmWAITUNIT_SECONDS
                        dblWaitTime = dblCustomWaitTime * 1000

                End Select


        End Select


        ' This initial text is replaced before it is ever shown, because the loop rebuilds
        ' strStatusString on every pass before updating the status.
        If enmWaitFor = FOXEnum.genmWaitForDriveWaitFor.AppearDialog Then
            strStatusString = "Waiting for drive " & strDriveName & " to appear "
        Else
            strStatusString = "Waiting for drive " & strDriveName & " to sisappear "
        End If

        'Create a new instance of a high performance timer
        objTimer = New CHighPerformanceTimer
        ' A separate timer is used for the 500 ms pause so that pausing does not disturb objTimer,
        ' which measures the whole wait.
        objPauseTimer = New CHighPerformanceTimer

        'Start the timer
        Call objTimer.StartTimer()

        'Loop until the drive reaches the requested state
        Do

            'Check for the drive
            If mobjWin32Helper.DriveExists(strDriveName, "") Then


                'Trace
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Drive [" & strDriveName & "] is running")
                End If

                ' Reaching the requested state leaves the loop and returns True. In
                ' ExecuteImmediately mode, the wrong state ends the wait at once with False, so
                ' that mode performs a single check.
                If enmWaitFor = genmWaitForDriveWaitFor.AppearDialog Then
                    Exit Do
                ElseIf enmTiming = genmTiming.ExecuteImmediately Then
                    GoTo CleanUp
                End If

            Else

                'Trace
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, strDriveName & " is NOT Running!")
                End If

                ' This mirrors the branch above for a missing drive: DisappearDialog succeeds, and
                ' ExecuteImmediately fails without waiting.
                If enmWaitFor = genmWaitForDriveWaitFor.DisappearDialog Then
                    Exit Do
                ElseIf enmTiming = genmTiming.ExecuteImmediately Then
                    GoTo CleanUp
                End If


            End If

            'Get the elapsed time
            dblElapsedMillisecs = objTimer.GetElapsedMillisecs(False, "")
            If enmWaitFor = genmWaitForDriveWaitFor.AppearDialog Then
                strStatusString = "Waiting for drive " & strDriveName & " to appear: "
            Else
                strStatusString = "Waiting for drive " & strDriveName & " to disappear: "
            End If

            'Check for the elapsed time

            If blnWaitForever = False Then
                ' Once the limit is reached, the method leaves with the False default, meaning it
                ' timed out. This check comes before any countdown is built, so the remaining time
                ' below is always positive.
                If dblElapsedMillisecs >= dblWaitTime Then GoTo CleanUp
                Select Case enmCustomWaitUnit
                    Case genmCustomWaitUnit.genmWAITUNIT_SECONDS
                        ' Each value is a total over the remaining time, not a clock component.
                        ' Seconds round up, so a fraction of a second still counts as 1, while
                        ' minutes and hours round down.
                        dblSeconds = Math.Ceiling((dblCustomWaitTime * 1000 - dblElapsedMillisecs) / 1000)
                        dblMinutes = Math.Floor((dblCustomWaitTime * 1000 - dblElapsedMillisecs) / (60 * 1000))
                        dblHours = Math.Floor((dblCustomWaitTime * 1000 - dblElapsedMillisecs) / (60 * 60 * 1000))

                    Case genmCustomWaitUnit.genmWAITUNIT_MINUTES
                        dblSeconds = Math.Ceiling((dblCustomWaitTime * 1000 * 60 - dblElapsedMillisecs) / 1000)
                        dblMinutes = Math.Floor((dblCustomWaitTime * 1000 * 60 - dblElapsedMillisecs) / (60 * 1000))
                        dblHours = Math.Floor((dblCustomWaitTime * 1000 * 60 - dblElapsedMillisecs) / (60 * 60 * 1000))

                    Case genmCustomWaitUnit.genmWAITUNIT_HOURS
                        dblSeconds = Math.Ceiling((dblCustomWaitTime * 1000 * 60 * 60 - dblElapsedMillisecs) / 1000)
                        dblMinutes = Math.Floor((dblCustomWaitTime * 1000 * 60 * 60 - dblElapsedMillisecs) / (60 * 1000))
                        dblHours = Math.Floor((dblCustomWaitTime * 1000 * 60 * 60 - dblElapsedMillisecs) / (60 * 60 * 1000))
                End Select

                ' Converts the three totals into hour, minute and second parts. For example, 2
                ' minutes with 30500 ms elapsed leaves 89500 ms: seconds 90, minutes 1, hours 0.
                ' That gives a minute part of 1 and a second part of 90 - 60 = 30, shown as "1
                ' minute 30 seconds remaining".
                dblMinuteDiff = dblMinutes - (dblHours * 60)
                dblSecondDiff = dblSeconds - (dblMinuteDiff * 60) - (dblHours * 60 * 60)

                ' Rounding seconds up can produce a second part of exactly 60. For example, 119500
                ' ms left gives seconds 120 and minutes 1, so the second part is 60 and is carried
                ' into 2 minutes and 0 seconds.
                If dblSecondDiff = 60 Then
                    dblMinuteDiff += 1
                    dblSecondDiff = 0
                End If

                ' The same carry applies one level up. With 1 hour and 500 ms elapsed, seconds
                ' 3600 and minutes 59 give a second part of 60, then a minute part of 60, so the
                ' display reads "1 hour remaining".
                If dblMinuteDiff = 60 Then
                    dblHours += 1
                    dblMinuteDiff = 0
                End If

                ' Zero parts are left out of the text, and each unit is pluralised unless its
                ' value is exactly 1.
                If dblHours > 0 Then
                    strStatusString = strStatusString & CStr(dblHours) & " hour" & IIf(dblHours <> 1, "s ", " ")
                End If

                If dblMinuteDiff > 0 Then
                    strStatusString = strStatusString & CStr(dblMinuteDiff) & " minute" & IIf(dblMinuteDiff <> 1, "s ", " ")
                End If

                If dblSecondDiff > 0 Then 'Checking value
                    strStatusString = strStatusString & CStr(dblSecondDiff) & " second" & IIf(dblSecondDiff <> 1, "s ", " ")
                End If

                ' The "remaining" suffix is only added when at least one part was written.
                If dblHours > 0 OrElse dblMinuteDiff > 0 OrElse dblSecondDiff > 0 Then
                    strStatusString = strStatusString & "remaining"
                End If
            Else
                'Display the elapsed time
                dblElapsedSeconds = Math.Floor(dblElapsedMillisecs / 1000)

                ' During the first second of an endless wait, the whole status is blanked,
                ' including the "Waiting for drive" prefix.
                If dblElapsedSeconds < 1 Then
                    strStatusString = ""
                ElseIf dblElapsedSeconds >= 60 Then 'One minute or more
                    dblElapsedMinutes = Math.Floor(dblElapsedSeconds / 60)
                    dblElapsedSeconds = Math.Floor(dblElapsedSeconds Mod 60)
                    ' Hours are only split out above 60 minutes. At exactly 3600 s elapsed the
                    ' text reads "60 minutes 0 seconds elapsed", while 3725 s gives 62 minutes,
                    ' shown as "1 hour 2 minutes 5 seconds elapsed".
                    If dblElapsedMinutes > 60 Then  'More than an hour
                        dblElapsedHours = Math.Floor(dblElapsedMinutes / 60)
                        dblElapsedMinutes = Math.Floor(dblElapsedMinutes Mod 60)
                        strStatusString = strStatusString & CStr(dblElapsedHours) & " hour" & IIf(dblElapsedHours <> 1, "s ", " ") _
                              & CStr(dblElapsedMinutes) & " minute" & IIf(dblElapsedMinutes <> 1, "s ", " ") _
                              & CStr(dblElapsedSeconds) & " second" & IIf(dblElapsedSeconds <> 1, "s", "") & " elapsed"
                    Else
                        strStatusString = strStatusString & CStr(dblElapsedMinutes) & " minute" & IIf(dblElapsedMinutes <> 1, "s ", " ") _
                              & CStr(dblElapsedSeconds) & " second" & IIf(dblElapsedSeconds <> 1, "s", "") & " elapsed"
                    End If
                Else
                    strStatusString = strStatusString & CStr(dblElapsedSeconds) & " second" & IIf(dblElapsedSeconds <> 1, "s", "") & " elapsed"
                End If
            End If

            'Update the execution label
            Call mobjRunSettings.UpdateExecutionStatus(strStatusString)

            'Allow the message pump to process
            Application.DoEvents()

            'Check for break
            If mobjRunSettings.BreakButtonClicked Then Exit Do
            ' Leaving the loop for a break or cancel falls through to the same assignment as
            ' reaching the drive state, so both return True.
            If mobjRunSettings.RunState = genmRunState.CancelNow Then Exit Do

            'Pause the logic so that we don't eat too much CPU wait
            Call objPauseTimer.Pause(500, 0)
        Loop

        'Success
        Execute_WaitForDrive = True

CleanUp:
        ' Errors during cleanup are ignored so they cannot re-enter ErrorHandler and loop back
        ' into the body.
        On Error Resume Next

        'Clear the object reference
        objTimer = Nothing
        objPauseTimer = Nothing

        ' Clear the execution status
        Call mobjRunSettings.UpdateExecutionStatus("")


        'Trace
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
        End If

        Exit Function

ErrorHandler:
        ' The error number and text are copied before any further calls, so the values traced and
        ' logged belong to the original error.
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        'Trace
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        End If

        'Log it
        modDiag.MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        ' Execution continues after the statement that failed, not at CleanUp. The wait therefore
        ' carries on, and the result is whatever was last assigned to Execute_WaitForDrive.
        Resume Next

    End Function

End Class
