' Undoable commands that change per-action state inside one task: lock, bookmark and disable
' flags, and moving a contiguous block of actions. Each flag command takes a snapshot of the
' selected actions' current flag value in its constructor. Execute writes one target value to all
' of them, and Undo writes each snapshot back, finding each action by its stored index. The move
' command records the block and the task's loop positions at construction. Its Execute and Undo
' cut the block, paste it through an add-actions command, then shift the project's live and test
' stack pointers and loop trackers. Methods that set an On Error GoTo handler log failures through
' FOXDiag.modDiag.MyPrintErr and resume at the next statement instead of raising to their caller.
Imports FOXEnum

Partial Public Class CCommand
        Implements IDisposable

#Region "Private Classes"

    Partial Friend Class CLockCommand
        Implements IActionCommand

#Region "Member variables"

#End Region

#Region "Friend methods"
        ''' <summary>
        ''' Takes a snapshot of the current Locked value of every selected action, so Undo can
        ''' restore each one separately, while blnLocked is the single value Execute applies to all
        ''' of them.
        ''' </summary>
        Friend Sub New(objTask As CTask, SelectedActionsIndexes As List(Of Integer), blnLocked As Boolean)
            On Error GoTo Error_Handler

            mblnLocked = blnLocked
            mobjTask = objTask
            mdictActionInfo = New Dictionary(Of structActionInfo, Boolean)
            ' The caller's list object itself becomes the selection, so the Sort below and any
            ' later change the caller makes to that list also show up here.
            mlstActionIndexesToBeSelected = SelectedActionsIndexes

            ' Sorts the caller's list in place, so the caller sees it reordered as well.
            SelectedActionsIndexes.Sort()
            For Each actionIndex As Integer In SelectedActionsIndexes
                Dim objAction As CAction = objTask.Item(actionIndex)
                Dim blnlock As Boolean = objAction.Locked

                ' The key holds the action GUID, the task GUID and the index, but Execute and Undo
                ' read back only intIndex, so they rely on each action still being at that index.
                Dim structActionInfo As New structActionInfo
                With structActionInfo
                    .strActionGUID = objAction.GUID
                    .strTaskGUID = objTask.TaskGUID
                    .intIndex = actionIndex
                End With

                ' The stored value is the flag before the command runs. Add raises if an equal key
                ' is already present; the handler logs that and resumes, so the entry that was
                ' stored first is the one Undo restores.
                mdictActionInfo.Add(structActionInfo, blnlock)
            Next

            ' Switching to Resume Next before leaving keeps an error on the way out from jumping
            ' back into the handler.
            On Error Resume Next
            Exit Sub

            ' The error number and text are copied before MyPrintErr is called. Resume Next then
            ' continues with the statement after the one that failed, so one bad index is logged
            ' and the loop goes on.
            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next

        End Sub

#End Region

#Region "Friend functions"
        ''' <summary>
        ''' Applies the one target value to every recorded action, whatever each action held before.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo Error_Handler

            For Each kvp As KeyValuePair(Of structActionInfo, Boolean) In mdictActionInfo
                Dim structActionInfo As structActionInfo = kvp.Key
                Dim intActionLineNo As Integer = structActionInfo.intIndex
                mobjTask.Item(intActionLineNo).Locked = mblnLocked
            Next

            On Error Resume Next
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next

        End Sub

        ''' <summary>
        ''' Writes back each action's own earlier value, so a mixed selection, for example one
        ''' locked and two unlocked actions, returns to that mix rather than to a uniform state.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo Error_Handler

            For Each kvp As KeyValuePair(Of structActionInfo, Boolean) In mdictActionInfo
                Dim structActionInfo As structActionInfo = kvp.Key
                Dim intActionLineNo As Integer = structActionInfo.intIndex
                mobjTask.Item(intActionLineNo).Locked = kvp.Value
            Next

            On Error Resume Next
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next

        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Uses the same snapshot-and-restore scheme as the lock command, but for the Bookmarked flag.
    ''' It also implements IViewsCommand, reporting the task view and no string selection.
    ''' </summary>
    Friend Class CBookmarkCommand
        Implements IActionCommand, IViewsCommand

