' Handles the bot-manager side of a session. It takes one record at a time, runs the loaded script
' project on it, and lets a run be paused or an errored bot be recovered. Each of these three
' entry points returns an object array whose slot 0 is the exe version, followed by the record
' (for data work) and the BotRunState/BotRunState_Detail pair. The entry points share state:
' mobjCurrentRecord, mobjBotRunState, mobjRun's RunSettings and Abort objects, and the engine
' database's RPABotRecord. PauseRunningBot sets PausedByMgr and aborts with AbortFromPauseButton,
' which ProcessBotRecord checks once its run returns. The remaining methods only forward requests
' to subscribers by raising events.
Option Strict On
Option Explicit On

Imports FOXClientLicense.modEncDec
Imports FOXConstants.modConstants
Imports FOXDiag.modDiag
Imports FOXCore
Imports FOXEnum.modEnum
Imports FOXEncryption
Imports FOXProject
Imports DraroRa
Imports FOXTechImages.modImages
Imports IxsaZo.modNwC
Imports FOXTechSlack.modSlack
Imports LandeZa.modSQL
Imports FOXTechPDF.modPDF
Imports FOXTechFTP.modFTP
Imports GalvaTor.modEmail
Imports FOXBrowser.modBrowser
Imports FOXWin32API.modWin32API
Imports FOXTargetTech
Imports MibeVik.modExcel
Imports System.Threading.Thread
Imports System.Drawing
Imports FOXEncrypt.modEncrypt
Imports FOXCollection
Imports FOXWin32.modWin32
Imports FOXSendInput.modSendInput

