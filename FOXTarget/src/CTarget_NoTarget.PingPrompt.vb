' Carries out several script actions that do not drive a target application: importing a file into
' a lookup list, pausing a Windows service, pinging a host, and showing text and credential
' prompts. Each Execute_ method reads its settings from the action's ExtProp collection and
' resolves tokens through mobjEngine_Tokens before acting. Problems are reported through
' mobjRunSettings.Error_Action.SetError and a False return, not by throwing. Execute_Ping resets
' the class fields mvenmPingResult and mstrPingErrMsg, starts an asynchronous ping whose
' PingCompleted event goes to HandlePingResult, and then polls mvenmPingResult. The prompt methods
' raise ShowPrompt or ShowPromptCredential and read the response back from the variables passed to
' the event.
Imports System.Net.NetworkInformation
Imports System.ServiceProcess
Imports System.Windows.Forms
Imports FOXConstants.CConstants
Imports FOXCore
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXEnum.modEnum
Imports FOXLanguage.CLanguage
Imports FOXTimer
Imports FOXTokens
Imports FOXWin32API
Imports Newtonsoft.Json

Partial Public Class CTarget_NoTarget
    Implements IDisposable

    'Objects instantiated by the constructor that come from other FOX DLLs

    'The Ping results and message.

#Region "Public Custom Events"
#End Region

#Region "***** ACTION EXECUTION: UI *****"

