' Implements the session's run, notification and dialog entry points for the ISession and
' IControlCore interfaces. RunSoloJob drives a single run: it clears any earlier error, marks the
' bot as running, resets the task stack, runs the project, and then turns the abort condition and
' error flag into a final bot run state, which it returns together with the executable version.
' Most other members only raise a class event so that the hosting UI can react. ShowFileDialog
' calls GetOpenFileName directly, and ShowHelp goes through mobjFTWin32. Every member routes
' failures to MyPrintErr, most of them after tracing through mobjDiag, and many then resume at the
' next statement instead of passing the error to the caller. State is shared through mobjRun,
' mobjBotRunState, mobjProject and mobjDiag.
Imports FOXProject
Imports FOXHubAlerts
Imports DraroRa
Imports FOXDiag
Imports FOXCore
Imports FOXEnum
Imports FOXLanguage
Imports FOXClientLicense
Imports FOXWin32

Partial Public Class CSession
    Implements IDisposable, IControlCore, ISession

    ''' <summary>
    ''' Runs the loaded project once and returns a three-element array: index 0 is the executable
    ''' version string, index 1 is the final BotRunState and index 2 is the final
    ''' BotRunState_Detail. The caller gets this array on both the normal path and the error path,
    ''' because both reach procExit. The version is read after the error handler is armed, so a
    ''' failure there goes to procError and the run is never started.
    ''' </summary>
    Public Function RunSoloJob(intThreadID As Integer) As Object()

        ' Declaring the array with an upper bound of 2 gives three slots, indexed 0 to 2.
        Dim objRetVals(2) As Object
#Region "Error Handling"
        On Error GoTo procError
#End Region
        ' Starts the result as Nothing. It is replaced at procExit, where On Error Resume Next is
        ' in force so that filling the array cannot re-enter the handler.
        RunSoloJob = Nothing
        objRetVals(0) = mobjSessionSettings.GetExeVersionAsString()
#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), , , intThreadID)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                             "Bef -> Check for Error_Action.ErrorOccurred()")
            End If
        End If
#End Region
        'Need to clear any previous error regardless of Error Action.
        If mobjRun.RunSettings.Error_Action.ErrorOccurred = True Then
#Region "Trace Code"
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                 "mobjRun.RunSettings.Error_Action.ErrorOccurred = 'True'" &
                                                 " Reset the Error object Before we start.", Nothing, Nothing, False, genmTraceLineColor.TraceSubItemColor)
                End If
            End If
#End Region
            ' Clearing the flag before the run means the ErrorOccurred check after
            ' RunScriptProject reflects only this run. Without it, an error left from an earlier
            ' run would send a clean run down the failure branch.
            mobjRun.RunSettings.Error_Action.ClearError()
        End If

        ' The running state is published before the stack is reset and the project runs, so
        ' anything that reads mobjBotRunState during the run sees it as running on the run tab.
        mobjBotRunState.BotRunState = genmBotRunState.Running_RunTab
        mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.RunningNormalTask_RunTab
        mobjRun.RunState = genmRunState.SoloJob
#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                             "Aft -> call to Error_Action.ClearError()")
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                             "Bef -> call to ResetToTopOfStartupTask()")
            End If
        End If
#End Region
        ' Puts execution back at the top of the startup task and clears the repeat setting, so
        ' every solo run starts from the same point.
        mobjRun.Stack.ResetToTopOfStartupTask()
        mobjRun.RunSettings.Repeat = False

        ' This flag stays True for the whole run. It is cleared in the close-me branch, in the
        ' Case Else branch and in the error handler, but not in the pause branch, so it is still
        ' set while the run is paused.
        mobjRun.RunSettings.IsRunningSoloJob = True
#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                             "Aft -> call to Error_ActionResetToTopOfStartupTask()")
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                             "Bef -> call to mobjRun.RunScriptProject(False)")
            End If
        End If
#End Region

        ' Runs synchronously. When it returns, the outcome is read from two places:
        ' mobjRun.Abort.AbortCondition tells why the run stopped, and Error_Action.ErrorOccurred
        ' tells whether it failed.
        mobjRun.RunScriptProject
        Select Case mobjRun.Abort.AbortCondition

            Case genmAbortCondition.AbortFromPauseButton
#Region "Trace Code"
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                            "Aft -> call to  mmobjRun.RunScriptProject(False)()" &
                                             " mobjRun.Abort.AbortCondition = AbortFromPauseButton!")
                    End If
                End If
#End Region
                ' A pause keeps the project open. The detail value records who paused it: a
                ' manager pause (PausedByMgr) gives Paused3_RunTab, and any other pause gives
                ' Paused2_RunTab.
                mobjBotRunState.BotRunState = genmBotRunState.Paused_RunTab

                If (mobjRun.RunSettings.PausedByMgr) Then
                    mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.Paused3_RunTab
                Else
                    mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.Paused2_RunTab
                End If
                ' Clears the pause abort condition so that it does not carry over into the next
                ' run of the project.
                mobjRun.Abort.ResetAbort

            Case genmAbortCondition.AbortFromCloseMeAction
#Region "Trace Code"
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                            "Aft -> call to  mmobjRun.RunScriptProject(False)()" &
                                             " mobjRun.Abort.AbortCondition = AbortFromCloseMeAction!")
                    End If
                End If
#End Region
                ' A close-me action ends the run idle and closes the project. Unlike a normal
                ' finish, this branch does not raise AfterCloseProject.
                mobjBotRunState.BotRunState = genmBotRunState.Idle_RunTab
                mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.IdleCloseMeAction_RunTab
                mobjProject.CloseProject()
                mobjRun.RunSettings.IsRunningSoloJob = False

            ' Covers a normal finish and every abort condition not matched above. Success or
            ' failure is decided only by the error flag that was cleared before the run.
            Case Else
                If mobjRun.RunSettings.Error_Action.ErrorOccurred = False Then
                    mobjBotRunState.BotRunState = genmBotRunState.Idle_RunTab
                    mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.IdleNormal_RunTab
#Region "Trace Code"
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                "Aft -> call to  mmobjRun.RunScriptProject(False)() = SUCCESS!")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                "Bef -> call to  mobjProject.CloseProject(False, False, False, False, False")
                        End If
                    End If
#End Region
                    ' On success the project is closed before AfterCloseProject(True) is raised,
                    ' so handlers of that event see it already closed.
                    mobjProject.CloseProject()
#Region "Trace Code"
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                "Aft -> call to  mobjProject.CloseProject(False, False, False, False, False")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                "Bef -> RaiseEvent AfterCloseProject()")
                        End If
                    End If
#End Region
                    RaiseEvent AfterCloseProject(True)
                Else
#Region "Trace Code"
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                "Aft -> call to  mmobjRun.RunScriptProject(False)() = FAILED!",
                                                 Nothing, Nothing, True)
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                                "Bef -> call to  ResolveBotError()")
                        End If
                    End If
#End Region
                    ' The state is set to Error before ResolveBotError runs. When that call
                    ' returns False, the detail is set to the generic error detail. When it
                    ' returns True, this method keeps whatever detail stands after that call.
                    mobjBotRunState.BotRunState = genmBotRunState.Error_RunTab

                    If (Not ResolveBotError()) Then
                        mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.ErrorState_Detail_RunTab
                    End If
                End If
                ' Reached after both the success and failure paths of Case Else, so the solo-job
                ' flag is cleared whichever way the run ended.
                mobjRun.RunSettings.IsRunningSoloJob = False
        End Select

procExit:
        ' From here on, errors are ignored, so building the return array and writing the exit
        ' trace cannot jump back into procError and loop.
        On Error Resume Next

        ' The state slots are read here, after every branch and the error handler have set their
        ' values. The caller therefore sees the final state, for example Paused_RunTab with
        ' Paused3_RunTab after a manager pause.
        objRetVals(1) = mobjBotRunState.BotRunState
        objRetVals(2) = mobjBotRunState.BotRunState_Detail

        RunSoloJob = objRetVals

#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                             "RETURN the BotRunState: " & mobjBotRunState.BotRunState.ToString & ")",
                                             , , , , , , intThreadID)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                             "RETURN the BotRunState_Detail: " & mobjBotRunState.BotRunState_Detail.ToString & ")",
                                             , , , , , , intThreadID)
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), , , intThreadID)
            End If
        End If

#End Region
        Exit Function
        '/////////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        ' Err is copied first because the trace and print calls that follow may reset it.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, intThreadID)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' The remaining steps of the run sequence are skipped. The state is set to error and the
        ' solo-job flag is cleared, and the caller still gets the array with that state.
        mobjBotRunState.BotRunState = genmBotRunState.Error_RunTab
        mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.ErrorState_Detail_RunTab
        mobjRun.RunSettings.IsRunningSoloJob = False
        GoTo procExit
    End Function
    ''' <summary>
    ''' Raises SelectorTargetingStartedEvent for the host. An error thrown by a handler is logged,
    ''' and Resume Next then continues to the normal exit, so the caller never sees it.
    ''' </summary>
    Public Sub SelectorTargetingStarted() Implements ISession.SelectorTargetingStarted
#Region "Error Handling"
        On Error GoTo procError
#End Region

        RaiseEvent SelectorTargetingStartedEvent()

        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Resumes at the statement after RaiseEvent, which turns off error trapping and leaves the
        ' sub.
        Resume Next
    End Sub
    ''' <summary>
    ''' Raises SelectorTargetingStoppedEvent and passes blnAnimateBuilderBar through unchanged. The
    ''' flag defaults to True when the caller omits it.
    ''' </summary>
    Public Sub SelectorTargetingStopped(Optional ByVal blnAnimateBuilderBar As Boolean = True) Implements ISession.SelectorTargetingStopped
#Region "Error Handling"
        On Error GoTo procError
#End Region

        RaiseEvent SelectorTargetingStoppedEvent(blnAnimateBuilderBar)
        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Decides whether a run error is reported through ErrNotify. Nothing is reported unless the
    ''' session runs in Hidden mode or gblnFoxtrotX is set. strMsgTitle is ByRef, and when
    ''' gblnFoxtrotX is set it is overwritten with one of two fixed titles, so the caller sees the
    ''' new title after the call.
    ''' </summary>
    Public Sub SessionError(ByVal strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer) Implements ISession.SessionError
        Dim blnShowError As Boolean
#Region "Error Handling"
        On Error GoTo procError
#End Region
        ' In any other operating mode with gblnFoxtrotX off, the method returns without showing or
        ' logging anything.
        If (mobjSessionSettings.OpMode = genmOpMode.Hidden OrElse gblnFoxtrotX) Then
            If (gblnFoxtrotX) Then
                If gblnAlviTroContentverseBuild Then
                    strMsgTitle = "Contentverse Enabler"
                Else
                    strMsgTitle = "Foxtrot Extender"
                End If
            End If
            ' The checks run in order and the first match wins. The error is shown when no error
            ' task is in use, when the error arose inside the error task itself, when a task-list
            ' run has not been aborted, or when a new error occurred while an earlier one was
            ' being cleaned up. Example: Hidden mode with an error task in use, an ErrorTaskStack
            ' stack and a current task that is not ERROR_1 falls through to False.
            If (Not mobjRun.UseErrorTask()) Then
                blnShowError = True
            ElseIf (mobjRun.StackType = genmStackType.ErrorTaskStack _
                    AndAlso mobjProject.CurrentTask.TaskType = genmTaskType.ERROR_1) Then
                blnShowError = True
            ElseIf (mobjRun.StackType = genmStackType.TaskListStack AndAlso
                    Not mobjRun.Abort.IsAborted) Then
                blnShowError = True
            ElseIf (mobjRun.Abort.AbortCondition = genmAbortCondition.AbortFromRenewedErrorDuringCleanupOfError) Then
                blnShowError = True
            Else
                blnShowError = False
            End If
            ' Even when the checks decide to show the error, no dialog appears while the licence
            ' helper reports bot mode and a hub client exists. In that case the method returns at
            ' once and ErrNotify is not called.
            If blnShowError Then
                If (mobjLicActivationHelper.BotMode() AndAlso
                    mobjHubClient IsNot Nothing) Then
                    'Do not open the Session Error Dialog.
                    Exit Sub
                Else
                    ' strMsgTitle passed here may already hold the title set above for
                    ' gblnFoxtrotX builds.
                    ErrNotify(strMsg, strMsgTitle, intErrNum, intFlags)
                End If
            End If
        End If
        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        ' This handler has no Resume, so after logging the sub ends and skips any remaining
        ' checks.
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    End Sub
    ''' <summary>
    ''' strMsg is not read. A call only records trace entry and exit when tracing is on.
    ''' </summary>
    Public Sub SessionNotify(ByVal strMsg As String) Implements ISession.SessionNotify