#Region "Member variables"
        ''' <summary>
        ''' Target value that Execute writes to every recorded action.
        ''' </summary>
        Private mblnBookmarked As Boolean
        Private mobjTask As CTask
        ''' <summary>
        ''' Maps each action's identity (GUIDs and index) to its Bookmarked value at construction
        ''' time; Undo restores from these values.
        ''' </summary>
        Private mdictActionInfo As Dictionary(Of structActionInfo, Boolean)
        ''' <summary>
        ''' A separate list of the indexes, built in ascending order by the constructor.
        ''' </summary>
        Private mlstActionIndexesToBeSelected As List(Of Integer)
#End Region

#Region "Friend Function"
        ''' <summary>
        ''' Returns the stored list object itself, so changes a caller makes to it also change what
        ''' later calls return.
        ''' </summary>
        Friend Function GetActionSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            On Error GoTo Error_Handler

            Return mlstActionIndexesToBeSelected

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        ''' <summary>
        ''' Always returns Nothing, so a caller asking through IViewsCommand gets no string list for
        ''' this command.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            On Error GoTo Error_Handler

            Return Nothing

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        Friend Function GetTask() As CTask Implements IActionCommand.GetTask
            On Error GoTo Error_Handler

            Return mobjTask

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        ''' <summary>
        ''' Always reports genmViewTaskView, whatever actions were changed.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo Error_Handler

            Return genmViewCenterView.genmViewTaskView

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        ''' <summary>
        ''' Marks the command as a bookmark change for whatever reads ICommand.ItemType.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo Error_Handler

            Return genmUndoItemType.genmUndoBookmark

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function
#End Region

#Region "Friend Sub"
        ''' <summary>
        ''' Unlike the lock and disable commands, the selection here is a new list filled in sorted
        ''' order rather than the caller's list object. The caller's list is still sorted in place
        ''' by the Sort call.
        ''' </summary>
        Friend Sub New(objTask As CTask, SelectedActionsIndexes As List(Of Integer), blnBookmarked As Boolean)
            On Error GoTo Error_Handler

            mblnBookmarked = blnBookmarked
            mobjTask = objTask
            mdictActionInfo = New Dictionary(Of structActionInfo, Boolean)
            mlstActionIndexesToBeSelected = New List(Of Integer)

            SelectedActionsIndexes.Sort()
            For Each actionIndex As Integer In SelectedActionsIndexes
                Dim objAction As CAction = objTask.Item(actionIndex)
                Dim blnBookmark As Boolean = objAction.Bookmarked

                Dim structActionInfo As New structActionInfo
                With structActionInfo
                    .strActionGUID = objAction.GUID
                    .strTaskGUID = objTask.TaskGUID
                    .intIndex = actionIndex
                End With
                mdictActionInfo.Add(structActionInfo, blnBookmark)
                ' Appending in loop order keeps the selection in the same ascending order as the
                ' sorted input.
                mlstActionIndexesToBeSelected.Add(actionIndex)
            Next

            On Error Resume Next
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next

        End Sub

        ''' <summary>
        ''' Sets every recorded action's Bookmarked flag to the one target value.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo Error_Handler

            For Each kvp As KeyValuePair(Of structActionInfo, Boolean) In mdictActionInfo
                Dim structActionInfo As structActionInfo = kvp.Key
                Dim intActionLineNo As Integer = structActionInfo.intIndex
                mobjTask.Item(intActionLineNo).Bookmarked = mblnBookmarked
            Next

            On Error Resume Next
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next

        End Sub

        ''' <summary>
        ''' Restores each action's own earlier Bookmarked value from the snapshot.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo Error_Handler

            For Each kvp As KeyValuePair(Of structActionInfo, Boolean) In mdictActionInfo
                Dim structActionInfo As structActionInfo = kvp.Key
                Dim intActionLineNo As Integer = structActionInfo.intIndex
                mobjTask.Item(intActionLineNo).Bookmarked = kvp.Value
            Next

            On Error Resume Next
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Snapshot-and-restore command for the Disabled flag, built like the lock command: the stored
    ''' selection is the caller's own list, sorted in place.
    ''' </summary>
    Friend Class CDisableCommand
        Implements IActionCommand

