' Lets callers ask subscribers to edit a photo, change the view, reset a preview image or resume
' recording, and runs the loaded script project as a bot, reporting the result in an Object array.
' ResumeRunningBot and RunAfterTask follow the same path. They bind the current record's field
' dictionary into the database engine and clear any leftover run error. They set the bot state to
' ExecuteTask, call mobjRun.RunScriptProject(False, False), copy the engine's record back, and
' then sort the outcome by abort condition and error flag. The array holds [version, state,
' detail] for a solo job and [version, record, state, detail] otherwise.
Imports System.Reflection
Imports FOXConstants.FOXNETConstants
Imports FOXConstants.TopLevelConstants
Imports FOXCore.modCore
Imports FOXDiag.modDiag
Imports FOXEnum

Partial Public Class CSession
    Implements IDisposable
    Implements ISession
    Implements IControlCore

    'SPECIAL EVENTS FOR OPERATING AGAINST THE TBV LAYER
    '****************************************************

    Public Sub RequestEditPhoto()
        ' Raises RequestEditPhotoEvent to subscribers; an error thrown by a handler is only
        ' printed through MyPrintErr, with no trace entry, unlike the sibling request methods.
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        On Error GoTo ErrHandler

        RaiseEvent RequestEditPhotoEvent()

        ' Resume Next in the handler continues from the raise, so after an error control arrives
        ' here and leaves the sub without re-entering the handler.
        On Error Resume Next
        Exit Sub
ErrHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Passes the requested view to subscribers of RequestViewChangeEvent unchanged.
    ''' </summary>
    Public Sub RequestViewChange(ByVal venmNewView As genmViewCenterView)
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        On Error GoTo ErrHandler

        RaiseEvent RequestViewChangeEvent(venmNewView)

        On Error Resume Next
        Exit Sub
ErrHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        ' With no thread id parameter, -1 is passed in the position where the bot functions pass
        ' intThreadID.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Raises ResetPreviewImageEvent to subscribers; handler errors are traced in red when tracing
    ''' is on and always printed.
    ''' </summary>
    Public Sub ResetPreviewImage()
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        On Error GoTo ErrHandler

        RaiseEvent ResetPreviewImageEvent()

        On Error Resume Next
        Exit Sub
ErrHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Raises ResumeRecordingEvent to subscribers, with the same trace-and-print error handling as
    ''' the other request methods.
    ''' </summary>
    Public Sub ResumeRecording()
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        On Error GoTo ErrHandler

        RaiseEvent ResumeRecordingEvent()

        On Error Resume Next
        Exit Sub
ErrHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

#Region "SOLO JOB RUN SESSION"

    ''' <summary>
    ''' Starts or continues a bot run and returns its outcome; the array shape depends on
    ''' IsRunningSoloJob, so callers must read the state from index 1 for a solo job and from index
    ''' 2 otherwise.
    ''' </summary>
    Public Function ResumeRunningBot(ByVal intThreadID As Integer) As Object()
        Dim ResumeRunningBotResult() As Object
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        On Error GoTo ErrHandler

        ' The result is first filled with a failing default, so any path that does not overwrite
        ' it reports NotSuccessfully; an error raised here, before any ReDim, makes the function
        ' return Nothing.
        If mobjRun.RunSettings.IsRunningSoloJob Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Entering -> call to ResumeRunningBot for a 'SOLO JOB'.")
            End If
            ReDim ResumeRunningBotResult(2)
            ResumeRunningBotResult(0) = mobjSessionSettings.GetExeVersionAsString
            ResumeRunningBotResult(1) = genmBotRunState.SoloJobFinished
            ResumeRunningBotResult(2) = genmBotRunState_Detail.SoloJobFinished_NotSuccessfully
        Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Entering -> call to ResumeRunningBot for a 'DATA JOB'.")
            End If
            ' For a data job the record's field dictionary is handed to the database engine and
            ' bot mode is switched on; a missing record is only traced and the engine is left as
            ' it was.
            If mobjCurrentRecord IsNot Nothing Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjCurrentRecord IsNot Nothing.")
                End If
                mobjEngine_Database.RPABotRecord = mobjCurrentRecord.FieldValueDictionary
                mobjEngine_Database.RPABotMode = True
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjCurrentRecord Is Nothing.", , , True, genmTraceLineColor.Red)
                End If
            End If

            ' Data job layout puts the record at index 1, shifting state to 2 and detail to 3; for
            ' example a missing record gives {version, Nothing, SoloJobFinished,
            ' SoloJobFinished_NotSuccessfully}.
            ReDim ResumeRunningBotResult(3)
            ResumeRunningBotResult(0) = mobjSessionSettings.GetExeVersionAsString
            ResumeRunningBotResult(1) = mobjCurrentRecord
            ResumeRunningBotResult(2) = genmBotRunState.SoloJobFinished
            ResumeRunningBotResult(3) = genmBotRunState_Detail.SoloJobFinished_NotSuccessfully
        End If
        ' Arrays are references, so element writes made later still show in the returned value;
        ' the assignment is repeated at ExitHere.
        ResumeRunningBot = ResumeRunningBotResult

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, , , intThreadID)
            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> Check for Error_Action.ErrorOccurred()")
        End If

        ' A leftover error is cleared before the run so that the ErrorOccurred check after
        ' RunScriptProject reflects only this run.
        If mobjRun.RunSettings.Error_Action.ErrorOccurred = True Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjRun.RunSettings.Error_Action.ErrorOccurred = 'True' Reset the Error object Before we start.", , , , genmTraceLineColor.Red)
            End If

            mobjRun.RunSettings.Error_Action.ClearError()
        End If

        ' When a script is already running no new run starts; only the bot state is set to
        ' ExecuteTask and returned, so the caller gets RunScriptToBBExecuteTask rather than a
        ' finished state.
        If mobjRun.ScriptIsRunning = True Then
            'DO NOT Start A New 'RUN' Process
            'DO NOT Set the [RunState]
            mobjBotRunState.BotRunState = genmBotRunState.ExecuteTask
            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.RunScriptToBBExecuteTask

            mobjRun.RunSettings.PausedByMgr = False

            ' Same index mapping as the defaults: state and detail go to 1 and 2 for a solo job,
            ' and to 2 and 3 otherwise.
            If mobjRun.RunSettings.IsRunningSoloJob = True Then
                resumerunningbotresult(1) = mobjBotRunState.BotRunState
                resumerunningbotresult(2) = mobjBotRunState.BotRunState_Detail
            Else
                resumerunningbotresult(2) = mobjBotRunState.BotRunState
                resumerunningbotresult(3) = mobjBotRunState.BotRunState_Detail
            End If


            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to Error_Action.ClearError()")

                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mvenmCurrentPlayButtonMode = enmPlayButtonMode_Play -> mobjSession.Run.ScriptIsRunning = True -> Script is CURRENTLY RUNNING -> CANNOT Start a New 'RUN' -> Exit Function!")


            End If
        Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to Error_Action.ClearError()")

                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mvenmCurrentPlayButtonMode = enmPlayButtonMode_Play -> mobjSession.Run.ScriptIsRunning = FALSE -> No Script is currently running -> Start RUNNING the Script!")

                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Set mobjSession.Run.RunState = genmRunState.Run -> Triggers 'Play' Button to CHANGE into a 'Pause' Button")

            End If
            'Start A New 'Run'
            mobjRun.RunState = genmRunState.Run
            ' RunState is set to Run just above; bot state becomes ExecuteTask before the run, so
            ' it still reads ExecuteTask if the outcome code below does not replace it.
            mobjBotRunState.BotRunState = genmBotRunState.ExecuteTask
            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.RunScriptToBBExecuteTask

            ' PausedByMgr is cleared here, so a True value after the run can only have been set
            ' during this run.
            mobjRun.RunSettings.PausedByMgr = False

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> call to mobjRun.RunScriptProject(False)")
            End If

            ' Once this call returns, the code reads the abort condition and error flag as the
            ' outcome of the run.
            mobjRun.RunScriptProject(False, False)

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to mobjRun.RunScriptProject(False)")
            End If
            ' Only data jobs switch bot mode off and assign the engine's record dictionary back to
            ' the current record, which is what index 1 of the result then holds.
            If mobjRun.RunSettings.IsRunningSoloJob = False Then
                mobjEngine_Database.RPABotMode = False
                If mobjCurrentRecord IsNot Nothing Then mobjCurrentRecord.FieldValueDictionary = mobjEngine_Database.RPABotRecord
            End If

            ' A pause-button abort maps to ManuallyAborted, and its detail tells a manager pause
            ' apart from a manual one; any other condition is judged by ErrorOccurred.
            Select Case mobjRun.Abort.AbortCondition
                Case genmAbortCondition.AbortFromPauseButton
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to  mmobjRun.RunScriptProject(False)() mobjRun.Abort.AbortCondition = AbortFromPauseButton!")
                    End If
                    mobjBotRunState.BotRunState = genmBotRunState.SoloJobFinished_ManuallyAborted
                    If mobjRun.RunSettings.PausedByMgr Then
                        mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.SoloJobFinished_ManuallyAborted_PAUSED_BY_MGR
                    Else
                        mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.SoloJobFinished_ManuallyAborted
                    End If


                    ' The abort branch writes its own result before ResetAbort is called, so the
                    ' returned state is taken before the abort is reset.
                    If mobjRun.RunSettings.IsRunningSoloJob = False Then
                        resumerunningbotresult(1) = mobjCurrentRecord
                        resumerunningbotresult(2) = mobjBotRunState.BotRunState
                        resumerunningbotresult(3) = mobjBotRunState.BotRunState_Detail
                    Else
                        resumerunningbotresult(1) = mobjBotRunState.BotRunState
                        resumerunningbotresult(2) = mobjBotRunState.BotRunState_Detail
                    End If

                    ' Called only after the abort state has been copied into the result.
                    mobjRun.Abort.ResetAbort(True, False)
                Case Else
                    ' Success sets both state and detail to SoloJobFinished_Successfully; only a
                    ' solo job then closes the project and raises AfterCloseProject(True), and
                    ' data jobs leave the project open.
                    If mobjRun.RunSettings.Error_Action.ErrorOccurred = False Then
                        mobjBotRunState.BotRunState = genmBotRunState.SoloJobFinished_Successfully
                        mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.SoloJobFinished_Successfully
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to  mmobjRun.RunScriptProject(False)() = SUCCESS!")
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> call to  mobjProject.CloseProject(False, False, False, False, False")
                        End If

                        If mobjRun.RunSettings.IsRunningSoloJob = True Then
                            'WE GOT -> TO WINDOW CLOSE SO CLOSE IT DOWN
                            mobjProject.CloseProject(False, False, False, False, False)
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to  mobjProject.CloseProject(False, False, False, False, False")

                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> RaiseEvent AfterCloseProject()")
                            End If

                            RaiseEvent AfterCloseProject(True)
                        End If
                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to  mmobjRun.RunScriptProject(False)() = FAILED!", , , True)

                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> call to  ResolveBotError()")
                        End If
                        ' On error the state becomes SoloJobFinished; when ResolveBotError returns
                        ' True, this code leaves the detail as it stood before the call.
                        mobjBotRunState.BotRunState = genmBotRunState.SoloJobFinished

                        'called because we were not able to handle the error via
                        'page layer On Error process
                        If Not ResolveBotError() Then
                            'because it is a solojob
                            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.SoloJobFinished_NotSuccessfully
                        End If
                    End If

                    ' Writes the final state into the slots matching the array shape chosen at the
                    ' top.
                    If mobjRun.RunSettings.IsRunningSoloJob = False Then
                        resumerunningbotresult(1) = mobjCurrentRecord
                        resumerunningbotresult(2) = mobjBotRunState.BotRunState
                        resumerunningbotresult(3) = mobjBotRunState.BotRunState_Detail
                    Else
                        resumerunningbotresult(1) = mobjBotRunState.BotRunState
                        resumerunningbotresult(2) = mobjBotRunState.BotRunState_Detail
                    End If
            End Select
        End If

' Reached after normal completion or via Resume ExitHere from the handler; Resume Next keeps
' tracing failures from re-entering the handler.
ExitHere:
        On Error Resume Next

        ' Returns the same array reference, now holding whatever state was written before exit or
        ' error.
        ResumeRunningBot = ResumeRunningBotResult
        If mobjDiag Is Nothing Then Exit Function
        If mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "RETURN the BotRunState: " & mobjBotRunState.BotRunState.ToString() & ")", , , , , , , intThreadID)
            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "RETURN the BotRunState_Detail: " & mobjBotRunState.BotRunState_Detail.ToString() & ")", , , , , , , intThreadID)
            mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, , , intThreadID)
        End If
        Exit Function