#Region "Error Handling"
        On Error GoTo procError
#End Region
#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod())
            End If
        End If
#End Region

        On Error Resume Next
#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod())
            End If
        End If
#End Region
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Raises SetActiveActionEvent with the action number as received; no range check is made here.
    ''' </summary>
    Public Sub SetActiveAction(intActiveAction As Integer) Implements ISession.SetActiveAction
#Region "Error Handling"
        On Error GoTo procError
#End Region

        RaiseEvent SetActiveActionEvent(intActiveAction)

        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        ' This handler writes no trace entry; the failure is only passed to MyPrintErr before
        ' execution resumes.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Copies the session's current project edition onto the supplied project. If objProject or
    ''' mobjProject is Nothing, the error is logged and execution resumes, leaving the edition
    ''' unchanged.
    ''' </summary>
    Public Sub SetProjectEdition(ByRef objProject As FOXProject.CProject) Implements ISession.SetProjectEdition
#Region "Error Handling"
        On Error GoTo procError
#End Region
        '---- Set Project Type ----
        objProject.Edition = mobjProject.Edition
        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Applies a language through mobjLanguage and saves it as the current user's preference. When
    ''' mobjLanguage is Nothing, the call only writes a trace line, and no preference is stored
    ''' either.
    ''' </summary>
    Public Sub SetLanguage(venmLanguage As genmLanguage, Optional blnRaiseEvents As Boolean = True) Implements ISession.SetLanguage, IControlCore.SetLanguage
#Region "Error Handling"
        On Error GoTo procError
#End Region

        If (mobjLanguage Is Nothing) Then
#Region "Trace Code"
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjLanguage IS NOTHING, cannot change language", , , True)
                End If
            End If
#End Region
        Else
            If mobjLanguage IsNot Nothing Then
                mobjLanguage.SetLanguage(venmLanguage, blnRaiseEvents)
            End If
            'Store Language preferences
            If (venmLanguage <> genmLanguage.DefaultLanguage AndAlso
                venmLanguage <> genmLanguage.InvalidLanguage) Then
                CurrentUser.FTOPref(genmFTO.LanguageEnum).SetValue(venmLanguage)
            End If
        End If

        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Forwards all fourteen arguments unchanged to ShowExpressionBuilderEventLegacy. After the
    ''' call, strNewValue and blnValueChanged hold whatever the event handlers left in them.
    ''' </summary>
    Public Sub ShowExpressionBuilderLegacy(strOrigValue As String, ByRef strNewValue As String, ByRef blnValueChanged As Boolean, venmMode As genmExpressionBuilderMode, venmShowFields As genmExpBuilderShowFieldsType, venmShowVariables As genmExpBuilderShowVariablesType, venmShowKeys As genmExpBuilderShowKeysType, venmShowSpecial As genmExpBuilderShowSpecialType, venmShowLookup As genmExpBuilderShowListType, venmShowLoops As genmExpBuilderShowLoopType, venmShowInsert As genmExpBuilderShowInsertType, venmShowImage As genmExpBuilderShowImageType, venmShowEmulatorKeys As genmExpBuilderShowEmulatorKeyType, venmDefaultView As genmExpressionBuilderView) Implements ISession.ShowExpressionBuilderLegacy

#Region "Error Handling"
        On Error GoTo procError
#End Region

        RaiseEvent ShowExpressionBuilderEventLegacy(strOrigValue, strNewValue, blnValueChanged, venmMode, venmShowFields, venmShowVariables, venmShowKeys, venmShowSpecial, venmShowLookup, venmShowLoops, venmShowInsert, venmShowImage, venmShowEmulatorKeys, venmDefaultView)
        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Raises ShowExpressionBuilderEvent with objExpBldrArgs and a result flag that starts False,
    ''' and returns that flag. With no handler attached, RaiseEvent does nothing, so the result is
    ''' False.
    ''' </summary>
    Public Function ShowExpressionBuilder(ByRef objExpBldrArgs As FOXCore.CExpBldrArgs) As Boolean Implements ISession.ShowExpressionBuilder
        Dim blnRetVal As Boolean = False
