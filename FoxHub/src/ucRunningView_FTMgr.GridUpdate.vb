' Keeps the running-view grid in step with the queue items and handles mouse input on this control
' and its grid. UpdateQueueItemGrid refreshes the queue item collection and finds the row whose
' tag holds the requested ID. It passes that row to UpdateQueueItem, or to UpdateLoadingQueueItem
' for untagged or newly added rows. The mouse handlers share hover state: MouseMove sets
' mblnButtonHovered, mstrActiveButton_Name and mrectActiveButton_HotSpot, MouseUp reads them, and
' MouseLeave clears them. Grid mouse-downs and clicks on cell controls both go through
' Perform_ucGrid1_MouseDown, which raises ShowContextMenu. Most handlers use On Error GoTo with
' Resume Next, so an error is logged and execution goes on with the next statement instead of
' leaving the method.
Imports FOXEnum
Imports FOXDiag
Imports ValleMex
Imports System.Drawing.Drawing2D


Partial Public Class ucRunningView_FTMgr
    Inherits UserControl


    ''' <summary>
    ''' Rewrites every cell of one grid row from a queue item's run state and job type. intRowNumber
    ''' is 1-based, matching the callers that loop from 1 to RowCount or pass RowCount after AddRow.
    ''' intThreadId only tags trace lines. Cell writes happen with Redraw off. The method leaves
    ''' early when a stopped or paused item is still in the pending interrupt list, and otherwise
    ''' ends by setting the status button for the run state.
    ''' </summary>
    Public Sub UpdateQueueItem(ByVal intRowNumber As Integer,
                               ByVal intThreadId As Integer,
                               ByRef objQueueItem As DraroRa.CQueueItem)
        ' Stays at the enum's default value when the run state matches none of the cases in the
        ' first Select, and is then passed to the progress bar as is.
        Dim enmProgressBarColor As ccProgressBar.genmColorMode = Nothing
        Dim intProgress As Integer = 0
        ' intStepIdx, intProgress and intProgressPercent are only handed to GetProgress, and this
        ' method never reads them afterwards.
        Dim intProgressPercent As Integer = 0
        Dim intStepIdx As Integer = 0
        ' Stays Nothing unless the state is Stopped or Paused. A non-Nothing value is what
        ' switches on the interrupted-item check further down.
        Dim lstInterruptedQueueItemIDs As List(Of Integer) = Nothing
        Dim strStatus As String = String.Empty
        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(Reflection.MethodInfo.GetCurrentMethod, 0)
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Updating QueueItem [" & objQueueItem.Nickname & "] Row no. -> " & intRowNumber.ToString)
        End If

        With ucGrid1
            ' Suspends grid painting while many cells change, so the row is not repainted once per
            ' cell. Both exit paths that finish normally set Redraw back to True and call Refresh.
            .Redraw = False

            ' The ID column is written only when IDs are shown, and the name column is always
            ' written.
            If mblnShowId Then .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ID), objQueueItem.QueueItemID.ToString)
            .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_NAME), objQueueItem.Nickname)

            ' A non-recoverable error skips the colour mapping. Data jobs still show their
            ' computed progress in the default bar colour, while solo jobs show 0. The estimate
            ' column gets fixed English text instead of a Lang lookup.
            If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.mgrQueueItemRunState_NonRecoverableError Then

                If objQueueItem.JobType = genmMgrJobType.mgrJobType_Data Then

                    .SetCellProgressBar(intRowNumber,
                                        .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS),
                                        objQueueItem.GetProgress(intStepIdx, intProgress, intProgressPercent))
                    .SetCellText(intRowNumber,
                                 .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE),
                                 mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_DATA"))
                Else

                    .SetCellProgressBar(intRowNumber,
                                        .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS),
                                        0)
                    .SetCellText(intRowNumber,
                                 .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE),
                                 mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO"))
                End If

                .SetCellMainIcon(intRowNumber,
                                 .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_SOURCE),
                                 objQueueItem.GetSourceTypeIconKey)
                .SetCellText(intRowNumber,
                             .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_BOTS),
                             objQueueItem.GetNumBotsAssigned(False))
                .SetCellText(intRowNumber,
                             .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ISSUES),
                             objQueueItem.GetNumIssues,
                             True)

                .SetCellText(intRowNumber,
                             .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE),
                             "Non recoverable error")

            Else

                ' Maps run state to bar colour: PartialError, Ready and Completed use red, Running
                ' and Stopped use grey, and Paused uses yellow. Stopped and Paused also pick the
                ' matching pending-interrupt list and a status word. That word is used only in
                ' trace text.
                Select Case objQueueItem.QueueItemRunState
                    Case genmMgrQueueItemRunState.mgrQueueItemRunState_PartialError
                        enmProgressBarColor = ccProgressBar.genmColorMode.color_Red
                    Case genmMgrQueueItemRunState.mgrQueueItemRunState_Running
                        enmProgressBarColor = ccProgressBar.genmColorMode.color_Grey
                    Case genmMgrQueueItemRunState.mgrQueueItemRunState_Stopped
                        enmProgressBarColor = ccProgressBar.genmColorMode.color_Grey
                        ' This assigns a reference to the shared list, not a copy, so the check
                        ' below sees the IDs that are currently waiting to stop.
                        lstInterruptedQueueItemIDs = mlstQueueItemToStop
                        strStatus = "Stopped"
                    Case genmMgrQueueItemRunState.mgrQueueItemRunState_Ready
                        enmProgressBarColor = ccProgressBar.genmColorMode.color_Red
                    Case genmMgrQueueItemRunState.mgrQueueItemRunState_Paused
                        enmProgressBarColor = ccProgressBar.genmColorMode.color_Yellow
                        lstInterruptedQueueItemIDs = mlstQueueItemToPause
                        strStatus = "Paused"
                    Case genmMgrQueueItemRunState.mgrQueueItemRunState_Completed
                        enmProgressBarColor = ccProgressBar.genmColorMode.color_Red
                End Select

                If objQueueItem.JobType = genmMgrJobType.mgrJobType_Data Then

                    ' A completed data job draws the bar with mintCOLUMN_WIDTH_MINIMUM and shows
                    ' "Complete" as its estimate. Any other state draws the progress from
                    ' GetProgress and shows GetEstimate.
                    If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.mgrQueueItemRunState_Completed Then

                        .SetCellProgressBar(intRowNumber,
                                            .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS),
                                            mintCOLUMN_WIDTH_MINIMUM,
                                            enmProgressBarColor)

                        .SetCellText(intRowNumber,
                                     .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE),
                                     "Complete")

                    Else

                        .SetCellProgressBar(intRowNumber,
                                            .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS),
                                            objQueueItem.GetProgress(intStepIdx, intProgress, intProgressPercent),
                                            enmProgressBarColor)

                        .SetCellText(intRowNumber,
                                     .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE),
                                     objQueueItem.GetEstimate)

                    End If

                    .SetCellText(intRowNumber,
                                 .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE),
                                 mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_DATA"))

                Else

                    ' Solo jobs get no progress calculation. Completed uses the same
                    ' mintCOLUMN_WIDTH_MINIMUM value as data jobs, and every other state draws 0.
                    ' The estimate column is not written for solo jobs, so it keeps whatever text
                    ' it already had.
                    If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.mgrQueueItemRunState_Completed Then

                        .SetCellProgressBar(intRowNumber,
                                                .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS),
                                                mintCOLUMN_WIDTH_MINIMUM,
                                                enmProgressBarColor)
                    Else

                        .SetCellProgressBar(intRowNumber,
                                                .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS),
                                                0,
                                                enmProgressBarColor)
                    End If

                    .SetCellText(intRowNumber,
                                 .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE),
                                 mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO"))
                End If

                ' Source icon, bot count and issue count are written for every state in this
                ' branch, the same way as in the non-recoverable branch.
                .SetCellMainIcon(intRowNumber,
                                 .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_SOURCE),
                                 objQueueItem.GetSourceTypeIconKey)
                .SetCellText(intRowNumber,
                             .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_BOTS),
                             objQueueItem.GetNumBotsAssigned(False))
                .SetCellText(intRowNumber,
                             .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ISSUES),
                             objQueueItem.GetNumIssues,
                             True)

            End If

            ' Runs only for Stopped or Paused items while mblnStoppingQueueItem is set. For
            ' example, item 42 is Paused, mlstQueueItemToPause contains 42 and the flag is True:
            ' the status cell gets the Interrupted button and the method returns. The final Select
            ' never swaps that button for Pause.
            If lstInterruptedQueueItemIDs IsNot Nothing Then

                If mblnStoppingQueueItem Then

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "QueueItem (" & objQueueItem.QueueItemID & ") The flag mblnStoppingQueueItem, for a " & strStatus & " queueItem is True", 0, 0, False, genmTraceLineColor.defaultColor, True, False, intThreadId)
                    End If

                    Dim blnFound As Boolean = False

                    ' Linear search of the pending list. Exit For stops at the first match, so
                    ' duplicate IDs in the list make no difference.
                    For Each i In lstInterruptedQueueItemIDs
                        If objQueueItem.QueueItemID = i Then

                            .SetCellInfoButton(intRowNumber,
                                           .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS),
                                           CGridCell.menmInfoButtonType.infoButtonType_Interrupted)
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceDivider()
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "QueueItem (" & objQueueItem.QueueItemID & ") Status -> [" & strStatus & "]", 0, 0, False, genmTraceLineColor.defaultColor, True, False, intThreadId)
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "QueueItem (" & objQueueItem.QueueItemID & ") Name -> [" & objQueueItem.Nickname & "]", 0, 0, False, genmTraceLineColor.defaultColor, True, False, intThreadId)
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, " QueueItemRunState -> [" & objQueueItem.QueueItemRunState.ToString() & "]", 0, 0, False, genmTraceLineColor.defaultColor, True, False, intThreadId)
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceDivider()
                            End If

                            blnFound = True
                            Exit For
                        End If
                    Next

                    ' The early return skips the Redraw/Refresh at the end of the With block, so
                    ' it must restore painting here or the grid would stay frozen.
                    If blnFound Then
                        .Redraw = True
                        .Refresh()
                        Exit Sub
                    Else
                        ' If the ID is not pending, execution falls through and the final Select
                        ' gives the normal Stop or Pause button.
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "QueueItem (" & objQueueItem.QueueItemID & ") Status -> [ NOT " & strStatus & "]", 0, 0, False, genmTraceLineColor.defaultColor, True, False, intThreadId)
                        End If
                    End If

                Else

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "QueueItem (" & objQueueItem.QueueItemID & ") The flag mblnStoppingQueueItem, for a " & strStatus & " queueItem is False", 0, 0, False, genmTraceLineColor.defaultColor, True, False, intThreadId)
                    End If

                End If

            End If

            ' Maps run state to status button: PartialError shows Error, Running, Stopped and
            ' NonRecoverableError show Stop, Ready shows Run, Paused shows Pause, and Completed
            ' shows Completed. Any other state leaves the existing button unchanged.
            Select Case objQueueItem.QueueItemRunState

                Case genmMgrQueueItemRunState.mgrQueueItemRunState_PartialError
                    .SetCellInfoButton(intRowNumber,
                                       .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS),
                                       CGridCell.menmInfoButtonType.infoButtonType_Error)
                Case genmMgrQueueItemRunState.mgrQueueItemRunState_Running
                    .SetCellInfoButton(intRowNumber,
                                       .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS),
                                       CGridCell.menmInfoButtonType.infoButtonType_Stop)
                Case genmMgrQueueItemRunState.mgrQueueItemRunState_Stopped
                    .SetCellInfoButton(intRowNumber,
                                       .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS),
                                       CGridCell.menmInfoButtonType.infoButtonType_Stop)
                Case genmMgrQueueItemRunState.mgrQueueItemRunState_Ready
                    .SetCellInfoButton(intRowNumber,
                                       .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS),
                                       CGridCell.menmInfoButtonType.infoButtonType_Run)
                Case genmMgrQueueItemRunState.mgrQueueItemRunState_NonRecoverableError
                    .SetCellInfoButton(intRowNumber,
                                       .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS),
                                       CGridCell.menmInfoButtonType.infoButtonType_Stop)
                Case genmMgrQueueItemRunState.mgrQueueItemRunState_Paused
                    .SetCellInfoButton(intRowNumber,
                                       .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS),
                                       CGridCell.menmInfoButtonType.infoButtonType_Pause)
                Case genmMgrQueueItemRunState.mgrQueueItemRunState_Completed
                    .SetCellInfoButton(intRowNumber,
                                       .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS),
                                       CGridCell.menmInfoButtonType.infoButtonType_Completed)

            End Select

            ' Turns painting back on and forces one repaint showing all the cell changes above.
            .Redraw = True
            .Refresh()

        End With

ExitProc:
        On Error Resume Next
        Exit Sub

' Logs the error to the trace and MyPrintErr, then Resume Next continues after the failing
' statement. A failed cell write therefore does not skip the remaining cells or the final Redraw
' restore.
ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        End If
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Called per queue item ID. It refreshes the collection and then updates, fills or appends the
    ''' matching grid row. The current thread's managed ID is captured only to tag trace lines
    ''' written by the callees.
    ''' </summary>
    Public Sub UpdateQueueItemGrid(ByVal intQueueItemID As Integer)
        ' **********************************************************************
        '   Purpose: Used by the runsession to update the Running View item for QueueItemID
        ' Paramters: intQueueItemID - Runs session QueueItemID, the item for which we want to update the QueueItem
        '**********************************************************************

        Dim intThreadId As Integer = Threading.Thread.CurrentThread.ManagedThreadId

        Dim objQueueItem As DraroRa.CQueueItem = Nothing
        Dim blnQueueItemFound As Boolean = False

        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(Reflection.MethodInfo.GetCurrentMethod, 0)
        End If

        If mobjDiag IsNot Nothing Then
            ' The before and after trace lines bracket the refresh call, so a trace shows whether
            ' RefreshQueueItems returned for this ID.
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Bef -> mobjQueueItems.RefreshQueueItems() " & intQueueItemID & ")", , , True)
        End If
        mobjQueueItems.RefreshQueueItems()
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Aft -> mobjQueueItems.RefreshQueueItems()" & intQueueItemID & ")", , , True)
        End If
        With ucGrid1
            ' Scans every row without stopping at a match, so every tagged row holding this ID is
            ' updated.
            If .RowCount > 0 Then
                For i = 1 To .RowCount
                    ' Rows whose tag is a queue item are matched by QueueItemID and passed to the
                    ' full UpdateQueueItem.
                    If CType(.GetRowTag(i), DraroRa.CQueueItem) IsNot Nothing Then
                        If CType(.GetRowTag(i), DraroRa.CQueueItem).QueueItemID = intQueueItemID Then
                            blnQueueItemFound = True
                            objQueueItem = CType(.GetRowTag(i), DraroRa.CQueueItem)
                            UpdateQueueItem(i, intThreadId, objQueueItem)
                        End If
                    Else
                        'solve a problem, when we cant know the QueueItem.
                        'so we read it from mobjSession.QueueItems
                        objQueueItem = mobjSession.QueueItems.Item(intQueueItemID.ToString())
                        ' An untagged row counts as a match only if its name cell equals the
                        ' item's Nickname exactly, using a case-sensitive ordinal compare. Such
                        ' rows go to UpdateLoadingQueueItem instead of UpdateQueueItem.
                        If objQueueItem IsNot Nothing AndAlso String.CompareOrdinal(objQueueItem.Nickname, .GetCellText(i, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_NAME))) = 0 Then
                            blnQueueItemFound = True
                            UpdateLoadingQueueItem(i, intThreadId, objQueueItem)
                        End If

                    End If
                Next
            Else
                ' For an empty grid, found is set first so the block below does not add a second
                ' row. It stays True even when the lookup fails, in which case only a trace line
                ' is written.
                blnQueueItemFound = True
                objQueueItem = mobjSession.QueueItems.Item(intQueueItemID.ToString())
                If objQueueItem IsNot Nothing Then
                    .AddRow()
                    ' After AddRow the new row is the last one, so RowCount is its 1-based index.
                    UpdateLoadingQueueItem(.RowCount, intThreadId, objQueueItem)
                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Failed to obtain a reference to the QueueItem object for QueueItemID " & intQueueItemID.ToString)
                    End If

                End If

            End If

            ' Appends a row when a non-empty grid has no match. For example, with 3 rows and none
            ' holding ID 7, a row is added and row 4 is filled from the session's item 7.
            If Not blnQueueItemFound Then
                objQueueItem = mobjSession.QueueItems.Item(intQueueItemID.ToString())
                If objQueueItem IsNot Nothing Then
                    .AddRow()
                    UpdateLoadingQueueItem(.RowCount, intThreadId, objQueueItem)
                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Failed to obtain a reference to the QueueItem object for QueueItemID " & intQueueItemID.ToString)
                    End If

                End If
            End If

        End With

