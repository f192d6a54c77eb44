Imports FOXTarget

''' <summary>
''' The session's run engine. It holds the run settings, the run's stacks (run, live and test),
''' loop trackers and abort flag that the session hands to its engines, and the run state. It also
''' runs the project: the before task (when turned on), the running task, then the after task
''' (when turned on). Each action is carried out by the target member Execute_Name, where Name is
''' the action type's name. A Call Task action runs the task that it names. After an action error
''' the error task runs, when the project has one.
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
    Private ReadOnly mobjRunSettings As New CRunSettings
    Private ReadOnly mobjStack As New CStack
    Private ReadOnly mobjLiveStack As New CStack
    Private ReadOnly mobjTestStack As New CStack
    Private ReadOnly mobjLoopTrackers As New CLoopTrackers
    Private ReadOnly mobjAbort As New CAbort
    Private mblnScriptIsRunning As Boolean
    Private mintActionsRun As Integer
    Private Shared mdicExecuteMembers As Dictionary(Of String, Tuple(Of PropertyInfo, MethodInfo))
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

    ''' <summary>
    ''' Runs the project from the running task's current line (the top of the startup task when
    ''' nothing runs) until the task list ends, an abort or pause stops it, or an action fails. The
    ''' outcome stays readable in Abort.AbortCondition and RunSettings.Error_Action.
    ''' </summary>
    Public Sub RunScriptProject(Optional ByVal blnShowFinishedMessage As Boolean = False, Optional ByVal blnAutoSave As Boolean = False)
        Dim objProject As CProject
        Dim datStart As Date = Now
        Dim blnFinished As Boolean

        If mblnScriptIsRunning Then Exit Sub
        objProject = mobjProject
        If objProject Is Nothing OrElse objProject.StartupTask Is Nothing Then Exit Sub
        Try
            mblnScriptIsRunning = True
            mobjAbort.ResetAbort(True, False)
            mobjRunSettings.BreakButtonClicked = False
            mobjStack.Project = objProject
            If mobjStack.GetTopStackItem Is Nothing Then mobjStack.ResetToTopOfStartupTask()
            mintActionsRun = 0
            RunState = genmRunState.Running

            blnFinished = True
            If objProject.BeforeTaskTurnedOn AndAlso objProject.BeforeTask IsNot Nothing AndAlso mobjStack.GetTopStackItem.ActionPointer = 1 Then
                blnFinished = RunTask(objProject, New CStackItem With {.TaskName = objProject.BeforeTask.TaskName})
            End If
            If blnFinished Then blnFinished = RunTask(objProject, mobjStack.GetTopStackItem)
            If blnFinished AndAlso objProject.AfterTaskTurnedOn AndAlso objProject.AfterTask IsNot Nothing Then
                blnFinished = RunTask(objProject, New CStackItem With {.TaskName = objProject.AfterTask.TaskName})
            End If
            If Not blnFinished AndAlso mobjRunSettings.Error_Action.ErrorOccurred AndAlso UseErrorTask() AndAlso StackType <> genmStackType.ErrorTaskStack Then
                SetStackType(genmStackType.ErrorTaskStack, "")
                ' The error task handles the error: its own actions run with the error cleared.
                mobjRunSettings.Error_Action.ClearError()
                RunTask(objProject, New CStackItem With {.TaskName = objProject.ErrorTask.TaskName})
                SetStackType(genmStackType.TaskListStack, "")
            ElseIf Not blnFinished AndAlso mobjRunSettings.Error_Action.ErrorOccurred Then
                Dim strMsg As String = mobjRunSettings.Error_Action.ErrorDesc, strTitle As String = "Error"
                RaiseEvent FTError(strMsg, strTitle, mobjRunSettings.Error_Action.ErrorNum, MsgBoxStyle.Exclamation)
            End If
            If blnFinished OrElse Not mobjAbort.AbortCondition = genmAbortCondition.AbortFromPauseButton Then mobjStack.ClearStack()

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
    ''' Runs objItem's task from its line on. True when the task ran to its end; False when an
    ''' abort, a pause, a breakpoint or an action error stopped it (objItem then names the next line).
    ''' </summary>
    Private Function RunTask(ByVal objProject As CProject, ByVal objItem As CStackItem) As Boolean
        Dim objTask As CTask = objProject.Task(objItem.TaskName, Nothing)
        If objTask Is Nothing Then Return True
        If objItem.ActionPointer < 1 Then objItem.ActionPointer = 1
        Do While objItem.ActionPointer <= objTask.ActionCount
            Dim objAction As CAction = objTask.Action(objItem.ActionPointer)
            RaiseEvent UpdateExecutionPointer()
            If objAction.Breakpoint AndAlso mintActionsRun > 0 AndAlso Not mobjRunSettings.IgnoreBreakpoints Then
                mobjAbort.AbortScript(genmAbortCondition.AbortFromPauseButton, False)
                Return False
            End If
            objItem.ActionPointer += 1
            If Not objAction.Disabled Then
                mintActionsRun += 1
                RaiseEvent ProcessSingleAction()
                If objAction.ActionType = genmAction.actCallTask Then
                    Dim objCalled As CTask = objProject.TaskByGUID(CStr(objAction.ExtProp.Value("SEQGUID")), Nothing)
                    If objCalled IsNot Nothing AndAlso Not RunTask(objProject, New CStackItem With {.TaskName = objCalled.TaskName}) Then Return False
                Else
                    ExecuteAction(objAction)
                End If
                If mobjRunSettings.Error_Action.ErrorOccurred Then Return False
            End If
            If mobjAbort.IsAborted OrElse mobjRunSettings.BreakButtonClicked Then Return False
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Carries out one action through the target member named after its action type. Comments and
    ''' block markers do nothing here.
    ''' </summary>
    Private Sub ExecuteAction(ByVal objAction As CAction)
        Dim objTarget As CTarget = mobjTarget
        Dim strName As String = [Enum].GetName(GetType(genmAction), objAction.ActionType)
        Dim objMember As Tuple(Of PropertyInfo, MethodInfo) = Nothing

        If objTarget Is Nothing OrElse strName Is Nothing Then Exit Sub
        Select Case objAction.ActionType
            Case genmAction.ceActionComment, genmAction.actIf, genmAction.actElse, genmAction.actEnd_Of_If, genmAction.actLoop, genmAction.actEnd_Loop
                Exit Sub
        End Select
        mobjRunSettings.UpdateExecutionStatus(strName)
        RaiseEvent UpdateExecutionStatusEvent(strName)
        If Not ExecuteMembers().TryGetValue(NormalizedName(strName), objMember) Then
            objMember = ExecuteMembers()(NormalizedName("UnknownAction"))
        End If
        Dim objSubTarget As Object = objMember.Item1.GetValue(objTarget, Nothing)
        Dim objArgs As Object() = If(objMember.Item2.GetParameters.Length = 0, New Object() {}, New Object() {objAction})
        Try
            objMember.Item2.Invoke(objSubTarget, objArgs)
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
    ''' </summary>
    Private Shared Function ExecuteMembers() As Dictionary(Of String, Tuple(Of PropertyInfo, MethodInfo))
        If mdicExecuteMembers IsNot Nothing Then Return mdicExecuteMembers
        Dim dicMembers As New Dictionary(Of String, Tuple(Of PropertyInfo, MethodInfo))
        For Each objProperty As PropertyInfo In GetType(CTarget).GetProperties()
            If objProperty.GetIndexParameters.Length > 0 Then Continue For
            For Each objMethod As MethodInfo In objProperty.PropertyType.GetMethods(BindingFlags.Public Or BindingFlags.Instance)
                If objMethod.Name.StartsWith("Execute_") AndAlso objMethod.GetParameters.Length <= 1 Then
                    Dim strKey As String = NormalizedName(objMethod.Name.Substring(8))
                    If Not dicMembers.ContainsKey(strKey) Then dicMembers.Add(strKey, Tuple.Create(objProperty, objMethod))
                End If
            Next
        Next
        mdicExecuteMembers = dicMembers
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
