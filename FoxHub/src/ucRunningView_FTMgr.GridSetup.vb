' Builds the queue-item grid of a user control and carries out its row commands. Column headers
' come from session language strings, and each column gets a key so other code can find it by key
' instead of by position. User actions (move up, move down, double-click) pass a guard and then go
' to DoCmd_ methods or are raised as an event. Two background workers drain the shared pause and
' stop ID lists that the UI thread fills. Each worker sends the requests, then refreshes run
' states, and gives up its thread field only under the list's lock. Each method logs errors
' through MyPrintErr and, with tracing on, the diagnostics object, then resumes at the next
' statement.
Imports ValleMex
Imports FOXDiag
Imports FOXEnum
Imports FOXHubAlerts
Imports FOXSession.CGlobals
Imports DraroRa
Imports System.Threading

Partial Public Class ucRunningView_FTMgr
    Inherits System.Windows.Forms.UserControl

#Region "Members"

    'QueueItems

#End Region

#Region "Events"
#End Region

#Region "Properties"

#End Region

#Region "Methods"

#Region "DoEvent Methods"

    ''' <summary>
    ''' Acts only when the loading flag changes, so repeated calls with the same value do nothing. A
    ''' change to True only records the flag. A change to False empties the in-progress list and
    ''' runs FinalizeLoadingQueueItems once. Calling with False while already not loading does not
    ''' finalize.
    ''' </summary>
    Private Sub HandleLoadingQueueItemsChanged(blnLoading As Boolean)
        On Error GoTo ErrorHandler

        If mblnLoadingQueueItems = blnLoading Then
            GoTo ExitSub
        End If

        mblnLoadingQueueItems = blnLoading

        If mblnLoadingQueueItems = False Then
            If mlstQueueItemsLoading.Count > 0 Then mlstQueueItemsLoading.Clear()
            FinalizeLoadingQueueItems()
        End If

ExitSub:
        On Error Resume Next
        Exit Sub

' Resume Next continues with the statement after the one that failed, so a failure while clearing
' the list still reaches FinalizeLoadingQueueItems.
ErrorHandler:
        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Sub


#End Region

#Region "Fill Grid Methods"

#End Region

#Region "Fill Grid Methods"

#End Region

#Region "Handle User Click Events"

    ''' <summary>
    ''' Moves the selected row down through DoCmd_MoveSelectedDown. Nothing happens when the control
    ''' is disabled, the queue items or grid are Nothing, or no row is selected; with tracing on,
    ''' that refusal is logged.
    ''' </summary>
    Private Sub HandleMoveSelectedQueueItemDown()
        On Error GoTo ErrorHandler

        If Me.Enabled = False OrElse mobjQueueItems Is Nothing OrElse ucGrid1 Is Nothing OrElse ucGrid1.SelectedRows.Count < 1 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Not enabled or Nothing to Move ")
            GoTo ExitSub
        End If

        DoCmd_MoveSelectedDown()

        ' The flag is cleared only after the move, and Invalidate then queues a repaint of the
        ' control with the flag off.
        mblnMouseDown = False
        Me.Invalidate()

ExitSub:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Sub

    ''' <summary>
    ''' Same guard and sequence as the move-down handler, calling DoCmd_MoveSelectedUp instead.
    ''' </summary>
    Private Sub HandleMoveSelectedQueueItemUp()
        On Error GoTo ErrorHandler

        If Me.Enabled = False OrElse mobjQueueItems Is Nothing OrElse ucGrid1 Is Nothing OrElse ucGrid1.SelectedRows.Count < 1 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Not enabled or Nothing to Move ")
            GoTo ExitSub
        End If

        DoCmd_MoveSelectedUp()

        mblnMouseDown = False
        Me.Invalidate()