' Any error in the body is traced with the caller's thread id and printed, then control jumps to
' ExitHere, so the caller receives the default or partly updated result rather than an exception.
ErrHandler:
        'Errors within THIS Function
        '----------------------------
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, intThreadID)
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume ExitHere
    End Function
    ''' <summary>
    ''' Runs the project's After task for the current record and always returns four elements:
    ''' version, record, state and detail.
    ''' </summary>
    Public Function RunAfterTask(ByVal intThreadID As Integer) As Object()
        ' ErrDebugInfo is declared but not read anywhere in this function.
        Dim ErrDebugInfo As String = String.Empty
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        On Error GoTo ErrHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Entering -> call to RunAfterTask.")

        ' Binding happens whether or not an After task exists; a missing record leaves the engine
        ' out of bot mode and is only traced.
        If mobjCurrentRecord IsNot Nothing Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjCurrentRecord IsNot Nothing.")
            End If
            mobjEngine_Database.RPABotRecord = mobjCurrentRecord.FieldValueDictionary
            mobjEngine_Database.RPABotMode = True
        Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjCurrentRecord Is Nothing.", , , True, genmTraceLineColor.Red)
            End If
        End If

        ' Failing default, so an early exit still reports SoloJobFinished_NotSuccessfully; an
        ' error before this line makes the function return Nothing.
        Dim RunAfterTaskResult(3) As Object
        RunAfterTaskResult(0) = mobjSessionSettings.GetExeVersionAsString
        RunAfterTaskResult(1) = mobjCurrentRecord
        RunAfterTaskResult(2) = genmBotRunState.SoloJobFinished
        RunAfterTaskResult(3) = genmBotRunState_Detail.SoloJobFinished_NotSuccessfully
        ' Assigned once; later element writes reach the caller through the shared array reference,
        ' since ExitHere does not reassign it.
        RunAfterTask = RunAfterTaskResult

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, , , intThreadID)
            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Check for Error_Action.ErrorOccurred()", , , , , , , intThreadID)
        End If

        ' A leftover error is cleared so that the outcome check below reflects only the After task
        ' run.
        If mobjRun.RunSettings.Error_Action.ErrorOccurred = True Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjRun.RunSettings.Error_Action.ErrorOccurred = 'True' Reset the Error object Before we start.", , , , genmTraceLineColor.Red)
            End If

            mobjRun.RunSettings.Error_Action.ClearError()
        End If

        ' Bot state is set to ExecuteTask even when no After task exists.
        mobjBotRunState.BotRunState = genmBotRunState.ExecuteTask
        mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.RunScriptToBBExecuteTask
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> call to Error_Action.ClearError()", , , , , , , intThreadID)
            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Check (mobjRun.Stack.StackType = genmStackType.LiveStack)")
        End If

        ' When an After task exists, AfterTaskTurnedOn is set only around this run, Repeat is
        ' disabled, and the stack is cleared and reset to the bottom of the startup task before
        ' RunScriptProject is called.
        If mobjProject.AfterTask IsNot Nothing Then
            mobjProject.AfterTaskTurnedOn = True

            mobjRun.RunState = genmRunState.Run
            mobjRun.RunSettings.Repeat = False

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> call to mobjRun.Stack.ClearStack()", , , , , , , intThreadID)
            ' The stack is cleared first so that ResetToBottomOfStartupTask starts from an empty
            ' stack.
            mobjRun.Stack.ClearStack()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> call to mobjRun.Stack.ClearStack()", , , , , , , intThreadID)
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> call to mobjRun.Stack.ResetToBottomOfStartupTask", , , , , , , intThreadID)
            End If
            mobjRun.Stack.ResetToBottomOfStartupTask(False)
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> call to mobjRun.Stack.ResetToBottomOfStartupTask", , , , , , , intThreadID)
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> call to mobjRun.RunScriptProject(False, False)", , , , , , , intThreadID)
            End If
            mobjRun.RunScriptProject(False, False)
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to mobjRun.RunScriptProject(False, False)", , , , , , , intThreadID)
            End If

            ' The flag is turned off after a normal return; an error inside the run jumps to the
            ' handler and skips this line.
            mobjProject.AfterTaskTurnedOn = False
        Else
            ' Without an After task nothing runs; with no pending abort and the error already
            ' cleared, the result below reports SoloJobFinished_Successfully.
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "An 'After' Task DOES NOT EXIST", , , True, genmTraceLineColor.Red, , , intThreadID)
        End If
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to mobjRun.RunScriptProject(False)")

        ' Bot mode is switched off here in every case, unlike ResumeRunningBot, and the engine's
        ' dictionary is copied back when a record exists.
        mobjEngine_Database.RPABotMode = False
        If mobjCurrentRecord IsNot Nothing Then mobjCurrentRecord.FieldValueDictionary = mobjEngine_Database.RPABotRecord

        ' Same classification as ResumeRunningBot, except that success only sets the states; no
        ' project close or AfterCloseProject event follows, whatever the trace text says.
        Select Case mobjRun.Abort.AbortCondition
            Case genmAbortCondition.AbortFromPauseButton
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to  mmobjRun.RunScriptProject(False)() mobjRun.Abort.AbortCondition = AbortFromPauseButton!")
                End If
                ' The detail records whether the pause came from a manager, read from PausedByMgr
                ' as the run left it.
                mobjBotRunState.BotRunState = genmBotRunState.SoloJobFinished_ManuallyAborted
                If mobjRun.RunSettings.PausedByMgr Then
                    mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.SoloJobFinished_ManuallyAborted_PAUSED_BY_MGR
                Else
                    mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.SoloJobFinished_ManuallyAborted
                End If

                RunAfterTaskResult(1) = mobjCurrentRecord
                RunAfterTaskResult(2) = mobjBotRunState.BotRunState
                RunAfterTaskResult(3) = mobjBotRunState.BotRunState_Detail

                ' Reset only after the aborted state has been copied into the result.
                mobjRun.Abort.ResetAbort(True, False)
            Case Else
                If mobjRun.RunSettings.Error_Action.ErrorOccurred = False Then
                    mobjBotRunState.BotRunState = genmBotRunState.SoloJobFinished_Successfully
                    mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.SoloJobFinished_Successfully
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to  mmobjRun.RunScriptProject(False)() = SUCCESS!")
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> call to  mobjProject.CloseProject(False, False, False, False, False")
                    End If

                Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> call to  mmobjRun.RunScriptProject(False)() = FAILED!", , , True)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> call to  ResolveBotError()")
                    End If
                    ' On error the state becomes SoloJobFinished; when ResolveBotError returns
                    ' True, this code leaves the detail as it stood before the call.
                    mobjBotRunState.BotRunState = genmBotRunState.SoloJobFinished

                    'called because we were not able to handle the error via
                    'page layer On Error process
                    If Not ResolveBotError() Then
                        'because it is a solojob
                        mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.SoloJobFinished_NotSuccessfully
                    End If
                End If

                ' The record and final states are written for both the success and the error
                ' outcomes.
                RunAfterTaskResult(1) = mobjCurrentRecord
                RunAfterTaskResult(2) = mobjBotRunState.BotRunState
                RunAfterTaskResult(3) = mobjBotRunState.BotRunState_Detail
        End Select

' Reached normally or via Resume; the returned array already holds the last values written.
ExitHere:
        On Error Resume Next

        If mobjDiag Is Nothing Then Exit Function
        If mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "RETURN the BotRunState: " & mobjBotRunState.BotRunState.ToString() & ")", , , , , , , intThreadID)
            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "RETURN the BotRunState_Detail: " & mobjBotRunState.BotRunState_Detail.ToString() & ")", , , , , , , intThreadID)
            mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, , , intThreadID)
        End If
        Exit Function
' Errors are traced with the thread id and printed, then control resumes at ExitHere, so the
' caller gets the current array contents instead of an exception.
ErrHandler:
        'Errors within THIS Function
        '----------------------------
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, intThreadID)
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume ExitHere
    End Function
#End Region

End Class
