Imports FOXTarget

''' <summary>
''' The session's run engine. It holds the run settings, the run's stacks (run, live and test),
''' loop trackers and abort flag that the session hands to its engines, and the run state. It also
''' runs the project: the before task (when turned on), the running task, then the after task
''' (when turned on). Each action is carried out by the target member Execute_Name, where Name is
''' the action type's name. A Call Task action runs the task that it names on a new stack level;
''' If/Else/End If and Loop/End Loop choose the next line. After an action error the error task
''' runs, when the project has one.
''' </summary>
Public Class CRun
    Implements IDisposable

#Region "Events"
    Public Event FTError(ByRef strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)
    Public Event FTNotify(ByRef strMsg As String)
    Public Event FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, ByVal btnDefault As genmMsgBoxResult)
    Public Event RunStateChanged(ByVal intRunState As genmRunState)
    Public Event ModeChanged(ByVal venmMode As genmMode)
    Public Event StackTypeChanged(ByVal venmNewStackType As genmStackType)
    Public Event SetActionSelection(ByVal blnClearAllSelectedActions As Boolean, ByVal intMoveToActionPtr As Integer, ByVal blnDeselectPrevCurrentAction As Boolean)
    Public Event UpdateExecutionPointer()
    Public Event ProcessSingleAction()
    Public Event UpdateExecutionStatusEvent(ByVal strStatus As String)
    Public Event FullSpeedLock(ByVal blnLocked As Boolean)
    Public Event IgnoreBreakpointsToggled(ByVal blnIgnoreBreakpoints As Boolean)
    Public Event UpdateStatAverageSpeed(ByVal strAverageSpeed As String)
    Public Event UpdateStatCompletionTime(ByVal strCompletionTime As String)
    Public Event UpdateStatPerMinute(ByVal strPerMinute As String)
    Public Event UpdateStatRecordsCompleted(ByVal strRecordsCompleted As String)
    Public Event UpdateStatRecordsRemaining(ByVal strRecordsRemaining As String)
    Public Event UpdateStatTimeElapsed(ByVal strTimeElapsed As String)
    Public Event UpdateStatTimeRemaining(ByVal strTimeRemaining As String)
#End Region

#Region "Declarations"
    Private mobjSession As CSession
    Private mobjDiag As CDiag
    Private mobjSessionSettings As CSessionSettings
    Private mobjCurrentUser As CUser
    Private mobjProject As CProject
    Private mobjTarget As CTarget
    Private mobjVariables As CVariables
    Private mobjLookupLists As CLookupLists
    Private mobjDataEng As CEngine_Database
    Private mintRepeatEndingDbaseRec As Integer
    Private mintRecordsCompleted As Integer
    Private ReadOnly mobjRunSettings As New CRunSettings
    Private ReadOnly mobjStack As New CStack
    Private ReadOnly mobjLiveStack As New CStack
    Private ReadOnly mobjTestStack As New CStack
    Private ReadOnly mobjLoopTrackers As New CLoopTrackers
    Private ReadOnly mobjAbort As New CAbort
    Private mblnScriptIsRunning As Boolean
    Private mintActionsRun As Integer
    Private mblnSingleStep As Boolean
    Private Shared mdicExecuteMembers As Dictionary(Of String, Tuple(Of PropertyInfo, MethodInfo))
    Private Shared mdicActionMembers As Dictionary(Of genmAction, Tuple(Of PropertyInfo, MethodInfo))
    ' Execute_ members whose own code takes several action types, by those types.
    Private Shared ReadOnly mdicSharedMembers As New Dictionary(Of genmAction, String) From {
        {genmAction.genmActionMute, "MuteUnmute"}, {genmAction.genmActionUnmute, "MuteUnmute"}, {genmAction.genmActionToggleMuteUnmute, "MuteUnmute"},
        {genmAction.genmActionCloseApp, "VariousShutdownRoutines"}, {genmAction.genmActionLogoff, "VariousShutdownRoutines"},
        {genmAction.genmActionReboot, "VariousShutdownRoutines"}, {genmAction.genmActionShutdown, "VariousShutdownRoutines"},
        {genmAction.actionPRINT_REPORT_PARAMETERS, "PrintReport"}, {genmAction.actionPRINT_REPORT_LATEST_RESULT, "PrintReport"},
        {genmAction.actionPRINT_REPORT_ACTIVITY_LOG, "PrintReport"}, {genmAction.genmActionUnLockWorkstation, "Unlock"}}
#End Region

#Region "Properties"
    Public Property Session As CSession
        Get
            Return mobjSession
        End Get
        Set(value As CSession)
            mobjSession = value
        End Set
    End Property

    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            mobjDiag = value
        End Set
    End Property

    Public Property SessionSettings As CSessionSettings
        Get
            Return mobjSessionSettings
        End Get
        Set(value As CSessionSettings)
            mobjSessionSettings = value
        End Set
    End Property

    Public Property CurrentUser As CUser
        Get
            Return mobjCurrentUser
        End Get
        Set(value As CUser)
            mobjCurrentUser = value
        End Set
    End Property

    Public Property Project As CProject
        Get
            Return mobjProject
        End Get
        Set(value As CProject)
            mobjProject = value
        End Set
    End Property

    Public Property Target As CTarget
        Get
            Return mobjTarget
        End Get
        Set(value As CTarget)
            mobjTarget = value
        End Set
    End Property

    Public Property Variables As CVariables
        Get
            Return mobjVariables
        End Get
        Set(value As CVariables)
            mobjVariables = value
        End Set
    End Property

    Public Property LookupLists As CLookupLists
        Get
            Return mobjLookupLists
        End Get
        Set(value As CLookupLists)
            mobjLookupLists = value
        End Set
    End Property

    Public Property DataEng As CEngine_Database
        Get
            Return mobjDataEng
        End Get
        Set(value As CEngine_Database)
            mobjDataEng = value
        End Set
    End Property

    ''' <summary>
    ''' The last data record of a run over records (0 when the run does not stop at a record).
    ''' </summary>
    Public Property RepeatEndingDbaseRec As Integer
        Get
            Return mintRepeatEndingDbaseRec
        End Get
        Set(value As Integer)
            mintRepeatEndingDbaseRec = value
        End Set
    End Property

    Public ReadOnly Property RunSettings As CRunSettings
        Get
            Return mobjRunSettings
        End Get
    End Property

    Public ReadOnly Property Stack As CStack
        Get
            Return mobjStack
        End Get
    End Property

    Public ReadOnly Property LiveStack As CStack
        Get
            Return mobjLiveStack
        End Get
    End Property

    Public ReadOnly Property TestStack As CStack
        Get
            Return mobjTestStack
        End Get
    End Property

    Public ReadOnly Property LoopTrackers As CLoopTrackers
        Get
            Return mobjLoopTrackers
        End Get
    End Property

    Public ReadOnly Property Abort As CAbort
        Get
            Return mobjAbort
        End Get
    End Property

    Public ReadOnly Property ScriptIsRunning As Boolean
        Get
            Return mblnScriptIsRunning
        End Get
    End Property

    ''' <summary>
    ''' The run settings' run state; a change is announced by RunStateChanged.
    ''' </summary>
    Public Property RunState As genmRunState
        Get
            Return mobjRunSettings.RunState
        End Get
        Set(value As genmRunState)
            If mobjRunSettings.RunState = value Then Exit Property
            mobjRunSettings.RunState = value
            RaiseEvent RunStateChanged(value)
        End Set
    End Property

    Public ReadOnly Property StackType As genmStackType
        Get
            Return mobjStack.StackType
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Switches the run between the task list and the error task; strTaskName, when given, becomes
    ''' the running task.
    ''' </summary>
    Public Sub SetStackType(ByVal venmStackType As genmStackType, ByVal strTaskName As String)
        Dim blnChanged As Boolean = mobjStack.StackType <> venmStackType
        mobjStack.StackType = venmStackType
        mobjTestStack.StackType = venmStackType
        If Not String.IsNullOrEmpty(strTaskName) Then
            mobjStack.ClearStack()
            mobjStack.ResetToTopOfStartupTask()
            If mobjStack.GetTopStackItem IsNot Nothing Then
                mobjStack.GetTopStackItem.TaskName = strTaskName
            End If
        End If
        If blnChanged Then RaiseEvent StackTypeChanged(venmStackType)
    End Sub

    ''' <summary>
    ''' True when the project has an error task to run after an action error.
    ''' </summary>
    Public Function UseErrorTask() As Boolean
        Return mobjProject IsNot Nothing AndAlso mobjProject.ErrorTask IsNot Nothing
    End Function

    Public Sub UpdateRunMode()
        RaiseEvent ModeChanged(mobjRunSettings.Mode)
    End Sub

    Public Function ConvertRunStateToStr(ByVal venmRunState As genmRunState) As String
        Select Case venmRunState
            Case genmRunState.Running
                Return "Running"
            Case genmRunState.Paused
                Return "Paused"
            Case genmRunState.genmRunStateAborting, genmRunState.Executing_stop, genmRunState.KILL_RUN, genmRunState.CancelNow
                Return "Stopping"
            Case Else
                Return "Stopped"
        End Select
    End Function

    ''' <summary>Runs the next action only and pauses there, as a breakpoint would (the Execute Step hotkey).</summary>
    Public Sub RunSingleStep()
        mblnSingleStep = True
        Try
            RunScriptProject()
        Finally
            mblnSingleStep = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs the project from the running task's current line (the top of the startup task when
    ''' nothing runs) until the task list ends, an abort or pause stops it, or an action fails. The
    ''' outcome stays readable in Abort.AbortCondition and RunSettings.Error_Action. A pause keeps
    ''' the stack, called tasks included, so the next run goes on where this one stopped.
    ''' </summary>
    Public Sub RunScriptProject(Optional ByVal blnShowFinishedMessage As Boolean = False, Optional ByVal blnAutoSave As Boolean = False)
        Dim objProject As CProject
        Dim datStart As Date = Now
        Dim blnFinished As Boolean

        If mblnScriptIsRunning Then Exit Sub
        objProject = mobjProject
        If objProject Is Nothing OrElse objProject.StartupTask Is Nothing Then RunState = genmRunState.Stopped : Exit Sub
        Try
            mblnScriptIsRunning = True
            mobjAbort.ResetAbort(True, False)
            mobjRunSettings.BreakButtonClicked = False
            mobjStack.Project = objProject
            If mobjStack.GetTopStackItem Is Nothing Then mobjStack.ResetToTopOfStartupTask()
            mintActionsRun = 0
            RunState = genmRunState.Running

            blnFinished = True
            If objProject.BeforeTaskTurnedOn AndAlso objProject.BeforeTask IsNot Nothing AndAlso mobjStack.Count = 1 AndAlso mobjStack.GetTopStackItem.ActionPointer = 1 Then
                mobjStack.AddTopStackItem(objProject.BeforeTask.TaskName, 1)
                blnFinished = RunLevels(objProject, 1)
            End If
            If blnFinished Then blnFinished = RunRecords(objProject)
            If blnFinished AndAlso objProject.AfterTaskTurnedOn AndAlso objProject.AfterTask IsNot Nothing Then
                mobjStack.AddTopStackItem(objProject.AfterTask.TaskName, 1)
                blnFinished = RunLevels(objProject, 0)
            End If
            If Not blnFinished AndAlso mobjRunSettings.Error_Action.ErrorOccurred AndAlso UseErrorTask() AndAlso StackType <> genmStackType.ErrorTaskStack Then
                SetStackType(genmStackType.ErrorTaskStack, "")
                ' The error task handles the error: its own actions run with the error cleared.
                mobjRunSettings.Error_Action.ClearError()
                Dim intLevels As Integer = mobjStack.Count
                mobjStack.AddTopStackItem(objProject.ErrorTask.TaskName, 1)
                RunLevels(objProject, intLevels)
                SetStackType(genmStackType.TaskListStack, "")
            ElseIf Not blnFinished AndAlso mobjRunSettings.Error_Action.ErrorOccurred Then
                Dim strMsg As String = mobjRunSettings.Error_Action.ErrorDesc, strTitle As String = "Error"
                RaiseEvent FTError(strMsg, strTitle, mobjRunSettings.Error_Action.ErrorNum, MsgBoxStyle.Exclamation)
            End If
            If blnFinished OrElse Not mobjAbort.AbortCondition = genmAbortCondition.AbortFromPauseButton Then
                mobjStack.ClearStack()
                mintRecordsCompleted = 0
                For Each objTracker As CLoopTracker In mobjLoopTrackers.Cast(Of CLoopTracker).ToList
                    mobjLoopTrackers.DeleteAllLoopTrackersForLoopGUID(objTracker.GUID)
                Next
            End If

            RaiseEvent UpdateStatTimeElapsed((Now - datStart).ToString("hh\:mm\:ss"))
            RaiseEvent UpdateStatPerMinute(CInt(mintActionsRun / Math.Max((Now - datStart).TotalMinutes, 1 / 60)).ToString)
            If blnFinished AndAlso blnAutoSave Then objProject.SaveProject()
            If blnFinished AndAlso blnShowFinishedMessage Then
                Dim strMsg As String = "The botflow has finished."
                RaiseEvent FTNotify(strMsg)
            End If
        Catch ex As Exception
            mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, ex.Message, MethodBase.GetCurrentMethod)
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            modDiag.MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, ex.Message)
        Finally
            mblnScriptIsRunning = False
            RunState = If(mobjAbort.AbortCondition = genmAbortCondition.AbortFromPauseButton, genmRunState.Paused, genmRunState.Stopped)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the task list once, or, with a data file open (not a bot's record), once for each
    ''' turned-on record (ADDED not "A") up to RepeatEndingDbaseRec: the data engine moves to the
    ''' record, the run turns it off when its task list ends, then raises the records completed and
    ''' remaining. A paused run goes on with the turned-on record it stopped in.
    ''' </summary>
    Private Function RunRecords(ByVal objProject As CProject) As Boolean
        Dim objData As CEngine_Database = mobjDataEng
        If objData Is Nothing OrElse Not objData.IsOpen OrElse objData.RPABotMode OrElse objData.UnmarkedRecords() = 0 Then Return RunLevels(objProject, 0)
        mintRepeatEndingDbaseRec = objData.RecordCount
        objData.MoveTo(1, True)
        objData.FindNextUnmarkedRecord(mintRepeatEndingDbaseRec, True)
        Do
            If Not RunLevels(objProject, 0) Then Return False
            objData.MarkRecords(objData.CurRecPtr, 0, True)
            mintRecordsCompleted += 1
            RaiseEvent UpdateStatRecordsCompleted(mintRecordsCompleted.ToString)
            RaiseEvent UpdateStatRecordsRemaining(objData.UnmarkedRecords().ToString)
            If Not objData.FindNextUnmarkedRecord(mintRepeatEndingDbaseRec, True) Then Return True
            mobjStack.ResetToTopOfStartupTask()
        Loop
    End Function

    ''' <summary>
    ''' Runs the top level's task from its line on; when a task ends its level is taken off and the
    ''' level below goes on. True once only intFloor levels are left; False when an abort, a pause,
    ''' a breakpoint or an action error stopped it (each level then names its next line). The line
    ''' reached is its task's CurrentAction.
    ''' </summary>
    Private Function RunLevels(ByVal objProject As CProject, ByVal intFloor As Integer) As Boolean
        Do While mobjStack.Count > intFloor
            Dim objItem As CStackItem = mobjStack.GetTopStackItem
            Dim objTask As CTask = objProject.Task(objItem.TaskName, Nothing)
            If objItem.ActionPointer < 1 Then objItem.ActionPointer = 1
            If objTask Is Nothing OrElse objItem.ActionPointer > objTask.ActionCount Then
                mobjStack.RemoveTopStackItem()
                Continue Do
            End If
            Dim objAction As CAction = objTask.Action(objItem.ActionPointer)
            objTask.CurrentAction = objAction
            RaiseEvent UpdateExecutionPointer()
            If objAction.Breakpoint AndAlso mintActionsRun > 0 AndAlso Not mobjRunSettings.IgnoreBreakpoints Then
                mobjAbort.AbortScript(genmAbortCondition.AbortFromPauseButton, False)
                Return False
            End If
            objItem.ActionPointer += 1
            If Not objAction.Disabled Then
                mintActionsRun += 1
                RaiseEvent ProcessSingleAction()
                Select Case objAction.ActionType
                    Case genmAction.actCallTask
                        Dim objCalled As CTask = objProject.TaskByGUID(CStr(objAction.ExtProp.Value("SEQGUID")), Nothing)
                        If objCalled IsNot Nothing Then mobjStack.AddTopStackItem(objCalled.TaskName, 1)
                    Case genmAction.actElse, genmAction.actLoop, genmAction.actEnd_Loop, genmAction.actBreak_Loop_Certain
                        RunBlockAction(objTask, objItem, objAction)
                    Case genmAction.None, genmAction.ceActionComment, genmAction.actIf, genmAction.actEnd_Of_If
                    Case Else
                        ExecuteAction(objAction)
                End Select
                If mobjRunSettings.Error_Action.ErrorOccurred Then Return False
            End If
            If mblnSingleStep Then mobjAbort.AbortScript(genmAbortCondition.AbortFromPauseButton, False)
            If mobjAbort.IsAborted OrElse mobjRunSettings.BreakButtonClicked Then Return False
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Moves objItem to the line after a block action. An If runs its lines (an action stores no
    ''' condition); its Else, reached from them, goes on after the End If of its IFGUID. A Loop
    ''' makes one pass, counted by its loop tracker (an action stores no count), then goes on after
    ''' its End Loop; an End Loop goes back to its Loop; a Break Loop leaves the loop.
    ''' </summary>
    Private Sub RunBlockAction(ByVal objTask As CTask, ByVal objItem As CStackItem, ByVal objAction As CAction)
        Dim intLine As Integer = objItem.ActionPointer - 1
        Dim strIfGUID As String = CStr(objAction.ExtProp.Value("IFGUID"))
        Dim strLoopGUID As String = CStr(objAction.ExtProp.Value("LOOPGUID"))
        Dim intEnd As Integer
        Select Case objAction.ActionType
            Case genmAction.actElse
                intEnd = FindLine(objTask, genmAction.actEnd_Of_If, "IFGUID", strIfGUID, intLine, 1)
                If intEnd > 0 Then objItem.ActionPointer = intEnd + 1
            Case genmAction.actLoop
                Dim blnTracked As Boolean = mobjLoopTrackers.ItemExists(strLoopGUID)
                Dim objTracker As CLoopTracker = mobjLoopTrackers.AddLoopTracker(objAction, Not blnTracked, mobjStack.Count, False)
                If Not blnTracked Then objTracker.TotalIterations = 1
                If objTracker.Iteration < objTracker.TotalIterations Then
                    objTracker.Iteration += 1
                    Exit Sub
                End If
                mobjLoopTrackers.DeleteAllLoopTrackersForLoopGUID(strLoopGUID)
                intEnd = FindLine(objTask, genmAction.actEnd_Loop, "LOOPGUID", strLoopGUID, intLine, 1)
                If intEnd > 0 Then objItem.ActionPointer = intEnd + 1
            Case genmAction.actEnd_Loop
                Dim intLoop As Integer = FindLine(objTask, genmAction.actLoop, "LOOPGUID", strLoopGUID, intLine, -1)
                If intLoop > 0 Then objItem.ActionPointer = intLoop
            Case genmAction.actBreak_Loop_Certain
                mobjLoopTrackers.DeleteAllLoopTrackersForLoopGUID(strLoopGUID)
                intEnd = FindLine(objTask, genmAction.actEnd_Loop, "LOOPGUID", strLoopGUID, intLine, 1)
                If intEnd > 0 Then objItem.ActionPointer = intEnd + 1
        End Select
    End Sub

    ''' <summary>
    ''' The first line from intFrom on (intStep 1) or back (intStep -1) holding an action of
    ''' venmType whose strKey is strGUID; 0 when there is none.
    ''' </summary>
    Private Shared Function FindLine(ByVal objTask As CTask, ByVal venmType As genmAction, ByVal strKey As String, ByVal strGUID As String, ByVal intFrom As Integer, ByVal intStep As Integer) As Integer
        For intLine As Integer = intFrom To If(intStep > 0, objTask.ActionCount, 1) Step intStep
            Dim objAction As CAction = objTask.Action(intLine)
            If objAction.ActionType = venmType AndAlso String.Equals(CStr(objAction.ExtProp.Value(strKey)), strGUID, StringComparison.OrdinalIgnoreCase) Then Return intLine
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Carries out one action through the target member that runs its type (Execute_UnknownAction
    ''' when no member does).
    ''' </summary>
    Private Sub ExecuteAction(ByVal objAction As CAction)
        Dim objTarget As CTarget = mobjTarget
        Dim objMember As Tuple(Of PropertyInfo, MethodInfo) = Nothing

        If objTarget Is Nothing Then Exit Sub
        If Not ActionMembers().TryGetValue(objAction.ActionType, objMember) Then
            objMember = ExecuteMembers()(NormalizedName("UnknownAction"))
        End If
        Dim strName As String = objMember.Item2.Name.Substring(8)
        mobjRunSettings.UpdateExecutionStatus(strName)
        RaiseEvent UpdateExecutionStatusEvent(strName)
        Dim objSubTarget As Object = objMember.Item1.GetValue(objTarget, Nothing)
        ' A second parameter is the member's error text (ByRef); a member that fails with one gets it as the action error.
        Dim objArgs As Object() = objMember.Item2.GetParameters.Select(Function(p, i) If(i = 0, CObj(objAction), CObj(String.Empty))).ToArray
        Try
            Dim objResult As Object = objMember.Item2.Invoke(objSubTarget, objArgs)
            If objArgs.Length = 2 AndAlso Equals(objResult, False) AndAlso CStr(objArgs(1)) <> "" AndAlso Not mobjRunSettings.Error_Action.ErrorOccurred Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.AEGeneralError, objMember.Item2, CStr(objArgs(1)))
            End If
        Catch ex As TargetInvocationException
            mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, ex.InnerException.Message, objMember.Item2)
        End Try
    End Sub

    Private Shared Function NormalizedName(ByVal strName As String) As String
        For Each strPrefix As String In {"genmAction", "ceAction", "action", "act"}
            If strName.StartsWith(strPrefix, StringComparison.OrdinalIgnoreCase) AndAlso strName.Length > strPrefix.Length Then
                strName = strName.Substring(strPrefix.Length)
                Exit For
            End If
        Next
        Return strName.Replace("_", "").ToUpperInvariant
    End Function

    ''' <summary>
    ''' Execute_ members of CTarget's sub-targets by normalized action name (the first found wins).
    ''' A member takes the action, and may take an error text after it.
    ''' </summary>
    Private Shared Function ExecuteMembers() As Dictionary(Of String, Tuple(Of PropertyInfo, MethodInfo))
        If mdicExecuteMembers IsNot Nothing Then Return mdicExecuteMembers
        Dim dicMembers As New Dictionary(Of String, Tuple(Of PropertyInfo, MethodInfo))
        For Each objProperty As PropertyInfo In GetType(CTarget).GetProperties()
            If objProperty.GetIndexParameters.Length > 0 Then Continue For
            For Each objMethod As MethodInfo In objProperty.PropertyType.GetMethods(BindingFlags.Public Or BindingFlags.Instance)
                Dim arrParams As ParameterInfo() = objMethod.GetParameters
                If Not objMethod.Name.StartsWith("Execute_") OrElse arrParams.Length > 2 Then Continue For
                If arrParams.Length > 0 AndAlso arrParams(0).ParameterType.GetElementType IsNot GetType(CAction) AndAlso arrParams(0).ParameterType IsNot GetType(CAction) Then Continue For
                If arrParams.Length = 2 AndAlso arrParams(1).ParameterType.GetElementType IsNot GetType(String) Then Continue For
                Dim strKey As String = NormalizedName(objMethod.Name.Substring(8))
                If Not dicMembers.ContainsKey(strKey) Then dicMembers.Add(strKey, Tuple.Create(objProperty, objMethod))
            Next
        Next
        mdicExecuteMembers = dicMembers
        Return dicMembers
    End Function

    ''' <summary>
    ''' The Execute_ member of each action type: the member named like one of the type's names,
    ''' or the member whose own code takes several types (mdicSharedMembers).
    ''' </summary>
    Private Shared Function ActionMembers() As Dictionary(Of genmAction, Tuple(Of PropertyInfo, MethodInfo))
        If mdicActionMembers IsNot Nothing Then Return mdicActionMembers
        Dim dicMembers As New Dictionary(Of genmAction, Tuple(Of PropertyInfo, MethodInfo))
        Dim objMember As Tuple(Of PropertyInfo, MethodInfo) = Nothing
        For Each objEntry As KeyValuePair(Of genmAction, String) In mdicSharedMembers
            dicMembers(objEntry.Key) = ExecuteMembers()(NormalizedName(objEntry.Value))
        Next
        For Each strName As String In [Enum].GetNames(GetType(genmAction))
            Dim venmAction As genmAction = CType([Enum].Parse(GetType(genmAction), strName), genmAction)
            If Not dicMembers.ContainsKey(venmAction) AndAlso ExecuteMembers().TryGetValue(NormalizedName(strName), objMember) Then dicMembers.Add(venmAction, objMember)
        Next
        mdicActionMembers = dicMembers
        Return dicMembers
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjSession = Nothing
        mobjProject = Nothing
        mobjTarget = Nothing
        mobjDiag = Nothing
    End Sub
#End Region
End Class