Partial Public Class CSession
    Implements IDisposable, IControlCore, ISession

    ''' <summary>
    ''' Stops the script that is running through the abort mechanism and reports the bot state that
    ''' results. The size of the returned array depends on the job kind. A solo job gets three
    ''' slots: version, state and detail. A data job gets four: version, current record, state and
    ''' detail. intThreadID is used only to tag trace output.
    ''' </summary>
    Public Function PauseRunningBot(ByVal intThreadID As Integer) As Object()
        On Error GoTo ErrHandler1

        Dim objErrArray() As Object

        ' The same IsRunningSoloJob flag is read again near the end to choose which slots to fill.
        ' ReDim(2) gives elements 0 to 2 and ReDim(3) gives elements 0 to 3, so the record only
        ' has room in the data-job array.
        If mobjRun.RunSettings.IsRunningSoloJob Then

            If Not (mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Entering -> call to ResumeRunningBot for a 'SOLO JOB'.")
            End If

            ReDim objErrArray(2)
            objErrArray(0) = mobjSessionSettings.GetExeVersionAsString()
        Else
            If Not (mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Entering -> call to ResumeRunningBot for a 'DATA JOB'.")
            End If

            ReDim objErrArray(3)
            objErrArray(0) = mobjSessionSettings.GetExeVersionAsString()
        End If

        ' The return value is bound to the array here, and arrays are references, so slots written
        ' later are visible to the caller. If an error jumps to ErrHandler1 partway through, the
        ' caller still gets the version plus any slots already written, and the rest stay Nothing.
        PauseRunningBot = objErrArray

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(),, , intThreadID)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef -> Check for Error_Action.ErrorOccurred()")
            End If
        End If

        ' Any leftover error is cleared before the abort. That way ErrorOccurred, which is tested
        ' right after AbortScript, reflects only the outcome of the abort and not an earlier
        ' failure.
        If mobjRun.RunSettings.Error_Action.ErrorOccurred Then
            If Not (mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjRun.RunSettings.Error_Action.ErrorOccurred = 'True' Reset the Error object Before we start.", , , , genmTraceLineColor.Red)
            End If

            mobjRun.RunSettings.Error_Action.ClearError()
        End If

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to Error_Action.ClearError()")
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Set mobjSession.Run.RunState = genmRunState.Pause -> Triggers 'Pause' Button to CHANGE into a 'Play' Button")
            End If
        End If

        ' PausedByMgr has to be set before AbortScript runs. When ProcessBotRecord's run comes
        ' back with AbortFromPauseButton, it reads this flag to choose BotPaused over BotRunning
        ' as the detail it reports.
        mobjRun.RunSettings.PausedByMgr = True
        mobjRun.RunState = genmRunState.Pause

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Call mobjSession.Run.abort.AbortScript(genmAbortCondition_AbortFromPauseButton) -> This will IMMEDIATELY HALT a Running Script!")
            End If
        End If

        ' The condition passed here, AbortFromPauseButton, is the same one ProcessBotRecord
        ' matches in its Select Case after RunScriptProject returns. Passing a different condition
        ' would send that run down another branch.
        mobjRun.Abort.AbortScript(genmAbortCondition.AbortFromPauseButton, False)

        If mobjRun.RunSettings.Error_Action.ErrorOccurred = False Then
            If Not (mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn() Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to  mobjRun.Abort.AbortScript(genmAbortCondition.AbortFromPauseButton) = SUCCESS!",,, True)
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjRun.RunSettings.Error_Action.ErrorOccurred = False")
                End If
            End If
        Else
            If Not (mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn() Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to  mobjRun.Abort.AbortScript(genmAbortCondition.AbortFromPauseButton) = FAILED!",,, True)
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjRun.RunSettings.Error_Action.ErrorOccurred = True")
                End If
            End If

            'This handles the Error agent to handle ALL cases (Including if an Error has occurred, if the BOT is still 'active', etc.)
            mobjBotRunState.BotRunState = genmBotRunState.CloseByMgrError
            ' ResolveBotError decides the outcome. Only when it returns False is the detail forced
            ' to BotError here; when it returns True, this method does not change the detail.
            If ResolveBotError() = False Then mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.BotError
        End If

        ' Solo jobs carry no record, so state and detail go into slots 1 and 2. Data jobs shift
        ' them to slots 2 and 3 so that slot 1 can hold the record.
        If mobjRun.RunSettings.IsRunningSoloJob Then
            If Not (mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Exiting -> call to ResumeRunningBot for a 'SOLO JOB'.")
            End If

            'Send back to the Robot... (NOTE: State and StateDetail are not changed by the Pause Bot function ... just passed back to the Bot EXE...
            objErrArray(1) = mobjBotRunState.BotRunState
            objErrArray(2) = mobjBotRunState.BotRunState_Detail
        Else
            If Not (mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Exitinng -> call to ResumeRunningBot for a 'DATA JOB'.")
            End If

            ' Set the session RPABotRecord, to be passed back to the Botmanager... An idle bot that has had
            ' no record yet passes back Nothing as its record, and still its state.
            If mobjCurrentRecord IsNot Nothing Then mobjCurrentRecord.FieldValueDictionary = mobjEngine_Database.RPABotRecord

            'Send back to the Robot... (NOTE: State and StateDetail are not changed by the ResumeBot function ... just passed back to the Bot EXE...
            objErrArray(1) = mobjCurrentRecord
            objErrArray(2) = mobjBotRunState.BotRunState
            objErrArray(3) = mobjBotRunState.BotRunState_Detail
        End If

' This label is reached in two ways: by falling through after normal completion, and by GoTo from
' ErrHandler1. The returned state pair is therefore traced on both the success path and the error
' path.
ErrHandler:

        ' From this point on, errors raised while tracing are ignored, so a tracing failure cannot
        ' stop the already-bound array from being returned.
        On Error Resume Next

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                  "RETURN the BotRunState: " & mobjBotRunState.BotRunState.ToString & ")",
                                  ,
                                  ,
                                  ,
                                  genmTraceLineColor.black,,, intThreadID)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                  "RETURN the BotRunState_Detail: " & mobjBotRunState.BotRunState_Detail.ToString & ")",
                                  ,
                                  ,
                                  ,
                                  genmTraceLineColor.black,,, intThreadID)
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)
            End If
        End If

        Exit Function

' Captures Err.Number and Err.Description before any other call can reset them, logs them, and
' then jumps back into the exit section so the array is still traced and returned.
ErrHandler1:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription,,, intThreadID)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        GoTo ErrHandler
    End Function

    ''' <summary>
    ''' Runs the loaded script project once against a single record handed over by the bot manager,
    ''' and returns version, record, state and detail in four slots. The record is kept in
    ''' mobjCurrentRecord, which PauseRunningBot also reads. Its field dictionary is passed to the
    ''' engine database before the run and taken back from it afterwards.
    ''' </summary>
    Public Function ProcessBotRecord(ByRef objRecord As CRecord) As Object()
        Dim intThreadID As Integer = CurrentThread.ManagedThreadId
        ' Only ErrHandler sets this flag. Because the handler resumes at the next statement, a
        ' runtime error does not end the method; the flag is what records it, and the Case Else
        ' branch checks it when deciding between success and error.
        Dim blnRecordFailed As Boolean = False

        On Error GoTo ErrHandler

        Dim objErrArray() As Object

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)
        End If

        ' The array is pre-filled with the record and the error pair CloseByMgrError/BotError. The
        ' caller therefore receives an error state unless a branch of the Select below overwrites
        ' slots 2 and 3.
        ReDim objErrArray(3)
        objErrArray(0) = mobjSessionSettings.GetExeVersionAsString()
        objErrArray(1) = objRecord
        objErrArray(2) = genmBotRunState.CloseByMgrError
        objErrArray(3) = genmBotRunState_Detail.BotError

        ' Binding the array as the return value this early means later slot writes reach the
        ' caller, even when errors were skipped along the way.
        ProcessBotRecord = objErrArray

        ' From here on PauseRunningBot works with this same record when it reports a data job.
        mobjCurrentRecord = objRecord

        UpdateRecord(mobjCurrentRecord)

        ' Set the session RPABotRecord...
        mobjEngine_Database.RPABotRecord = mobjCurrentRecord.FieldValueDictionary
        ' RPABotMode stays True only while the script runs. Afterwards the pause branch and the
        ' default branch switch it off; the close-me branch leaves it as is and closes the project
        ' instead.
        mobjEngine_Database.RPABotMode = True

        ' Initialize the Session BotRunState...
        mobjBotRunState.BotRunState = genmBotRunState.LoadScriptProjectSuccess
        mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.BotView 'Bot UI needs to be visible for executing the Task...

        ' SET the mode to Run ...
        mobjRun.RunState = genmRunState.Run

        ' The stack is rewound to the top of the startup task so the run begins there, whatever
        ' position a previous run left it in.
        mobjRun.Stack.ResetToTopOfStartupTask()

        ' Run the Script... (Note: The STARTUP Task needs to be specified in the ProjectSetup.xml Settings file before this will work.)
        mobjRun.RunScriptProject(False, False)

        ' Once the run returns, AbortCondition tells how it ended. There are three cases: a pause
        ' requested through PauseRunningBot, a close-me action inside the script, and anything
        ' else, including a normal finish, which is treated as a finished record.
        Select Case mobjRun.Abort.AbortCondition

            Case genmAbortCondition.AbortFromPauseButton

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to  mmobjRun.RunScriptProject(False)() mobjRun.Abort.AbortCondition = AbortFromPauseButton!")
                    End If
                End If

                ' A paused run reports CloseToMgrErrorActive, and PausedByMgr picks the detail.
                ' For example, after PauseRunningBot has set PausedByMgr to True, the returned
                ' pair is CloseToMgrErrorActive/BotPaused. Without that flag the pair is
                ' CloseToMgrErrorActive/BotRunning.
                mobjBotRunState.BotRunState = genmBotRunState.CloseToMgrErrorActive

                'Added this check to help determine if the BOT was 'paused' by the user to set the:
                ' RunState and RunStateDetail appropriately...
                If mobjRun.RunSettings.PausedByMgr = True Then
                    mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.BotPaused
                Else
                    mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.BotRunning
                End If

                mobjEngine_Database.RPABotMode = False

                ' Set the session RPABotRecord, to be passed back to the Botmanager...
                mobjCurrentRecord.FieldValueDictionary = mobjEngine_Database.RPABotRecord
                ' Slots 1 to 3 are refreshed so the caller sees the record as the engine database
                ' holds it at the moment of the pause.
                objErrArray(1) = mobjCurrentRecord
                objErrArray(2) = mobjBotRunState.BotRunState
                objErrArray(3) = mobjBotRunState.BotRunState_Detail

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "RETURN the BotRunState: " & mobjBotRunState.BotRunState.ToString & ")", , , , , , , intThreadID)
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "RETURN the BotRunState_Detail: " & mobjBotRunState.BotRunState_Detail.ToString & ")", , , , , , , intThreadID)
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "RETURN the Record: RecordNumber(" & mobjCurrentRecord.RecordNumber & "), QueueItemID(" & mobjCurrentRecord.QueueItemID & "), ProjectID(" & mobjCurrentRecord.ProjectID & ")", , , , , , , intThreadID)
                        For Each objField As KeyValuePair(Of String, Object) In mobjCurrentRecord.FieldValueDictionary
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "[" & objField.Key & "] = [" & objField.Value.ToString & "]", 2, , , , , , intThreadID)
                        Next
                    End If
                End If

                'Set the AbortCondition back to .None, now that we've ack'd it
                mobjRun.Abort.ResetAbort(True, False)

            Case genmAbortCondition.AbortFromCloseMeAction

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to  mmobjRun.RunScriptProject(False)() mobjRun.Abort.AbortCondition = AbortFromCloseMeAction!")
                    End If
                End If

                ' A close-me action counts as success. The result slots are filled before the
                ' project is closed and CloseRPABot is raised, so the array is already complete
                ' when the bot shuts down.
                mobjBotRunState.BotRunState = genmBotRunState.CloseToMgrSuccess
                mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.BotClosed
                mobjCurrentRecord.FieldValueDictionary = mobjEngine_Database.RPABotRecord
                objErrArray(1) = mobjCurrentRecord
                objErrArray(2) = mobjBotRunState.BotRunState
                objErrArray(3) = mobjBotRunState.BotRunState_Detail

                ' Finally close the project...
                mobjProject.CloseProject(False, False, False, False, False)
                ' The bot closes after a close-me action (BotClosed).
                RaiseEvent CloseRPABot()

            Case Else

                ' Bot Robot JUST finished executing a 'VALID' record from the Bot Manager...
                mobjEngine_Database.RPABotMode = False

                ' Set the session RPABotRecord, to be passed back to the Botmanager...
                objErrArray(1) = mobjCurrentRecord

                ' Success requires two things: no script error recorded in Error_Action, and no
                ' runtime error caught by ErrHandler. If either fails, the record goes down the
                ' CloseByMgrError path. For example, a clean finish returns
                ' CloseToMgrSuccess/BotViewOffload.
                If mobjRun.RunSettings.Error_Action.ErrorOccurred = False AndAlso Not blnRecordFailed Then
                    mobjBotRunState.BotRunState = genmBotRunState.CloseToMgrSuccess
                    mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.BotViewOffload
                Else
                    'This handles the Error agent to handle ALL cases (Including if an Error has occurred, if the BOT is still 'active', etc.)
                    mobjBotRunState.BotRunState = genmBotRunState.CloseByMgrError
                    If ResolveBotError() = False Then mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.BotError
                End If

                ' The record's dictionary is read back from the engine database after the state
                ' has been decided, so the returned record carries whatever RPABotRecord held when
                ' the run ended.
                mobjCurrentRecord.FieldValueDictionary = mobjEngine_Database.RPABotRecord
                objErrArray(2) = mobjBotRunState.BotRunState
                objErrArray(3) = mobjBotRunState.BotRunState_Detail

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "RETURN the BotRunState: " & mobjBotRunState.BotRunState.ToString & ")", , , , , , , intThreadID)
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "RETURN the BotRunState_Detail: " & mobjBotRunState.BotRunState_Detail.ToString & ")", , , , , , , intThreadID)
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "RETURN the Record: RecordNumber(" & mobjCurrentRecord.RecordNumber & "), QueueItemID(" & mobjCurrentRecord.QueueItemID & "), ProjectID(" & mobjCurrentRecord.ProjectID & ")", , , , , , , intThreadID)
                        For Each objField As KeyValuePair(Of String, Object) In mobjCurrentRecord.FieldValueDictionary
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "[" & objField.Key & "] = [" & objField.Value.ToString & "]", 2, , , , , , intThreadID)
                        Next
                    End If
                End If

        End Select

        ' Errors raised while writing the exit trace are ignored.
        On Error Resume Next

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)
        End If

        Exit Function