#Region "Member variables"
        Private mblnDisabled As Boolean
        Private mobjTask As CTask
        Private mdictActionInfo As Dictionary(Of structActionInfo, Boolean)
        Private mlstActionIndexesToBeSelected As List(Of Integer)
#End Region

#Region "Friend Function"
        ''' <summary>
        ''' The name differs from the interface member, but callers going through IActionCommand
        ''' reach it as GetActionSelection.
        ''' </summary>
        Friend Function GetSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            On Error GoTo Error_Handler

            Return mlstActionIndexesToBeSelected

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        Friend Function GetTask() As CTask Implements IActionCommand.GetTask
            On Error GoTo Error_Handler

            Return mobjTask

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo Error_Handler

            Return genmUndoItemType.genmUndoDisable

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function
#End Region

#Region "Friend Sub"
        ''' <summary>
        ''' Records each selected action's Disabled state before any change; blnDisabled is the
        ''' value Execute will apply to all of them.
        ''' </summary>
        Friend Sub New(objTask As CTask, SelectedActionsIndexes As List(Of Integer), blnDisabled As Boolean)
            On Error GoTo Error_Handler

            mblnDisabled = blnDisabled
            mobjTask = objTask
            mdictActionInfo = New Dictionary(Of structActionInfo, Boolean)
            ' Shares the caller's list object, so the in-place Sort below also orders the stored
            ' selection.
            mlstActionIndexesToBeSelected = SelectedActionsIndexes

            SelectedActionsIndexes.Sort()

            For Each actionIndex As Integer In SelectedActionsIndexes
                Dim objAction As CAction = objTask.Item(actionIndex)
                Dim blnDisable As Boolean = objAction.Disabled

                Dim structActionInfo As New structActionInfo
                With structActionInfo
                    .strActionGUID = objAction.GUID
                    .strTaskGUID = objTask.TaskGUID
                    .intIndex = actionIndex
                End With

                mdictActionInfo.Add(structActionInfo, blnDisable)

            Next

            On Error Resume Next
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next

        End Sub

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo Error_Handler

            'Disable this action in Active Actions
            For Each kvp As KeyValuePair(Of structActionInfo, Boolean) In mdictActionInfo
                Dim structActionInfo As structActionInfo = kvp.Key
                Dim intActionLineNo As Integer = structActionInfo.intIndex
                mobjTask.Item(intActionLineNo).Disabled = mblnDisabled
            Next

            On Error Resume Next
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next

        End Sub

        ''' <summary>
        ''' Restores per-action values, so an action that was already disabled before Execute stays
        ''' disabled after Undo even when Execute enabled the whole selection.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo Error_Handler

            For Each kvp As KeyValuePair(Of structActionInfo, Boolean) In mdictActionInfo
                Dim structActionInfo As structActionInfo = kvp.Key
                Dim intActionLineNo As Integer = structActionInfo.intIndex
                'reset disabled flag to old value
                mobjTask.Item(intActionLineNo).Disabled = kvp.Value
            Next

            On Error Resume Next
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Moves a contiguous range of actions to another position in the same task and back,
    ''' rebuilding the block with a cut and a paste rather than reordering it in place.
    ''' </summary>
    Friend Class CMoveCommand
        Implements IActionCommand
#Region "Member variables"
        ''' <summary>
        ''' Index of the first moved action before the move; Undo pastes the block back here.
        ''' </summary>
        Private mintOldLocation As Integer
        ''' <summary>
        ''' Index where the block starts after the move; Execute pastes the block here.
        ''' </summary>
        Private mintNewLocation As Integer
        Private mobjProject As CProject
        Private mobjTask As CTask
        ''' <summary>
        ''' Moved actions in ascending original order. The GUID finds each action at cut time, while
        ''' intIndex is the original position used to rebuild the selection.
        ''' </summary>
        Private mlstActionInfo As List(Of structActionInfo)
        ''' <summary>
        ''' Right after the constructor this holds the original range. Execute and Undo each replace
        ''' it with the positions after their own paste, and both read its first and last elements
        ''' as the range the block occupies at that moment.
        ''' </summary>
        Private mlstActionIndexesToBeSelected As List(Of Integer)
        ''' <summary>
        ''' Keyed by ((loop action GUID, its index), (matching end action GUID, its index)) as they
        ''' stood at construction. Each key maps to the project's tracker for that loop or to a new
        ''' one, and the dictionary is passed to HandleResetLoop after every move.
        ''' </summary>
        Private mdicOriginalLoop As Dictionary(Of Tuple(Of Tuple(Of String, Integer), Tuple(Of String, Integer)), CLoopTracker)
#End Region

#Region "Friend Function"
        Friend Function GetSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            On Error GoTo Error_Handler

            Return mlstActionIndexesToBeSelected

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        Friend Function GetTask() As CTask Implements IActionCommand.GetTask
            On Error GoTo Error_Handler

            Return mobjTask

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo Error_Handler

            Return genmUndoItemType.genmUndoMoveActions

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function
#End Region

#Region "Friend Sub"
        ''' <summary>
        ''' intStartIndex and intEndIndex are inclusive; intMoveLocation is the position the first
        ''' moved action takes after Execute.
        ''' </summary>
        Friend Sub New(objProject As CProject, objTask As CTask, intStartIndex As Integer,
                      intEndIndex As Integer, intMoveLocation As Integer)

            On Error GoTo Error_Handler

            mintNewLocation = intMoveLocation
            mintOldLocation = intStartIndex
            mobjProject = objProject
            mobjTask = objTask
            mlstActionInfo = New List(Of structActionInfo)
            mlstActionIndexesToBeSelected = New List(Of Integer)
            'save the information about all the actions which are to be moved
            'using these information select actions after move
            For i As Integer = intStartIndex To intEndIndex
                ' The range loop runs zero times when start is greater than end, which leaves
                ' nothing recorded and no range for Execute to read.
                Dim structOneActionInfo As New structActionInfo
                structOneActionInfo.strActionGUID = objTask.Item(i).GUID
                structOneActionInfo.strTaskGUID = objTask.TaskGUID
                structOneActionInfo.intIndex = i
                mlstActionInfo.Add(structOneActionInfo)
                mlstActionIndexesToBeSelected.Add(i)
            Next

            ' The scan below records loop positions as they are before any move; Execute and Undo
            ' both pass this same record to HandleResetLoop.
            Dim strTargetGUID As String = String.Empty
            Dim strLoopEndGUID As String = String.Empty
            Dim strLoopGUID As String = ""
            Dim clsLoopTracker As CLoopTracker = Nothing
            mdicOriginalLoop = New Dictionary(Of Tuple(Of Tuple(Of String, Integer), Tuple(Of String, Integer)), CLoopTracker)()

            ' Scans every action from 1 to ActionCount, not only the moved range.
            For i As Integer = 1 To mobjTask.ActionCount
                If mobjTask.Item(i).ActionType = genmAction.genmActionLoop Then
                    strTargetGUID = mobjTask.Item(i).GUID
                    ' The loop GUID stored in the action's extended properties is upper-cased
                    ' before it is used to find the end position and to match a project loop
                    ' tracker.
                    strLoopGUID = UCase(mobjTask.Item(i).ExtProp.Value("LOOPGUID"))
                    ' intEndIndex is reused for the matching end position; the range loop above
                    ' has already used its earlier value.
                    intEndIndex = mobjTask.GetLoopActionsMatchingEndLoopPosition(strLoopGUID)
                    strLoopEndGUID = mobjTask.Item(intEndIndex).GUID
                    Dim objTargetTuple As New Tuple(Of String, Integer)(strTargetGUID, i)
                    Dim objLoopEndTuple As New Tuple(Of String, Integer)(strLoopEndGUID, intEndIndex)
                    Dim objTupleKey As New Tuple(Of Tuple(Of String, Integer), Tuple(Of String, Integer))(objTargetTuple, objLoopEndTuple)
                    ' Takes the first project tracker whose GUID equals the upper-cased loop GUID.
                    For Each objLoopTracker As CLoopTracker In mobjProject.LoopTrackers
                        If objLoopTracker.GUID = strLoopGUID Then
                            clsLoopTracker = objLoopTracker
                            Exit For
                        End If
                    Next

                    ' With no matching tracker, a new one carrying only the GUID is created; it
                    ' goes into the record but is not added to the project's trackers here.
                    If clsLoopTracker Is Nothing Then
                        clsLoopTracker = New CLoopTracker()
                        clsLoopTracker.GUID = strLoopGUID
                    End If

                    mdicOriginalLoop.Add(objTupleKey, clsLoopTracker)
                    ' Cleared so the Nothing test above does not pick up this loop's tracker when
                    ' the next loop action has no match.
                    clsLoopTracker = Nothing
                End If
            Next

            On Error Resume Next
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Sub

        ''' <summary>
        ''' Reads the block's current range from the sorted selection before cutting, moves the
        ''' block, then shifts stack pointers and loop trackers by the signed distance. For example,
        ''' moving actions 3 to 5 to location 8 gives intDiff 5, a new selection of 8, 9 and 10, and
        ''' move-down adjustments with range 3..5, count 3 and distance 5.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            Dim lstClipboard As New List(Of CAction)
            On Error GoTo Error_Handler
            Dim intStartIndexForv As Integer, intEndIndexForv As Integer
            ' As built by the constructor or by Undo, the list holds the original positions, so
            ' these bounds are the range before the move.
            mlstActionIndexesToBeSelected.Sort()
            intStartIndexForv = mlstActionIndexesToBeSelected(0)
            intEndIndexForv = mlstActionIndexesToBeSelected(mlstActionIndexesToBeSelected.Count - 1)
            ' The list is replaced with a new one rather than cleared, then refilled below with
            ' the positions after the move.
            mlstActionIndexesToBeSelected = New List(Of Integer)
            ' The cut must come before the paste: it removes the block from the task and fills
            ' lstClipboard in original order.
            CutActionsToMovingClipboard(lstClipboard)
            PasteMovingClipboardAtLocation(lstClipboard, mintNewLocation)
            'get the difference for determining the move type (up/down)
            Dim intDiff As Integer = mintNewLocation - mintOldLocation

            'set the action lines of actions to be selected as they will be in new task location
            For Each structActionInfo As structActionInfo In mlstActionInfo
                mlstActionIndexesToBeSelected.Add(structActionInfo.intIndex + intDiff)
            Next

            ' A difference of zero makes no adjustment at all; the move-up calls take the distance
            ' as a positive number.
            If intDiff > 0 Then
                ' The live and test stacks each get the pre-move range bounds, the number of moved
                ' actions and the distance.
                mobjProject.LiveStack.AdjustActionPtrsAfterMoveDown(mobjTask.TaskName, intStartIndexForv, intEndIndexForv, mlstActionIndexesToBeSelected.Count(), intDiff)
                mobjProject.TestStack.AdjustActionPtrsAfterMoveDown(mobjTask.TaskName, intStartIndexForv, intEndIndexForv, mlstActionIndexesToBeSelected.Count(), intDiff)
                ' HandleResetLoop receives the new selection, the pre-move bounds, the signed
                ' distance and the loop record from construction, tagged as a forward move.
                mobjProject.LoopTrackers.HandleResetLoop(mlstActionIndexesToBeSelected, intStartIndexForv, intEndIndexForv, intDiff, mobjTask.TaskName, mdicOriginalLoop, genmClipboardActionType.genmClipboardMoveActions)
            ElseIf intDiff < 0 Then
                mobjProject.LiveStack.AdjustActionPtrsAfterMoveUp(mobjTask.TaskName, intStartIndexForv, intEndIndexForv, mlstActionIndexesToBeSelected.Count(), intDiff * -1)
                mobjProject.TestStack.AdjustActionPtrsAfterMoveUp(mobjTask.TaskName, intStartIndexForv, intEndIndexForv, mlstActionIndexesToBeSelected.Count(), intDiff * -1)
                mobjProject.LoopTrackers.HandleResetLoop(mlstActionIndexesToBeSelected, intStartIndexForv, intEndIndexForv, intDiff, mobjTask.TaskName, mdicOriginalLoop, genmClipboardActionType.genmClipboardMoveActions)
            End If

            On Error Resume Next
            lstClipboard = Nothing
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Sub

        ''' <summary>
        ''' Reverses Execute by cutting the block from its moved position and pasting it at
        ''' mintOldLocation, with the signed distance negated. In the example above, the block at
        ''' 8..10 returns to 3..5 with intDiff -5, so the move-up adjustments run with range 8..10
        ''' and distance 5.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo
            Dim lstClipboard As New List(Of CAction)
            On Error GoTo Error_Handler
            Dim intStartIndexForv As Integer, intEndIndexForv As Integer
            Dim intDiff As Integer

            mlstActionIndexesToBeSelected.Sort()
            ' After Execute the sorted selection holds the moved positions, so these bounds are
            ' where the block sits before it is moved back.
            intStartIndexForv = mlstActionIndexesToBeSelected(0)
            intEndIndexForv = mlstActionIndexesToBeSelected(mlstActionIndexesToBeSelected.Count - 1)
            mlstActionIndexesToBeSelected = New List(Of Integer)
            CutActionsToMovingClipboard(lstClipboard)
            PasteMovingClipboardAtLocation(lstClipboard, mintOldLocation)
            'set the action lines of actions to be selected as they will be in new task location
            For Each structActionInfo As structActionInfo In mlstActionInfo
                ' The recorded original indexes become the selection again, so a later Execute
                ' reads the original range.
                mlstActionIndexesToBeSelected.Add(structActionInfo.intIndex)
            Next

            intDiff = mintOldLocation - mintNewLocation
            If intDiff > 0 Then
                mobjProject.LiveStack.AdjustActionPtrsAfterMoveDown(mobjTask.TaskName, intStartIndexForv, intEndIndexForv, mlstActionIndexesToBeSelected.Count(), intDiff)
                mobjProject.TestStack.AdjustActionPtrsAfterMoveDown(mobjTask.TaskName, intStartIndexForv, intEndIndexForv, mlstActionIndexesToBeSelected.Count(), intDiff)
                ' Takes the same arguments as in Execute but is tagged with the undo-move
                ' clipboard type.
                mobjProject.LoopTrackers.HandleResetLoop(mlstActionIndexesToBeSelected, intStartIndexForv, intEndIndexForv, intDiff, mobjTask.TaskName, mdicOriginalLoop, genmClipboardActionType.genmClipboardUndoMoveActions)
            ElseIf intDiff < 0 Then
                mobjProject.LiveStack.AdjustActionPtrsAfterMoveUp(mobjTask.TaskName, intStartIndexForv, intEndIndexForv, mlstActionIndexesToBeSelected.Count(), intDiff * -1)
                mobjProject.TestStack.AdjustActionPtrsAfterMoveUp(mobjTask.TaskName, intStartIndexForv, intEndIndexForv, mlstActionIndexesToBeSelected.Count(), intDiff * -1)
                mobjProject.LoopTrackers.HandleResetLoop(mlstActionIndexesToBeSelected, intStartIndexForv, intEndIndexForv, intDiff, mobjTask.TaskName, mdicOriginalLoop, genmClipboardActionType.genmClipboardUndoMoveActions)
            End If

            On Error Resume Next
            lstClipboard = Nothing
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Sub
#End Region


#Region "Private Functions"
        ''' <summary>
        ''' Looks up each action by GUID at the moment of deletion, because each deletion can shift
        ''' the lines after it and the block may no longer sit at its recorded indexes. Each action
        ''' is copied into a new CAction before its line is deleted, and the copies are appended in
        ''' mlstActionInfo order, which is ascending original index.
        ''' </summary>
        Private Sub CutActionsToMovingClipboard(ByRef lstClipboard As List(Of CAction))
            Dim objAction As CAction
            Dim intDeleteLineNo As Integer
            For Each structActionInfo As structActionInfo In mlstActionInfo
                objAction = New CAction
                'get the actionline of the deleted action
                intDeleteLineNo = mobjTask.GetLineNoFromActionGUID(structActionInfo.strActionGUID)
                'delete the task from the collection
                objAction.Copy(mobjTask.Item(intDeleteLineNo), True, True, False)
                lstClipboard.Add(objAction)
                ' Deletion comes after the copy is in the clipboard; swapping these two lines
                ' would copy whatever occupies this line after the deletion.
                mobjTask.DeleteSpecificAction(intDeleteLineNo)
            Next

            On Error Resume Next
            objAction = Nothing
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Sub
        ''' <summary>
        ''' Inserts the clipboard by running a local CAddActionsCommand at once, passing one less
        ''' than the requested location with the fixed arguments True, False and Nothing. The
        ''' command object is released afterwards.
        ''' </summary>
        Private Sub PasteMovingClipboardAtLocation(ByRef lstClipboard As List(Of CAction), intLocation As Integer)
            Dim addCommand As CAddActionsCommand
            addCommand = New CAddActionsCommand(mobjProject, mobjTask, lstClipboard, intLocation - 1, True, False, Nothing)
            addCommand.Execute()

            On Error Resume Next
            addCommand = Nothing
            Exit Sub

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Sub
#End Region
    End Class

    Partial Friend Class CAddActionsCommand
        Implements IActionCommand

