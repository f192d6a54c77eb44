' Command, event and accessor methods of the running view act on the queue items selected in
' ucGrid1, whose row tags hold CQueueItem objects. Moving items up copies the selected items, then
' does three things under a SyncLock on mobjQueueItems: it pauses or stops any that are running or
' waiting through the session's QueueItemsThread, reinserts the copies higher in mobjQueueItems,
' and resumes one of them. It then refreshes the view. The status-change handler sends a row's run
' state to a start, stop, pause or resume command, and the accessors turn the first selected row
' into its queue item, schedule item or trigger item. Every method follows one pattern: On Error
' jumps to a handler that traces and prints the error, Resume Next carries on, and a CleanUp label
' ends the method.
Imports ValleMex.ucGrid
Imports FOXDiag
Imports FOXEnum

Partial Public Class ucRunningView_FTMgr
    Inherits System.Windows.Forms.UserControl

#Region " Command Methods "

    ''' <summary>
    ''' Works on new CQueueItem objects rather than the grid's row tags. These objects are wired to
    ''' the collection's run-state handler, replace the originals in mobjQueueItems and keep the
    ''' selection order. Running or waiting items are halted before the collection changes and one
    ''' is resumed afterwards, all inside one SyncLock on mobjQueueItems.
    ''' </summary>
    Private Sub DoCmd_MoveSelectedUp()

        '************************************************************************************
        'Desc: Moves the Selected Queue Items up one position in the Running collection.
        '
        'A)
        Dim colSelectedQueueItems As New List(Of DraroRa.CQueueItem) 'Collection used to store Selected Objects
        ' Set once any selected item is halted; it gates the resume pass, so if nothing was
        ' Running or Wait no thread is resumed.
        Dim blnQueueItemPaused As Boolean = False       'Flag indicating whether a QueueItem was Paused
        Dim intSelectedRow As Integer = 0
        'D1) Forms
        Dim objfrmPleaseWait As frmPleaseWait = Nothing
        ' Cursor in effect on entry; the wait cursor set while halting items is swapped back to it
        ' in CleanUp, on the normal path and after errors.
        Dim objCursor As Cursor = Cursor.Current

        'E)
        Dim intBotThreadIndex As Integer = 0
        ' One variable is reused as the loop item by every pass below and by CleanUp.
        Dim objQueueItem As DraroRa.CQueueItem
        ' Holds the grid row number during the selection scan, then is reused as the running
        ' insert position.
        Dim intRow As Integer

        'F)
        '****************************************************************************
        Const strMETHOD_NAME As String = "DoCmd_MoveSelectedUp"
        '****************************************************************************

        On Error GoTo ErrorHandler

        'B)
        With ucGrid1

            ' With nothing selected the method goes straight to CleanUp, so neither the collection
            ' nor any thread is touched.
            If .SelectedRows.Count = 0 Then GoTo CleanUp

            'Store Selected Queue Items in a Collection
            For Each intRow In .SelectedRows

                'C)
                'Instatiate new Object
                objQueueItem = New DraroRa.CQueueItem

                ' Copy is called on a freshly created CQueueItem with the row's tag; these new
                ' objects, not the tagged ones, are what gets inserted into mobjQueueItems below.
                objQueueItem.Copy(CType(.GetRowTag(intRow), DraroRa.CQueueItem))

                'Add new Object to Collection
                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Adding to lstSelectedQueueItems -> QueueItem(" & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ") Runstate is " & objQueueItem.QueueItemRunState.ToString())
                    End If
                End If
                ' Items are added in SelectedRows order, which is the order in which they are
                ' reinserted.
                colSelectedQueueItems.Add(objQueueItem)

            Next

            ' Insert position comes from the first selected row only: a first selected row of 5
            ' gives 3, the collection index for the first reinserted item, while a first selected
            ' row of 1 gives -1.
            intSelectedRow = .SelectedRows(0) - 2

        End With

        ' A negative position cannot be inserted at, so the move is dropped before any thread is
        ' halted or the collection is changed.
        If intSelectedRow < 0 Then GoTo CleanUp

        'lock for thread safety
        SyncLock Me.mobjQueueItems

            ' The lock object is the collection itself, so other code locking mobjQueueItems waits
            ' until the halts, removals, inserts and resume below are done.
            With Me.mobjQueueItems
                'C)
                'Pause each Running and Wait Selected Queue Items
                For Each objQueueItem In colSelectedQueueItems
                    ' The copies are new objects, so they must be wired to the collection's
                    ' run-state handler before they replace the originals; every selected copy is
                    ' wired, halted or not.
                    AddHandler objQueueItem.QueueItemRunStateChanged, AddressOf .HandleQueueItemRunStateChanged
                    ' Only Running and Wait items have work to halt; the state tested is the
                    ' copy's run state.
                    If objQueueItem.QueueItemRunState = FOXEnum.genmMgrQueueItemRunState.Running OrElse objQueueItem.QueueItemRunState = FOXEnum.genmMgrQueueItemRunState.Wait Then

                        'Prevent any other Queue Item from getting this Queue Item
                        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                        blnQueueItemPaused = True

                        If Not (mobjDiag Is Nothing) Then
                            ' The trace reads the state from the entry stored in the collection
                            ' rather than from the copy, showing the live item before it is
                            ' halted.
                            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef stopping QueueItem(" & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ") JobType (" & objQueueItem.JobType & ")  Runstate is " & CType(Me.mobjQueueItems.Item(objQueueItem.QueueItemID.ToString()), DraroRa.CQueueItem).QueueItemRunState.ToString)
                        End If

                        ' Team jobs are stopped, while every other job type is paused.
                        If objQueueItem.JobType = FOXEnum.genmMgrJobType.Team Then
                            mobjSession.QueueItemsThread.StopQueueItem(objQueueItem.QueueItemID)
                        Else
                            mobjSession.QueueItemsThread.PauseQueueItem(objQueueItem.QueueItemID)
                        End If

                        If Not (mobjDiag Is Nothing) Then
                            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft stopping QueueItem(" & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ") JobType (" & objQueueItem.JobType & ")  Runstate is " & CType(Me.mobjQueueItems.Item(objQueueItem.QueueItemID.ToString()), DraroRa.CQueueItem).QueueItemRunState.ToString)
                        End If

                        'Update Reference and the Collection
                        If mobjSession.QueueItemsThread.SetNewQueueItem(objQueueItem, intBotThreadIndex) = False Then
                            ' SetNewQueueItem is always given bot thread index 0, since
                            ' intBotThreadIndex is never changed; a False result is only traced
                            ' and the move still goes on.
                            If Not (mobjDiag Is Nothing) Then
                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "QueueItem FAILED to be set.", blnTraceAlert:=True, teclColor:=FOXEnum.genmTraceLineColor.Red)
                            End If
                        End If

                    End If
                Next

                'Changes in Status are made to the Running Collection
                For Each objQueueItem In colSelectedQueueItems

                    ' Every selected item is removed before any is inserted, so the insert
                    ' positions below are counted in the collection without the moved items.
                    .RemoveByKey(objQueueItem.QueueItemID.ToString())

                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft RemoveByKey(" & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ") mobjQueueItems Count -> " & .Count.ToString())
                    End If

                Next

                'Run through Collection of Selected Items and Insert in new position
                intRow = intSelectedRow

                For Each objQueueItem In colSelectedQueueItems
                    ' Each copy goes in at the next index under its QueueItemID key, keeping the
                    ' block together: with intSelectedRow 3 and two selected items, they land at 3
                    ' and 4 in selection order.
                    .Insert(intRow, objQueueItem.QueueItemID.ToString(), objQueueItem)
                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft Insert(" & intRow.ToString() & ", " & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ", objQueueIem) mobjQueueItems Count -> " & .Count.ToString())
                    End If
                    intRow += 1
                Next

                'C)
                'Resume each Paused and Stopped Selected Queue Item
                If blnQueueItemPaused Then

                    For Each objQueueItem In colSelectedQueueItems
                        ' Each copy's run state is tested again; only a copy that is still Running
                        ' or Wait qualifies for resuming.
                        If objQueueItem.QueueItemRunState = FOXEnum.genmMgrQueueItemRunState.Running OrElse objQueueItem.QueueItemRunState = FOXEnum.genmMgrQueueItemRunState.Wait Then

                            ' Solo jobs must first see bot thread 0 reach its wait state and are
                            ' then marked Paused in the collection before resuming; other job
                            ' types go straight to the resume call.
                            If objQueueItem.JobType = FOXEnum.genmMgrJobType.Solo Then

                                'Need to wait until this QueueItem is free
                                If mobjSession.QueueItemsThread.QueueItemThreadByQueueItemID(objQueueItem.QueueItemID).QueueItemBotThreads.QueueItemBotThread(intBotThreadIndex).BotEnteredWaitState = False Then

                                    If Not (mobjDiag Is Nothing) Then
                                        If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "QueueItemBotThread(" & intBotThreadIndex.ToString() & ") Has not Entered wait state")
                                    End If

                                    ' Counts 100 ms sleeps; these sleeps run inside the SyncLock,
                                    ' so anything else locking mobjQueueItems also waits up to
                                    ' about 10 seconds.
                                    Dim lngCounter As Integer = 0
                                    Dim objHighPerformanceTimer As New FOXTimer.CHighPerformanceTimer

                                    'Start and Reset the Timer
                                    objHighPerformanceTimer.StartTimer()

                                    ' Bounded at 100 passes, each sleeping 100 ms, about 10
                                    ' seconds in all. After the last pass the loop
                                    ' exits, and the steps below run whether or not the wait state
                                    ' was reached.
                                    Do While mobjSession.QueueItemsThread.QueueItemThreadByQueueItemID(objQueueItem.QueueItemID).QueueItemBotThreads.QueueItemBotThread(intBotThreadIndex).BotEnteredWaitState = False
                                        System.Threading.Thread.Sleep(100)
                                        lngCounter += 1
                                        If lngCounter = 100 Then
                                            If Not (mobjDiag Is Nothing) Then
                                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "QueueItemBotThread(" & intBotThreadIndex.ToString() & ") Has Not Entered wait state after Max wiat of 10 seconds", blnTraceAlert:=True, teclColor:=FOXEnum.genmTraceLineColor.Red)
                                            End If
                                            Exit Do
                                        End If
                                    Loop

                                    'Cleanup the Timer
                                    objHighPerformanceTimer = Nothing

                                    If Not (mobjDiag Is Nothing) Then
                                        If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "QueueItemBotThread(" & intBotThreadIndex.ToString() & ") Has Entered wait state")
                                    End If

                                    ' Contains guards the lookup; the entry set to Paused is the
                                    ' one now stored under that key, which is the inserted copy.
                                    If Me.mobjQueueItems.Contains(objQueueItem.QueueItemID.ToString()) Then
                                        CType(Me.mobjQueueItems.Item(objQueueItem.QueueItemID.ToString()), DraroRa.CQueueItem).QueueItemRunState = genmMgrQueueItemRunState.Paused
                                    End If

                                Else

                                    ' Bot thread already waiting: no polling is needed, and the
                                    ' same Paused update follows.
                                    If Not (mobjDiag Is Nothing) Then
                                        If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "QueueItemBotThread(" & intBotThreadIndex.ToString() & ") Has Entered wait state")
                                    End If

                                    If Me.mobjQueueItems.Contains(objQueueItem.QueueItemID.ToString()) Then
                                        CType(Me.mobjQueueItems.Item(objQueueItem.QueueItemID.ToString()), DraroRa.CQueueItem).QueueItemRunState = genmMgrQueueItemRunState.Paused
                                    End If

                                End If

                            End If

                            If Not (mobjDiag Is Nothing) Then
                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef ResumeQueueItemThread QueueItem(" & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ") Runstate is " & CType(Me.mobjQueueItems.Item(objQueueItem.QueueItemID.ToString()), DraroRa.CQueueItem).QueueItemRunState.ToString)
                            End If

                            ' Reached for every job type that passes the Running/Wait test, after
                            ' the Solo-only Paused update.
                            mobjSession.QueueItemsThread.ResumeQueueItemThread(objQueueItem.QueueItemID)

                            If Not (mobjDiag Is Nothing) Then
                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft ResumeQueueItemThread QueueItem(" & objQueueItem.QueueItemID & ", " & objQueueItem.Nickname & ") Runstate is " & CType(Me.mobjQueueItems.Item(objQueueItem.QueueItemID.ToString()), DraroRa.CQueueItem).QueueItemRunState.ToString)
                            End If

                            ' So at most one selected item is resumed per move: the first in
                            ' selection order that passes the test.
                            Exit For 'Get out as soon as one has been found
                        End If

                    Next

                End If

            End With

        End SyncLock 'Resume other threads...

        ' The view is redrawn only after the lock has been released.
        RefreshView(False)

        GoTo CleanUp