' Every runtime error in this method ends up here. It is logged, blnRecordFailed is set, and
' execution resumes at the statement after the one that failed, so the rest of the method still
' runs.
ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        blnRecordFailed = True
        Resume Next
    End Function

    ''' <summary>
    ''' Passes the log-template request to subscribers by raising an event; the handlers run on the
    ''' caller's thread. If a handler throws, the error is logged and the method returns normally.
    ''' </summary>
    Public Sub ProcessLogTemplateRequest(ByVal venmLogTemplateRequest As genmLogTemplateRequest, ByVal strFileTemplateName As String)
        On Error GoTo ErrHandler

        RaiseEvent ProcessLogTemplateRequestEvent(venmLogTemplateRequest, strFileTemplateName)

        On Error Resume Next

        Exit Sub

ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Passes the variable request to subscribers. If a handler throws, the error is traced and
    ''' printed, and the call still returns normally.
    ''' </summary>
    Public Sub ProcessVariableRequest(venmVariableActionRequest As genmVariableActionRequest, strVariableName As String) Implements ISession.ProcessVariableRequest
        On Error GoTo ErrHandler

        RaiseEvent ProcessVariableRequested(venmVariableActionRequest, strVariableName)

        On Error Resume Next

        Exit Sub

ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Raises the event that asks subscribers to add a project item. Unlike most of the forwarders
    ''' here, a failure is only printed through MyPrintErr and not traced.
    ''' </summary>
    Public Sub PromptUserToAddProjectItem(venmItemTypeToAdd As genmViewCenterView) Implements ISession.PromptUserToAddProjectItem
        On Error GoTo ErrHandler

        RaiseEvent PromptUserToAddProjectItemEvent(venmItemTypeToAdd)

        On Error Resume Next

        Exit Sub

ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Sets the run mode through the Run property. If that fails, the error is logged and the exit
    ''' trace still runs.
    ''' </summary>
    Public Sub SetMode(venmMode As genmMode) Implements ISession.SetMode
        Dim intThreadID As Integer = CurrentThread.ManagedThreadId

        On Error GoTo ErrHandler

        Run.RunSettings.Mode = venmMode

        On Error Resume Next

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)
        End If

        Exit Sub

ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Tells subscribers which view to show. If a handler throws, the error is traced, printed and
    ''' then skipped.
    ''' </summary>
    Public Sub UpdateView(ByVal venmView As genmViewCenterView) Implements ISession.UpdateView
        On Error GoTo ErrHandler

        RaiseEvent UpdateViewEvent(venmView)

        On Error Resume Next

        Exit Sub

ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Tells subscribers that the user experience level has changed; a failing handler is logged
    ''' and skipped.
    ''' </summary>
    Public Sub UserExperienceLevelChanged() Implements ISession.UserExperienceLevelChanged
        On Error GoTo ErrHandler

        RaiseEvent UserExperienceLevelChanged_Event()

        On Error Resume Next

        Exit Sub

ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Asks subscribers to refresh the current view; a failing handler is logged and skipped.
    ''' </summary>
    Public Sub RefreshCurrentView()
        On Error GoTo ErrHandler

        RaiseEvent RefreshView()

        On Error Resume Next

        Exit Sub

ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Passes the menu location and the selection and paste flags to subscribers. As in
    ''' PromptUserToAddProjectItem, an error is only printed, not traced.
    ''' </summary>
    Public Sub ShowVariableContextMenu(ByVal pntContextMenuLoc As System.Drawing.Point,
                                       ByVal blnSelectionExists As Boolean,
                                       ByVal blnPasteAvailable As Boolean) Implements ISession.ShowVariableContextMenu
        On Error GoTo ErrHandler

        RaiseEvent ShowVariableContextMenuEvent(pntContextMenuLoc, blnSelectionExists, blnPasteAvailable)

        On Error Resume Next

        Exit Sub

ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Resets the session after a reported error so the bot manager can pull the next record. It
    ''' returns a three-slot array holding version, state and detail. The path taken depends on the
    ''' detail passed in: Err_NoDBRecord keeps the project loaded and only rewinds, while every
    ''' other detail also resets the abort and closes the project.
    ''' </summary>
    Public Function RecoverErroredBot(ByVal venmBotStateDetail As genmBotRunState_Detail, ByVal intThreadID As Integer) As Object()
        'NOTE: Do NOT turn off the OnError in this rotuine, as it will break the CseToMgrError actions
        '       if we add them in other areas of the code. Unless we change the Session.. in Debug Mode the OnErros's are ignored...

        Dim objErrArray(2) As Object

        ' This runs before On Error is set, so if reading the version fails, the error goes
        ' straight to the caller instead of being handled below.
        objErrArray(0) = mobjSessionSettings.GetExeVersionAsString()

        On Error GoTo ErrHandler1

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)
        End If

        Select Case venmBotStateDetail

            ' When there was no record to process, the error is cleared and the stack is rewound
            ' to the startup task. The project stays open and the abort condition is left
            ' unchanged.
            Case genmBotRunState_Detail.Err_NoDBRecord ' = 12;    // No Data in the Database to process...

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Reset after an 'No Database Record' Error condition.")
                End If

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef -> call to Error_Action.ClearError()")
                End If

                ' Initialize the session error handler, to allow Script to Run...
                mobjRun.RunSettings.Error_Action.ClearError()

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to Error_Action.ClearError()")
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef -> call to ResetToTopOfStartupTask()")
                    End If
                End If

                mobjRun.Stack.ResetToTopOfStartupTask()

                ' Reset the state to PullDatabaseQueueSuccess, so that the next record can be pulled
                ' This case is currently used for data-driven OTA BOTS
                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to ResetToTopOfStartupTask()")
                End If

                ' For example, a call with Err_NoDBRecord returns {version, PullQueueSuccess,
                ' BotView} and leaves the project still loaded.
                mobjBotRunState.BotRunState = genmBotRunState.PullQueueSuccess
                mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.BotView

            Case Else

                ' Do Not State_Detail equal Detail_None ...
                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Reset genmBotRunState_Detail -> " & venmBotStateDetail.ToString & ".")
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef -> call to  mobjRun.Abort.ResetAbort(True, False)")
                    End If
                End If

                'Set the AbortCondition back to .None, now that we've ack'd it
                mobjRun.Abort.ResetAbort(True, False)

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to  mobjRun.Abort.ResetAbort(True, False)")
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef -> call to  mobjRun.RunSettings.Error_Action.ClearError()")
                    End If
                End If

                mobjRun.RunSettings.Error_Action.ClearError()

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to  mobjRun.RunSettings.Error_Action.ClearError()")
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef -> call to  mobjProject.CloseProject(False, False, False, False, False")
                    End If
                End If

                ' Turn off the AfterClose Event into the Session , so it doesn't Initialize EngineDB and Config time vars...
                ' We need them to pass data to the Botmanager...
                mobjProject.CloseProject(False, False, False, False, False)

                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn() Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> call to  mobjProject.CloseProject(False, False, False, False, False")
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef -> RaiseEvent AfterCloseProject()")
                    End If
                End If

                ' Once the project is closed, subscribers are told explicitly by this event,
                ' raised with True.
                RaiseEvent AfterCloseProject(True)

                ' Grab the BotRunState from the Bot Threads function (Currently we reset the BotrunStates
                ' in this function, so as long as we never call this rotine while a Bot/Robot thread is running you
                ' don't get a thread safe error...
                mobjBotRunState.BotRunState = genmBotRunState.PullQueueSuccess          ' Pull the next Valid record
                mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.BotView     ' Script is alright..
        End Select

' Both the normal path and ErrHandler1 end here, so slots 1 and 2 get the current BotRunState
' pair. After an error, that pair is whatever state was set before the failure.
ErrHandler:

        On Error Resume Next

        objErrArray(1) = mobjBotRunState.BotRunState
        objErrArray(2) = mobjBotRunState.BotRunState_Detail

        RecoverErroredBot = objErrArray

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)
        End If

        Exit Function

' Captures the error details, traces them in red, prints them, and then jumps back so the array is
' still filled and returned.
ErrHandler1:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription,, genmTraceLineColor.Red, intThreadID)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        GoTo ErrHandler
    End Function

    ''' <summary>
    ''' Passes the task name and action index to subscribers so they can open that action for
    ''' editing. A failure is only printed.
    ''' </summary>
    Public Sub RequestEditAction(ByVal strTaskName As String, ByVal intActionIndex As Integer) Implements ISession.RequestEditAction
        On Error GoTo ErrHandler

        RaiseEvent RequestEditActionEvent(strTaskName, intActionIndex)

        On Error Resume Next

        Exit Sub

ErrHandler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        Resume Next
    End Sub
End Class