ExitSub:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Sub

    ''' <summary>
    ''' Raises ShowBotViewQueueItem with the QueueItemID of the CQueueItem stored as the row's tag.
    ''' If the tag is Nothing or not a CQueueItem, the cast or the property read fails, the error is
    ''' logged, and no event is raised.
    ''' </summary>
    Private Sub HandleRowDoubleClicked(intRowNumber As Integer)

        On Error GoTo ErrorHandler

        RaiseEvent ShowBotViewQueueItem(DirectCast(ucGrid1.GetRowTag(intRowNumber), CQueueItem).QueueItemID)

ExitSub:
        On Error Resume Next
        Exit Sub

ErrorHandler:

        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Sub

#End Region

#Region "Other Methods"

    ''' <summary>
    ''' Moves a bot back to waiting when it stopped in a state that can resume. Returns True once
    ''' the bot has been examined; a Nothing bot returns False. Only the state on the object
    ''' changes, and objBot itself is not reassigned.
    ''' </summary>
    Private Function ResetBotRunState(ByRef objBot As CBot) As Boolean

        On Error GoTo ErrorHandler

        ResetBotRunState = False

        If objBot Is Nothing Then GoTo ExitFunction

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef resetting the Bot runstate, the ORIGNAL bot runstate is -> " & objBot.BotRunState.ToString)
        End If

        ' Worked cases: PAUSED becomes WAITING. ERROR with detail PAUSED becomes WAITING. ERROR
        ' with detail RECONNECTFAIL stays ERROR. WORKING stays WORKING.
        Select Case objBot.BotRunState
            Case genmBotRunState.MM_BRS_PAUSED
                objBot.BotRunState = genmBotRunState.MM_BRS_WAITING

            Case genmBotRunState.MM_BRS_ERROR
                ' VB Case blocks do not fall through, so the reconnect details with empty bodies
                ' leave the bot in ERROR. Only the PAUSED and business-logic error details move it
                ' to WAITING, and any detail not listed also leaves ERROR.
                Select Case objBot.BotRunState_Detail     'Already set!
                    Case genmBotRunState_Detail.MM_BRSD_RECONNECTING
                    Case genmBotRunState_Detail.MM_BRSD_RECONNECTFAIL
                    Case genmBotRunState_Detail.MM_BRSD_RECONNECT_CONNECT_APP_SOFT
                    Case genmBotRunState_Detail.MM_BRSD_RECONNECT_CONNECT_APP_HARD
                    Case genmBotRunState_Detail.MM_BRSD_RECONNECT_CONNECTSFAIL
                    Case genmBotRunState_Detail.MM_BRSD_PAUSED
                        objBot.BotRunState = genmBotRunState.MM_BRS_WAITING
                    Case genmBotRunState_Detail.MM_BRSD_QUEUEITEM_BUSINESSLOGIC_ERROR
                        objBot.BotRunState = genmBotRunState.MM_BRS_WAITING
                End Select

            Case genmBotRunState.MM_BRS_UNDETERMINED
                objBot.BotRunState = genmBotRunState.MM_BRS_WAITING

            ' The states listed here are left unchanged, as is any state missing from every Case.
            Case genmBotRunState.MM_BRS_COMPLETED,
                 genmBotRunState.MM_BRS_NOTACTIVATED,
                 genmBotRunState.MM_BRS_INITIALIZING,
                 genmBotRunState.MM_BRS_STARTING,
                 genmBotRunState.MM_BRS_WORKING,
                 genmBotRunState.MM_BRS_RETRY_REQUESTED,
                 genmBotRunState.MM_BRS_WAITING,
                 genmBotRunState.MM_BRS_ABORTED,
                 genmBotRunState.MM_BRS_STOPPING,
                 genmBotRunState.MM_BRS_STOPPED
                'Nothing to do here
        End Select

        ' With the trace line written before the change, this one lets a state change be checked
        ' in the log.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft resetting the Bot runstate, the NEW bot runstate is -> " & objBot.BotRunState.ToString)

        ResetBotRunState = True

' On the Nothing path the exit trace still runs, though the enter trace was skipped.
ExitFunction:
        On Error Resume Next
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)

        Exit Function