#Region "***** ACTION EXECUTION: OPEN DATA *****"
    ''' <summary>
    ''' Reads the list name, overwrite flag, data source type and source path from the action. Only
    ''' CSV, delimited, fixed-width, POLImport and Excel sources go on to build an import template.
    ''' Columns of disabled creation definitions are dropped and the rest are renamed, and the
    ''' copied table becomes a Data lookup list. Returns True only when the list is created.
    ''' </summary>
    Public Function Execute_OpenList(ByRef objAction As FOXProject.CAction) As Boolean

        'Declare vars and initialize
        Dim strSrc As String = String.Empty
        Dim strListName As String = String.Empty
        Dim enmSaveTo As FOXEnum.genmOpenListSaveTo
        Dim enmDBType As FOXEnum.genmDataSourceType
        Dim blnOverwriteList As Boolean = False
        Dim blnImport As Boolean = False

        On Error GoTo ErrorHandler
        ' Every early exit below reaches SafeExit with this False still in place.
        Execute_OpenList = False

        'Validate arguments
        If objAction Is Nothing Then
            ' Without an action there is nothing to read, so the function fails before touching
            ' ExtProp.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod(), "Function argument has a value of NOTHING.", False)
            Execute_OpenList = False
            GoTo SafeExit
        End If

        'Initialize the properties collection
        With objAction.ExtProp

            'Get list name
            If .PropertyExists("OPENLISTLISTNAME") Then
                strListName = CStr(.Value("OPENLISTLISTNAME"))
                ' Trimming keeps leading or trailing spaces left by token translation out of the
                ' list name.
                strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim
            End If

            'Get 'save to' target
            If .PropertyExists("OPENLISTSAVETO") Then
                enmSaveTo = DirectCast(.Value("OPENLISTSAVETO"), genmOpenListSaveTo)
            End If

            'Get list overwrite
            If .PropertyExists("OPENLISTLISTOVERWRITE") Then
                ' Passed to CreateAndAddLookupList to decide what happens when a list with this
                ' name already exists.
                blnOverwriteList = CBool(.Value("OPENLISTLISTOVERWRITE"))
            End If

            'Get the database type
            If .PropertyExists("DATABASETYPE") Then
                ' When DATABASETYPE is absent, enmDBType keeps its enum default of 0 and so falls
                ' to Case Else below, which rejects the import.
                enmDBType = CType(.Value(CStr(mobjConst.GetConst(CType(70214, FOXConstants.CConstants.genm)))), genmDataSourceType)
            End If

            'Get the template path
            If .PropertyExists("SOURCEPATH") Then
                ' Without SOURCEPATH, strSrc stays empty, and the existence check below fails for
                ' every type except 205.
                strSrc = mobjEngine_Tokens.TranslateEntireString(CStr(.Value(CStr(mobjConst.GetConst(CType(70213, FOXConstants.CConstants.genm))))), False, False)
            End If

            'Bail if the source file doesn't exist
            'PROGRAMMER'S NOTE:
            'Sometimes, the source of an import does NOT point to a file.
            'If this is the case, we skip this check.
            If Not mobjWin32Helper.FileExists(strSrc, True) AndAlso enmDBType <> CType(205, genmDataSourceType) Then
                ' The error is set here, but the return value stays False from the earlier
                ' assignment.
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod(), "The source file does not exist:" & vbCrLf & vbCrLf & strSrc, False)
                GoTo SafeExit
            End If

            'Properly format strSrc, depending on the database type
            Select Case enmDBType

                ' These five formats are the only ones that set blnImport, and so the only ones
                ' that reach the import template.
                Case genmDataSourceType.Csv, genmDataSourceType.Delimited, genmDataSourceType.fixedwidth, genmDataSourceType.POLImport, genmDataSourceType.Excel
                    'Can be imported. Don't do anything.
                    blnImport = True

                ' The table name is appended after "!", so a source of db.mdb and table Orders
                ' gives "db.mdb!Orders". blnImport is still False, so this case also ends at the
                ' error below.
                Case genmDataSourceType.Access
                    blnImport = False
                    strSrc = strSrc & "!" & mobjEngine_Tokens.TranslateEntireString(CStr(.Value("TABLENAME")), False, False)

                ' Every other data source type, including the default 0, is rejected by the same
                ' error message.
                Case Else
                    blnImport = False
            End Select

        End With

        'Process the action
        Dim template As New CImportTemplate

        If blnImport Then
            ' The template is built from the action's own settings, and its records are read from
            ' template.RecordSet below.
            template = mobjProject.CreateImportTemplateFromAction(objAction, True, True)
            template.LanguageEngine = mobjLanguage
        Else
            ' Any source that is not importable gets this message, not only Access files.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod(), "Currently, Access files are not supported." & vbCrLf & vbCrLf & _
                                                                   "Use the 'Open Data' action to import data from Access files.", False)
            GoTo SafeExit
        End If

        'Upgrading pre-14 LOL list to have the adjusted action type
        If enmDBType = genmDataSourceType.POLImport Then
            ' intFieldIndex tracks the column position in RecordSet while lngFieldCount walks the
            ' creation definitions. After a removal the later columns shift left, so the index is
            ' stepped back and then forward again. With definitions A on, B off and C on: A
            ' renames column 0, column 1 is removed, and C renames the new column 1.
            Dim intFieldIndex As Integer = 0

            For lngFieldCount As Integer = 0 To template.CreationDefinitions.Count - 1
                If Not template.CreationDefinitions.Item(lngFieldCount).Enabled Then
                    ' When CanRemove refuses, the column stays in place, keeps its old name and
                    ' the index moves past it.
                    If template.RecordSet.Columns.CanRemove(template.RecordSet.Columns.Item(intFieldIndex)) = True Then
                        template.RecordSet.Columns.Remove(template.RecordSet.Columns.Item(intFieldIndex).ColumnName)
                        intFieldIndex = intFieldIndex - 1
                    End If
                Else
                    'Update the field names to match the newly imported fields.
                    template.RecordSet.Columns.Item(intFieldIndex).ColumnName = template.CreationDefinitions.Item(lngFieldCount).Name
                End If
                intFieldIndex = intFieldIndex + 1
            Next
        Else

            Dim intFieldIndex As Integer = 0
            ' Uses the same column alignment as the POLImport branch: disabled definitions remove
            ' their column and enabled ones rename it to the definition name.
            For lngFieldCount As Integer = 0 To template.CreationDefinitions.Count - 1
                If Not template.CreationDefinitions.Item(lngFieldCount).Enabled Then
                    If template.RecordSet.Columns.CanRemove(template.RecordSet.Columns.Item(intFieldIndex)) = True Then
                        template.RecordSet.Columns.Remove(template.RecordSet.Columns.Item(intFieldIndex).ColumnName)
                        intFieldIndex = intFieldIndex - 1
                    End If
                Else
                    'Update the field names to match the newly imported fields.
                    template.RecordSet.Columns.Item(intFieldIndex).ColumnName = template.CreationDefinitions.Item(lngFieldCount).Name
                End If
                intFieldIndex = intFieldIndex + 1
            Next
        End If

        'Copy the imported records.
        Dim rs As DataTable = template.RecordSet.Copy()

        'Create a lookup list.
        If Not mobjProject.LookupLists.CreateAndAddLookupList(rs, strListName, blnOverwriteList, genmListType.Data) Then
            ' A False result from CreateAndAddLookupList ends the action with a False return. No
            ' error is set at this point.
            GoTo SafeExit
        End If

        'Return Value
        Execute_OpenList = True

