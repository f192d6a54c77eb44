' Runs three kinds of action step, and each one reads its settings from the action's extended
' properties (ExtProp). Execute_Delay turns a wait value given in milliseconds, seconds or minutes
' into a total in milliseconds. It then loops in short pauses, measuring elapsed time with a
' separate timer and pushing a countdown string to the run status until the time has passed or the
' run is broken or stopped. Execute_DeleteCredential and Execute_DeleteList remove project
' credentials or lookup lists named by numbered properties (CREDENTIALNUMBER1, 2, … or LIST_1, 2,
' …), which are read in order until the first missing number. Errors are traced and printed, and
' Execute_Delay also records them on the run's action error and reports them through its return
' code.
Imports System.Windows.Forms
Imports FOXENC = FOXEncrypt.CEncrypt
Imports FOXEnum
Imports FOXGlobals
Imports FOXDiag.modDiag
Partial Public Class CTarget_NoTarget
 Implements IDisposable
#Region " Properties "
#End Region
#Region " Execute_Delay "
 ''' <summary>
 ''' Execute the Delay action.
 ''' </summary>
 ''' <param name="objAction">(Required) Action to be executed.</param>
 ''' <returns>1 on success, -1000 on error.</returns>
 ''' <remarks></remarks>
 Public Function Execute_Delay(ByRef objAction As FOXProject.CAction) As Short
   ' Returns glngSUCCESS_CONTINUE when the wait loop ends, including when the break button or a
   ' stop ends it early. Returns glngERROR on a null action, on a non-numeric wait value, or on
   ' any runtime error.
   Const PROCEDURE_NAME As String = "Execute_Delay"
   Dim blnFirstRun As Boolean
   Dim objProperties As FOXCore.CProperties
   ' The loop sleeps PAUSE_INTERVAL_MILLISECONDS per pass. The rounding intervals are the steps,
   ' in milliseconds, used for each countdown figure: 500 for the millisecond text, 1000 for
   ' seconds and 30000 (half a minute) for minutes.
   Const PAUSE_INTERVAL_MILLISECONDS As Integer = 100
   Const ROUNDING_INTERVAL_MILLISECONDS As Double = 500
   Const ROUNDING_INTERVAL_SECONDS As Double = 1000
   Const ROUNDING_INTERVAL_MINUTES As Double = 30000
   Dim strWaitValue As String = String.Empty
   Dim enmDelayUnitOfTime As genmDelayUnitsOfTime
   ' Holds the total delay in milliseconds once the unit conversion is done; the loop condition
   ' compares elapsed time against it.
   Dim dblMilliSeconds As Double
   Dim dblElapsedMilliseconds As Double
   Dim strStatus As String
   Dim strStatusMilliseconds As String
   Dim strStatusSeconds As String
   Dim strStatusMinutes As String
   Dim dblStatusNumber As Double
   Dim objFullTimer As FOXTimer.CHighPerformanceTimer
   Dim objPauseTimer As FOXTimer.CHighPerformanceTimer

   On Error GoTo PROC_ERR

   With mobjDiag
     If .IsTraceOn Then .AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.Trace_Black, -1)

     If objAction Is Nothing Then
       mobjRunSettings.Error_Action.SetError(genmActionErrorType.Action_Execution_Initializaiton, System.Reflection.MethodInfo.GetCurrentMethod, "Function argument has a value of NOTHING.", False)
       Execute_Delay = genmExecuteReturn.glngERROR
       GoTo PROC_EXIT
     End If

     ' The wait cursor stays on for the whole delay, and PROC_EXIT sets the default cursor back on
     ' every path that reaches it.
     Cursor.Current = Cursors.WaitCursor
     objProperties = objAction.ExtProp
     '*****
     ' The Wait Unit of Time will not exist for actions converted from version
     '  10 and previous, in this case use 0 - Seconds
     '*****
     If objProperties.PropertyExists("WAITUNIT") Then
       ' Each unit reads its own property (WAITMILLISECONDS, WAITSECONDS or WAITMINUTES) and
       ' expands tokens through TranslateEntireString. The result must then pass IsNumeric, so a
       ' token that resolves to text fails with a type-mismatch action error.
       If CInt(objProperties.Value("WAITUNIT")) = genmDelayUnitsOfTime.delaytimeunitofTimeMilliseconds Then
         enmDelayUnitOfTime = genmDelayUnitsOfTime.delaytimeunitofTimeMilliseconds
         strWaitValue = CStr(objProperties.Value("WAITMILLISECONDS"))
         strWaitValue = mobjSessionSettings.Core.TranslateEntireString(strWaitValue)
         If IsNumeric(strWaitValue) Then
           dblMilliSeconds = CDbl(strWaitValue)
         Else
           mobjRunSettings.Error_Action.SetError(genmActionErrorType.Action_Execution_Initializaiton, System.Reflection.MethodInfo.GetCurrentMethod, "Type Mismatch: Data is the wrong type for the field (i.e. text in a numeric field).", False)
           Execute_Delay = genmExecuteReturn.glngERROR
           GoTo PROC_EXIT
         End If
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Apply DELAY for " & CStr(dblMilliSeconds) & " Milliseconds.", 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
       ElseIf CInt(objProperties.Value("WAITUNIT")) = genmDelayUnitsOfTime.delaytimeunitofTimeSeconds Then
         enmDelayUnitOfTime = genmDelayUnitsOfTime.delaytimeunitofTimeSeconds
         strWaitValue = CStr(objProperties.Value("WAITSECONDS"))
         strWaitValue = mobjSessionSettings.Core.TranslateEntireString(strWaitValue)
         If IsNumeric(strWaitValue) Then
           dblMilliSeconds = CDbl(strWaitValue)
         Else
           mobjRunSettings.Error_Action.SetError(genmActionErrorType.Action_Execution_Initializaiton, System.Reflection.MethodInfo.GetCurrentMethod, "Type Mismatch: Data is the wrong type for the field (i.e. text in a numeric field).", False)
           Execute_Delay = genmExecuteReturn.glngERROR
           GoTo PROC_EXIT
         End If
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Apply DELAY for " & CStr(dblMilliSeconds) & " Seconds.", 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         ' The value is converted after tracing, so the trace shows it as entered; for example 2.5
         ' seconds becomes 2500 ms.
         dblMilliSeconds *= 1000
       ElseIf CInt(objProperties.Value("WAITUNIT")) = genmDelayUnitsOfTime.delaytimeunitofTimeMinutes Then
         enmDelayUnitOfTime = genmDelayUnitsOfTime.delaytimeunitofTimeMinutes
         strWaitValue = CStr(objProperties.Value("WAITMINUTES"))
         strWaitValue = mobjSessionSettings.Core.TranslateEntireString(strWaitValue)
         If IsNumeric(strWaitValue) Then
           dblMilliSeconds = CDbl(strWaitValue)
         Else
           mobjRunSettings.Error_Action.SetError(genmActionErrorType.Action_Execution_Initializaiton, System.Reflection.MethodInfo.GetCurrentMethod, "Type Mismatch: Data is the wrong type for the field (i.e. text in a numeric field).", False)
           Execute_Delay = genmExecuteReturn.glngERROR
           GoTo PROC_EXIT
         End If
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Apply DELAY for " & CStr(dblMilliSeconds) & " Minutes.", 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         ' For example 2 minutes becomes 2 * 1000 * 60 = 120000 ms.
         dblMilliSeconds = dblMilliSeconds * 1000 * 60
       Else
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "The DELAY Time Unit ('" & CStr(objProperties.Value("WAITUNIT")) & "') is INVALID.", 0, 0, True, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         ' An unrecognised unit is traced with its raw value and skips the wait loop entirely.
         GoTo PROC_EXIT
       End If
     Else
       ' Without WAITUNIT the value is taken from WAITSECONDS with no token expansion and no
       ' IsNumeric check. A non-numeric value therefore raises a conversion error, which PROC_ERR
       ' turns into glngERROR.
       enmDelayUnitOfTime = genmDelayUnitsOfTime.delaytimeunitofTimeSeconds
       dblMilliSeconds = CDbl(objProperties.Value("WAITSECONDS"))
       If Not mobjDiag Is Nothing Then
         If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Apply DELAY for " & CStr(dblMilliSeconds) & " Seconds.", 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
       End If
       dblMilliSeconds *= 1000
     End If


     ' Only locals are used from here on, so the property reference is released before the wait
     ' starts.
     objProperties = Nothing


     ' objFullTimer runs across the whole wait and supplies elapsed time, while objPauseTimer only
     ' provides the per-pass sleep. Time spent tracing and updating status is therefore counted
     ' toward the delay.
     objFullTimer = New FOXTimer.CHighPerformanceTimer
     objPauseTimer = New FOXTimer.CHighPerformanceTimer
     dblElapsedMilliseconds = 0
     objFullTimer.StartTimer()
     blnFirstRun = True
     ' The condition uses <=, so a zero delay still makes one pass with one pause and one status
     ' update. The loop ends at the first check after elapsed time exceeds the total.
     Do While (dblElapsedMilliseconds <= dblMilliSeconds)
       dblStatusNumber = 0
       If Not mobjDiag Is Nothing Then
         If mobjDiag.IsTraceOn Then
           mobjDiag.AddTraceDivider("=", 0, 100, genmTraceLineColor.Trace_Black, -1)
           mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "blnFirstRun=" & CStr(blnFirstRun), 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
       End If
       If Not mobjDiag Is Nothing Then
         If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Calculate MILLISECONDS:", 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
       End If
       ' The first pass shows the full total unrounded; later passes show the remaining time as
       ' adjusted below.
       If blnFirstRun Then
         dblStatusNumber = dblMilliSeconds
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Milliseconds remaining = " & CStr(dblStatusNumber), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
       Else
         dblStatusNumber = dblMilliSeconds - dblElapsedMilliseconds
         ' CInt makes the remainder a whole number of milliseconds before it goes to RoundUp with
         ' the display interval.
         dblStatusNumber = CInt(dblStatusNumber)
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Milliseconds remaining = " & CStr(dblStatusNumber), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         ' Math.Min caps the RoundUp result at the total delay, so the countdown never shows more
         ' than was asked for.
         dblStatusNumber = Math.Min(mobjWin32Helper.RoundUp(dblStatusNumber, ROUNDING_INTERVAL_MILLISECONDS), dblMilliSeconds)

         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Milliseconds remaining (Rounded Up) = " & CStr(dblStatusNumber), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
       End If
       strStatusMilliseconds = CStr(dblStatusNumber)
       If Not mobjDiag Is Nothing Then
         If mobjDiag.IsTraceOn Then
           mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Calculate SECONDS:", 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
           mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "blnFirstRun=" & CStr(blnFirstRun), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
       End If
       ' On the first pass the seconds are formatted to one decimal and a trailing ".0" is
       ' dropped: 2500 ms gives "2.5", and 3000 ms gives "3.0", then "3".
       If blnFirstRun Then
         dblStatusNumber = dblMilliSeconds / 1000
         strStatusSeconds = Format(dblStatusNumber, "0.0")
         If Right(strStatusSeconds, 2) = ".0" Then strStatusSeconds = Left(strStatusSeconds, Len(strStatusSeconds) - 2)
       Else
         dblStatusNumber = dblMilliSeconds - dblElapsedMilliseconds
         dblStatusNumber = CInt(dblStatusNumber)
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Milliseconds remaining = " & CStr(dblStatusNumber), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         dblStatusNumber = Math.Min(mobjWin32Helper.RoundUp(dblStatusNumber, ROUNDING_INTERVAL_SECONDS), dblMilliSeconds)

         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Milliseconds remaining (Rounded Up) = " & CStr(dblStatusNumber), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         dblStatusNumber /= 1000
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Milliseconds to Seconds -> " & CStr(dblStatusNumber), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         ' Later passes use CStr rather than the one-decimal format, so the seconds text shows
         ' whatever fraction is left after rounding and dividing by 1000.
         strStatusSeconds = CStr(dblStatusNumber)
       End If
       If Not mobjDiag Is Nothing Then
         If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "strStatusSeconds='" & strStatusSeconds & "'", 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
       End If
       If Not mobjDiag Is Nothing Then
         If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Calculate MINUTES:", 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
       End If
       If blnFirstRun Then
         ' For 120000 ms this gives 2, formatted "2.0" and trimmed to "2". For 2500 ms it gives
         ' about 0.04, formatted "0.0" and trimmed to "0".
         dblStatusNumber = dblMilliSeconds / 1000 / 60
         strStatusMinutes = Format(dblStatusNumber, "0.0")
         If Right(strStatusMinutes, 2) = ".0" Then strStatusMinutes = Left(strStatusMinutes, Len(strStatusMinutes) - 2)
       Else
         dblStatusNumber = dblMilliSeconds - dblElapsedMilliseconds
         dblStatusNumber = CInt(dblStatusNumber)
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Milliseconds remaining = " & CStr(dblStatusNumber), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         dblStatusNumber = Math.Min(mobjWin32Helper.RoundUp(dblStatusNumber, ROUNDING_INTERVAL_MINUTES), dblMilliSeconds)

         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Milliseconds remaining (Rounded Up) = " & CStr(dblStatusNumber), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         ' The figure is turned into minutes only after being rounded in milliseconds, then
         ' formatted and trimmed the same way as on the first pass.
         dblStatusNumber /= 1000
         dblStatusNumber /= 60
         If Not mobjDiag Is Nothing Then
           If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Milliseconds to Minutes -> " & CStr(dblStatusNumber), 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
         strStatusMinutes = Format(dblStatusNumber, "0.0")
         If Right(strStatusMinutes, 2) = ".0" Then strStatusMinutes = Left(strStatusMinutes, Len(strStatusMinutes) - 2)
       End If
       If Not mobjDiag Is Nothing Then
         If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "strStatusMinutes='" & strStatusMinutes & "'", 1, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
       End If
       ' All three texts are computed on every pass, but only the one matching the configured unit
       ' is shown. Minutes also show seconds in brackets; for example, the first pass of a
       ' 2-minute delay gives "Wait remaining:  2 minutes (120 seconds)".
       strStatus = "Wait remaining:  "
       Select Case enmDelayUnitOfTime
         Case genmDelayUnitsOfTime.delaytimeunitofTimeMilliseconds
           ' The plural "s" is dropped only when the shown figure parses to exactly 1.
           strStatus = strStatus & strStatusMilliseconds & " millisecond" & CStr(IIf(CDbl(strStatusMilliseconds) = 1, "", "s"))
         Case genmDelayUnitsOfTime.delaytimeunitofTimeSeconds
           strStatus = strStatus & strStatusSeconds & " second" & CStr(IIf(CDbl(strStatusSeconds) = 1, "", "s"))
         Case genmDelayUnitsOfTime.delaytimeunitofTimeMinutes
           strStatus = strStatus & strStatusMinutes & " minute" & CStr(IIf(CDbl(strStatusMinutes) = 1, "", "s")) & " (" & strStatusSeconds & " second" & CStr(IIf(CDbl(strStatusSeconds) = 1, "", "s")) & ")"
       End Select
       If Not mobjDiag Is Nothing Then
         If mobjDiag.IsTraceOn Then
           mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "dblEllapsedMilliseconds=" & CStr(dblElapsedMilliseconds), 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
           mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "strStatusMilliseconds='" & strStatusMilliseconds & "'", 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
           mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "strStatusText='" & strStatus & "'", 0, 0, False, genmTraceLineColor.Trace_Black, True, False, -1)
         End If
       End If
       ' The status text goes to the run settings on every pass, so the display refreshes about
       ' once per pause interval.
       mobjRunSettings.UpdateExecutionStatus(strStatus)
       objPauseTimer.Pause(PAUSE_INTERVAL_MILLISECONDS, 1)
       ' Elapsed time is re-read from the full timer after each pause, so the next loop check and
       ' countdown reflect real time rather than a sum of pauses.
       dblElapsedMilliseconds = objFullTimer.GetElapsedMillisecs(False, "")
       ' A break click or a stop state leaves the loop early but still falls through to the
       ' success return below.
       If mobjRunSettings.BreakButtonClicked Then Exit Do
       If mobjRunSettings.RunState = genmRunState.Executing_stop Then Exit Do
       blnFirstRun = False
     Loop
     Execute_Delay = genmExecuteReturn.glngSUCCESS_CONTINUE
   End With