#Region "Error Handling"
        On Error GoTo procError
#End Region
#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod())
            End If
        End If
#End Region
        RaiseEvent ShowExpressionBuilderEvent(objExpBldrArgs, blnRetVal)

        ' Resume Next after a handler error lands on this line, so the function still returns
        ' blnRetVal as it stood when the error occurred.
        On Error Resume Next
        ShowExpressionBuilder = blnRetVal
#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod())
            End If
        End If
#End Region
        Exit Function
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Function
    ''' <summary>
    ''' Shows the Win32 open-file dialog and returns True with the chosen path in
    ''' strSelectedFilePath. On cancel, or when the returned path is blank, it returns False and
    ''' sets strSelectedFilePath to an empty string.
    ''' </summary>
    Public Function ShowFileDialog(hwndOwner As IntPtr, ByRef strSelectedFilePath As String, Optional strFileFilter As String = "", Optional strDefaultPath As String = "", Optional strTitle As String = "Select File", Optional strDefaultExt As String = "") As Boolean Implements ISession.ShowFileDialog
#Region "Error Handling"
        On Error GoTo procError
#End Region
        Dim r_OFN As OPENFILENAME
        r_OFN = New OPENFILENAME
        ' Sets the dialog option bits as one combined bitmask.
        r_OFN.flags = &H4004

        If strTitle <> "" Then
            r_OFN.lpstrTitle = strTitle
        End If

        ' An empty default extension is passed explicitly as an empty string rather than copied
        ' from the argument; the inline note records a crash seen with bad extensions.
        If strDefaultExt = "" Then
            r_OFN.lpstrDefExt = ""      'can get a strange GPF if you send a bad default extension.
        Else
            r_OFN.lpstrDefExt = strDefaultExt
        End If
        r_OFN.lpstrInitialDir = strDefaultPath
        ' The API requires lStructSize to hold the size of the structure being passed.
        r_OFN.lStructSize = Len(r_OFN)

        ' If no passed filter then default to showing all files
        If strFileFilter = "" OrElse strFileFilter = "*.*" Then
            ' In an API filter string, each display name and pattern is separated by a null
            ' character, and the list ends with a further null. Caller filters are passed on
            ' unchanged, so they must already use this form.
            r_OFN.lpstrFilter = "All Files (*.*)" & vbNullChar & "*.*" & vbNullChar
        Else
            r_OFN.lpstrFilter = strFileFilter
        End If

        r_OFN.nFilterIndex = 1
        r_OFN.hwndOwner = hwndOwner
        ' The buffer starts with a null character so the dialog proposes no initial file name, and
        ' it is followed by 256 spaces of room. nMaxFile is set from its length, which is 257.
        r_OFN.lpstrFile = vbNullChar & Space(256)
        r_OFN.nMaxFile = Len(r_OFN.lpstrFile)
        r_OFN.lpstrFileTitle = ""

        If GetOpenFileName(r_OFN) Then
            ' A successful call whose returned path trims to an empty string is still treated as
            ' no selection.
            If Trim(r_OFN.lpstrFile) > vbNullString Then
                ShowFileDialog = True
                strSelectedFilePath = r_OFN.lpstrFile
                Exit Function
            End If
        End If
        ShowFileDialog = False
        strSelectedFilePath = ""
        Exit Function
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' The error exit leaves the function result at its default of False and does not change
        ' strSelectedFilePath.
        Exit Function
    End Function
    ''' <summary>
    ''' Raises ShowManageDeclarationFormEvent and passes blnIsBotFlow through. A handler error is
    ''' logged and the sub ends, because this handler has no Resume.
    ''' </summary>
    Public Sub ShowManageDeclarationsForm(ByVal blnIsBotFlow As Boolean) Implements ISession.ShowManageDeclarationsForm
#Region "Error Handling"
        On Error GoTo procError
#End Region

        RaiseEvent ShowManageDeclarationFormEvent(blnIsBotFlow)

        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    End Sub
    ''' <summary>
    ''' Raises ShowWhatsNewScreenEvent. Any handler error is logged and then skipped.
    ''' </summary>
    Public Sub ShowWhatsNewScreen() Implements ISession.ShowWhatsNewScreen