' Reached only through On Error; the normal path jumps past it to CleanUp.
ErrorHandler:

        'J)
        Dim lngErrNum As Integer = Err.Number
        ' Number and description are captured once and passed to both the trace and MyPrintErr.
        Dim strErrDesc As String = Err.Description

        'A)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, teclColor:=FOXEnum.genmTraceLineColor.Red)
        End If

        'B)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        ' Resume Next returns to the statement after the one that failed, so only that statement
        ' is skipped and the method keeps going to its end.
        Resume Next

' Runs on both the normal path and after an error or early exit.
CleanUp:

        'A)
        On Error Resume Next

        'D1) Forms
        If Not (objfrmPleaseWait Is Nothing) Then
            objfrmPleaseWait.Close()
            objfrmPleaseWait = Nothing
        End If

        'C)
        If Cursor.Current <> objCursor Then Cursor.Current = objCursor

        'K)
        If Not (colSelectedQueueItems Is Nothing) Then
            If colSelectedQueueItems.Count > 0 Then
                For Each objQueueItem In colSelectedQueueItems
                Next
                ' The list holds only this method's copies; clearing it leaves the copies already
                ' inserted into mobjQueueItems in place.
                colSelectedQueueItems.Clear()
            End If
            colSelectedQueueItems = Nothing
        End If

        'J)
        If mobjDiag Is Nothing Then
            'do nothing
        Else
            ' The exit trace closes every call, whether it moved items or returned early.
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod())
        End If

    End Sub 'DoCmd_MoveSelectedUp

    ''' <summary>
    ''' Opens a details form for the first selected row's queue item and passes it the session and
    ''' the QueueItem details type.
    ''' </summary>
    Public Sub DoCmd_ShowQueueItemDetails()

        'A)
        Dim objQueueItem As DraroRa.CQueueItem = Nothing
        Dim objfrmDiag_Details As frmDiag_Details_FTMgr = Nothing

        'D)
        Const strMETHOD_NAME As String = "DoCmd_ShowQueueItemDetails"

        On Error GoTo ErrorHandler

        'B)
        objfrmDiag_Details = New frmDiag_Details_FTMgr

        'C)
        With ucGrid1
            ' Only SelectedRows(0) is read; with no selection this raises an error, and Resume
            ' Next carries on with objQueueItem still Nothing, so the form is shown without a
            ' queue item.
            objQueueItem = CType(.GetRowTag(.SelectedRows(0)), DraroRa.CQueueItem)
        End With

        'D)
        'Popuate the Form with the Selected Items Data
        With objfrmDiag_Details
            .Session = Me.mobjSession
            .QueueItem = objQueueItem
            .DetailsType = genmMgrFrmDiagDetailsType.QueueItem
            ' Show with an owner displays the form modelessly and returns at once, so this method
            ' does not wait for the form to close.
            .Show(Me)
        End With

        GoTo CleanUp

