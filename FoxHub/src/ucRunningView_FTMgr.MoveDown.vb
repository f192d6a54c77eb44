' Lets a user delete queue items or move them down from the running-view grid. Both methods walk
' ucGrid1.SelectedRows, read the CQueueItem stored as each row's tag, and act on the shared
' mobjQueueItems collection, the mobjBots registry and the session's queue-item thread. Deletion
' releases the item's bots, records history for unfinished items, and removes the item from the
' config store before removing it from the collection. Moving first stops or pauses running items,
' then removes and reinserts them under a lock, then resumes threads. Both methods trace through
' mobjDiag when tracing is on, and both log errors and carry on with Resume Next.
Option Explicit On
Option Strict On

Imports System.Reflection
Imports FOXClientLicense
Imports FOXDiag
Imports FOXTechImages.modTechImages
Imports FOXEnum
Imports FOXEnum.modEnum
Imports DraroRa
Imports FOXSession
Imports FOXTechImages
Imports FOXTokens
Imports FOXLanguage.modLanguage
Imports FOXProject
Imports FOXTimer
Imports FOXWin32.modWin32


Partial Public Class ucRunningView_FTMgr
    Inherits System.Windows.Forms.UserControl

    '----------------------------------------------------------------------
    ' DoCmd_DeleteSelectedQueueItem
    Public Sub DoCmd_DeleteSelectedQueueItem()
        ' Holds the current row's item; it is read straight from the grid tag, so the state
        ' changes below act on the object shown in the grid.
        Dim objQueueItem As CQueueItem = Nothing
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        ' Any runtime error jumps to ERROR_HANDLER, which logs it and resumes at the next
        ' statement, so one failing row does not stop the rest.
        On Error GoTo ERROR_HANDLER

        ' The grid selection is not changed until RefreshView runs after the loop, so removing
        ' items from mobjQueueItems here does not affect which rows are visited.
        For Each intRowIndex As Integer In ucGrid1.SelectedRows
            '-- Get the QueueItem
            objQueueItem = CType(ucGrid1.GetRowTag(intRowIndex), CQueueItem)

            '-- Check if the runstate of the QueueItem
            If (objQueueItem.QueueItemRunState <> genmMgrQueueItemRunState.Stopped) AndAlso
                        (objQueueItem.QueueItemRunState <> genmMgrQueueItemRunState.DataEngFinalized) AndAlso
                        (objQueueItem.QueueItemRunState <> genmMgrQueueItemRunState.Waiting) AndAlso
                        (objQueueItem.QueueItemRunState <> genmMgrQueueItemRunState.Aborted) AndAlso
                        (objQueueItem.QueueItemRunState <> genmMgrQueueItemRunState.Finished) Then

                ' A warning is shown for each selected item that is in an active run state, so
                ' selecting three running items gives three message boxes.
                MsgBox(mobjSession.Lang("UC_RUNNINGVIEW_WARNING_CANNOTDELETEWHILERUNNING"), MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
            Else
                ' The item's data engine is closed before its bots are released, and only when it
                ' exists and reports itself open.
                If (Not (objQueueItem.DataEng Is Nothing)) Then
                    If (objQueueItem.DataEng.IsOpen = True) Then objQueueItem.DataEng.CloseDatabase()
                End If

                Dim lstBotnames As New List(Of String)

                ' Bot IDs missing from mobjBots are skipped. A bot owned by this item, or by no
                ' item, is reset and its name recorded. A bot owned by another item is only
                ' traced.
                For Each intBotID As Integer In objQueueItem.BotIDs
                    '-- Check if there is a Bot with the Key
                    If (mobjBots.ContainsKey(intBotID) = True) Then
                        '-- Check if the Bot has an owner
                        If (Not (mobjBots(intBotID).OwnerQueueItem Is Nothing)) Then
                            '-- Check if the ownee is the QueueItem being deleted
                            If (mobjBots(intBotID).OwnerQueueItem.QueueItemID = objQueueItem.QueueItemID) Then
                                If (Not (mobjDiag Is Nothing)) Then
                                    If (mobjDiag.IsTraceOn = True) Then
                                        mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "The Bot(" & mobjBots(intBotID).BotComputerName & ") is being used by the DELETED QueueItem(" & objQueueItem.Nickname & ")", 1, , True)
                                    End If
                                End If
                                ' The owner is cleared before ResetBotRunState, so the reset sees
                                ' a bot with no owner.
                                mobjBots(intBotID).OwnerQueueItem = Nothing
                                ResetBotRunState(mobjBots(intBotID))
                                ' Collected names become the BotNames of the history entry below.
                                lstBotnames.Add(mobjBots(intBotID).BotComputerName)

                            Else
                                If (Not (mobjDiag Is Nothing)) Then
                                    If (mobjDiag.IsTraceOn = True) Then
                                        mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "The Bot(" & mobjBots(intBotID).BotComputerName & ") is being used by another QueueItem(" & mobjBots(intBotID).OwnerQueueItem.Nickname & ") -> The DELETED QueueItem(" & objQueueItem.Nickname & ")", 1, , True)
                                    End If
                                End If

                            End If
                        Else
                            ' Bot has no owner.
                            If (Not (mobjDiag Is Nothing)) Then
                                ' An ownerless bot is still reset and listed, because the item
                                ' being deleted may have used it.
                                If (mobjDiag.IsTraceOn = True) Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "The Bot(" & mobjBots(intBotID).BotComputerName & ") is NOT being used by any Queue Item -> The DELETED QueueItem(" & objQueueItem.Nickname & ")", 1, , True)
                            End If
                            ResetBotRunState(mobjBots(intBotID))
                            lstBotnames.Add(mobjBots(intBotID).BotComputerName)

                        End If
                    End If
                Next

                ' Update the Running View with the new Bot information
                mobjBots.HandleBotRunStateChanged(Nothing, objQueueItem.BotIDs(0))

                ' Finished items skip the history entry and go straight to removal in the Else
                ' branch.
                If (objQueueItem.QueueItemRunState <> genmMgrQueueItemRunState.Finished) Then
                    If (objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Waiting) OrElse (objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Stopped) Then
                        ' Waiting or Stopped items are logged as Aborted. Aborted and
                        ' DataEngFinalized items keep their state in the history record.
                        objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Aborted
                    End If

                    ' The entry is built from the item after the Aborted change above, and its
                    ' second argument is an empty string.
                    Dim objHistoricalEntry As _
                        New CDataProjectHistory.CDataProjectHistoricalEntry(objQueueItem, "")
                    objHistoricalEntry.BotNames = lstBotnames
                    ' Uses local time, formatted by the current culture.
                    objHistoricalEntry.StoppedDate = Now.ToString

                    ' History is written before the config removal, so an entry exists even if
                    ' that removal fails.
                    mobjDataProjectHistory.AddHistoryEntry(objHistoricalEntry)

                    '-- Close the DAtabase if, Bot QueueItem
                    If (objQueueItem.JobType = genmMgrJobType.BotRunner) Then
                        ' Because of the IsOpen guard, this acts only if the database is still
                        ' open after the close at the top of the branch.
                        If (Not (objQueueItem.DataEng Is Nothing)) AndAlso (objQueueItem.DataEng.IsOpen = True) Then objQueueItem.DataEng.CloseDatabase()
                    End If

                    '-- Delete the QueueItem from CONFIG Database
                    If (mobjMgrConfig.RemoveQueueItem(objQueueItem) = False) Then
                        ' The in-memory collection is changed only when the config removal
                        ' succeeds. On failure the item stays in mobjQueueItems and reappears
                        ' after the refresh.
                        If (Not (mobjDiag Is Nothing)) Then
                            If (mobjDiag.IsTraceOn = True) Then
                                mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "The QueueItem -> " & objQueueItem.Nickname & " failed to be removed from tblQueueItems", 1, , True)
                            End If
                        End If
                    Else
                        '-- Delete the QueueItem from collection of active QueueItems
                        mobjQueueItems.RemoveByKey(objQueueItem.QueueItemID.ToString)
                    End If
                Else
                    '-- Delete the QueueItem from CONFIG Database
                    If (mobjMgrConfig.RemoveQueueItem(objQueueItem) = False) Then
                        ' Finished items follow the same rule: remove from config first, then from
                        ' the collection only on success.
                        If (Not (mobjDiag Is Nothing)) Then
                            If (mobjDiag.IsTraceOn = True) Then
                                mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "The QueueItem -> " & objQueueItem.Nickname & " failed to be removed from tblQueueItems", 1, , True)
                            End If
                        End If
                    Else
                        '-- Delete the QueueItem from collection of active QueueItems
                        mobjQueueItems.RemoveByKey(objQueueItem.QueueItemID.ToString)
                    End If
                End If
            End If
        Next

        ' One refresh covers all selected rows.
        RefreshView(True)

        ' Normal exit path, placed so execution never falls into the handler.
        On Error Resume Next
        Exit Sub