#Region "Error Handling"
        On Error GoTo procError
#End Region

        RaiseEvent ShowWhatsNewScreenEvent()

        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Recording start is signalled in three steps: RecordingStarted is raised, selector targeting
    ''' is started, and then StartRecordingEvent is raised. If a handler fails at one step, Resume
    ''' Next still runs the later steps. SelectorTargetingStarted catches its own handler errors.
    ''' </summary>
    Public Sub StartRecording() Implements ISession.StartRecording
#Region "Error Handling"
        On Error GoTo procError
#End Region

        RaiseEvent RecordingStarted()
        SelectorTargetingStarted()
        RaiseEvent StartRecordingEvent()

        On Error Resume Next
        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Opens the help article named strArticleName from HelpFilePath, using the application handle
    ''' from the session settings. Whether the article opened is only written to the trace; the
    ''' caller is not told of a failure.
    ''' </summary>
    Public Sub ShowHelp(strArticleName As String) Implements ISession.ShowHelp
        Dim strHelpError As String = String.Empty

#Region "Error Handling"
        On Error GoTo procError
#End Region

#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), , genmTraceLineColor.TraceTopItemColor)

                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                      "Help file -> '" & HelpFilePath & "'",
                                      , , , genmTraceLineColor.TraceTopItemColor)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                      "Inbound param -> (strArticleName='" & strArticleName & "')",
                                      , , , genmTraceLineColor.TraceTopItemColor)
            End If
        End If