' Resume Next here stops a failure during cleanup from jumping back into ErrorHandler.
SafeExit:
        On Error Resume Next
        rs = Nothing
        template = Nothing

        Exit Function

' Traces the error when tracing is on, prints it through MyPrintErr, and then finishes through
' SafeExit with a False result.
ErrorHandler:
        Dim intErl As Int32 = 0
        Dim lngErrNum As Int32 = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, intErl)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

        ' An error ends the method through SafeExit, and the return value is False.
        Execute_OpenList = False
        Resume SafeExit

    End Function

#End Region

    ''' <summary>
    ''' Pauses the named service through SetServiceState, optionally with a timeout in seconds. When
    ''' the call fails, the message it returns decides whether a not-found error or a runtime error
    ''' is set. The status text is set before the work and cleared at SafeExit.
    ''' </summary>
    Public Sub Execute_PauseService(ByRef objAction As FOXProject.CAction)

        Dim strServiceName As String
        Dim blnTimeoutChecked As Boolean = False
        Dim strTimeoutText As String = String.Empty
        Dim intTimeoutSecs As Int32 = 0
        Dim strMsg As String = String.Empty

        On Error GoTo ErrorHandler

        ' Update Status
        mobjRunSettings.UpdateExecutionStatus("Pausing service...")
        ' Collect Data
        strServiceName = CStr(objAction.ExtProp.Value("SERVICE"))
        strServiceName = mobjEngine_Tokens.TranslateEntireString(strServiceName, False, False)

        ' TIMEOUT
        blnTimeoutChecked = CBool(objAction.ExtProp.Value("ENFORCETIMEOUT"))
        ' A timeout value that is not numeric does not fail the action. It turns timeout
        ' enforcement off, so "abc" gives 0 seconds and no timeout.
        If blnTimeoutChecked Then
            strTimeoutText = CStr(objAction.ExtProp.Value("TIMEOUTSECS"))
            strTimeoutText = mobjEngine_Tokens.TranslateEntireString(strTimeoutText, False, False)
            If IsNumeric(strTimeoutText) Then
                ' CInt rounds a fractional value such as "2.6" to 3.
                intTimeoutSecs = CInt(strTimeoutText)
            Else
                intTimeoutSecs = 0
                blnTimeoutChecked = False
            End If
        End If

        ' Call Pause
        If Not (mobjWin32Helper.SetServiceState(strServiceName, ServiceControllerStatus.Paused, strMsg, blnTimeoutChecked, intTimeoutSecs)) Then
            ' The check is an exact string comparison. Any other wording of a not-found message is
            ' reported as a ScriptRuntimeErr.
            If strMsg = "The service could not be found." Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ExpectedObjNotFoundErr, System.Reflection.MethodBase.GetCurrentMethod(), strMsg, False)
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod(), strMsg, False)
            End If
        End If

SafeExit:
        On Error Resume Next
        ' Update Status
        mobjRunSettings.UpdateExecutionStatus("")
        Exit Sub
ErrorHandler:
        ' return the error code
        Dim intErl As Int32 = 0
        Dim lngErrNum As Int32 = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, intErl)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

        ' Resume Next continues with the statement after the one that failed, so the method can
        ' still reach SafeExit and clear the status.
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True only when mvenmPingResult becomes Success before the timeout. blnHasFailed
    ''' marks configuration or output problems, which are reported as action errors. An unreachable
    ''' host only produces a trace line and a False return, and the "True" or "False" result is
    ''' still written to the destination.
    ''' </summary>
    Public Function Execute_Ping(ByRef objAction As FOXProject.CAction) As Boolean

        ' Variable DECs
        Const PING_PAUSE_MS As Int32 = 250

        'Declare existing properties.
        Dim strSrc As String = String.Empty
        Dim strTimeOutNum As String = String.Empty
        Dim intTimeOutNum As Int32 = 0
        ' Starts at 0 and is replaced by the PING_TIMEOUTUNITS value. Any value that is not
        ' seconds, minutes or milliseconds fails the action.
        Dim enmTimeoutFormat As FOXEnum.genmPingTimeoutUnits = 0
        Dim strFailureDescription As String = String.Empty

        'Declare the high performance timer.
        Dim objHighPerformanceTimer As CHighPerformanceTimer = Nothing

        'Declare the ping buffer
        Dim bytBuffer As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10,
            11, 12, 13, 14, 15, 16, 17, 18,
            19, 20, 21, 22, 23, 24, 25, 26,
            27, 28, 29, 30, 31, 32}

        'Declare the ping timer.
        Dim objPingTimer As CHighPerformanceTimer = Nothing

        'Declare the ping machine object
        Dim objPingMachine As Ping = Nothing


        'Declare the existing save to destinations.
        Dim strSaveCacheTo As String = String.Empty
        Dim blnSaveToVariable As Boolean = False
        Dim strSaveToVariable As String = String.Empty
        Dim strSaveToUDF As String = String.Empty
        Dim intMaxLength As Int32 = 0

        'Declare error handlers and tracers
        Dim blnAsynchronous As Boolean = False
        ' blnHasFailed is the only flag that leads to SetError at SafeExit, while
        ' strFailureDescription can be set without it.
        Dim blnHasFailed As Boolean = False

        'Set procedure defaults.
        On Error GoTo ErrorHandler
        ' Clearing the shared result first means a Success left by an earlier ping cannot satisfy
        ' this call.
        mvenmPingResult = genmPingResult.None
        mstrPingErrMsg = String.Empty
        If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.LevelFour)

        'Go get the host entered by the user.
        If objAction Is Nothing Then

            ' With no action the result stays None, so the function returns False and SafeExit
            ' reports this description.
            strFailureDescription = "No Action provided."
            blnHasFailed = True

        Else
            With objAction.ExtProp
                'Collect the host to be pinged.
                strSrc = .Value("PING_HOST").ToString
                strSrc = mobjEngine_Tokens.TranslateEntireString(strSrc, False, False)

                'Collect the timeout.
                strTimeOutNum = .Value("PING_TIMEOUT").ToString
                strTimeOutNum = mobjEngine_Tokens.TranslateEntireString(strTimeOutNum, False, False)

                'Verify that the timeout is numeric.
                If Not IsNumeric(strTimeOutNum) Then
                    strFailureDescription = "The timeout value is invalid."
                    blnHasFailed = True
                    ' Leaves before the Ping object exists. SafeExit skips the unsubscribe because
                    ' blnAsynchronous is still False.
                    GoTo SafeExit
                Else
                    intTimeOutNum = CInt(strTimeOutNum)
                End If

                'Collect the timeout format and convert to milliseconds.
                enmTimeoutFormat = DirectCast(.Value("PING_TIMEOUTUNITS"), genmPingTimeoutUnits)
                ' Converts to milliseconds: 5 seconds becomes 5000, and 2 minutes becomes 120000.
                ' Very large values overflow Int32 and go to ErrorHandler.
                Select Case enmTimeoutFormat
                    Case genmPingTimeoutUnits.Seconds
                        intTimeOutNum = intTimeOutNum * 1000
                    Case genmPingTimeoutUnits.Minutes
                        intTimeOutNum = intTimeOutNum * 1000 * 60
                    Case genmPingTimeoutUnits.Milliseconds
                        'Do nothing.
                    Case Else
                        strFailureDescription = "Unexpected timeout units."
                        blnHasFailed = True
                        GoTo SafeExit
                End Select

                'Verify that the timeout is not less than 0.
                intTimeOutNum = Math.Max(intTimeOutNum, 0)

                'Collect the save to destination.
                strSaveCacheTo = .Value("PING_SAVETO")
                ' The destination is expected as "[%name]" for a variable or "[!name]" for a
                ' field. Mid drops the two-character prefix and the last character, so "[%Result]"
                ' (9 characters) gives Mid(…, 3, 6) = "Result".
                Select Case Mid(strSaveCacheTo, 1, 2)
                    Case "[%"
                        blnSaveToVariable = True
                        strSaveToVariable = Mid(strSaveCacheTo, 3, Len(strSaveCacheTo) - 3)
                    Case "[!"
                        blnSaveToVariable = False
                        strSaveToUDF = Mid(strSaveCacheTo, 3, Len(strSaveCacheTo) - 3)
                    Case Else
                        strFailureDescription = "Invalid save to destination."
                        blnHasFailed = True
                        GoTo SafeExit
                End Select

            End With

            'Log the host to be pinged.
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then
                ' Logs the translated host and the timeout after conversion to milliseconds.
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Host: " & strSrc)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Timeout (ms): " & CStr(intTimeOutNum))
            End If

            'Update the execution status
            mobjRunSettings.UpdateExecutionStatus("Pinging " & strSrc & "...")

            'Initialize the ping machine
            objPingMachine = New Ping

            'Initialize events.
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE connecting .PingCompleted event handler.")
            ' The handler is attached before SendAsync so the completion cannot be missed.
            ' blnAsynchronous tells SafeExit that it still has to detach it.
            AddHandler objPingMachine.PingCompleted, AddressOf HandlePingResult
            blnAsynchronous = True
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER connecting .PingCompleted event handler.")

            'Initiate the asynchronous ping and wait.
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE starting the asynchronous ping.")

            ' Reset again right before sending, so only this request's completion can change the
            ' result that the loop checks.
            mvenmPingResult = genmPingResult.None
            mstrPingErrMsg = String.Empty
            ' Sends the 32-byte buffer with the timeout in milliseconds and passes the host as the
            ' user token.
            Call objPingMachine.SendAsync(strSrc, intTimeOutNum, bytBuffer, strSrc)

            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER starting the asynchronous ping.")

            ' Polls until the result is Success or the elapsed time reaches the timeout. A result
            ' other than Success does not end the wait early, so with a 3000 ms timeout a failed
            ' reply still waits the full 3000 ms. A timeout of 0 ends the loop on its first pass
            ' unless Success is already set.
            objPingTimer = New CHighPerformanceTimer
            objPingTimer.StartTimer()

            While True
                Select Case mvenmPingResult
                    Case genmPingResult.Success
                        'Ping successful, break.
                        Exit While
                    Case Else
                        If Not objPingTimer.GetElapsedMillisecs() < intTimeOutNum Then
                            'Ping reached it's timeout.
                            Exit While
                        End If
                End Select

                'Verify that the break button has not been clicked.
                If mobjRunSettings.BreakButtonClicked Then
                    ' The break button aborts the script and skips writing any result. SafeExit
                    ' still detaches the handler and disposes the ping.
                    mobjAbort.AbortScript(genmAbortCondition.ScriptAbort)
                    GoTo SafeExit
                End If

                'Verify that the script is not in paused run state.
                If mobjRunSettings.RunState = genmRunState.Paused Then
                    ' A paused run state cannot wait here, so the script is aborted with the
                    ' pause-failure condition.
                    mobjAbort.AbortScript(genmAbortCondition.PauseFailureForManualRunMode)
                    GoTo SafeExit
                End If

                ' DoEvents keeps the UI responsive and lets queued messages run on this thread,
                ' which can include the PingCompleted callback.
                Application.DoEvents()

                'Check again.
            End While

            'Cleanup events.
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE disconnecting .PingCompleted event handler.")
            ' Detaching before the output step means a late completion cannot change
            ' mvenmPingResult while it is being written.
            RemoveHandler objPingMachine.PingCompleted, AddressOf HandlePingResult
            blnAsynchronous = False
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER disconnecting .PingCompleted event handler.")

            'Verify that the ping was successful.
            If mvenmPingResult <> genmPingResult.Success Then
                ' Only the description is set. blnHasFailed stays False, so an unanswered ping is
                ' traced but not raised as an action error.
                strFailureDescription = "The ping failed: " & strSrc
            End If

            'Output successful result
            If blnSaveToVariable Then
                'Output to Variable
                If mobjVariables Is Nothing Then
                    strFailureDescription = "Unable to access variables."
                    blnHasFailed = True
                ElseIf mobjVariables.VariableExists(strSaveToVariable) = False Then
                    strFailureDescription = "The save to destination is invalid: " & strSaveToVariable
                    blnHasFailed = True
                Else
                    ' The variable receives the text "True" or "False", whether or not the ping
                    ' succeeded.
                    Call mobjVariables.SetVariableValue(strSaveToVariable, IIf(mvenmPingResult = genmPingResult.Success, "True", "False").ToString, True)
                End If
            Else
                'Output to UDF
                If mobjDataEng.RecIsNothing Then
                    strFailureDescription = "The save to destination is invalid."
                    blnHasFailed = True
                ElseIf mobjDataEng.FieldExists(strSaveToUDF) = False Then
                    strFailureDescription = "The save to destination is invalid: " & strSaveToUDF
                    blnHasFailed = True
                ElseIf mobjDataEng.IsProtectedField(strSaveToUDF) Then
                    ' The language resource text has its ~#1 placeholder replaced with the field
                    ' name.
                    strFailureDescription = mobjLanguage.Lang("TARGET_GENERAL_ERROR_PROTECTEDFIELD").Replace("~#1", strSaveToUDF)
                    blnHasFailed = True
                Else
                    intMaxLength = mobjDataEng.FieldSize(strSaveToUDF)

                    ' Five characters is the length of "False", the longer of the two values that
                    ' can be written.
                    If intMaxLength < 5 Then
                        strFailureDescription = "The destination field must support minimum length of 5."
                        blnHasFailed = True
                    Else
                        If mobjDataEng.SetFieldVal(strSaveToUDF, IIf(mvenmPingResult = genmPingResult.Success, "True", "False").ToString) = False Then
                            strFailureDescription = "Unable to save the results to the save to destination."
                            blnHasFailed = True
                        End If
                    End If
                End If
            End If
        End If

' Reached on both the normal path and every GoTo. Resume Next keeps each cleanup step running even
' if an earlier one fails.
SafeExit:
        'We need to immediately unsubscribe from the event.
        On Error Resume Next
        ' Detaches only when the handler is still attached, which covers the break and pause exits
        ' from the wait loop.
        If blnAsynchronous Then
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE disconnecting .PingCompleted event handler.")
            RemoveHandler objPingMachine.PingCompleted, AddressOf HandlePingResult
            blnAsynchronous = False
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER disconnecting .PingCompleted event handler.")
        End If

        'Save the results of the ping, write the extra pause...
        objHighPerformanceTimer = Nothing

        'Dispose of any objects that might exist.
        If objPingMachine Is Nothing = False Then
            ' Disposing releases the Ping object after its handler is detached.
            objPingMachine.Dispose()
            objPingMachine = Nothing
        End If

        'Provide the required pause.
        objHighPerformanceTimer = New CHighPerformanceTimer
        ' Every call waits this 250 ms pause, including validation failures and aborts.
        objHighPerformanceTimer.Pause(PING_PAUSE_MS)
        If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Post ping delay complete (" & PING_PAUSE_MS.ToString & " ms).")


        'Update the execution status
        mobjRunSettings.UpdateExecutionStatus("")

        'Note any failure reasons.
        If mvenmPingResult <> genmPingResult.Success Then
            ' The failure description goes only to the trace here. It becomes an action error only
            ' when blnHasFailed is set.
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strFailureDescription)
        End If

        'Failure handler
        If blnHasFailed Then
            ' All configuration and output problems are reported here, once, after cleanup.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod(), strFailureDescription, False)
        End If

        'Return Value
        Execute_Ping = IIf(mvenmPingResult = genmPingResult.Success, True, False)

        If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.LevelFour)

        Exit Function
' Resume Next continues after the statement that failed, so the body can keep running and still
' reach SafeExit and the return value.
ErrorHandler:
        Dim intErl As Int32 = 0
        Dim lngErrNum As Int32 = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, intErl)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

        Resume Next
    End Function

#End Region

#Region "***** ACTION EXECUTION: PROMPT *****"

    ''' <summary>
    ''' Both destinations are resolved to their last token, and the bracketed name is stripped to a
    ''' variable name that must exist. The input destination is required and the button destination
    ''' is optional. After the window steps, ShowPrompt is raised, and the reply text and button are
    ''' written only when the event reports success.
    ''' </summary>
    Public Function Execute_Prompt(ByRef objAction As FOXProject.CAction) As Boolean

        'Declare vars
        Dim enmClickedButton As FOXEnum.genmMsgBoxResult
        Dim blnSuccess As Boolean
        Dim strPrompt As String = ""
        Dim strInputDest As String
        Dim strButtonDest As String

        On Error GoTo ErrorHandler

        'Default to failure.
        Execute_Prompt = False

        'Input To
        strInputDest = CStr(objAction.ExtProp.Value("PROMPTSENDINPUTTO"))
        strInputDest = mobjEngine_Tokens.TranslateDownToLastToken(strInputDest)

        ' The destination must be longer than 3 characters so that stripping leaves a name;
        ' "[%Name]" gives "Name". A shorter value fails with a False return.
        If Len(strInputDest) > 3 Then
            strInputDest = Mid(strInputDest, 3, Len(strInputDest) - 3)
            If mobjVariables.VariableExists(strInputDest) = False Then
                'Error - invalid save to destination.
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod(), "Invalid Destination.", False)
                Exit Function
            End If
        Else
            'Error - invalid save to destination.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod(), "Invalid Destination.", False)
            Exit Function
        End If

        'Button Select To
        strButtonDest = CStr(objAction.ExtProp.Value("PROMPTSENDRESPONSETO"))
        strButtonDest = mobjEngine_Tokens.TranslateDownToLastToken(strButtonDest)

        ' An empty button destination is allowed and means the clicked button is not recorded.
        If strButtonDest <> "" Then
            If strButtonDest.Length > 3 Then
                ' Uses the same stripping as the input destination: two leading characters and the
                ' last one are removed.
                strButtonDest = Mid(strButtonDest, 3, strButtonDest.Length - 3)
                If mobjVariables.VariableExists(strButtonDest) = False Then
                    'Error - invalid save to destination.
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod(), "Invalid Destination.", False)
                    Exit Function
                End If
            Else
                'Error - invalid save to destination.
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod(), "Invalid Destination.", False)
                Exit Function
            End If
        End If

        'Interact with the cached application's desktop if the cached application is ALIVE.
        If mobjSessionSettings.OpMode = genmOpMode.OpMode_Live AndAlso mobjRunSettings.Mode = genmMode.Normal Then
            'Also restore the app if it's minimized.
            If mobjFTWin32API.IsIconic_API(mobjSessionSettings.FTAppHandle) = False Then mobjWin32Helper.ActivateWindow(mobjSessionSettings.FTAppHandle)
        End If
        'Bring the window to focus and suspend keyboard input to the target app.
        Call mobjWin32Helper.SetFocus(mobjSessionSettings.FTAppHandle)

        'Raise the prompt event.
        RaiseEvent ShowPrompt(objAction, strPrompt, enmClickedButton, blnSuccess)

        'Write the result to the variable specified in the 'Send input to' or 'Push button' parameter.
        If blnSuccess Then
            ' The input text is written first. The button variable, when there is one, is True
            ' only for OK and False for any other button.
            Call mobjVariables.SetVariableValue(strInputDest, strPrompt, True)
            If strButtonDest <> "" Then
                If enmClickedButton = genmMsgBoxResult.OK Then
                    Call mobjVariables.SetVariableValue(strButtonDest, True, True)
                Else
                    Call mobjVariables.SetVariableValue(strButtonDest, False, True)
                End If
            End If
        End If

        'Return the result.
        Execute_Prompt = blnSuccess

        'Normal exit point
        Exit Function

' Traces and prints the error, then Resume Next continues with the statement after the one that
' failed.
ErrorHandler:
        ' return the error code
        Dim intErl As Int32 = 0
        Dim lngErrNum As Int32 = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, intErl)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

        Resume Next
    End Function

    ''' <summary>
    ''' Looks up the named credential before any UI is shown, so a missing credential fails without
    ''' prompting. ShowPromptCredential is raised, and when it reports success the credential's
    ''' username and password are replaced with the values entered.
    ''' </summary>
    Public Function Execute_CredentialPrompt(ByRef objAction As FOXProject.CAction) As Boolean

        'Declare vars
        Dim strCredentialName As String = String.Empty
        Dim objCredential As CCredential = Nothing
        Dim strUsername As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim enmClickedButton As FOXEnum.genmMsgBoxResult = Nothing
        Dim blnSuccess As Boolean = False

        On Error GoTo ErrorHandler

        With objAction.ExtProp
            'Get credential name
            If .PropertyExists("CREDENTIALPROMPTCREDENTIAL") Then
                strCredentialName = CStr(.Value("CREDENTIALPROMPTCREDENTIAL"))
                ' Without CREDENTIALPROMPTCREDENTIAL the name stays empty and is still passed to
                ' the lookup below.
                strCredentialName = mobjEngine_Tokens.TranslateEntireString(strCredentialName, False, False)
            End If
        End With

        'Check if the credential exists before continuing.
        If mobjProject.Credentials.ExistsByName(strCredentialName) Then
            ' The same object from the project's credential collection is later updated with the
            ' prompt's values.
            objCredential = mobjProject.Credentials.CredentialByName(strCredentialName)
        Else
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Credential DOES NOT exist!", , , True, genmTraceLineColor.AdminLevel)
            ' The error text comes from the language resource, and the function returns False
            ' through SafeExit.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.ScriptRuntimeErr, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_SETCREDENTIAL_ERROR_DOESNOTEXIST"), False)
            GoTo SafeExit
        End If

        'Interact with the cached application's desktop if the cached application is ALIVE.
        If mobjSessionSettings.OpMode = genmOpMode.OpMode_Live AndAlso mobjRunSettings.Mode = genmMode.Normal Then
            'Also restore the app if it's minimized.
            If mobjFTWin32API.IsIconic_API(mobjSessionSettings.FTAppHandle) = False Then mobjWin32Helper.ActivateWindow(mobjSessionSettings.FTAppHandle)
        End If
        'Bring the window to focus and suspend keyboard input to the target app.
        Call mobjWin32Helper.SetFocus(mobjSessionSettings.FTAppHandle)

        'Raise the prompt event.
        RaiseEvent ShowPromptCredential(objAction, strCredentialName, strUsername, strPassword, enmClickedButton, blnSuccess)

        'If successful, update the credential object.
        If blnSuccess Then
            ' Runs only after a successful prompt. The password goes through SetPassword, while
            ' the username is assigned directly.
            objCredential.Username = strUsername
            objCredential.SetPassword(strPassword)
        End If

        'Return the result.
        Execute_CredentialPrompt = blnSuccess

' Reached both after a normal prompt and after a missing credential.
SafeExit:
        'Intentional DirtyClean
        On Error Resume Next
        ' Clears the locals, including the ones that held the entered username and password text.
        enmClickedButton = Nothing
        objCredential = Nothing
        strUsername = Nothing
        strPassword = Nothing

        'Normal exit point
        Exit Function

' Traces and prints the error, then Resume Next continues with the statement after the one that
' failed.
ErrorHandler:
        ' return the error code
        Dim intErl As Int32 = 0
        Dim lngErrNum As Int32 = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, intErl)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

        Resume Next
    End Function

#End Region

End Class