ERROR_HANDLER:
        ' Err is copied at once, because the trace and print calls that follow could reset it.
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If (Not (mobjDiag Is Nothing)) Then
            If (mobjDiag.IsTraceOn = True) Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, intErrNumber, strErrDescription)
        End If
        MyPrintErr(MethodInfo.GetCurrentMethod, intErrNumber, strErrDescription)
        ' Returns to the statement after the one that failed, so the remaining rows are still
        ' processed.
        Resume Next

    End Sub
    '----------------------------------------------------------------------
    ' MoveSelectedDown
    Private Sub DoCmd_MoveSelectedDown()
        ' Description:
        'The Selected row is placed underneath the row immediately under 
        'the selected row. Priority of this row is moved down enough to place it
        'immediately above the row on top of the selected row.
        Dim lstSelectedQueueItems As New List(Of CQueueItem)
        ' Tracks the largest selected row index, starting at 0. For selection {2, 3} it ends at 3,
        ' and the item at row 4 is the one checked for resuming later.
        Dim intTopSelectedRowIndex As Integer = 0

        ' Reused first as the copy target for each row, then for the item below the largest
        ' selected row, then as the variable of the cleanup loop.
        Dim objQueueItem As CQueueItem = Nothing
        ' Next insertion position in mobjQueueItems. It starts at intQInsertionIndex and goes up
        ' by one per reinserted item.
        Dim lngNewPriority As Integer
        ' Set when any selected item was Running or Ready. Only then does the resume phase run.
        Dim blnNewQIsRunning As Boolean = False

        ' Taken from the first entry of SelectedRows, in whatever order the grid reports them.
        Dim intQInsertionIndex As Integer = 0
        ' Closed and released in cleanup only when it has been assigned.
        Dim objfrmPleaseWait As frmPleaseWait = Nothing

        ' Saved so cleanup can restore it after the wait cursor set for running items.
        Dim csrCursor As Cursor = Cursor.Current
        ' Passed to SetNewQueueItem and later used as the index of the bot thread whose wait state
        ' is polled.
        Dim intBotIDCount As Integer = 0

        Dim intErrNumber As Integer
        Dim strErrdescription As String

        ' Errors are logged in ERROR_HANDLER and execution resumes at the next statement.
        On Error GoTo ERROR_HANDLER
        If (Not (mobjDiag Is Nothing)) Then
            ' Paired with AddTraceExit in cleanup, which is reached on every path, including the
            ' early GoTo exits.
            If (mobjDiag.IsTraceOn = True) Then mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod, 0)
        End If

        '-- Get the instance of the Running view selected Grid
        With ucGrid1
            '-- Check that at least a row was selected
            If (.SelectedRows.Count = 0) Then
                ' An empty selection skips the move and the refresh but still runs cleanup.
                GoTo THE_END
            End If
            '-- Get the all of the selected Queue Items check
            '-> If we are to skip the ones that are not top priority, or just try to move these ones, objQueueItemMoved, to the insertion row index linIncertRowIndex
            '-> This will need to be done to all of tehselected rows
            '--> RueueIne RUnSTate Must be Stopped, Aborted, Finished and Error 
            For Each intRowIndex As Integer In .SelectedRows
                '-- Get the toppermost row index
                If (intRowIndex > intTopSelectedRowIndex) Then
                    intTopSelectedRowIndex = intRowIndex
                End If

                '-- Get the QueueItem
                objQueueItem = New CQueueItem
                ' A fresh CQueueItem is filled by Copy, so the list holds objects separate from
                ' the grid row tags. These copies are what get reinserted into the collection.
                objQueueItem.Copy(CType(.GetRowTag(intRowIndex), CQueueItem))

                If (Not (mobjDiag Is Nothing)) Then
                    If (mobjDiag.IsTraceOn = True) Then
                        mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Adding to lstSelectedQueueItems -> QueueItem(" & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ") Runstate is " & objQueueItem.QueueItemRunState.ToString, 0)
                    End If
                End If
                '-- Add the QueueItem to the list of selected ones
                lstSelectedQueueItems.Add(objQueueItem)

            Next

            '-- Get the top selected row index.
            intQInsertionIndex = .SelectedRows(0)


            '-- Get the QueueItem one below the toppermost selected
            objQueueItem = CType(.GetRowTag(intTopSelectedRowIndex + 1), CQueueItem)

        End With

        ' Guarantees every insert index is in range. After removing k of N items, insert j goes at
        ' i+j into a collection of N-k+j items, which is valid when i+k ≤ N. For example, with N=5
        ' and k=2, i=3 passes and i=4 exits.
        If ((intQInsertionIndex + lstSelectedQueueItems.Count) > mobjQueueItems.Count) Then GoTo THE_END

        '-- Start the work, move the QueueItems to the Insertion Index
        SyncLock mobjQueueItems
            ' Locking the collection itself makes other code that locks mobjQueueItems wait until
            ' stopping, removal and reinsertion are all done.
            With mobjQueueItems

                '-- Move selected QueueItem to new index in the underlining collection
                '-- Update the Index of the QueueItems in the collection to match the new index if a move was performed
                '-- And Update the grid with the new index of the QueueItem
                For Each objQueueItemMoved As CQueueItem In lstSelectedQueueItems
                    '-- Pause the selected QueueItem
                    AddHandler objQueueItemMoved.QueueItemRunStateChanged, AddressOf mobjQueueItems.HandleQueueItemRunStateChanged


                    ' Uses the run state of the copy taken at selection time. Items in any other
                    ' state are moved without any thread calls.
                    If (objQueueItemMoved.QueueItemRunState = genmMgrQueueItemRunState.Running) OrElse
                               (objQueueItemMoved.QueueItemRunState = genmMgrQueueItemRunState.Ready) Then
                        ' The wait cursor stays on until cleanup restores csrCursor.
                        Cursor.Current = Cursors.WaitCursor
                        blnNewQIsRunning = True

                        If (Not (mobjDiag Is Nothing)) Then
                            If (mobjDiag.IsTraceOn = True) Then
                                ' This trace reads the run state of the collection entry, not the
                                ' copy.
                                mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Bef stopping QueueItem(" & objQueueItemMoved.QueueItemID & ", " & objQueueItemMoved.Nickname & ")  JobType (" & objQueueItemMoved.JobType & ") Runstate is " & CType(mobjQueueItems(objQueueItemMoved.QueueItemID.ToString), CQueueItem).QueueItemRunState.ToString, 0)
                            End If
                        End If
                        '-- Flag the Queue thread to stud due to this move, this is because if the
                        '-- move was only done only to the one at the top of the running queye, which
                        '-- happens to be ready or running, this is will not move the queue adding the task
                        '-- twice.
                        If (objQueueItemMoved.JobType = genmMgrJobType.BotRunner) Then
                            ' BotRunner jobs are stopped. All other job types are paused in the
                            ' else branch.
                            mobjSession.QueueItemsThread.StopQueueItem(objQueueItemMoved.QueueItemID)
                        Else
                            mobjSession.QueueItemsThread.PauseQueueItem(objQueueItemMoved.QueueItemID)
                        End If

                        If (Not (mobjDiag Is Nothing)) Then
                            If (mobjDiag.IsTraceOn = True) Then
                                mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Aft stopping QueueItem(" & objQueueItemMoved.QueueItemID & ", " & objQueueItemMoved.Nickname & ") JobType (" & objQueueItemMoved.JobType & ") Runstate is " & CType(mobjQueueItems(objQueueItemMoved.QueueItemID.ToString), CQueueItem).QueueItemRunState.ToString, 0)
                            End If
                        End If

                        '-- Set the QueueItem in the thread queue.. This will not start the QueueItem, but
                        '-- will update the QueueItem Thread and the Bot Thread.
                        If (mobjSession.QueueItemsThread.SetNewQueueItem(objQueueItemMoved, intBotIDCount) = False) Then
                            ' A failed SetNewQueueItem is only traced, and the move goes ahead
                            ' anyway.
                            If (Not (mobjDiag Is Nothing)) Then
                                If (mobjDiag.IsTraceOn = True) Then
                                    mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "QueueItem FAILED to be set.", 0, , True, genmTraceLineColor.Red)
                                End If
                            End If
                        End If
                    End If
                Next

                ' All selected items are removed before any insert, so insertion indices count
                ' positions in the reduced collection, as the guard above assumes.
                For Each objQueueItemMoved As CQueueItem In lstSelectedQueueItems
                    '-- Delete the QueueItem
                    .RemoveByKey(objQueueItemMoved.QueueItemID.ToString)

                    If (Not (mobjDiag Is Nothing)) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Aft RemoveByKey(" & objQueueItemMoved.QueueItemID & ", " & objQueueItemMoved.Nickname & ") mobjQueueItems Count -> " & .Count.ToString, 0)
                        End If
                    End If
                Next

                ' Reinsertion starts at the first selected row index.
                lngNewPriority = intQInsertionIndex
                ' Items go in at consecutive indices in selection-list order, so they end up
                ' contiguous, keyed by their QueueItemID string.
                For Each objQueueItemMoved As CQueueItem In lstSelectedQueueItems
                    '-- Insert the selected QueueItem in the found index
                    .Insert(lngNewPriority, objQueueItemMoved.QueueItemID.ToString, objQueueItemMoved)
                    If (Not (mobjDiag Is Nothing)) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Aft Insert(" & lngNewPriority.ToString & ", " & objQueueItemMoved.QueueItemID & ", " & objQueueItemMoved.Nickname & ", objQueueIem) mobjQueueItems Count -> " & .Count.ToString, 0)
                        End If
                    End If
                    lngNewPriority += 1
                Next

                ' Resuming happens only if the first loop stopped or paused something.
                If (blnNewQIsRunning = True) Then

                    ' objQueueItem was read from the grid row below the largest selected index
                    ' before the move. Its thread is resumed if it is Running or Ready.
                    If (objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Running) OrElse
                        (objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Ready) Then
                        If (Not (mobjDiag Is Nothing)) Then
                            If (mobjDiag.IsTraceOn = True) Then
                                mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Bef ResumeQueueItemThread objNewTopQueueItem(" & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ") Runstate is " & CType(mobjQueueItems(objQueueItem.QueueItemID.ToString), CQueueItem).QueueItemRunState.ToString, 0)

                            End If
                        End If
                        ' Resumes the thread of that neighbouring item by its ID.
                        mobjSession.QueueItemsThread.ResumeQueueItemThread(objQueueItem.QueueItemID)
                        If (Not (mobjDiag Is Nothing)) Then
                            If (mobjDiag.IsTraceOn = True) Then
                                mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Aft ResumeQueueItemThread objNewTopQueueItem(" & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ") Runstate is " & CType(mobjQueueItems(objQueueItem.QueueItemID.ToString), CQueueItem).QueueItemRunState.ToString, 0)
                            End If
                        End If
                    End If

                    ' Only the first selected item that is Running or Ready is handled, because of
                    ' the Exit For at the end of the branch.
                    For Each objQueueItemMoved As CQueueItem In lstSelectedQueueItems
                        If (objQueueItemMoved.QueueItemRunState = genmMgrQueueItemRunState.Running) OrElse
                            (objQueueItemMoved.QueueItemRunState = genmMgrQueueItemRunState.Ready) Then

                            ' Only FoxBot jobs wait for their bot thread and are then marked
                            ' Waiting. Other job types are resumed directly.
                            If (objQueueItemMoved.JobType = genmMgrJobType.FoxBot) Then
                                ' Checks the bot thread at index intBotIDCount inside the moved
                                ' item's queue-item thread.
                                If (mobjSession.QueueItemsThread.QueueItemThreadByQueueItemID(objQueueItemMoved.QueueItemID).QueueItemBotThreads.QueueItemBotThread(intBotIDCount).BotEnteredWaitState = False) Then
                                    If (Not (mobjDiag Is Nothing)) Then
                                        If (mobjDiag.IsTraceOn = True) Then
                                            mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "QueueItemBotThread(" & intBotIDCount.ToString & ") Has not Entered wait state")
                                        End If
                                    End If
                                    ' Polls every 100 ms for up to 100 tries, which is roughly 10
                                    ' seconds. The 100th pause ends the wait with a red trace
                                    ' line.
                                    Dim intBotWaitCount = 0
                                    Dim objHP As New CHighPerformanceTimer()
                                    objHP.StartTimer()
                                    Do Until (mobjSession.QueueItemsThread.QueueItemThreadByQueueItemID(objQueueItemMoved.QueueItemID).QueueItemBotThreads.QueueItemBotThread(intBotIDCount).BotEnteredWaitState = True)
                                        objHP.Pause(100)
                                        intBotWaitCount += 1
                                        If (intBotWaitCount = 100) Then
                                            If (Not (mobjDiag Is Nothing)) Then
                                                If (mobjDiag.IsTraceOn = True) Then
                                                    mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "QueueItemBotThread(" & intBotIDCount.ToString & ") Has Not Entered wait state after Max wiat of 10 seconds",
                                                    0, , True, genmTraceLineColor.Red)
                                                End If
                                            End If
                                            Exit Do
                                        End If
                                    Loop
                                    ' The timer is released whether the wait succeeded or timed
                                    ' out.
                                    objHP = Nothing
                                End If
                                ' This trace runs after a timeout as well, because Exit Do leads
                                ' here too.
                                If (Not (mobjDiag Is Nothing)) Then
                                    If (mobjDiag.IsTraceOn = True) Then
                                        mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "QueueItemBotThread(" & intBotIDCount.ToString & ") Has Entered wait state")
                                    End If
                                End If
                                ' Marks the reinserted collection entry as Waiting, but only if it
                                ' is still present under its key.
                                If (mobjQueueItems.Contains(objQueueItemMoved.QueueItemID.ToString) = True) Then
                                    CType(mobjQueueItems(objQueueItemMoved.QueueItemID.ToString), CQueueItem).QueueItemRunState = genmMgrQueueItemRunState.Waiting

                                End If

                            End If

                            '-- Resume the paused QueueEm
                            If (Not (mobjDiag Is Nothing)) Then
                                If (mobjDiag.IsTraceOn = True) Then
                                    mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Bef ResumeQueueItemThread QueueItem(" & objQueueItemMoved.QueueItemID & ", " & objQueueItemMoved.Nickname & ") Runstate is " & CType(mobjQueueItems(objQueueItemMoved.QueueItemID.ToString), CQueueItem).QueueItemRunState.ToString, 0)
                                End If
                            End If
                            ' Resumes the moved item's thread after any bot wait and Waiting
                            ' update.
                            mobjSession.QueueItemsThread.ResumeQueueItemThread(objQueueItemMoved.QueueItemID)
                            If (Not (mobjDiag Is Nothing)) Then
                                If (mobjDiag.IsTraceOn = True) Then
                                    mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Aft ResumeQueueItemThread QueueItem(" & objQueueItemMoved.QueueItemID & ", " & objQueueItemMoved.Nickname & ") Runstate is " & CType(mobjQueueItems(objQueueItemMoved.QueueItemID.ToString), CQueueItem).QueueItemRunState.ToString, 0)
                                End If
                            End If
                            ' Stops after resuming one item.
                            Exit For

                        End If

                    Next
                End If
            End With
        End SyncLock

        ' Skipped when either guard jumps to THE_END, so nothing is redrawn when nothing moved.
        RefreshView(False)