#End Region

        ' When mobjFTWin32 is Nothing, no attempt is made to open help.
        If (mobjFTWin32 Is Nothing) Then
#Region "Trace Code"
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                          "mobjFTWin32 is Nothing! Aborting attempt.",
                                          , , , genmTraceLineColor.TraceTopItemColor)
                End If
            End If
#End Region
        ElseIf (Not mobjFTWin32.DisplayHelp(HelpFilePath, strArticleName, mobjSessionSettings.FTAppHandle, strHelpError)) Then
#Region "Trace Code"
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                          "FAILED to open the help article! -> (strHelpError='" & strHelpError & "')",
                                          , , , genmTraceLineColor.TraceTopItemColor)
                End If
            End If
#End Region
        Else
#Region "Trace Code"
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                          "Successfully opened the help article.",
                                          , , , genmTraceLineColor.TraceTopItemColor)
                End If
            End If
#End Region
        End If

        On Error Resume Next
#Region "Trace Code"
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), , genmTraceLineColor.TraceTopItemColor)
            End If
        End If
#End Region

        Exit Sub
        '/////////////////////////////////////////////////////////////////////////////////
        ' Error Handling
        '-------------------------------------------------------------------------------------
procError:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.TraceSubItemColor, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Resumes at the statement after the failing one, so the exit trace is still written.
        Resume Next
    End Sub
End Class