#Region "Member variables"
        Private mobjProject As CProject
        Private mobjTask As CTask
        ''' <summary>
        ''' Keyed by action identity (GUIDs and index), with the CAction itself as the value.
        ''' </summary>
        Private mdictActionInfo As Dictionary(Of structActionInfo, CAction)
        Private mlstActionIndexesToBeSelected As List(Of Integer)
        Private mblnAdjustActionPointers As Boolean
#End Region

#Region "Friend Function"
        ''' <summary>
        ''' Returns the stored list object, not a copy, so a caller that changes it also changes the
        ''' command's selection.
        ''' </summary>
        Friend Function GetSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            On Error GoTo Error_Handler

            Return mlstActionIndexesToBeSelected

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        Friend Function GetTask() As CTask Implements IActionCommand.GetTask
            On Error GoTo Error_Handler

            Return mobjTask

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo Error_Handler

            ' Reported as a general action change, an item type distinct from the bookmark,
            ' disable and move types used by the commands above.
            Return genmUndoItemType.genmUndoAction

            On Error Resume Next
            Exit Function

            Error_Handler:

            Dim lngErrorNum As Integer
            Dim strErrorDescr As String

            lngErrorNum = Err.Number
            strErrorDescr = Err.Description
           FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(),lngErrorNum, strErrorDescr)

            Resume Next
        End Function
#End Region

    End Class

#End Region

End Class
