' Undoable edit commands for the action grid and for removing linked projects. Each constructor
' records what the edit will change: copies of linked projects, or each selected action's GUID,
' task GUID and index with its previous breakpoint, colour or full contents. Execute applies the
' change, and Undo puts the recorded state back. The view, selection and task getters tell the
' caller which grid to show and which rows or names to highlight afterwards. Every method reports
' errors through MyPrintErr and does not rethrow, so a failing edit can stop partway through.
Option Strict Off
Option Explicit On

Imports FOXEnum
Imports FOXDiag


Partial Public Class CCommand
    Implements System.IDisposable

#Region "Inner Class Definitions"
    Partial Friend Class CLinkedProjects_Delete
        Implements IViewsCommand

        ''' <summary>
        ''' Detached copies of the linked projects to remove, taken before anything is deleted.
        ''' Execute uses each copy's name and import info, and Undo rebuilds the links from these
        ''' copies.
        ''' </summary>
        Private mlstLinkedProjects As New List(Of CLinkedProject)

        ''' <summary>
        ''' Copies each named linked project from objProject. If a name lookup fails, the handler
        ''' ends the constructor, and the list keeps only the copies taken before the failure. A
        ''' repeated name gives two copies.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal lstrNames As List(Of String))

            On Error GoTo ErrorHandler

            mobjProject = objProject
            For Each strName As String In lstrNames
                Dim objLinkedProject As New CLinkedProject
                objLinkedProject.Copy(objProject.LinkedProjects.LinkedProject(strName))
                mlstLinkedProjects.Add(objLinkedProject)
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            ' Errors here and in every other handler in this file are logged and swallowed. The
            ' caller gets no signal that the command is incomplete.
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        ''' <summary>
        ''' Single-name form of the constructor above. It leaves a one-entry list.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal strName As String)

            On Error GoTo ErrorHandler

            mobjProject = objProject
            Dim objLinkedProject As New CLinkedProject
            objLinkedProject.Copy(objProject.LinkedProjects.LinkedProject(strName))
            mlstLinkedProjects.Add(objLinkedProject)

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        ''' <summary>
        ''' For each stored copy, the project is opened so its earlier import can be reversed
        ''' against the host project, then closed, and only then is the link removed. Reversing
        ''' before deleting lets CProjectImport still reach the linked project's data.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute

            On Error GoTo ErrorHandler

            For Each objLinkedProject As CLinkedProject In mlstLinkedProjects
                objLinkedProject.OpenProject()
                ' The import is rebuilt from the copy's ImportInfo, so it targets exactly what was
                ' brought in when the project was linked.
                Dim objProjectImport As New CProjectImport(objLinkedProject.Project, objLinkedProject.ImportInfo, mobjProject, True)
                objProjectImport.Undo()
                objLinkedProject.CloseProject()
                ' project name instead of full path for a linked project
                mobjProject.LinkedProjects.DeleteLinkedProject(objLinkedProject.Name, False)
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        ''' <summary>
        ''' Mirrors Execute in reverse order of steps: the link is restored first, then the import
        ''' is re-run against the host project.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo

            On Error GoTo ErrorHandler

            For Each objLinkedProject As CLinkedProject In mlstLinkedProjects
                Dim objClonedProject As New CLinkedProject
                ' A fresh clone is added to the project instead of the stored copy. The stored
                ' copy stays a separate object for a later Execute.
                objClonedProject.Copy(objLinkedProject)
                mobjProject.LinkedProjects.AddLinkedProjectByObject(objClonedProject, True)
                objLinkedProject.OpenProject()
                Dim objProjectImport As New CProjectImport(objLinkedProject.Project, objLinkedProject.ImportInfo, mobjProject, True)
                objProjectImport.Execute()
                objLinkedProject.CloseProject()
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        ''' <summary>
        ''' The linked-projects grid is the view to refresh after either Execute or Undo.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView

            On Error GoTo ErrorHandler

            Return genmViewCenterView.genmViewid_LinkedProjectsGrid

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        ''' <summary>
        ''' Returns the link names in the order they were captured in the constructor. This is the
        ''' same list for Execute and Undo.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection

            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            For Each objLinkedProject As CLinkedProject In mlstLinkedProjects
                lstSelection.Add(objLinkedProject.Name)
            Next

            Return lstSelection

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function
    End Class


    ''' <summary>
    ''' Sets or clears the breakpoint flag on a group of actions in one task. Undo restores each
    ''' action's own earlier flag.
    ''' </summary>
    Friend Class CBreakpointCommand
        Implements IActionCommand, IViewsCommand

        Private mblnEnabled As Boolean
        Private mobjTask As CTask
        ''' <summary>
        ''' Keys hold each action's identity (action GUID, task GUID, index), and values hold its
        ''' breakpoint flag before Execute. Execute and Undo reach actions by the stored index only,
        ''' so they assume the task's action order has not changed since construction.
        ''' </summary>
        Private mdictActionInfo As Dictionary(Of structActionInfo, Boolean)
        ''' <summary>
        ''' Rebuilt by every Execute and Undo, and Nothing before either has run.
        ''' </summary>
        Private mlstActionIndexesToBeSelected As List(Of Integer)

        ''' <summary>
        ''' Returns the indices touched by the last Execute or Undo.
        ''' </summary>
        Friend Function GetActionSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection

            On Error GoTo ErrorHandler

            Return mlstActionIndexesToBeSelected

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        ''' <summary>
        ''' Always returns Nothing. The rows to select come from GetActionSelection.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As List(Of String) = Nothing
            On Error GoTo ErrorHandler

            Return lstSelection

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        Friend Function GetTask() As CTask Implements IActionCommand.GetTask

            On Error GoTo ErrorHandler

            Return mobjTask

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView

            On Error GoTo ErrorHandler

            Return genmViewCenterView.genmViewid_ActionGrid

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType

            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemActionBreakpoint

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        ''' <summary>
        ''' Sorts the caller's list in place, so the caller sees it reordered. A repeated index
        ''' makes an identical key, so Dictionary.Add raises. The handler then stops, with only the
        ''' earlier indices recorded.
        ''' </summary>
        Friend Sub New(ByVal objTask As CTask, ByVal SelectedActionsIndexes As List(Of Integer), ByVal blnEnabled As Boolean)
            On Error GoTo ErrorHandler

            mblnEnabled = blnEnabled
            mobjTask = objTask

            mdictActionInfo = New Dictionary(Of structActionInfo, Boolean)
            SelectedActionsIndexes.Sort()
            Dim blnBreakPoint As Boolean
            Dim objActionInfo As structActionInfo
            Dim objAction As CAction
            For Each lngIndex As Integer In SelectedActionsIndexes
                objAction = objTask.Action(lngIndex)
                blnBreakPoint = objAction.Breakpoint
                objActionInfo = New structActionInfo
                objActionInfo.strActionGUID = objAction.GUID
                objActionInfo.strTaskGUID = objTask.TaskGUID
                objActionInfo.intIndex = lngIndex
                mdictActionInfo.Add(objActionInfo, blnBreakPoint)
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler
            ' A new list on every run, so the selection reflects only the latest Execute.
            mlstActionIndexesToBeSelected = New List(Of Integer)
            For Each objItem As KeyValuePair(Of structActionInfo, Boolean) In mdictActionInfo
                mobjTask.Action(objItem.Key.intIndex).Breakpoint = mblnEnabled
                mlstActionIndexesToBeSelected.Add(objItem.Key.intIndex)
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler
            mlstActionIndexesToBeSelected = New List(Of Integer)
            For Each objItem As KeyValuePair(Of structActionInfo, Boolean) In mdictActionInfo
                ' Restores each action's recorded flag rather than the opposite of mblnEnabled.
                ' Example: action 3 was on and action 5 off; enabling sets both on, and Undo sets
                ' 3 back on and 5 back off.
                mobjTask.Action(objItem.Key.intIndex).Breakpoint = objItem.Value
                mlstActionIndexesToBeSelected.Add(objItem.Key.intIndex)
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub
    End Class

    ''' <summary>
    ''' Deletes selected actions from a task and can restore them. It also handles what the actions
    ''' own: the task behind a mouse-sequence action, loop trackers, the COMPLEX flag of a matching
    ''' IF, and action pointers on the live and test stacks.
    ''' </summary>
    Friend Class CDeleteCommand
        Implements IActionCommand

        Private mobjProject As CProject
        Private mobjTask As CTask
        Private mlstSelectedIndexes As List(Of Integer)
        Private mobjMouseSequenceTask As List(Of CTask)
        ''' <summary>
        ''' Maps each deleted action's identity to a detached copy of the action. For mouse-sequence
        ''' actions, the key also carries the task referenced by SEQGUID, so Undo can add that task
        ''' back.
        ''' </summary>
        Private mdictActionInfo As Dictionary(Of structActionInfo, CAction)

        'virtual undo attributes
        Private mintLastSelected As Integer
        ''' <summary>
        ''' Rebuilt on each Execute or Undo with the rows to select afterwards.
        ''' </summary>
        Private mlstActionIndexesToBeSelected As List(Of Integer)

        Friend Function GetSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection

            On Error GoTo ErrorHandler

            Return mlstActionIndexesToBeSelected

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        Friend Function GetTask() As CTask Implements IActionCommand.GetTask

            On Error GoTo ErrorHandler

            Return mobjTask

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType

            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemActionDelete

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        ''' <summary>
        ''' Sorts the caller's list in place and keeps that same list object, which Execute passes
        ''' to the stack adjustments. After sorting, the last item is the highest index. An empty
        ''' list makes Item(-1) raise, so nothing is recorded.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal objTask As CTask, ByVal SelectedActionsIndexes As List(Of Integer))

            On Error GoTo ErrorHandler

            mobjProject = objProject
            mobjTask = objTask

            mdictActionInfo = New Dictionary(Of structActionInfo, CAction)
            SelectedActionsIndexes.Sort()
            mlstSelectedIndexes = SelectedActionsIndexes
            'virtual undo
            mintLastSelected = SelectedActionsIndexes.Item(SelectedActionsIndexes.Count - 1)

            Dim objActionInfo As structActionInfo
            Dim objAction As CAction

            For Each lngIndex As Integer In SelectedActionsIndexes
                objAction = New CAction
                ' A new CAction is filled from the live one, so the snapshot is kept after the
                ' original leaves the task.
                objAction.Copy(objTask.Action(lngIndex), True, True, False)
                objActionInfo = New structActionInfo
                objActionInfo.strActionGUID = objAction.GUID
                objActionInfo.strTaskGUID = objTask.TaskGUID
                objActionInfo.intIndex = lngIndex
                If objAction.ActionType = genmAction.genmActionSUBCOMM_MOUSE_SEQ Then
                    Dim objMouseSequenceTask As CTaskGroup = Nothing
                    ' The sequence task is looked up while it still exists, because Execute
                    ' deletes it by name and Undo needs the object to add back.
                    objActionInfo.objMouseSequenceTask = mobjProject.TaskByGUID(objAction.ExtProp.Value("SEQGUID").ToString, objMouseSequenceTask)
                End If
                mdictActionInfo.Add(objActionInfo, objAction)
            Next


            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        ''' <summary>
        ''' Stack pointers are adjusted first, while the sorted index list still matches the task.
        ''' Actions are then removed by GUID, because each removal shifts later indices. Selection
        ''' example: deleting 4, 6 and 9 gives 9 - 3 + 1 = 7, which is the row now holding the
        ''' action that followed index 9.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute

            On Error GoTo ErrorHandler

            mlstActionIndexesToBeSelected = New List(Of Integer)

            ' Both the test and live stacks are adjusted, so neither keeps a pointer into the
            ' removed range.
            mobjProject.TestStack.AdjustActionPtrsAfterDelete(mobjTask, mlstSelectedIndexes, False)
            mobjProject.LiveStack.AdjustActionPtrsAfterDelete(mobjTask, mlstSelectedIndexes, False)
            For Each objItem As KeyValuePair(Of structActionInfo, CAction) In mdictActionInfo
                mobjTask.DeleteSpecificAction(objItem.Key.strActionGUID)
                ' here we need to adjust COMPLEX action for the first IF action,
                ' if by deleting the last ENDIF action of the IF/ENDIF block the IF/ENDIF becomes non complex 
                If objItem.Value.ActionType = genmAction.genmActionEndIF Then
                    ' The matching IF is found by IFGUID among the actions before the deleted
                    ' ENDIF's recorded index. Only the first match has COMPLEX cleared.
                    Dim strIFGUID As String = CType(objItem.Value.ExtProp.Value("IFGUID"), String)
                    Dim intIndex As Integer
                    ' Indices start at 1 here. Entries are processed in ascending order, so an IF
                    ' before the ENDIF stays below the ENDIF's recorded index even after earlier
                    ' deletions shift it down. If the IF itself was deleted earlier, nothing is
                    ' changed.
                    For intIndex = 1 To objItem.Key.intIndex - 1
                        Dim objLoopAction As CAction = mobjTask.Action(intIndex)
                        If objLoopAction.ActionType = genmAction.genmActionBEGIN_IF Then
                            If strIFGUID = CType(objLoopAction.ExtProp.Value("IFGUID"), String) Then
                                objLoopAction.ExtProp.SetValue("COMPLEX", False, True)
                                Exit For
                            End If
                        End If
                        objLoopAction = Nothing
                    Next
                End If

                ' virtual delete
                If objItem.Value.ActionType = genmAction.genmActionSUBCOMM_MOUSE_SEQ Then
                    ' The sequence task is deleted by the name of the object captured in the
                    ' constructor. That object stays in the key for Undo.
                    mobjProject.DeleteTask(objItem.Key.objMouseSequenceTask.TaskName, False, False)
                End If
                ' delete loop tracker
                If objItem.Value.ActionType = genmAction.genmActionEndWhile OrElse objItem.Value.ActionType = genmAction.genmActionEndForEach Then
                    ' Closing the loop removes the meaning of any trackers recorded for its
                    ' LOOPGUID, so all of them are dropped.
                    mobjProject.Stack.LoopTrackers.DeleteAllLoopTrackersForLoopGUID(CStr(objItem.Value.ExtProp.Value("LOOPGUID")))
                End If
            Next
            ' we only return the first selected for delete undo
            mlstActionIndexesToBeSelected.Add(mintLastSelected - mdictActionInfo.Count + 1)

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        ''' <summary>
        ''' Reinserts copies at their recorded indices in ascending order, and each insert makes the
        ''' next recorded index correct again. Example: after deleting 4 and 6, the old 5 sits at 4.
        ''' Inserting at 4 moves it back to 5, so inserting at 6 lands correctly.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo

            On Error GoTo ErrorHandler

            mlstActionIndexesToBeSelected = New List(Of Integer)

            Dim objAction As CAction
            For Each objItem As KeyValuePair(Of structActionInfo, CAction) In mdictActionInfo
                objAction = New CAction
                ' The snapshot is copied again, so the stored action is never placed in the task
                ' and stays unchanged for a later Execute.
                objAction.Copy(objItem.Value, True, True, False)
                mobjTask.AddAction(objAction, objItem.Key.intIndex, True)
                ' here we need to set COMPLEX action for the first IF action
                ' if by inserting the last ENDIF action the IF/ENDIF block becomes complex again  
                mlstActionIndexesToBeSelected.Add(objItem.Key.intIndex)
                ' This is the same search as in Execute, setting COMPLEX back to True on the first
                ' IF with this IFGUID.
                If objItem.Value.ActionType = genmAction.genmActionEndIF Then
                    Dim strIFGUID As String = CType(objItem.Value.ExtProp.Value("IFGUID"), String)
                    Dim intIndex As Integer
                    For intIndex = 1 To objItem.Key.intIndex - 1
                        Dim objLoopAction As CAction = mobjTask.Action(intIndex)
                        If objLoopAction.ActionType = genmAction.genmActionBEGIN_IF Then
                            If strIFGUID = CType(objLoopAction.ExtProp.Value("IFGUID"), String) Then
                                objLoopAction.ExtProp.SetValue("COMPLEX", True, True)
                                Exit For
                            End If
                        End If
                        objLoopAction = Nothing
                    Next
                End If
                ' virtual add
                If objItem.Key.objMouseSequenceTask IsNot Nothing AndAlso objAction.ActionType = genmAction.genmActionSUBCOMM_MOUSE_SEQ Then
                    ' Adds back the same task object that Execute removed. The key check skips
                    ' entries whose lookup found no task.
                    mobjProject.AddTaskObj(objItem.Key.objMouseSequenceTask, "", False, "", False)
                End If
                ' add the loop tracker when undoing delete end while/foreach
                If objItem.Value.ActionType = genmAction.genmActionEndForEach OrElse objItem.Value.ActionType = genmAction.genmActionEndWhile Then
                    ' Stays -1 when neither stack's top item is this task, and then no tracker is
                    ' rebuilt.
                    Dim intStartingLine As Integer = -1
                    ' get the pointer to the calling script if we are in a subscript
                    If mobjProject.LiveStack.GetTopStackItem().TaskName = mobjTask.TaskName Then
                        intStartingLine = mobjProject.LiveStack.GetTopStackItem().ActionPointer
                    ElseIf mobjProject.TestStack.GetTopStackItem().TaskName = mobjTask.TaskName Then
                        intStartingLine = mobjProject.TestStack.GetTopStackItem().ActionPointer
                    End If
                    ' add only if we are inside the task
                    If intStartingLine <> -1 AndAlso intStartingLine < objItem.Key.intIndex Then
                        ' Searches from the top of the task for the loop start with the same
                        ' LOOPGUID as the restored end action.
                        For intIndex As Integer = 1 To objItem.Key.intIndex
                            Dim objLoopAction As CAction = mobjTask.Action(intIndex)
                            If objLoopAction.ActionType = genmAction.genmActionBeginForEach OrElse objLoopAction.ActionType = genmAction.genmActionBEGIN_WHILE Then
                                If CStr(objLoopAction.ExtProp.Value("LOOPGUID")).ToString = CStr(objItem.Value.ExtProp.Value("LOOPGUID")).ToString Then
                                    If intStartingLine > intIndex Then
                                        ' add only if it is not already there
                                        If mobjProject.Stack.LoopTrackers.ItemExists(CStr(objLoopAction.ExtProp.Value("LOOPGUID")).ToString) = False Then
                                            mobjProject.Stack.LoopTrackers.AddLoopTracker(objLoopAction, True, -1, False)
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    End If
                End If
                ' Runs after each single insert, so a multi-action undo shifts the stack pointers
                ' once per restored action. This balances the single adjustment made before
                ' deleting in Execute.
                mobjProject.LiveStack.AdjustActionPtrsAfterInsert(mobjTask.TaskName, objItem.Key.intIndex, mobjTask.ActionCount - 1, 1)
                mobjProject.TestStack.AdjustActionPtrsAfterInsert(mobjTask.TaskName, objItem.Key.intIndex, mobjTask.ActionCount - 1, 1)
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

    End Class


    ''' <summary>
    ''' Applies one colour to a group of actions, and Undo restores each action's own earlier
    ''' colour.
    ''' </summary>
    Friend Class CColorCommand
        Implements IActionCommand

        Private mobjTask As CTask
        Private mvenmColor As genmActionColors
        ''' <summary>
        ''' Each action's colour before Execute, keyed by its identity. The stored index is what
        ''' Execute and Undo use to find the action.
        ''' </summary>
        Private mdictActionInfo As Dictionary(Of structActionInfo, genmActionColors)
        Private mlstActionIndexesToBeSelected As List(Of Integer)

        ''' <summary>
        ''' Unlike the breakpoint and delete commands, this list is filled once in the constructor.
        ''' Execute and Undo report the same rows.
        ''' </summary>
        Friend Function GetSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection

            On Error GoTo ErrorHandler

            Return mlstActionIndexesToBeSelected

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        Friend Function GetTask() As CTask Implements IActionCommand.GetTask

            On Error GoTo ErrorHandler

            Return mobjTask

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType

            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemActionColor

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        ''' <summary>
        ''' Sorts the caller's list in place. A repeated index yields an identical key, which
        ''' Dictionary.Add rejects, so recording stops at that point.
        ''' </summary>
        Friend Sub New(ByVal objTask As CTask, ByVal SelectedActionsIndexes As List(Of Integer), ByVal venmColor As genmActionColors)
            On Error GoTo ErrorHandler

            mvenmColor = venmColor
            mobjTask = objTask

            mdictActionInfo = New Dictionary(Of structActionInfo, genmActionColors)
            mlstActionIndexesToBeSelected = New List(Of Integer)
            SelectedActionsIndexes.Sort()
            Dim enmColor As genmActionColors
            Dim objActionInfo As structActionInfo
            Dim objAction As CAction
            For Each lngIndex As Integer In SelectedActionsIndexes
                objAction = objTask.Action(lngIndex)
                enmColor = objAction.Color
                objActionInfo = New structActionInfo
                objActionInfo.strActionGUID = objAction.GUID
                objActionInfo.strTaskGUID = objTask.TaskGUID
                objActionInfo.intIndex = lngIndex
                mdictActionInfo.Add(objActionInfo, enmColor)
                mlstActionIndexesToBeSelected.Add(lngIndex)
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        Friend Sub Execute() Implements ICommand.Execute

            On Error GoTo ErrorHandler

            For Each objItem As KeyValuePair(Of structActionInfo, genmActionColors) In mdictActionInfo
                ' Reached by the stored index, so this assumes the actions have not moved since
                ' construction.
                mobjTask.Action(objItem.Key.intIndex).Color = mvenmColor
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub

        Friend Sub Undo() Implements ICommand.Undo

            On Error GoTo ErrorHandler

            For Each objItem As KeyValuePair(Of structActionInfo, genmActionColors) In mdictActionInfo
                ' Each action gets back its own recorded colour, so a selection that had mixed
                ' colours returns to that mix.
                mobjTask.Action(objItem.Key.intIndex).Color = objItem.Value
            Next

            On Error GoTo 0
            Exit Sub

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Sub
    End Class

    Partial Friend Class CLockCommand
        Implements IActionCommand

        Private mblnLocked As Boolean
        Private mobjTask As CTask
        ''' <summary>
        ''' Same key shape as the other action commands in this file, with a Boolean per action.
        ''' </summary>
        Private mdictActionInfo As Dictionary(Of structActionInfo, Boolean)
        Private mlstActionIndexesToBeSelected As List(Of Integer)

        Friend Function GetSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection

            On Error GoTo ErrorHandler

            Return mlstActionIndexesToBeSelected

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        Friend Function GetTask() As CTask Implements IActionCommand.GetTask

            On Error GoTo ErrorHandler

            Return mobjTask

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function

        ''' <summary>
        ''' Each command class here returns its own genmUndoItemType value, and this one is
        ''' genmUndoItemActionLock.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType

            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemActionLock

            On Error GoTo 0
            Exit Function

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            On Error GoTo 0
        End Function
    End Class

#End Region

End Class