PROC_EXIT:
   ' Cleanup runs for normal, early and error exits. Resume Next keeps one failing step from
   ' skipping the rest, and the status line is cleared so no stale countdown remains.
   On Error Resume Next
   objPauseTimer = Nothing
   objFullTimer = Nothing
   mobjRunSettings.UpdateExecutionStatus("")
   Cursor.Current = Cursors.Default

   If Not mobjDiag Is Nothing Then
     If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.Trace_Black, -1)
   End If
   Exit Function

PROC_ERR:
   ' Any runtime error sets the error return and records Err's number and description as an
   ' unexpected action error. It then runs the same cleanup.
   Execute_Delay = genmExecuteReturn.glngERROR
   mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, Err.Description, System.Reflection.MethodInfo.GetCurrentMethod)
   GoTo PROC_EXIT
 End Function

#End Region
#Region " Execute_DeleteCredential "
 ''' <summary>
 ''' Execute the Delete Credential action.
 ''' </summary>
 ''' <param name="objAction">(Required) Action to be executed.</param>
 ''' <remarks></remarks>
 Public Sub Execute_DeleteCredential(ByRef objAction As FOXProject.CAction)
   ' Deletes project credentials according to DELETETYPE: the listed names, all but the listed
   ' names, or all. Errors are traced and printed, and Resume Next continues with the statement
   ' after the one that failed.
   Const PROCEDURE_NAME As String = "Execute_DeleteCredential"
   Dim i As Integer
   Dim objXProp As FOXCore.CProperties
   Dim enmDeleteType As genmDeleteCredentialDeleteType
   Dim objCredential As FOXCore.CCredential
   Dim strCredentialName As String
   Dim strGUID As String
   Dim blnDelete As Boolean
   Dim intCredentialIndex As Integer
   Dim intErrNumber As Integer
   Dim strErrDesc As String

   On Error GoTo PROC_ERR

   ' Only an action of type Action_DeleteCredential is processed; any other type returns without
   ' changes.
   If objAction.ActionType <> genmPlayListItemType.Action_DeleteCredential Then GoTo PROC_EXIT

   objXProp = objAction.ExtProp

   enmDeleteType = CInt(objXProp.Value("DELETETYPE"))

   Select Case enmDeleteType

     Case genmDeleteCredentialDeleteType.Delete_Credentials_list

       ' i starts at 0 and is incremented before use, so names are read from CREDENTIALNUMBER1
       ' upward until the first missing number. Names not in the project are skipped. For example,
       ' with properties 1, 2 and 4, only the first two names are considered.
       Do
         i += 1
         If objXProp.PropertyExists("CREDENTIALNUMBER" & i) Then
           strCredentialName = CStr(objXProp.Value("CREDENTIALNUMBER" & i))
           If mobjProject.Credentials.ExistsByName(strCredentialName) = True Then
             ' Deletion goes by GUID, which is looked up from the credential's name.
             strGUID = mobjProject.Credentials.CredentialByName(strCredentialName).GUID
             mobjProject.Credentials.DeleteCredential(strGUID)
           End If
         Else
           Exit Do
         End If
       Loop

     Case genmDeleteCredentialDeleteType.Delete_All_Except_listed
       ' Credentials are walked from Count down to 1, so a deletion happens at the current index
       ' rather than ahead of the indices still to be visited.
       For intCredentialIndex = mobjProject.Credentials.Count To 1 Step -1
         objCredential = mobjProject.Credentials.Item(intCredentialIndex)

         blnDelete = True
         ' Scans the numbered names for the current credential; a match clears blnDelete and keeps
         ' that credential.
         Do
           i += 1
           If objXProp.PropertyExists("CREDENTIALNUMBER" & i) Then
             strCredentialName = CStr(objXProp.Value("CREDENTIALNUMBER" & i))
             If strCredentialName = objCredential.Name Then
               blnDelete = False
               ' i is reset to 0 on both exits, so the scan for the next credential starts again
               ' at CREDENTIALNUMBER1.
               i = 0
               Exit Do
             End If
           Else
             ' No match was found before the first missing number, so blnDelete stays True and
             ' this credential is removed.
             i = 0
             Exit Do
           End If
         Loop

         If blnDelete = True Then
           mobjProject.Credentials.DeleteCredential(objCredential.GUID)
         End If
       Next intCredentialIndex

     ' Removes every credential at once without reading any numbered names.
     Case genmDeleteCredentialDeleteType.Delete_All_credentials
       mobjProject.Credentials.DeleteAllCredentials()

   End Select

   objXProp = Nothing


PROC_EXIT:
   On Error Resume Next
   objCredential = Nothing
   Exit Sub

PROC_ERR:
   intErrNumber = Err.Number
   strErrDesc = Err.Description

   If Not mobjDiag Is Nothing Then
     If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNumber, strErrDesc, 0, genmTraceLineColor.Trace_Red, -1)
   End If
   MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNumber, strErrDesc)
   ' Execution continues after the failing statement, so a single bad credential does not stop the
   ' rest of the deletions.
   Resume Next
 End Sub
#End Region
#Region " Execute_DeleteList "
 ''' <summary>
 ''' Execute the Delete List action.
 ''' </summary>
 ''' <param name="objAction">(Required) Action to be executed.</param>
 ''' <remarks></remarks>
 Public Sub Execute_DeleteList(ByRef objAction As FOXProject.CAction)
   ' Deletes lookup lists. A LISTNAME property takes priority and deletes that single list.
   ' Otherwise LISTTYPE chooses between the listed lists, all but the listed lists, all lists, or
   ' LIST_1 only.
   Const PROCEDURE_NAME As String = "Execute_DeleteList"
   Dim strListName As String = String.Empty
   Dim enmDeleteListType As genmDeleteListType
   Dim i As Integer = 1
   On Error GoTo PROC_ERR

   Dim objProps As FOXCore.CProperties
   If objAction.ExtProp.PropertyExists("LISTNAME") Then
     strListName = CStr(objAction.ExtProp.Value("LISTNAME"))
     ' Names pass through token translation and are trimmed before lookup. A name with no matching
     ' list is ignored.
     strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim
     If mobjProject.LookupLists.LookupListExists(strListName) = True Then
       mobjProject.LookupLists.DeleteLookupList(strListName, True)
     End If
   Else
     objProps = objAction.ExtProp
     If objProps.PropertyExists("LISTTYPE") Then
       enmDeleteListType = DirectCast(objProps.Value("LISTTYPE"), genmDeleteListType)
       Select Case enmDeleteListType
         Case genmDeleteListType.Delete_All_lists_except_listed_lists
           Dim blnDeleteTheList As Boolean = True
           Dim strListNameToDelete As String = ""
           ' Project lists are walked from Count down to 1, so deleting the current list happens
           ' at the current index rather than ahead of the lists still to be checked.
           For lstCtr As Integer = mobjProject.LookupLists.Count To 1 Step -1
             blnDeleteTheList = True
             strListNameToDelete = mobjProject.LookupLists.LookupList(lstCtr).Name
             ' i goes back to 1 for each project list, so every list is checked against LIST_1,
             ' LIST_2 and so on, up to the first missing number.
             i = 1
             Do While objProps.PropertyExists("LIST_" & i)
               strListName = CStr(objAction.ExtProp.Value("LIST_" & i))
               strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim
               ' The comparison is case-insensitive through ToUpper; for example, a project list
               ' named Orders is kept if LIST_2 translates to orders.
               If strListNameToDelete.ToUpper = strListName.ToUpper Then
                 blnDeleteTheList = False
                 Exit Do
               End If
               i += 1
             Loop
             If blnDeleteTheList = True Then
               If mobjProject.LookupLists.LookupListExists(strListNameToDelete) = True Then
                 mobjProject.LookupLists.DeleteLookupList(strListNameToDelete, True)
               End If
             End If
           Next lstCtr
         Case genmDeleteListType.Delete_The_listsed_list
           ' Deletes each LIST_n from LIST_1 up to the first gap, ignoring names that match no
           ' project list.
           Do While objProps.PropertyExists("LIST_" & i)
             strListName = CStr(objAction.ExtProp.Value("LIST_" & i))
             strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim
             If mobjProject.LookupLists.LookupListExists(strListName) = True Then
               mobjProject.LookupLists.DeleteLookupList(strListName, True)
             End If
             i += 1
           Loop
         Case genmDeleteListType.Delete_All_lists
           mobjProject.LookupLists.DeleteAllLookupLists(True)
         Case genmDeleteListType.Delete_the_Listed_List
           ' i is still 1 here, so only LIST_1 is considered.
           If objProps.PropertyExists("LIST_" & i) Then
             strListName = CStr(objAction.ExtProp.Value("LIST_" & i))
             strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim
             If mobjProject.LookupLists.LookupListExists(strListName) = True Then
               mobjProject.LookupLists.DeleteLookupList(strListName, True)
             Else
               ' NOP
             End If
           Else
             ' NOP
           End If
         Case Else
           ' An unknown LISTTYPE is traced in red and nothing is deleted.
           If Not mobjDiag Is Nothing Then
             If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Extended property gstrEP_DELETELIST_LISTTYPE is invalid ->" & enmDeleteListType.ToString, 0, 0, True, genmTraceLineColor.Trace_Red, True, False, -1)
           End If
           'NOP
       End Select
     Else
       ' Without either LISTNAME or LISTTYPE, nothing is deleted; the case is only traced.
       If Not mobjDiag Is Nothing Then
         If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Action created in v12 has no DeletelistType property.", 0, 0, True, genmTraceLineColor.Trace_Red, True, False, -1)
       End If
       'NOP
     End If
     objProps = Nothing
   End If

   On Error Resume Next
   Exit Sub

PROC_ERR:
   Dim intErrNumber As Integer = Err.Number
   Dim strErrDesc As String = Err.Description

   If Not mobjDiag Is Nothing Then
     If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNumber, strErrDesc, 0, genmTraceLineColor.Trace_Red, -1)
   End If
   MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNumber, strErrDesc)

   ' Execution continues after the failing statement, so the remaining lists are still processed
   ' after an error.
   Resume Next

 End Sub
#End Region

End Class