ErrorHandler:

        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Function

    ''' <summary>
    ''' Rebuilds the grid columns from scratch and refills the rows. It needs the session and its
    ''' language engine, since each header is looked up with mobjSession.Lang; without them the grid
    ''' is left as it is.
    ''' </summary>
    Private Sub ResetGrid()
        Dim intColName As Integer = 0
        Dim intColProgress As Integer = 0
        Dim intColEstimate As Integer = 0
        Dim intColStatusLen As Integer = 0

        On Error GoTo ErrorHandler

        If mobjSession Is Nothing OrElse mobjSession.LanguageEngine Is Nothing Then GoTo ExitSub


        ' Measures the longest current values in the progress, estimate, name and status columns
        ' before Reset removes those columns.
        intColProgress = GetLengthOfLongestColValue(ucGrid1.ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS))
        intColEstimate = GetLengthOfLongestColValue(ucGrid1.ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE))

        intColName = GetLengthOfLongestQueueItemName()

        intColStatusLen = GetLengthOfLongestColValue(ucGrid1.ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS))

        ' Each measured length is raised to at least its preset width. For example, a measured 40
        ' against a preset 90 gives 90, and 120 against 90 gives 120.
        intColProgress = CInt(IIf(intColProgress > mintCOLUMN_WIDTH_PROGRESS, intColProgress, mintCOLUMN_WIDTH_PROGRESS))
        intColEstimate = CInt(IIf(intColEstimate > mintCOLUMN_WIDTH_ESTIMATE, intColEstimate, mintCOLUMN_WIDTH_ESTIMATE))
        intColName = CInt(IIf(intColName > mintCOLUMN_WIDTH_NAME, intColName, mintCOLUMN_WIDTH_NAME))

        intColStatusLen = CInt(IIf(intColStatusLen > mintCOLUMN_WIDTH_STATUSBTN, intColStatusLen, mintCOLUMN_WIDTH_STATUSBTN))

        With ucGrid1
            ' Drawing stays off across Reset, the column adds and the row refill, so the grid is
            ' not painted half-built. It is switched back on only after RefreshView.
            .Redraw = False
            .Reset()

            'Only adds Bot ID if Developer Mode is enabled
            If mblnShowId = True Then
                ' When shown, the ID column comes first and every later column shifts one place,
                ' which is why columns are found by key.
                .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_BOTID"), mintCOLUMN_WIDTH_ID, 10, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_ID)
            End If

            ' In this rebuild the status and progress columns are right aligned.
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_STATUS"), mintCOLUMN_WIDTH_STATUSBTN, mintCOLUMN_WIDTH_STATUSBTN, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_STATUS, CGridCol.menmTextAlignment.Right)
            .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_QUEUEITEM"), mintCOLUMN_WIDTH_NAME, mintCOLUMN_WIDTH_MINIMUM, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_NAME)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE"), mintCOLUMN_WIDTH_TYPE, 60, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_TYPE)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_SOURCE"), mintCOLUMN_WIDTH_SOURCE, 60, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_SOURCE, CGridCol.menmTextAlignment.Centre)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_BOTS"), mintCOLUMN_WIDTH_BOTS, 60, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_BOTS)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_ISSUES"), mintCOLUMN_WIDTH_ISSUES, 60, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_ISSUES, CGridCol.menmTextAlignment.Centre)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_PROGRESS"), mintCOLUMN_WIDTH_PROGRESS, mintCOLUMN_WIDTH_MINIMUM, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_PROGRESS, CGridCol.menmTextAlignment.Right)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_ESTIMATE"), mintCOLUMN_WIDTH_ESTIMATE, mintCOLUMN_WIDTH_MINIMUM, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_ESTIMATE)

        End With

        ' Refills the rows against the new column set while drawing is still off.
        RefreshView(True)
        ucGrid1.Redraw = True

ExitSub:
        On Error Resume Next
        Exit Sub

ErrorHandler:

        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Sub

    ''' <summary>
    ''' Adds the column set without clearing the grid first, so it belongs on an empty grid; calling
    ''' it again appends a second set. It adds no ID column, does no session check, and centres the
    ''' status and progress columns.
    ''' </summary>
    Private Sub SetupGrid()

        On Error GoTo ErrorHandler

        With ucGrid1

            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_STATUS"), mintCOLUMN_WIDTH_STATUSBTN, mintCOLUMN_WIDTH_STATUSBTN, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_STATUS, CGridCol.menmTextAlignment.Centre)
            .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_QUEUEITEM"), mintCOLUMN_WIDTH_NAME, mintCOLUMN_WIDTH_MINIMUM, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_NAME)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE"), mintCOLUMN_WIDTH_TYPE, 60, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_TYPE)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_SOURCE"), mintCOLUMN_WIDTH_SOURCE, 60, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_SOURCE, CGridCol.menmTextAlignment.Centre)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_BOTS"), mintCOLUMN_WIDTH_BOTS, 60, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_BOTS)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_ISSUES"), mintCOLUMN_WIDTH_ISSUES, 60, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_ISSUES, CGridCol.menmTextAlignment.Centre)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_PROGRESS"), mintCOLUMN_WIDTH_PROGRESS, mintCOLUMN_WIDTH_MINIMUM, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_PROGRESS, CGridCol.menmTextAlignment.Centre)
            .AddColumn(mobjSession.Lang("UC_RUNNINGVIEW_GRID_ESTIMATE"), mintCOLUMN_WIDTH_ESTIMATE, mintCOLUMN_WIDTH_MINIMUM, False, False, False, 0, mstrCOLUMN_KEY_RUNVIEW_ESTIMATE)

        End With