' Reached by the normal flow and by both early GoTo exits.
THE_END:
        ' Errors during cleanup are ignored, so they cannot re-enter ERROR_HANDLER.
        On Error Resume Next

        If (Not (objfrmPleaseWait Is Nothing)) Then
            objfrmPleaseWait.Close()
            objfrmPleaseWait = Nothing
        End If

        ' Restores the cursor saved at entry if it was changed to the wait cursor.
        If (Cursor.Current <> csrCursor) Then Cursor.Current = csrCursor
        objQueueItem = Nothing

        If (Not (lstSelectedQueueItems Is Nothing)) Then
            If (lstSelectedQueueItems.Count > 0) Then
                For Each objQueueItem In lstSelectedQueueItems
                Next
                ' Clears only the list. The copies inserted into mobjQueueItems remain there.
                lstSelectedQueueItems.Clear()
            End If
            lstSelectedQueueItems = Nothing
        End If

        If (mobjDiag Is Nothing = False) Then
            If (mobjDiag.IsTraceOn = True) Then mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod, 0)
        End If

        ' Keeps the normal path out of ERROR_HANDLER.
        Exit Sub
ERROR_HANDLER:
        ' Err values are copied before any call that could reset them.
        intErrNumber = Err.Number
        strErrdescription = Err.Description
        If (Not (mobjDiag Is Nothing)) Then
            If (mobjDiag.IsTraceOn = True) Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, intErrNumber, strErrdescription)
        End If
        MyPrintErr(MethodInfo.GetCurrentMethod, intErrNumber, strErrdescription)
        ' Continues at the statement after the failing one, so the remaining steps, including
        ' cleanup, still run.
        Resume Next

    End Sub

End Class