ErrorHandler:

        'E)
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        'A)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, teclColor:=FOXEnum.genmTraceLineColor.Red)
        End If

        'B)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

CleanUp:

        'A)
        On Error Resume Next

        ' Only the local reference is dropped; the shown form stays open.
        objfrmDiag_Details = Nothing

    End Sub  'DoCmd_ShowQueueItemDetails

#End Region

#Region " Event Methods "

    ''' <summary>
    ''' Dispatches on run state: a Running item is paused or stopped after a confirmation, a Ready
    ''' item is started, a Paused item is resumed, and any other state is ignored.
    ''' </summary>
    Public Sub HandleQueueItemStatusChange(ByRef objQueueItem As DraroRa.CQueueItem, blnRunningViewMode As Boolean, Optional intRow As Integer = -1)

        '************************************************************************************
        'Desc: Starts, stops, pauses or resumes the Queue Item based upon its run state.
        '
        'A)
        '****************************************************************************
        Const strMETHOD_NAME As String = "HandleQueueItemStatusChange"
        '****************************************************************************

        On Error GoTo ErrorHandler

        'B)
        'Protect against a Queue Item not being found when a user double clicks on a row not associated with a Queue Item (ex. Header Columns).
        If objQueueItem Is Nothing Then GoTo CleanUp

        'Need to Set this value so the DoCmd_ShowQueueItemDetails() function succeeds.
        If blnRunningViewMode Then ucGrid1.SetSelectedRow(intRow, True, True)


        Select Case objQueueItem.QueueItemRunState

            Case genmMgrQueueItemRunState.Running

                'End a Solo Job...
                If objQueueItem.JobType = FOXEnum.genmMgrJobType.Solo Then
                    'Requires user verification...
                    Dim intResponse As Integer = MsgBox("Are you sure you want to interrupt and stop this Solo job?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2, "Warning")
                    ' Only an explicit Yes pauses; DefaultButton2 makes No the default, so
                    ' pressing Enter leaves the Solo job running.
                    If intResponse = vbYes Then
                        Call DoCmd_PauseSelectedQueueItem(objQueueItem, blnRunningViewMode)
                    End If
                Else
                    Dim intResponse As Integer = MsgBox("You can stop the job immediately or after the currently running records are complete. Do you want to stop immediately?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2, "Warning")
                    ' Yes to stopping immediately calls the pause command; any other answer calls
                    ' the stop command, which the prompt describes as stopping after the running
                    ' records complete.
                    If intResponse <> vbYes Then
                        Call DoCmd_StopSelectedQueueItem(objQueueItem, blnRunningViewMode)
                    Else
                        Call DoCmd_PauseSelectedQueueItem(objQueueItem, blnRunningViewMode)
                    End If
                End If

            Case genmMgrQueueItemRunState.Ready
                Call DoCmd_StartSelectedProject(objQueueItem, blnRunningViewMode)

            Case genmMgrQueueItemRunState.Paused
                Call DoCmd_ResumeSelectedQueueItem(objQueueItem, blnRunningViewMode)

            ' Other run states, such as Wait, fall through with no action.
            Case Else

        End Select

        GoTo CleanUp

ErrorHandler:

        'C)
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        'A)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, teclColor:=FOXEnum.genmTraceLineColor.Red)
        End If

        'B)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

CleanUp:

        'A)
        On Error Resume Next

    End Sub  ' HandleQueueItemStatusChange

#End Region

#Region " Property Accessor Methods "

    ''' <summary>
    ''' Returns the tag of the first selected grid row as a CQueueItem. With no selection the error
    ''' is logged and Resume Next reaches the assignment with objQueueItem still Nothing, so Nothing
    ''' is returned.
    ''' </summary>
    Public Function GetSelectedQueueItem() As DraroRa.CQueueItem

        '************************************************************************************
        'Desc: Returns the selected Queue Item.
        '
        'A)
        Const strMETHOD_NAME As String = "GetSelectedQueueItem"

        'B)
        Dim objQueueItem As DraroRa.CQueueItem = Nothing

        'D)
        On Error GoTo ErrorHandler

        With ucGrid1
            objQueueItem = CType(.GetRowTag(.SelectedRows(0)), DraroRa.CQueueItem)
        End With

        GetSelectedQueueItem = objQueueItem

        GoTo CleanUp

ErrorHandler:

        'E)
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        'A)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, teclColor:=FOXEnum.genmTraceLineColor.Red)
        End If

        'B)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

CleanUp:

        'A)
        On Error Resume Next

    End Function 'GetSelectedQueueItem

    ''' <summary>
    ''' Looks up the schedule item in the session by the selected queue item's ScheduleItemID. If
    ''' there is no selection, or the lookup raises an error, the error is logged and the function
    ''' returns Nothing.
    ''' </summary>
    Public Function GetSelectedQueueItemScheduleItem() As DraroRa.CScheduleItem

        '****************************************************************************
        Const strMETHOD_NAME As String = "GetSelectedQueueItemScheduleItem"
        '****************************************************************************

        Dim objQueueItem As DraroRa.CQueueItem = Nothing

        'D)
        On Error GoTo ErrorHandler

        With ucGrid1
            objQueueItem = CType(.GetRowTag(.SelectedRows(0)), DraroRa.CQueueItem)
        End With

        'B)
        GetSelectedQueueItemScheduleItem = mobjSession.ScheduleItems.Schedule(objQueueItem.ScheduleItemID)

        GoTo CleanUp

ErrorHandler:

        'E)
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        'A)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, teclColor:=FOXEnum.genmTraceLineColor.Red)
        End If

        'B)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

CleanUp:

        'A)
        On Error Resume Next

    End Function 'GetSelectedQueueItemScheduleItem

    ''' <summary>
    ''' Same lookup as the schedule accessor, but by TriggerItemID against the session's trigger
    ''' items, with the same Nothing result on failure.
    ''' </summary>
    Public Function GetSelectedQueueItemTriggerItem() As DraroRa.CTriggerItem

        '****************************************************************************
        Const strMETHOD_NAME As String = "GetSelectedQueueItemTriggerItem"
        '****************************************************************************

        Dim objQueueItem As DraroRa.CQueueItem = Nothing

        'D)
        On Error GoTo ErrorHandler

        With ucGrid1
            objQueueItem = CType(.GetRowTag(.SelectedRows(0)), DraroRa.CQueueItem)
        End With

        'B)
        GetSelectedQueueItemTriggerItem = mobjSession.TriggerItems.TriggerItem(objQueueItem.TriggerItemID)

        GoTo CleanUp

ErrorHandler:

        'E)
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        'A)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc, teclColor:=FOXEnum.genmTraceLineColor.Red)
        End If

        'B)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

CleanUp:

        'A)
        On Error Resume Next

    End Function  'GetSelectedQueueItemTriggerItem

#End Region

End Class
