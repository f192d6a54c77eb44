Imports System.Reflection

Imports FOXConstants.modConstants_ProductInfo
Imports FOXDiag.modDiag

Partial Public Class CSession
    Implements IControlCore, ISession

#Region "Raiser Events"


#End Region

#Region "Event Handlers"


#Region "CProject Events"

    ''' <summary>
    ''' This forwards the project event unchanged to the session's event of the same name, as do the
    ''' other single-RaiseEvent handlers below.
    ''' </summary>
    Private Sub mobjProject_AfterClearAfterTask(strTaskName As String) Handles mobjProject.AfterClearAfterTask

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent AfterClearAfterTask(strTaskName)

        ' Switching to Resume Next before leaving means nothing after the main work can jump into
        ' ErrorHandler. The same pattern ends every handler in this file.
        On Error Resume Next
        Exit Sub


' The handler records the error in the session trace only when mobjDiag exists and tracing is on.
' It then always passes the error to MyPrintErr. It never rethrows, so the object raising the
' project event does not receive the failure.
ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        ' Execution continues with the statement after the one that failed, so a throwing
        ' subscriber does not stop the handler's remaining steps.
        Resume Next

    End Sub

    Private Sub mobjProject_AfterClearBeforeTask(strTaskName As String) Handles mobjProject.AfterClearBeforeTask

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent AfterClearBeforeTask(strTaskName)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    Private Sub mobjProject_AfterClearErrorTask(strTaskName As String) Handles mobjProject.AfterClearErrorTask

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent AfterClearErrorTask(strTaskName)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' Before listeners hear of the close, the HLLAPI target is given an empty connection
    ''' collection if it has none. All browser table highlights are also cleared.
    ''' </summary>
    Private Sub mobjProject_AfterCloseProject(blnShowHomeScreen As Boolean) Handles mobjProject.AfterCloseProject

        ' Use Err object
        On Error GoTo ErrorHandler

        Dim objEmulatorConnections As FOXTechHllapi.CEmulatorConnections

        ' A new collection is created only when the target holds Nothing; an existing set is left
        ' in place.
        If mobjTarget.Target_HLLAPI.EmulatorConnections Is Nothing Then
            objEmulatorConnections = New FOXTechHllapi.CEmulatorConnections
            mobjTarget.Target_HLLAPI.EmulatorConnections = objEmulatorConnections
        End If

        mobjTarget.Target_Browser.Browsers.ClearAllTableHighlights()

        RaiseEvent AfterCloseProject(blnShowHomeScreen)
        ' This is raised after the specific event, as on open and on task changes, so
        ' BeginSessionRecordUpdate subscribers run after AfterCloseProject subscribers. Because of
        ' Resume Next in the handler, it is still raised when an AfterCloseProject subscriber
        ' throws.
        RaiseEvent BeginSessionRecordUpdate()

        On Error Resume Next
        ' This drops only the local reference; the target keeps the collection assigned above.
        objEmulatorConnections = Nothing
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    Private Sub mobjProject_AfterConnectionDeleted(venmViewCenterView As FOXEnum.genmViewCenterView, strConnectionLetter As String) Handles mobjProject.AfterConnectionDeleted

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent AfterConnectionDeleted(venmViewCenterView, strConnectionLetter)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' This runs when a botflow has opened. It clears the command stacks and checks the first
    ''' Unlock Workstation action against the blocked-feature setting. It then hands the botflow's
    ''' emulator connections to the HLLAPI target and notifies listeners. An error in any step is
    ''' logged, and Resume Next carries on with the following statement, so later steps still run.
    ''' </summary>
    Private Sub mobjProject_AfterOpenProject(strProjectName As String) Handles mobjProject.AfterOpenProject
        ' Use Err object
        On Error GoTo ErrorHandler

        ' The stacks are cleared before the scan and the events, so listeners raised below see
        ' empty command stacks.
        mobjProject.Command.ClearStacks()

        ' Task groups, tasks and actions are indexed from 1 to Count, and Nothing entries are
        ' skipped. The scan stops at the first Unlock Workstation action found. So at most one
        ' message or one validation happens per open, however many such actions the botflow holds.
        Dim objTaskGroup As FOXProject.CTaskGroup
        Dim objTask As FOXProject.CTask
        Dim objAction As FOXProject.CAction

        ' Check if Unlock Workstation action is blocked.
        For intTaskGroupIndex As Integer = 1 To mobjProject.TaskGroups.Count()
            objTaskGroup = mobjProject.TaskGroups.TaskGroup(intTaskGroupIndex)

            If Not objTaskGroup Is Nothing Then
                ' Loop through Tasks
                For intTaskIndex As Integer = 1 To objTaskGroup.Tasks.Count()
                    objTask = objTaskGroup.Tasks.Task(intTaskIndex)

                    If Not objTask Is Nothing Then
                        ' Loop through Actions in the Task
                        For intActionIndex As Integer = 1 To objTask.Actions.Count
                            objAction = objTask.Action(intActionIndex)

                            If Not objAction Is Nothing Then
                                ' Every branch below jumps to EndForLoop, so only the first
                                ' matching action is ever examined.
                                If objAction.ActionType = FOXEnum.genmAction.genmActionUnLockWorkstation Then
                                    If mobjGlobals.BlockedFeatures.UnlockAction Then
                                        ' The action's name comes from the action definitions
                                        ' rather than a literal, so the message uses the name the
                                        ' definitions give that action type.
                                        Dim strErrMsg As String = "The botflow contains an '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.genmActionUnLockWorkstation) & "' action that is currently blocked from execution. To allow execution of '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.genmActionUnLockWorkstation) & "' actions, please modify the setting in the Foxtrot Administrator application."
                                        ' The message has an OK button and an information icon.
                                        ' Opening carries on afterwards, so a blocked action only
                                        ' warns and does not stop the botflow from loading.
                                        SessionError(strErrMsg, gstrPRODUCT_NAME_FOXTROT, 0, vbOKOnly Or vbInformation)
                                        GoTo EndForLoop
                                    Else
                                        ' When the action is allowed, admin rights are checked
                                        ' first. The credential provider check runs only when that
                                        ' check returns True. Both outcomes end the scan, and both
                                        ' checks get the same three Boolean flags.
                                        If mobjTarget.Target_None.ValidateAdminPrivilegesForUnlockWorkstation(False, False, True) Then
                                            mobjTarget.Target_None.ValidateCredentialProviderForUnlockWorkstation(False, False, True)
                                            GoTo EndForLoop
                                        Else
                                            GoTo EndForLoop
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next
' This point is reached after the first Unlock Workstation action, or when the scan completes
' without finding one.
EndForLoop:

        ' When the botflow has its own emulator connections, they replace the target's and the
        ' links to emulators are refreshed. Otherwise the target keeps its current set, such as
        ' the empty one created on close.
        If Not mobjProject.EmulatorConnections Is Nothing Then
            mobjTarget.Target_HLLAPI.EmulatorConnections = mobjProject.EmulatorConnections
            mobjTarget.Target_HLLAPI.RefreshEmulatorConnectionLinksToEmulators(False)
        End If

        ' This is raised only after the connections are in place, so listeners already see this
        ' botflow's connections.
        RaiseEvent AfterOpenProject(strProjectName)
        RaiseEvent BeginSessionRecordUpdate()

        On Error Resume Next
        ' On Error Resume Next above keeps these releases from re-entering the handler.
        objAction = Nothing
        objTask = Nothing
        objTaskGroup = Nothing
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' The save handlers and the email account handlers skip the session trace and only call
    ''' MyPrintErr.
    ''' </summary>
    Private Sub mobjProject_AfterSaveProject() Handles mobjProject.AfterSaveProject

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent AfterSaveProject()

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    Private Sub mobjProject_AfterSetAfterTask(strAfterTaskName As String) Handles mobjProject.AfterSetAfterTask

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent AfterSetAfterTask(strAfterTaskName)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    Private Sub mobjProject_AfterSetBeforeTask(strAfterTaskName As String) Handles mobjProject.AfterSetBeforeTask

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent AfterSetBeforeTask(strAfterTaskName)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' Listeners are told of the new current task before the run's stacks are brought into line
    ''' with it. A Nothing task, a Nothing run or a Nothing stack leaves the stacks untouched.
    ''' </summary>
    Private Sub mobjProject_AfterSetCurrentTask(objTask As FOXProject.CTask) Handles mobjProject.AfterSetCurrentTask

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent AfterSetCurrentTask(objTask)
        RaiseEvent BeginSessionRecordUpdate()

        If Not objTask Is Nothing Then
            If Not mobjRun Is Nothing Then
                If Not mobjRun.Stack Is Nothing Then
                    ' Selecting an error task resets the stacks only when the stack is not already
                    ' an error stack, or when its top item names a different task. Selecting the
                    ' same error task again keeps the current state. OrElse means the top item is
                    ' read only when the stack is already an error stack.
                    If objTask.TaskType = FOXEnum.genmTaskType.genmTaskTypeErrorTask Then
                        If mobjRun.Stack.StackType <> FOXEnum.genmStackType.genmStackTypeError OrElse mobjRun.Stack.GetTopStackItem.TaskName <> objTask.TaskName Then
                            ' This switches to the error stack type and rebuilds the test stack
                            ' with this task as its only item.
                            mobjRun.SetStackType(FOXEnum.genmStackType.genmStackTypeError, "")
                            With mobjRun.TestStack
                                .ClearStack()
                                .AddTopStackItem(objTask.TaskName, 1)
                            End With
                        End If
                    ElseIf objTask.TaskType <> FOXEnum.genmTaskType.genmTaskTypeErrorTask Then
                        ' Selecting an ordinary task leaves an error stack alone while its top
                        ' task still exists in the botflow and is an error task. Otherwise the run
                        ' returns to the normal stack type with an empty test stack. A normal
                        ' stack is never changed here.
                        If mobjRun.Stack.StackType = FOXEnum.genmStackType.genmStackTypeError Then
                            ' TaskExists is checked first, so the Task lookup below is made only
                            ' for a name the botflow holds.
                            If mobjProject.TaskExists(mobjRun.Stack.GetTopStackItem.TaskName) Then
                                If mobjProject.Task(mobjRun.Stack.GetTopStackItem.TaskName, Nothing).IsErrorTask Then
                                    Exit Sub
                                End If
                            End If
                            mobjRun.SetStackType(FOXEnum.genmStackType.genmStackTypeNormal, "")
                            mobjRun.TestStack.ClearStack()
                        End If
                    End If
                End If
            End If
        End If

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    Private Sub mobjProject_AfterSetErrorTask(strErrorTaskName As String) Handles mobjProject.AfterSetErrorTask

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent AfterSetErrorTask(strErrorTaskName)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    Private Sub mobjProject_BeforeOpenProject(strProjectName As String) Handles mobjProject.BeforeOpenProject

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent BeforeOpenProject(strProjectName)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    Private Sub mobjProject_BeforeSaveProject() Handles mobjProject.BeforeSaveProject

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent BeforeSaveProject()

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next


    End Sub

    Private Sub mobjProject_ClearCurrentTask(ByRef objTask As FOXProject.CTask) Handles mobjProject.ClearCurrentTask

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent ClearCurrentTask(objTask)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next


    End Sub

    Private Sub mobjProject_ClipboardAvailable() Handles mobjProject.ClipboardAvailable

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent ClipboardAvailable()

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next


    End Sub

    Private Sub mobjProject_ClipboardUnavailable() Handles mobjProject.ClipboardUnavailable

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent ClipboardUnavailable()

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next


    End Sub

    Private Sub mobjProject_CurrentOrStartupTaskChanged() Handles mobjProject.CurrentOrStartupTaskChanged

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent CurrentOrStartupTaskChanged()
        RaiseEvent BeginSessionRecordUpdate()

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next


    End Sub

    Private Sub mobjProject_DirtyChanged(blnDirty As Boolean) Handles mobjProject.DirtyChanged

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent DirtyChanged()

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next


    End Sub

    Private Sub mobjProject_EmailAccountChanged(objEmailAccount As GalvaTor.CEmailAccount, strOldLetter As String) Handles mobjProject.EmailAccountChanged

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent EmailAccountChanged(objEmailAccount, strOldLetter)

        On Error Resume Next
        Exit Sub

ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    Private Sub mobjProject_EmailAccountDeleted(strLetter As String) Handles mobjProject.EmailAccountDeleted

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent EmailAccountDeleted(strLetter)

        On Error Resume Next
        Exit Sub

ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    Private Sub mobjProject_EmailAccountPromptForCommonFolders(ByRef objEmailAccount As GalvaTor.CEmailAccount, lstFolderNames As List(Of String)) Handles mobjProject.EmailAccountPromptForCommonFolders

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent EmailAccountPromptForCommonFolders(objEmailAccount, lstFolderNames)

        On Error Resume Next
        Exit Sub

ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub


    Private Sub mobjProject_EnableUndoButton(blnEnabled As Boolean) Handles mobjProject.EnableUndoButton

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent EnableUndoButton(blnEnabled)

        On Error Resume Next
        Exit Sub

ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            ' The undo and redo handlers log the error as a black trace item holding the
            ' description text, rather than through AddTraceErr.
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Error = '" & strErrorDescription & "'", 0, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorBlack, True, False, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next
    End Sub

    Private Sub mobjProject_EnableRedoButton(blnEnabled As Boolean) Handles mobjProject.EnableRedoButton

        ' Use Err object
        On Error GoTo ErrorHandler

        RaiseEvent EnableRedoButton(blnEnabled)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Error = '" & strErrorDescription & "'", 0, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorBlack, True, False, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' Errors the project reports are shown through SessionError, the same path used for the
    ''' blocked unlock warning.
    ''' </summary>
    Private Sub mobjProject_FTError(strMsg As String, strMsgTitle As String, intErrNum As Integer, intFlags As Integer) Handles mobjProject.FTError
        ' Use Err object
        On Error GoTo ErrorHandler

        SessionError(strMsg, strMsgTitle, intErrNum, intFlags)

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next


    End Sub

    Private Sub mobjProject_GetCurrentBotflowID() Handles mobjProject.GetCurrentBotflowID
        ' Use Err object
        On Error GoTo ErrorHandler

        Handle_GetCurrentBotflowID()

        On Error Resume Next
        Exit Sub


ErrorHandler:

        Dim lngErrorNumber As Integer
        Dim strErrorDescription As String

        ' Get error information
        lngErrorNumber = Err.Number
        strErrorDescription = Err.Description

        ' Add error to Session Trace if on
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorRed, -1)
        End If

        ' Pass the error on to the standard procedure
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrorNumber, strErrorDescription)

        Resume Next
    End Sub

#End Region

#End Region

End Class