ExitProc:
        On Error Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(Reflection.MethodInfo.GetCurrentMethod, 0)
        End If

        ' Clears the local reference before leaving. The trace exit line above runs on both the
        ' normal path and after errors, because the handler resumes into the code that follows.
        objQueueItem = Nothing
        Exit Sub

ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description

        ' Unlike UpdateQueueItem, this handler reports only through MyPrintErr and writes no trace
        ' error line before resuming.
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Rebuilds the whole view by delegating to ResetGrid, with errors logged the same way as
    ''' elsewhere.
    ''' </summary>
    Public Sub UpdateRunningView()
        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        ResetGrid()

ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        End If
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Ignored while the control is disabled. Left and right clicks set mblnRightClick; other
    ''' buttons leave its previous value.
    ''' </summary>
    Private Sub ucRunningView_FTMgr_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown

        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        If e.Button = Windows.Forms.MouseButtons.Left Then mblnRightClick = False
        If e.Button = Windows.Forms.MouseButtons.Right Then mblnRightClick = True

        ' The pressed flag plus Invalidate lets the paint code draw the pressed state. MouseLeave
        ' clears it.
        mblnMouseDown = True

        Invalidate()

ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrorNum As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        End If
        Resume Next

    End Sub

    Private Sub ucRunningView_FTMgr_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave

        On Error GoTo ErrorHandler

        ' Leaving the control clears pressed and hover state together, so no button stays
        ' highlighted, then repaints.
        mblnMouseDown = False
        mblnButtonHovered = False
        mstrActiveButton_Name = String.Empty
        Invalidate()

ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrorNum As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        End If
        Resume Next

    End Sub

    Private Sub ucRunningView_FTMgr_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove

        ' Saves the previous active button name so the end of the method can repaint only when the
        ' hover target actually changes.
        Dim blnButtonHoveredLast As Boolean = mblnButtonHovered
        Dim strActiveButton_NameLast As String = mstrActiveButton_Name
        Dim blnHoverOverMenuButton As Boolean = False

        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        ' The add button hotspot is tested first and wins over any toolbar hotspot that overlaps
        ' it.
        If mrectAddButtonHotspot.Contains(e.Location) Then

            ' Cursor over ContextButton hotspot
            mblnButtonHovered = True
            mstrActiveButton_Name = mstrADDBUTTON_NAME
            mrectActiveButton_HotSpot = mrectAddButtonHotspot
            blnHoverOverMenuButton = True

        Else


            ' Toolbar Buttons hotspots

            For Each btn_HotSpot In mlstButtonHotSpots
                ' The first toolbar hotspot containing the cursor wins. A hotspot missing from
                ' mdicButtonNames gets a name built from "UNKNOWN_" and its location, so it still
                ' differs from other names in the change test.
                If btn_HotSpot.Contains(e.Location) Then
                    blnHoverOverMenuButton = True
                    mrectActiveButton_HotSpot = btn_HotSpot

                    If mdicButtonNames.ContainsKey(btn_HotSpot) Then
                        mstrActiveButton_Name = mdicButtonNames.Item(btn_HotSpot)
                    Else
                        mstrActiveButton_Name = "UNKNOWN_" & btn_HotSpot.Location.ToString
                    End If
                    Exit For

                End If
            Next

        End If


        If Not blnHoverOverMenuButton Then

            ' no button was hovered - reset vars to "unhovered" state
            mstrActiveButton_Name = ""
            mblnButtonHovered = False
            ' Assigning Nothing to the Rectangle field gives an empty rectangle, whose Contains is
            ' False for every point, so MouseUp will not treat any toolbar button as clicked.
            mrectActiveButton_HotSpot = Nothing

            ' change cursor to default
            Me.Cursor = Cursors.Default

        Else

            ' hovering over one of the buttons
            mblnButtonHovered = True
            ' set cursor to a hyperlink pointer
            Me.Cursor = Cursors.Hand

        End If

        ' Repainting on every mouse move would be wasteful. An ordinal name compare triggers
        ' Invalidate only on entering, leaving or switching buttons.
        If String.CompareOrdinal(strActiveButton_NameLast, mstrActiveButton_Name) <> 0 Then
            ' hovered button has changed
            Invalidate()
        End If


ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description

        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        End If

        Resume Next

    End Sub

    ''' <summary>
    ''' A release over the add button always handles the add. Otherwise the hotspot remembered by
    ''' the last MouseMove must contain the release point, so the press and the release fall on the
    ''' same toolbar button.
    ''' </summary>
    Private Sub ucRunningView_FTMgr_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp

        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        If mrectAddButtonHotspot.Contains(e.Location) Then

            HandleAddButton_Clicked()

        ElseIf Me.mrectActiveButton_HotSpot.Contains(e.Location) Then

            ' Only the move-down and move-up buttons act. Any other name is reported with
            ' MyPrintMsg and nothing else happens.
            Select Case mdicButtonNames.Item(mrectActiveButton_HotSpot)
                Case mstrMOVE_DOWN
                    HandleMoveSelectedQueueItemDown()
                Case mstrMOVE_UP
                    HandleMoveSelectedQueueItemUp()
                Case Else
                    MyPrintMsg(Reflection.MethodInfo.GetCurrentMethod, "Unexpected Button name -> " & mdicButtonNames.Item(mrectActiveButton_HotSpot))
            End Select

        End If

ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        End If
        Resume Next

    End Sub

    ''' <summary>
    ''' Passes the new diagnostics mode on to Handled_DiagnosticModeChanged, with errors logged and
    ''' resumed.
    ''' </summary>
    Private Sub mobjDiag_DiagToolsModeChanged(ByVal venmDiagToolsMode As FOXEnum.genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged

        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        Handled_DiagnosticModeChanged(venmDiagToolsMode)

ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        End If
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' The collection may raise this event on a worker thread. Invoke runs RefreshView(True) on the
    ''' control's UI thread and blocks the caller until it finishes. When already on that thread,
    ''' the view is refreshed directly.
    ''' </summary>
    Private Sub mobjQueueItems_AddedQueueItem(ByVal sender As Object, ByVal e As EventArgs) Handles mobjQueueItems.AddedQueueItem

        Dim intThreadId = Threading.Thread.CurrentThread.ManagedThreadId

        Try

            If Me.InvokeRequired Then
                Dim action As New Action(
                    Sub()
                        RefreshView(True)
                    End Sub)
                Me.Invoke(action)
            Else
                RefreshView(True)
            End If

        Catch ex As Exception

            ' Exceptions are only traced, not rethrown, so the raiser of the event never sees a
            ' refresh failure.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Error = '" & ex.ToString & "'")
            End If

        Finally

            If mobjDiag IsNot Nothing Then
                ' The exit trace runs in Finally so it is written after both success and failure.
                ' It is tagged with the thread that raised the event.
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(Reflection.MethodInfo.GetCurrentMethod, 0, , intThreadId)
            End If

        End Try

    End Sub

    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged

        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        ' Reapplies theme colours first, then Invalidate repaints the control with them.
        ApplyTheme()
        Invalidate()

ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        End If
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' A click on a control inside a cell takes the same path as a grid mouse-down, using the point
    ''' that the grid supplies with the event.
    ''' </summary>
    Private Sub ucGrid1_CellControlClicked(ByVal objPoint As Point, ByVal objSender As Object, ByVal e As MouseEventArgs) Handles ucGrid1.CellControlClicked
        ' --------------------------------------------------------------------------
        ' Purpose: We got called from a custom control in a grid cell
        ' --------------------------------------------------------------------------

        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        Perform_ucGrid1_MouseDown(objPoint, objSender, e)

ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        Resume Next

    End Sub

    Private Sub ucGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles ucGrid1.MouseDown

        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        ' Passes the grid-relative mouse location on as the click point.
        Perform_ucGrid1_MouseDown(e.Location, sender, e)

ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)

        Resume Next

    End Sub

    ''' <summary>
    ''' Raises ShowContextMenu for a right-click below the header while the grid has rows and at
    ''' least one selected row. It does nothing when the control is disabled or for other buttons.
    ''' The click point is converted to screen coordinates for the menu.
    ''' </summary>
    Private Sub Perform_ucGrid1_MouseDown(ByVal objPoint As Point, ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim blnTrigger As Boolean = False
        Dim blnSchedule As Boolean = False

        Dim intErrorNum As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        If ucGrid1.RowCount > 0 AndAlso ucGrid1.SelectedRows IsNot Nothing AndAlso ucGrid1.SelectedRows.Count > 0 Then

            ' Y must exceed HeaderHeight, so right-clicks on the header row never open the menu.
            If objPoint.Y > ucGrid1.HeaderHeight Then
                If e.Button = MouseButtons.Right Then

                    ' The two flags tell the menu owner whether the selected queue item has a
                    ' trigger item or a schedule item.
                    If GetSelectedQueueItemTriggerItem() IsNot Nothing Then
                        blnTrigger = True
                    End If
                    If GetSelectedQueueItemScheduleItem() IsNot Nothing Then
                        blnSchedule = True
                    End If

                    ' Launch Right-Click menu
                    RaiseEvent ShowContextMenu(ucGrid1.PointToScreen(objPoint), genmMgrView.mgrView_RunningView, blnTrigger, blnSchedule)
                End If
            End If

        End If

ExitProc:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        intErrorNum = Err.Number
        strErrorDesc = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, intErrorNum, strErrorDesc)
        Resume Next

    End Sub

End Class
