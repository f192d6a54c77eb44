' Undoable commands for deleting SQL connections, for adding, editing and deleting tasks, and for
' setting up a change to the project's after task, all nested inside CCommand. Each command takes
' the project and the data it needs in its constructor. Execute applies the change and Undo
' reverses it. The ICommand members only forward to these Friend methods, which compiles only
' because IViewsCommand inherits ICommand. GetView and GetSelection tell the caller which center
' view to show and which keys to select: connection letters or task names. Each Friend method
' traps errors, hands the method, error number and description to MyPrintErr, and then carries on,
' so errors do not reach the caller.
Option Strict Off
Option Explicit On

Imports FOXDiag
Imports FOXEnum
Imports FOXEnum.mdlAttribute

Partial Public Class CCommand
    Implements IDisposable

    Partial Friend Class CSQLConnection_Delete
        Implements IViewsCommand

        ''' <summary>
        ''' Stores the project and the list of connections to remove. The field refers to the
        ''' caller's list and is not a copy. The connection objects themselves are kept so that Undo
        ''' can pass them back to the project.
        ''' </summary>
        Friend Sub New(objProject As CProject, lstSQLConnections As List(Of LandeZa.CSQLConnection))
            On Error GoTo CommandError1

            mobjProject = objProject
            mlstSQLConnections = lstSQLConnections

            On Error Resume Next
            Exit Sub

CommandError1:
            ' Resume Next goes back to the statement after the one that failed, and the handler is
            ' still active. The method therefore keeps running, and inside a loop the next item is
            ' still processed.
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Friend Sub Execute()
            On Error GoTo CommandError1


            ' Deletes each connection by its Letter, in list order. A failure on one letter is
            ' reported and the loop moves on to the next.
            For Each objSQLConnection In mlstSQLConnections
                mobjProject.SQLConnections.DeleteSQLConnection(objSQLConnection.Letter)
            Next

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Private Sub _ICommand_Execute() Implements ICommand.Execute
            Call Execute()
        End Sub


        Friend Sub Undo()
            On Error GoTo CommandError1

            ' Gives the stored connection objects back to the project, rather than rebuilding them
            ' from their letters.
            For Each objSQLConnection In mlstSQLConnections
                mobjProject.SQLConnections.AddSQLConnectionByObject(objSQLConnection)
            Next

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Undo() Implements ICommand.Undo
            Call Undo()
        End Sub

        ''' <summary>
        ''' The connections view is the one to show after this command.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo CommandError1
            Return genmViewCenterView.enmViewSQLConnections


            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSQLConnectionIDs As New List(Of String)

            On Error GoTo CommandError1

            ' Selection keys are the connection letters in list order, the same keys Execute
            ' deleted by.
            For Each objSQLConnection In mlstSQLConnections
                lstSQLConnectionIDs.Add(objSQLConnection.Letter)
            Next

            Return lstSQLConnectionIDs

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Adds one task, built either from a name, type and notes or from an existing CTask object.
    ''' Undo removes the task again by name.
    ''' </summary>
    Friend Class CTasks_Add
        Implements IViewsCommand
        Private mobjProject As CProject
        ''' <summary>
        ''' Holds the task once it exists. The first constructor sets it, or the first Execute fills
        ''' it in, so a later Execute re-adds this same object instead of creating a new task.
        ''' </summary>
        Private mobjTask As CTask
        ''' <summary>
        ''' Used both to fetch the task after AddTask creates it and to delete the task on Undo.
        ''' </summary>
        Private mstrTaskName As String
        Private mvenmTaskType As genmTaskType
        Private mstrTaskNotes As String

        ''' <summary>
        ''' Tags this command in the undo list as a single task add.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo CommandError1

            ItemType = genmUndoItemType.enmTasksAdd
            Exit Function

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
        ''' <summary>
        ''' Copies name, type and notes from the source task at construction and keeps the object
        ''' itself, so Execute takes the AddTaskObj path from the start. If the source is renamed
        ''' later, Undo still deletes by the name captured here.
        ''' </summary>
        Friend Sub New(objProject As CProject, ByRef objSourceTask As CTask)
            On Error GoTo CommandError1

            mobjProject = objProject
            mstrTaskName = objSourceTask.TaskName
            mvenmTaskType = objSourceTask.TaskType
            mstrTaskNotes = objSourceTask.TaskNotes
            mobjTask = objSourceTask

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Keeps only the values. No task object exists until Execute creates one.
        ''' </summary>
        Friend Sub New(objProject As CProject, strTaskName As String, venmTaskType As genmTaskType, strTaskNotes As String)
            On Error GoTo CommandError1

            mobjProject = objProject
            mstrTaskName = strTaskName
            mvenmTaskType = venmTaskType
            mstrTaskNotes = strTaskNotes

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute()
            On Error GoTo CommandError1


            ' Trace with the value-only constructor: mobjTask is Nothing, so AddTask creates the
            ' task and Task(name) fetches it into mobjTask. After Undo deletes it, a redo finds
            ' mobjTask set and re-adds that same object.
            If mobjTask Is Nothing Then
                ' Only name, type and notes come from the command; the remaining arguments are
                ' fixed empty strings and False flags.
                mobjProject.AddTask(mstrTaskName, mvenmTaskType, mstrTaskNotes, "", "", False, False, False, False, False)
                mobjTask = mobjProject.Task(mstrTaskName, Nothing)
            Else
                mobjProject.AddTaskObj(mobjTask, "", False, "", False)
            End If

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Execute() Implements ICommand.Execute
            Call Execute()
        End Sub


        Friend Sub Undo()
            On Error GoTo CommandError1

            ' Deletes by the stored name. If the project has no current task afterwards, the
            ' startup task is made current so that one is still selected.
            mobjProject.DeleteTask(mstrTaskName, False, False)
            If mobjProject.CurrentTask Is Nothing Then
                mobjProject.SetCurrentTask(mobjProject.StartupTask.TaskName, False, False)
            End If

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Undo() Implements ICommand.Undo
            Call Undo()
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo CommandError1
            ' The tasks view is the one to show after this command.
            Return genmViewCenterView.enmViewTasks


            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstTaskNames As New List(Of String)

            On Error GoTo CommandError1

            ' One-element list holding the task name the command adds and removes.
            lstTaskNames.Add(mstrTaskName)

            Return lstTaskNames

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Adds a batch of existing task objects as one undo step and deletes them by name on Undo.
    ''' </summary>
    Friend Class CTasks_AddMultiple
        Implements IViewsCommand
        Private mobjProject As CProject
        Private mlstTask As List(Of CTask)

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo CommandError1

            ItemType = genmUndoItemType.enmTasksAddMultiple
            Exit Function

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Sub New(objProject As CProject, ByRef lobjTask As List(Of CTask))
            On Error GoTo CommandError1

            ' The field refers to the caller's list, not a copy, so later changes to that list
            ' change what Execute and Undo act on.
            mlstTask = lobjTask
            mobjProject = objProject


            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute()
            On Error GoTo CommandError1

            ' Each task is added as an object with the same fixed arguments the single add uses on
            ' its redo path. If one task fails, the error is reported and the rest are still
            ' added.
            For Each objTask In mlstTask
                mobjProject.AddTaskObj(objTask, "", False, "", False)
            Next

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Execute() Implements ICommand.Execute
            Call Execute()
        End Sub


        Friend Sub Undo()
            On Error GoTo CommandError1

            ' Deletes by each task's TaskName as it is at Undo time.
            For Each objTask In mlstTask
                mobjProject.DeleteTask(objTask.TaskName, False, False)
            Next
            ' The current-task fallback runs once, after the whole batch, rather than after each
            ' delete.
            If mobjProject.CurrentTask Is Nothing Then
                mobjProject.SetCurrentTask(mobjProject.StartupTask.TaskName, False, False)
            End If

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Undo() Implements ICommand.Undo
            Call Undo()
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo CommandError1
            Return genmViewCenterView.enmViewTasks


            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstTaskNames As New List(Of String)

            On Error GoTo CommandError1

            ' One name per task, in list order.
            For Each objTask In mlstTask
                lstTaskNames.Add(objTask.TaskName)
            Next

            Return lstTaskNames

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class
    ''' <summary>
    ''' Renames a task and replaces its notes, keeping the old name and notes so Undo can swap them
    ''' back. The task type and other properties are not changed.
    ''' </summary>
    Friend Class CTasks_Edit
        Implements IViewsCommand
        Private mobjProject As CProject
        ''' <summary>
        ''' The old name and notes are captured once in the constructor. Execute goes from old to
        ''' new, and Undo goes from new to old.
        ''' </summary>
        Private mstrOldTaskName As String
        Private mstrOldTaskNotes As String
        Private mstrNewTaskName As String
        Private mstrNewTaskNotes As String

        ' Used for GetSelection()
        Private mstrTaskToSelect As String

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo CommandError1

            ItemType = genmUndoItemType.enmTasksEdit
            Exit Function

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Reads the notes of the task named strTaskName from the project at construction time, so
        ''' the command has to be built before the edit is applied.
        ''' </summary>
        Friend Sub New(ByRef objProject As CProject, ByVal strTaskName As String, ByVal strNewTaskName As String, ByVal strNewTaskNotes As String)

            On Error GoTo CommandError1

            mobjProject = objProject
            mstrOldTaskName = strTaskName
            With objProject.Task(strTaskName, Nothing)
                mstrOldTaskNotes = .TaskNotes
            End With
            mstrNewTaskName = strNewTaskName
            mstrNewTaskNotes = strNewTaskNotes

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Friend Sub Execute()
            Dim objTask As CTask
            Dim strTaskName As String

            strTaskName = vbNullString
            On Error GoTo CommandError1

            ' Example: editing "Login" to "SignIn". Execute looks up "Login", sets the name
            ' "SignIn" and the new notes, removes "Login" from the group and adds the object back.
            ' Undo looks up "SignIn" and does the reverse.
            objTask = mobjProject.Task(mstrOldTaskName, Nothing)
            With objTask
                .TaskName = mstrNewTaskName
                .TaskNotes = mstrNewTaskNotes
            End With

            ' The group's Tasks collection is removed from by name, so the entry under the old
            ' name is dropped and the renamed object is added again for lookups by its new name to
            ' work. Only the current task group is touched.
            mobjProject.TaskGroups.CurrentTaskGroup.Tasks.Remove(mstrOldTaskName)
            mobjProject.TaskGroups.CurrentTaskGroup.Tasks.AddTaskObj(objTask, "", False)

            ' If the project has no current task, the renamed task becomes current and the stack's
            ' SetNextAction is called.
            If mobjProject.CurrentTask Is Nothing Then
                mobjProject.SetCurrentTask(mstrNewTaskName, False, False)
                mobjProject.Stack.SetNextAction()
            End If

            ' An error task is registered again under its new name, with the same fixed argument
            ' values every time.
            If objTask.IsErrorTask Then
                mobjProject.SetErrorTask(mstrNewTaskName, True, False, False, False, "")
            End If

            ' A normal task becomes the startup task only when the project has none.
            If objTask.TaskType = genmTaskType.enmTaskNormal AndAlso mobjProject.StartupTask Is Nothing Then
                mobjProject.SetStartupTask(mstrNewTaskName, False, False, False, False)
            End If

            ' GetSelection picks the task by the name it has after this step. Before Execute or
            ' Undo has run, this field is unset.
            mstrTaskToSelect = mstrNewTaskName

            On Error Resume Next
            objTask = Nothing
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Execute() Implements ICommand.Execute
            Call Execute()
        End Sub
        Friend Sub Undo()
            Dim objTask As CTask

            On Error GoTo CommandError1

            ' Mirror of Execute with the names swapped: looks up the task by its new name and
            ' restores the old name and notes, then applies the same current-task, error-task and
            ' startup checks.
            objTask = mobjProject.Task(mstrNewTaskName, Nothing)
            With objTask
                .TaskName = mstrOldTaskName
                .TaskNotes = mstrOldTaskNotes
            End With

            mobjProject.TaskGroups.CurrentTaskGroup.Tasks.Remove(mstrNewTaskName)
            mobjProject.TaskGroups.CurrentTaskGroup.Tasks.AddTaskObj(objTask, "", False)

            If mobjProject.CurrentTask Is Nothing Then
                mobjProject.SetCurrentTask(mstrOldTaskName, False, False)
                mobjProject.Stack.SetNextAction()
            End If

            If objTask.IsErrorTask Then
                mobjProject.SetErrorTask(mstrOldTaskName, True, False, False, False, "")
            End If

            If objTask.TaskType = genmTaskType.enmTaskNormal AndAlso mobjProject.StartupTask Is Nothing Then
                mobjProject.SetStartupTask(mstrOldTaskName, False, False, False, False)
            End If

            mstrTaskToSelect = mstrOldTaskName

            On Error Resume Next
            objTask = Nothing
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Undo() Implements ICommand.Undo
            Call Undo()
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo CommandError1
            ' The tasks view is the one to show after an edit.
            GetView = genmViewCenterView.enmViewTasks
            Exit Function

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelectionIDs As New List(Of String)

            On Error GoTo CommandError1

            ' Single entry: the name set by the most recent Execute or Undo.
            lstSelectionIDs.Add(mstrTaskToSelect)

            Return lstSelectionIDs

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Deletes one task. On Undo it restores that task together with copies of the tasks that its
    ''' mouse sequence actions point to.
    ''' </summary>
    Friend Class CTasks_Delete
        Implements IViewsCommand
        Private mobjProject As CProject
        ''' <summary>
        ''' Execute replaces this with the project's own instance found by GUID, and Undo re-adds
        ''' that instance.
        ''' </summary>
        Private mobjTask As CTask
        ''' <summary>
        ''' Filled once in the constructor; each entry is a separate CTask copied from the project's
        ''' task at that time.
        ''' </summary>
        Private mobjMouseSequenceTasks As List(Of CTask) ' for remembering the tasks that were deleted as part of a mouse sequence


        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo CommandError1

            ItemType = genmUndoItemType.enmTasksDelete
            Exit Function

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Stores the project and the task to delete.
        ''' </summary>
        Friend Sub New(objProject As CProject, objTask As CTask)
            On Error GoTo CommandError1

            mobjProject = objProject
            mobjTask = objTask

            'NOTE that the seq tasks are NOT stored as exc props, so they do not automatically delete when the mousemove action is undone
            ' This is because, in the instance where we Undo the deletion of the MouseSeq action, we want the seq task comands to remain
            mobjMouseSequenceTasks = New List(Of CTask)

            ' For each mouse sequence action, reads the GUID held under the SEQGUID extended
            ' property, finds that task in the project and copies it into a new CTask. The copies
            ' are taken here, before anything is deleted.
            For Each objEachAction As CAction In mobjTask.Actions
                If objEachAction.ActionType = genmAction.enmActionMouseSequence Then
                    Dim objSeqTask As New CTask
                    objSeqTask.CopyFromTask(mobjProject.TaskByGUID(objEachAction.ExtProp.Value("SEQGUID").ToString, Nothing), True, True, True)
                    mobjMouseSequenceTasks.Add(objSeqTask)
                End If
            Next

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute()
            On Error GoTo CommandError1

            ' Looks the task up again by GUID so that the delete and the later Undo act on the
            ' object the project holds now. The deletion itself is by name.
            mobjTask = mobjProject.TaskByGUID(mobjTask.TaskGUID, Nothing)
            mobjProject.DeleteTask(mobjTask.TaskName, False, False)
            ' Falls back to the startup task when the project is left without a current task.
            If mobjProject.CurrentTask Is Nothing Then
                mobjProject.SetCurrentTask(mobjProject.StartupTask.TaskName, False, False)
            End If

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Execute() Implements ICommand.Execute
            Call Execute()
        End Sub


        Friend Sub Undo()
            On Error GoTo CommandError1

            ' Adds the task itself back before its sequence tasks. The same copy objects are
            ' re-added on each Undo.
            mobjProject.AddTaskObj(mobjTask, "", False, "", False)

            ' then add the mouse sequence tasks if any
            For Each objSeqTask In mobjMouseSequenceTasks
                mobjProject.AddTaskObj(objSeqTask, "", False, "", False)
            Next

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Undo() Implements ICommand.Undo
            Call Undo()
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo CommandError1
            Return genmViewCenterView.enmViewTasks


            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelectionIDs As New List(Of String)

            On Error GoTo CommandError1

            ' Uses the name of the task object as last set by Execute.
            lstSelectionIDs.Add(mobjTask.TaskName)

            Return lstSelectionIDs

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Deletes several tasks by creating one CTasks_Delete per task and running them in turn, so
    ''' each task's mouse sequence copies are handled by its own sub-command.
    ''' </summary>
    Friend Class CTasks_DeleteMultiple
        Implements IViewsCommand
        ''' <summary>
        ''' Built once in the constructor and reused by every Execute and Undo.
        ''' </summary>
        Private lstDeleteCommands As List(Of CTasks_Delete)

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo CommandError1

            ItemType = genmUndoItemType.enmTasksDeleteMultiple
            Exit Function

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
        ''' <summary>
        ''' All sub-commands are created here, so every sequence task copy is taken before any task
        ''' in the batch is deleted. For example, three tasks give three sub-commands.
        ''' </summary>
        Friend Sub New(objProject As CProject, ByRef lobjTask As List(Of CTask))
            On Error GoTo CommandError1

            lstDeleteCommands = New List(Of CTasks_Delete)

            For Each objTask In lobjTask
                Dim objDeleteCommand As New CTasks_Delete(objProject, objTask)
                lstDeleteCommands.Add(objDeleteCommand)
            Next

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute()
            On Error GoTo CommandError1

            ' Runs the sub-commands in list order. Each one handles its own errors, so one failing
            ' task does not stop the others.
            For Each objSubDeleteCommand In lstDeleteCommands
                Call objSubDeleteCommand.Execute()
            Next

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Execute() Implements ICommand.Execute
            Call Execute()
        End Sub


        Friend Sub Undo()
            On Error GoTo CommandError1

            ' Undo walks the list in the same forward order as Execute, not in reverse, so the
            ' first task deleted is the first one restored.
            For Each objSubDeleteCommand In lstDeleteCommands
                Call objSubDeleteCommand.Undo()
            Next

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
        Private Sub _ICommand_Undo() Implements ICommand.Undo
            Call Undo()
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo CommandError1
            Return genmViewCenterView.enmViewTasks


            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelectionIDs As New List(Of String)

            On Error GoTo CommandError1

            For Each objSubDeleteCommand In lstDeleteCommands
                ' Each sub-command's selection holds one name, so item 0 is that task's name.
                ' Three deleted tasks give three names.
                lstSelectionIDs.Add(objSubDeleteCommand.GetSelection.Item(0))
            Next

            Return lstSelectionIDs

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class
    Partial Friend Class CTasks_SetAfterTask
        Implements IViewsCommand

        Private mobjProject As CProject
        Private mstrOldTaskName As String
        Private mstrNewTaskName As String
        ''' <summary>
        ''' Name for GetSelection to select.
        ''' </summary>
        Private mstrTaskToSelect As String

        ''' <summary>
        ''' Tags this command in the undo list as a change of the after task.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo CommandError1

            ItemType = genmUndoItemType.enmTasksSetAfterTask
            Exit Function

            On Error Resume Next
            Exit Function

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Records the name of the project's current after task, leaving it Nothing when there is
        ''' none, together with the requested new name.
        ''' </summary>
        Friend Sub New(ByRef objProject As CProject, ByVal strTaskName As String)

            On Error GoTo CommandError1

            mobjProject = objProject

            If objProject.AfterTask IsNot Nothing Then mstrOldTaskName = objProject.AfterTask.TaskName

            mstrNewTaskName = strTaskName

            On Error Resume Next
            Exit Sub

CommandError1:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

    End Class
End Class