ExitSub:
        On Error Resume Next
        Exit Sub

ErrorHandler:

        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Sub

    ''' <summary>
    ''' Passes a column definition straight to ucGrid1.AddColumn, so code outside the control can
    ''' add columns with the same options. Errors here are printed but not traced.
    ''' </summary>
    Public Sub AddColumn(strText As String, Optional intWidth As Integer = 0, Optional intMinWidth As Integer = 0, Optional blnResizeable As Boolean = True, Optional blnSortable As Boolean = False, Optional blnSelectable As Boolean = False, Optional intIconCount As Integer = 0, Optional objTag As Object = Nothing, Optional venmTextAlignment As CGridCol.menmTextAlignment = Nothing)

        On Error GoTo ErrorHandler

        With ucGrid1
            .AddColumn(strText, intWidth, intMinWidth, blnResizeable, blnSortable, blnSelectable, intIconCount, objTag, venmTextAlignment)
        End With

ExitSub:
        On Error Resume Next
        Exit Sub

ErrorHandler:

        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Sub

#End Region

#Region "Threaded Methods"

    ''' <summary>
    ''' Runs on its own thread. It sends a pause request for each ID in mlstQueueItemToPause, then
    ''' refreshes the run state of each item sent. The UI thread may keep adding IDs while it runs,
    ''' and those are picked up in further passes. Example: three IDs are sent and refreshed as
    ''' GetRange(0, 3), and two more arrive meanwhile. The lock check sees 3 &lt; 5, so the next
    ''' pass sends indices 3 and 4, refreshes GetRange(3, 2), and then clears the list.
    ''' </summary>
    Private Sub ThreadWorker_PauseQueueItems()

        ' This thread ID is passed to each trace line so lines from this worker can be told apart.
        Dim lngThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim intQueueItemId As Integer = 0
        Dim intIndex As Integer = 0
        Dim intUpdated As Integer = 0
        ' The list itself is the lock object. The final check locks the field, which is the same
        ' object as long as the field keeps this list.
        Dim objLock As Object = mlstQueueItemToPause

        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)

        ' A missing or empty list ends the worker at once. The exit block then empties the list
        ' only if this thread is still the one recorded as the pause worker.
        If mlstQueueItemToPause Is Nothing OrElse mlstQueueItemToPause.Count = 0 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Either mlstQueueItemToPause is NOTHING or the count -> 0 Exit!", , , True, genmTraceLineColor.MM_TRACELINECOLOR_ERROR)
            GoTo ExitSub
        End If

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Pausing " & mlstQueueItemToPause.Count.ToString & " QueueItems", , , , , , , lngThreadID)

        'Write SyncLock blocks.
        'These guarantee that only one thread can lock the object at a time.
        'Any other threads will block, until the lock is released.
        ' The list is read by index, as DoCmd_PauseSelectedQueueItem adds the IDs of later clicks
        ' while this worker is alive; they are sent in a further pass. The worker gives up its
        ' place only under the list's lock, with every ID sent.
        Do
            ' intIndex counts IDs already sent across all passes, so no list position is sent
            ' twice.
            Do While intIndex < mlstQueueItemToPause.Count
                ' Each ID is read under the list's lock, which the UI thread adds under. The request
                ' is sent with the lock let go, as the run-state events it raises wait for the UI thread.
                SyncLock objLock
                    intQueueItemId = mlstQueueItemToPause(intIndex)
                End SyncLock
                intIndex += 1
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "(" & intIndex.ToString() & ") Pause QueueItem -> [" & intQueueItemId.ToString & "]", , , , , , , lngThreadID)
                mobjSession.QueueItemsThread.PauseQueueItem(intQueueItemId)
            Loop

            'We need to Set the correct runstate
            mblnStoppingQueueItem = False
            ' Run states are updated only after every pause request of the pass has been sent,
            ' in a second pass over the same IDs, copied from places already read, which adds
            ' leave as they are.
            For Each intQueueItemId In mlstQueueItemToPause.GetRange(intUpdated, intIndex - intUpdated)
                ' The ID is looked up as text. An item no longer in QueueItems gives Nothing and
                ' is skipped.
                mobjSession.QueueItems.QueueItem(intQueueItemId.ToString)?.UpDateQueueItemRunstate()
            Next intQueueItemId
            ' Marks where the next pass's refresh range starts.
            intUpdated = intIndex

            SyncLock mlstQueueItemToPause
                ' The count check, the clear and the dropping of the thread field all happen under
                ' the lock the UI thread adds under, so no ID can be added between the check and
                ' the clear.
                If intIndex >= mlstQueueItemToPause.Count Then
                    mlstQueueItemToPause.Clear()
                    mobjPauseQueueItemsThread = Nothing
                    Exit Do
                End If
            End SyncLock
        Loop

        ' The count logged is the total sent over all passes.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Pausing  " & intIndex.ToString & "objQueueItems", , , , , , , lngThreadID)

ExitSub:
        On Error Resume Next
        ' Only drops the local reference; the list itself is untouched here.
        If objLock IsNot Nothing Then objLock = Nothing
        ' Clearing happens on the empty-list path too. A worker that gave up its place above
        ' leaves the list to the next one.
        If mlstQueueItemToPause IsNot Nothing AndAlso mobjPauseQueueItemsThread Is Thread.CurrentThread Then mlstQueueItemToPause.Clear()
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)

        Exit Sub

' Because of Resume Next, a failed pause request is logged and the loop goes on with the next ID.
ErrorHandler:
        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next

    End Sub

    ''' <summary>
    ''' Same pattern as the pause worker for mlstQueueItemToStop. It sends StopQueueItem requests
    ''' and sets mobjStopQueueItemsThread to Nothing once nothing new remains.
    ''' </summary>
    Private Sub ThreadWorker_StopQueueItems()

        Dim lngThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim intQueueItemId As Integer = 0
        Dim intIndex As Integer = 0
        Dim intUpdated As Integer = 0
        ' The list doubles as the lock, as in the pause worker.
        Dim objLock As Object = mlstQueueItemToStop

        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)

        If mlstQueueItemToStop Is Nothing OrElse mlstQueueItemToStop.Count = 0 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Either mlstQueueItemToStop is NOTHING or the count -> 0 Exit!", , , True, genmTraceLineColor.MM_TRACELINECOLOR_ERROR)
            GoTo ExitSub
        End If

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Stopping " & mlstQueueItemToStop.Count.ToString & " QueueItems", , , , , , , lngThreadID)

        'Write SyncLock blocks.
        'These guarantee that only one thread can lock the object at a time.
        'Any other threads will block, until the lock is released.
        ' Read by index and given up under the list's lock, as in the pause worker.
        Do
            ' intIndex carries over between passes, so each list position is stopped once.
            Do While intIndex < mlstQueueItemToStop.Count
                ' Each ID is read under the list's lock, which the UI thread adds under. The request
                ' is sent with the lock let go, as the run-state events it raises wait for the UI thread.
                SyncLock objLock
                    intQueueItemId = mlstQueueItemToStop(intIndex)
                End SyncLock
                intIndex += 1
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "(" & intIndex.ToString & ") Stop QueueItem -> [" & intQueueItemId.ToString & "]", , , , , , , lngThreadID)
                mobjSession.QueueItemsThread.StopQueueItem(intQueueItemId)
            Loop

            'We need to Set the correct runstate
            mblnStoppingQueueItem = False
            ' Run states are updated only after every stop request of the pass has been sent. An
            ' ID that is not found in QueueItems is skipped.
            For Each intQueueItemId In mlstQueueItemToStop.GetRange(intUpdated, intIndex - intUpdated)
                ' The refresh range covers exactly the IDs sent in this pass, looked up by their
                ' text form.
                mobjSession.QueueItems.QueueItem(intQueueItemId.ToString)?.UpDateQueueItemRunstate()
            Next intQueueItemId
            intUpdated = intIndex

            ' Clears and exits only when nothing was added after the last ID read; otherwise
            ' another pass runs.
            SyncLock mlstQueueItemToStop
                If intIndex >= mlstQueueItemToStop.Count Then
                    mlstQueueItemToStop.Clear()
                    mobjStopQueueItemsThread = Nothing
                    Exit Do
                End If
            End SyncLock
        Loop

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Stopping  " & intIndex.ToString & "objQueueItems", , , , , , , lngThreadID)

ExitSub:
        On Error Resume Next
        If objLock IsNot Nothing Then objLock = Nothing
        ' Emptied as in the pause worker.
        If mlstQueueItemToStop IsNot Nothing AndAlso mobjStopQueueItemsThread Is Thread.CurrentThread Then mlstQueueItemToStop.Clear()
        ' Written on every exit path, including the empty-list one.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)

        Exit Sub

ErrorHandler:

        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        ' A failing stop request is logged, and the worker moves on to the next ID.
        Resume Next

    End Sub

#End Region

#End Region

End Class
