' Switches the grid ucGrid1 between the bots, jobs and schedule-item views and draws the control's
' own header and background. Leaving a view stores its grid contents in mdGridContents, keyed by
' view. Entering a view restores that cache, or rebuilds the columns and reloads the rows when
' there is no cache, the cached row count no longer matches the session, or a refresh is forced.
' Column widths are taken from the previous column layout or measured from session names by the
' GetLengthOfLongest helpers, and the sort column is moved when columns are added or removed.
' SwitchView sets mvenmCurrentView and mblnShowAddButton, and OnPaint reads both to draw the
' header title and the "+" button.
Imports FOXDiag
Imports FOXEnum
Imports DraroRa

Partial Public Class ucItemsView_FTMgr
    Inherits System.Windows.Forms.UserControl

#Region " Public Methods "

    ''' <summary>
    ''' Use SwitchView(...) to update what is display in ucGrid1
    ''' </summary>
    Public Sub SwitchView(ByVal venmView As genmViewCenterViewFTMgr, ByVal Optional blnForceRefresh As Boolean = False)

        ' blnReloadData is set only in the cache branch below; blnEnableGrid decides at the end
        ' whether the grid is shown and enabled.
        Dim blnReloadData As Boolean = False
        Dim blnEnableGrid As Boolean = True

        ' Every error goes to ErrorHandler, which logs it and resumes at the next statement, so a
        ' failing step does not stop the rest of the switch.
        On Error GoTo ErrorHandler

        ' The flag stays raised for the whole call and is cleared at Exit_SwitchView, which the
        ' early return below also reaches.
        mblnInSwitchView = True

        ' Reselecting the current view does nothing unless blnForceRefresh is set, so rows are not
        ' reloaded on repeated clicks.
        If mvenmCurrentView = venmView AndAlso Not blnForceRefresh Then GoTo Exit_SwitchView

        If blnEnableGrid Then
            ' A value of -1 means no view has been shown yet, so there are no outgoing contents to
            ' store.
            If mvenmCurrentView <> -1 Then
                ' Saves the outgoing view's rows, columns and sort state under its own key so that
                ' switching back can restore them without a reload.
                mdGridContents(mvenmCurrentView) = ucGrid1.GridContents
            End If
        End If

        ' The new view is recorded before any rebuilding, because the branches below and OnPaint
        ' read mvenmCurrentView.
        mvenmCurrentView = venmView

        ' For the None view the grid is emptied and the whole cache is dropped; the visibility,
        ' add-button, resize and ViewChanged steps all sit in the Else branch and do not run here.
        If venmView = genmViewCenterViewFTMgr.genmViewCenterViewFTMgr_None Then
            'if no computers are selected (in the computerview control)
            'then we need to clear the GRID
            blnEnableGrid = False
            ucGrid1.Reset()
            mdGridContents.Clear()
        Else

            ' A cached view is restored first and then checked against the session; for example,
            ' 12 cached job rows against 13 session jobs forces a reload.
            If mdGridContents.ContainsKey(venmView) Then
                ucGrid1.Reset()
                ucGrid1.GridContents = mdGridContents(venmView)

                ' The count check covers only schedule items and jobs; a cached bots view is
                ' reused as is unless blnForceRefresh is set.
                If mvenmCurrentView = genmViewCenterViewFTMgr.GRID_SCHEDULE_ITEMS Then
                    If mobjSession.ScheduleItems.Count <> ucGrid1.GridContents.lstRows.Count Then
                        blnReloadData = True
                    End If
                ElseIf mvenmCurrentView = genmViewCenterViewFTMgr.GRID_JOBS Then
                    If mobjSession.Jobs.Count <> ucGrid1.GridContents.lstRows.Count Then
                        blnReloadData = True
                    End If
                Else
                    blnReloadData = False
                End If
            Else
                ' No cache for this view yet, so it must be built from scratch.
                blnReloadData = True
            End If

            Dim blnAllowSorting As Boolean = True

            ' Rebuilding resets the grid and adds every column again in a fixed order, then loads
            ' the rows; the sort index remap at the end of each case depends on that column order.
            If blnReloadData OrElse blnForceRefresh Then
                Select Case venmView

                    Case genmViewCenterViewFTMgr.GRID_BOTS

                        With ucGrid1
                            ' Painting is switched off while the columns are rebuilt and turned
                            ' back on once all columns exist.
                            .Redraw = False

                            ' Defaults used when there is no previous column layout to copy widths
                            ' from.
                            Dim intBotIdColumnWidth As Integer = mintCOLUMN_WIDTH_ID

                            Dim intQueueItemColumnWidth As Integer = 100

                            Dim intBotColumnWidth As Integer = mintCOLUMN_WIDTH_BOT

                            ' Sort column and column count are read before .Reset() so the sort
                            ' can be moved to the matching column afterwards.
                            Dim intCurrentSortColumn As Integer = ucGrid1.GridContents.intSortColumn
                            Dim intCurrentColumnCount As Integer = ucGrid1.ColumnCount

                            With ucGrid1.GridContents
                                ' Widths come from the old layout where it has a matching column;
                                ' the column count and the header of column 0 show which columns
                                ' were present.
                                If (.lstCols IsNot Nothing AndAlso .lstCols.Count > 0) Then

                                    If mblnShowQueueItem AndAlso mblnShowId Then
                                        ' With 5 old columns, the text of column 0 shows whether
                                        ' the first column was ID or the queue item.
                                        If .lstCols.Count = 5 Then
                                            'DEFAULT SETTING (where QUEUEITEM DOES NOT COME IMMEDDIATELY AFTER BOT), BY DEAFAULT CAN CHANGE
                                            If .lstCols(0).Text = "ID" Then
                                                intBotIdColumnWidth = .lstCols(0).Width
                                                ' The queue item width is the larger of the measured
                                                ' longest nickname and mintCOLUMN_WIDTH_ID, and a
                                                ' measure of 0 also uses that default; for example,
                                                ' 85 against a default of 60 gives 85, and 40 gives
                                                ' 60.
                                                Dim intQueueItemNameColumnWidth As Integer = GetLengthOfLongestQueueItemName()
                                                If intQueueItemNameColumnWidth = 0 Then
                                                    intQueueItemColumnWidth = mintCOLUMN_WIDTH_ID
                                                ElseIf mintCOLUMN_WIDTH_ID > intQueueItemNameColumnWidth Then
                                                    intQueueItemColumnWidth = mintCOLUMN_WIDTH_ID
                                                Else
                                                    intQueueItemColumnWidth = intQueueItemNameColumnWidth
                                                End If

                                                intBotColumnWidth = .lstCols(1).Width
                                            ' When the queue item column came first, it keeps its
                                            ' old width and the ID column takes the default.
                                            ElseIf .lstCols(0).Text = mstrCOLUMN_HEADER_QUEUEITEM Then
                                                intBotIdColumnWidth = mintCOLUMN_WIDTH_ID

                                                intQueueItemColumnWidth = .lstCols(0).Width

                                                intBotColumnWidth = .lstCols(1).Width
                                            End If
                                        ' With 4 old columns, only the bot width is copied, from
                                        ' column 0.
                                        ElseIf .lstCols.Count = 4 Then

                                            intBotColumnWidth = .lstCols(0).Width

                                        ' With 6 old columns, ID, queue item and bot are read from
                                        ' positions 0, 1 and 2.
                                        ElseIf .lstCols.Count = 6 Then
                                            intBotIdColumnWidth = .lstCols(0).Width

                                            intQueueItemColumnWidth = .lstCols(1).Width

                                            intBotColumnWidth = .lstCols(2).Width
                                        End If

                                    ElseIf mblnShowQueueItem AndAlso Not mblnShowId Then
                                        ' Same layout detection as above, but only the queue item
                                        ' and bot widths are taken because the ID column will not
                                        ' be added.
                                        If .lstCols.Count = 5 Then
                                            'DEFAULT SETTING (where QUEUEITEM DOES NOT COME IMMEDDIATELY AFTER BOT), BY DEAFAULT CAN CHANGE
                                            If .lstCols(0).Text = "ID" Then
                                                Dim intQueueItemNameColumnWidth As Integer = GetLengthOfLongestQueueItemName()

                                                If intQueueItemNameColumnWidth = 0 Then
                                                    intQueueItemColumnWidth = mintCOLUMN_WIDTH_ID
                                                ElseIf mintCOLUMN_WIDTH_ID > intQueueItemNameColumnWidth Then
                                                    intQueueItemColumnWidth = mintCOLUMN_WIDTH_ID
                                                Else
                                                    intQueueItemColumnWidth = intQueueItemNameColumnWidth
                                                End If

                                                intBotColumnWidth = .lstCols(1).Width
                                            ElseIf .lstCols(0).Text = mstrCOLUMN_HEADER_QUEUEITEM Then
                                                intQueueItemColumnWidth = .lstCols(0).Width

                                                intBotColumnWidth = .lstCols(1).Width
                                            End If
                                        ElseIf .lstCols.Count = 4 Then
                                            ' The 4-column layout had no queue item width to copy,
                                            ' so the queue item width is measured from session
                                            ' nicknames.
                                            Dim intQueueItemNameColumnWidth As Integer = GetLengthOfLongestQueueItemName()

                                            If intQueueItemNameColumnWidth = 0 Then
                                                intQueueItemColumnWidth = mintCOLUMN_WIDTH_ID
                                            ElseIf mintCOLUMN_WIDTH_ID > intQueueItemNameColumnWidth Then
                                                intQueueItemColumnWidth = mintCOLUMN_WIDTH_ID
                                            Else
                                                intQueueItemColumnWidth = intQueueItemNameColumnWidth
                                            End If

                                            intBotColumnWidth = .lstCols(0).Width
                                        ElseIf .lstCols.Count = 6 Then
                                            intQueueItemColumnWidth = .lstCols(1).Width

                                            intBotColumnWidth = .lstCols(2).Width
                                        End If

                                    ElseIf Not mblnShowQueueItem AndAlso mblnShowId Then
                                        ' Only the ID and bot widths matter here; the ID falls
                                        ' back to mintCOLUMN_WIDTH_ID when the old layout did not
                                        ' start with an ID column.
                                        If .lstCols.Count = 5 Then
                                            'DEFAULT SETTING (where QUEUEITEM DOES NOT COME IMMEDDIATELY AFTER BOT), BY DEAFAULT CAN CHANGE
                                            If .lstCols(0).Text = "ID" Then
                                                intBotIdColumnWidth = .lstCols(0).Width

                                                intBotColumnWidth = .lstCols(1).Width
                                            ElseIf .lstCols(0).Text = mstrCOLUMN_HEADER_QUEUEITEM Then
                                                intBotIdColumnWidth = mintCOLUMN_WIDTH_ID

                                                intBotColumnWidth = .lstCols(1).Width
                                            End If
                                        ElseIf .lstCols.Count = 4 Then
                                            intBotIdColumnWidth = mintCOLUMN_WIDTH_ID

                                            intBotColumnWidth = .lstCols(0).Width
                                        ElseIf .lstCols.Count = 6 Then
                                            intBotIdColumnWidth = .lstCols(0).Width

                                            intBotColumnWidth = .lstCols(2).Width
                                        End If

                                    ElseIf Not mblnShowQueueItem AndAlso Not mblnShowId Then
                                        If .lstCols.Count = 5 Then
                                            intBotColumnWidth = .lstCols(1).Width
                                        ElseIf .lstCols.Count = 4 Then
                                            ' With neither optional column shown, the 4-column
                                            ' layout is the only case where the bot width is
                                            ' measured from bot names rather than copied.
                                            intBotColumnWidth = GetLengthOfLongestBotName()
                                        ElseIf .lstCols.Count = 6 Then
                                            intBotColumnWidth = .lstCols(2).Width
                                        End If
                                    End If

                                    ' Configure width of columns
                                End If
                            End With

                            ' Reset discards the old columns, so every width the new layout needs
                            ' must already be held in the locals above.
                            .Reset()

                            ' The optional columns come first, so toggling ID or queue item moves
                            ' every later column by one position.
                            If mblnShowId Then
                                .AddColumn("ID", intBotIdColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_BOTID)
                            End If

                            If mblnShowQueueItem Then
                                .AddColumn(Me.mstrCOLUMN_HEADER_QUEUEITEM, intQueueItemColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_QUEUEITEM)
                            End If

                            .AddColumn(Me.mstrCOLUMN_HEADER_BOT, intBotColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_BOT)

                            ' The status width is at least 100; IIf evaluates all of its
                            ' arguments, so GetLengthOfLongestStatus runs twice, or three times
                            ' when the result is above 100.
                            Dim intBotStatusColumnWidth As Integer = IIf(GetLengthOfLongestStatus() > 100, GetLengthOfLongestStatus(), 100)
                            .AddColumn(Me.mstrCOLUMN_HEADER_STATUS, intBotStatusColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_STATUS)

                            Dim intBotDetailColumnWidth As Integer = IIf(GetLengthOfLongestDetail(False) > 100, GetLengthOfLongestDetail(False), 100)
                            ' The details column is added with sorting turned off, unlike all the
                            ' others.
                            .AddColumn(Me.mstrCOLUMN_HEADER_DETAILS, intBotDetailColumnWidth, 10, True, False, False, 0, Me.mstrCOLUMN_KEY_DETAILS)


                            .Redraw = True
                            .MultiSelect = True
                            .AllowNaturalSort = False

                            ' The sort direction is taken from the grid contents; the remap below
                            ' may override it.
                            .SortOrder = .GridContents.venmSortOrder

                            ' A column count of 0 is False, so a grid that had no columns before
                            ' skips the sort remap.
                            If intCurrentColumnCount Then
                                ' After losing a column, the sort moves one position left; for
                                ' example, a sort on column 3 of 5 becomes column 2 of 4. A sort
                                ' on column 0 falls back to column 0 ascending.
                                If .ColumnCount < intCurrentColumnCount Then
                                    If intCurrentSortColumn > 0 Then
                                        .SortedColumnIndex = intCurrentSortColumn - 1
                                    Else
                                        .SortedColumnIndex = 0
                                        .SortOrder = genmSortOrder.Ascending
                                    End If
                                    .RefreshRowSort()
                                ' After gaining a column, the sort moves one position right while
                                ' it stays in range; for example, an old sort on column 2 with 5
                                ' new columns becomes 3, but an old sort on column 4 stays where
                                ' it is.
                                ElseIf .ColumnCount > intCurrentColumnCount Then
                                    If intCurrentSortColumn >= 0 AndAlso intCurrentSortColumn < .ColumnCount - 1 Then
                                        .SortedColumnIndex = intCurrentSortColumn + 1
                                        .RefreshRowSort()
                                    End If
                                End If
                            End If

                        End With
                        ' Rows are loaded only after the columns exist, so each row can fill cells
                        ' by column key.
                        RefreshBotDisplay(False, False, 0, False, 0, False)
                    Case genmViewCenterViewFTMgr.GRID_JOBS
                        With ucGrid1
                            .Redraw = False

                            ' Proportional defaults, for example 100 and 250 pixels on a
                            ' 500-pixel-wide control, used when there is no previous layout.
                            Dim intJobIdColumnWidth As Integer = CInt(Me.Width * 0.2)
                            Dim intJobColumnWidth As Integer = CInt(Me.Width * 0.5)

                            Dim intCurrentSortColumn As Integer = ucGrid1.GridContents.intSortColumn
                            Dim intCurrentColumnCount As Integer = ucGrid1.ColumnCount

                            With ucGrid1.GridContents
                                If (.lstCols IsNot Nothing AndAlso .lstCols.Count > 0) Then

                                    ' Four old columns mean the ID column was present at index 0
                                    ' and the job name was at index 1; otherwise the job name was
                                    ' at index 0. In both cases the job width is the larger of the
                                    ' old width and the measured longest job name.
                                    If .lstCols.Count = 4 Then
                                        intJobIdColumnWidth = .lstCols(0).Width
                                        intJobColumnWidth = IIf(GetLengthOfLongestJobName() > .lstCols(1).Width, GetLengthOfLongestJobName(), .lstCols(1).Width)
                                    Else
                                        intJobColumnWidth = IIf(GetLengthOfLongestJobName() > .lstCols(0).Width, GetLengthOfLongestJobName(), .lstCols(0).Width)
                                    End If

                                    ' Configure width of columns
                                End If

                            End With

                            .Reset()

                            If mblnShowId Then
                                .AddColumn("ID", intJobIdColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_JOBID)
                            End If

                            .AddColumn(mstrCOLUMN_HEADER_JOB, intJobColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_JOB)
                            ' The job type column always has a fixed width of 100.
                            .AddColumn(mstrCOLUMN_HEADER_JOBTYPE, 100, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_JOBTYPE)


                            .Redraw = True
                            .MultiSelect = True
                            .AllowNaturalSort = False

                            .SortOrder = .GridContents.venmSortOrder

                            If intCurrentColumnCount Then
                                If .ColumnCount < intCurrentColumnCount Then
                                    If intCurrentSortColumn > 0 Then
                                        .SortedColumnIndex = intCurrentSortColumn - 1
                                    Else
                                        .SortedColumnIndex = 0
                                        .SortOrder = genmSortOrder.Ascending
                                    End If
                                    .RefreshRowSort()
                                ElseIf .ColumnCount > intCurrentColumnCount Then
                                    ' Here the right shift is limited to old sort indexes 0 and 1.
                                    If intCurrentSortColumn >= 0 AndAlso intCurrentSortColumn < 2 Then
                                        .SortedColumnIndex = intCurrentSortColumn + 1
                                        .RefreshRowSort()
                                    End If
                                End If
                            End If
                        End With
                        ' Rows are filled in after the job columns are in place.
                        LoadJobs(False, False, 0, False, 0, False)

                    Case genmViewCenterViewFTMgr.GRID_SCHEDULE_ITEMS

                        With ucGrid1
                            .Redraw = False
                            ' Only the ID width is carried over, and only from a 4-column old
                            ' layout; every other schedule column uses the fixed width of 100 or
                            ' the measured name width.
                            Dim intScheduleItemsIdColumnWidth As Integer = mintCOLUMN_WIDTH_SCHEDULEITEM_ID
                            Dim intScheduleItemsScheduleTypeColumnWidth As Integer = 100

                            Dim intCurrentSortColumn As Integer = ucGrid1.GridContents.intSortColumn
                            Dim intCurrentColumnCount As Integer = ucGrid1.ColumnCount

                            With ucGrid1.GridContents
                                If (.lstCols IsNot Nothing AndAlso .lstCols.Count > 0) Then
                                    If .lstCols.Count = 4 Then
                                        intScheduleItemsIdColumnWidth = .lstCols(0).Width
                                    End If
                                End If
                            End With

                            .Reset()

                            If mblnShowId Then
                                ' Header texts come from mobjSession.Lang by key, while the last
                                ' argument is the column key used to match cells.
                                .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_ID"), intScheduleItemsIdColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_ID)
                            End If
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_SCHEDULETYPE"), intScheduleItemsScheduleTypeColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_SCHEDULETYPE)
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_SCHEDULEITEMTYPE"), intScheduleItemsScheduleTypeColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_SCHEDULEITEMTYPE)
                            ' The name column is the only schedule column sized from the data; an
                            ' empty measure falls back to the shared width.
                            Dim intScheduleItemNameColumnWidth As Integer = Me.GetLengthOfLongestScheduleItemName()
                            If intScheduleItemNameColumnWidth = 0 Then intScheduleItemNameColumnWidth = intScheduleItemsScheduleTypeColumnWidth
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_NAME"), intScheduleItemNameColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_NAME)
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_RECURRENCE"), intScheduleItemsScheduleTypeColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_RECURRENCE)
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_START_DATE"), intScheduleItemsScheduleTypeColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_START_DATE)
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_START_TIME"), intScheduleItemsScheduleTypeColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_START_TIME)
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_LASTOCCUR_DATE"), intScheduleItemsScheduleTypeColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_LASTOCCUR_DATE)
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_LASTOCCUR_TIME"), intScheduleItemsScheduleTypeColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_LASTOCCUR_TIME)
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_END_DATE"), intScheduleItemsScheduleTypeColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_END_DATE)
                            .AddColumn(Me.mobjSession.Lang("CONTROL_ITEMSVIEW_SCHEDULEITEM_END_TIME"), intScheduleItemsScheduleTypeColumnWidth, 10, True, blnAllowSorting, False, 0, Me.mstrCOLUMN_KEY_SCHEDULEITEM_END_TIME)

                            .Redraw = True
                            .MultiSelect = True
                            .AllowNaturalSort = False

                            .SortOrder = .GridContents.venmSortOrder

                            If intCurrentColumnCount Then
                                If .ColumnCount < intCurrentColumnCount Then
                                    If intCurrentSortColumn > 0 Then
                                        .SortedColumnIndex = intCurrentSortColumn - 1
                                    Else
                                        .SortedColumnIndex = 0
                                        .SortOrder = genmSortOrder.Ascending
                                    End If
                                    .RefreshRowSort()
                                ElseIf .ColumnCount > intCurrentColumnCount Then
                                    ' The bound keeps index + 1 inside the new column count, so a
                                    ' sort on any column is shifted when a column is added.
                                    If intCurrentSortColumn >= 0 AndAlso intCurrentSortColumn < .ColumnCount - 1 Then
                                        .SortedColumnIndex = intCurrentSortColumn + 1
                                        .RefreshRowSort()
                                    End If
                                End If
                            End If
                        End With
                        ' Schedule item rows are loaded after all eleven possible columns are
                        ' added.
                        LoadScheduleItems(False, False, 0, False, 0, False)
                End Select
            End If

            With ucGrid1
                ' This runs for cached and rebuilt views alike; the grid's enabled state follows
                ' the control's own Enabled.
                If blnEnableGrid Then
                    .Enabled = Me.Enabled
                    .Visible = True
                Else
                    .Visible = False
                    .Enabled = False
                End If
                ' The sort is reapplied even when the grid was only restored from the cache.
                .RefreshRowSort()
            End With

            ' Only the bots and jobs views get an add button; OnPaint reads this flag to draw the
            ' "+" and set its hotspot.
            Select Case mvenmCurrentView
                Case genmViewCenterViewFTMgr.GRID_BOTS, genmViewCenterViewFTMgr.GRID_JOBS
                    mblnShowAddButton = True

                Case Else
                    mblnShowAddButton = False
            End Select

            ' The resize handler is called directly so that the layout matches the new view; it
            ' gets no sender or event arguments.
            ucItemsView_Resize(Nothing, Nothing)
            Me.UpdateEditDeleteIcons()

            ' Repainting updates the header title and the add button for the new view.
            Me.Invalidate()

            ' Listeners are told about the new view only after the grid is fully rebuilt or
            ' restored.
            RaiseEvent ViewChanged(mvenmCurrentView)
        End If

Exit_SwitchView:
        ' Errors are ignored from here on, so clearing the flag cannot go back into ErrorHandler.
        On Error Resume Next
        mblnInSwitchView = False
        Exit Sub

ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        ' Execution continues after the failing statement, so the remaining steps and the flag
        ' reset still run.
        Resume Next

    End Sub

    Public Sub UpdateView(ByVal venmView As genmViewCenterViewFTMgr)

        'needed so can update what and quickly like Bot status change etc. on queueitem completion

        On Error GoTo ErrorHandler

        ' SwitchView overwrites mvenmCurrentView, so the view to return to must be read before the
        ' first call.
        Dim venmPreviousView As genmViewCenterViewFTMgr = mvenmCurrentView

        ' Switching away and back forces the target view to be rebuilt or reloaded from session
        ' data, then restores the previous view from its cache. If venmView is already the current
        ' view, the forced first call refreshes it and the second call returns at once.
        SwitchView(venmView, True)
        SwitchView(venmPreviousView, False)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        ' Same logging pattern as SwitchView: errors are printed and the next statement runs.
        Resume Next

    End Sub

    Public Sub RefreshBotViewAfterQueueItemComplete(ByVal lstBots As List(Of Integer))

        On Error GoTo ErrorHandler

        ' The bots in lstBots are refreshed one by one only when RefreshBotView returns False.
        If Not RefreshBotView(genmBotRunState.LOCKED) Then

            ' Trace output is written only when a diagnostics object exists and tracing is on.
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "There ARE QueueImtes that own Bots")
            End If

            ' Each id is refreshed in list order; an empty list does nothing, and a repeated id is
            ' refreshed again.
            For Each intBotID As Integer In lstBots
                Event_RefreshBotDisplay(intBotID)

                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Call Event_RefreshBotDisplay(intBotID) for -> Bot(" & intBotID.ToString & ")")
                End If

            Next
        End If

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDescription As String = Err.Description
        ' Unlike SwitchView, this handler also writes the error to the diagnostics trace before
        ' printing it.
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        Resume Next

    End Sub

#End Region

#Region " Protected Methods "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        On Error GoTo ErrorHandler

        ' The brush is a GDI object, so it is disposed and not only released; OnPaint uses the
        ' same brush and needs it to exist.
        If Not mobjBrush Is Nothing Then
            mobjBrush.Dispose()
            mobjBrush = Nothing
        End If

        ' The references are cleared so this control no longer holds the session, configuration or
        ' theme objects.
        Me.mobjServiceClient = Nothing

        Me.mobjSession = Nothing
        Me.mobjMgrConfig = Nothing
        mrectAddButtonHotspot = Nothing
        mobjMainImageList = Nothing
        mobjTheme = Nothing

        mobjBots = Nothing
        mobjQueueItems = Nothing

        ' The scan is stopped before the reference is dropped, so it does not keep running after
        ' disposal.
        If Not mobjScanBotsThread Is Nothing Then
            mobjScanBotsThread.StopScan()
            mobjScanBotsThread = Nothing
        End If

        ' The header StringFormat is disposed like the brush, because it is created once and
        ' reused by every paint.
        If Not mobjStringFormat_HeaderText Is Nothing Then
            mobjStringFormat_HeaderText.Dispose()
            mobjStringFormat_HeaderText = Nothing
        End If

        mobjProjectBar = Nothing

        ' Emptying the cache releases every stored view's grid contents before the dictionary
        ' itself is dropped.
        If Not mdGridContents Is Nothing Then
            mdGridContents.Clear()
            mdGridContents = Nothing
        End If

        Me.mobjDiag = Nothing

        ' Clean up any components being used.
        If disposing Then

            ' The designer's components are disposed only on an explicit Dispose call, not from
            ' finalization.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If

        ' The base class is disposed last, after all of this control's own fields are released.
        MyBase.Dispose(disposing)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        Resume Next

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim strText As String = String.Empty
        Dim intAvailableWidth As Integer = Me.ClientSize.Width

        On Error GoTo ErrorHandler

        ' When mblnRedraw is False the whole paint is skipped, including the base OnPaint.
        If mblnRedraw = False Then GoTo Exit_GraphicsDisposal

        MyBase.OnPaint(e)

        With e.Graphics
            ' Fills use HighSpeed; only the add icon switches to HighQuality and then back.
            .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

            'paint the background...
            If mobjTheme Is Nothing Then
                ' Without a theme, the background uses the control's BackColor; with a theme it
                ' uses the enabled or disabled theme colour.
                mobjBrush.Color = Me.BackColor
            ElseIf Me.Enabled Then
                mobjBrush.Color = mobjTheme.BackgroundColor_Enabled
            Else
                mobjBrush.Color = mobjTheme.BackgroundColor_Disabled
            End If

            .FillRectangle(mobjBrush, Me.ClientRectangle)

            'paint the header background
            '****************************************************************************
            If mobjTheme Is Nothing Then
                ' This fixed colour is the header fallback used when there is no theme.
                mobjBrush.Color = Color.FromArgb(54, 169, 224)
            Else
                mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
            End If

            ' The header band runs across the full client width and is mintHEADER_HEIGHT tall,
            ' starting at the top edge.
            .FillRectangle(mobjBrush, 0, 0, Me.ClientSize.Width, mintHEADER_HEIGHT)

            'paint the + sign to add...
            '****************************************************************************
            If mblnShowAddButton Then
                ' The hotspot is a square with sides equal to the header height, at the right end
                ' of the header, and is recomputed on every paint.
                mrectAddButtonHotspot = New Rectangle(Me.ClientSize.Width - mintHEADER_HEIGHT, 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT)

                If mobjTheme Is Nothing Then
                    mobjBrush.Color = Color.Transparent
                Else
                    ' The hover highlight is used only with a theme; without a theme the button
                    ' area is never filled.
                    If mblnAddButtonHovered Then
                        mobjBrush.Color = mobjTheme.SecondaryHeaderHighlightColor
                    Else
                        mobjBrush.Color = Color.Transparent
                    End If
                End If

                ' A transparent colour means no highlight, so the fill is skipped.
                If Not mobjBrush.Color = Color.Transparent Then .FillRectangle(mobjBrush, mrectAddButtonHotspot)

                .SmoothingMode = Drawing2D.SmoothingMode.HighQuality

                With mobjMainImageList
                    ' The icon is looked up by its image key and drawn 7 pixels in from the
                    ' hotspot's top-left corner.
                    .Draw(e.Graphics, mrectAddButtonHotspot.Left + 7, mrectAddButtonHotspot.Top + 7, .Images.IndexOfKey("ADD_LIGHT"))
                End With

                .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

                ' Reserves the button's width so the title does not run under it; for example, a
                ' 400-wide control with a 30-pixel header leaves 370, and the text box is 366 wide
                ' starting at x=7.
                intAvailableWidth -= mrectAddButtonHotspot.Width
            End If

            ' Paint text

            Select Case mvenmCurrentView
                ' Only the bots and jobs views have a header title; every other view draws an
                ' empty string.
                Case genmViewCenterViewFTMgr.GRID_BOTS
                    strText = "Bots"
                Case genmViewCenterViewFTMgr.GRID_JOBS
                    strText = "Jobs"
                Case Else
                    strText = ""
            End Select

            mobjBrush.Color = Color.White
            ' The header font is created and disposed on each paint instead of being kept in a
            ' field.
            Dim fntHeader As New Font("Segoe UI", 10.0!)
            .DrawString(strText, fntHeader, mobjBrush, New Rectangle(7, 6, intAvailableWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
            fntHeader.Dispose()

            ' The blackout layer is filled last so it covers both the background and the header;
            ' without a theme it is black at alpha 128.
            If mblnBlackedOut Then
                mobjBrush.Color = If(mobjTheme Is Nothing, Color.FromArgb(128, Color.Black), mobjTheme.BlackoutColor)
                .FillRectangle(mobjBrush, Me.ClientRectangle)
            End If

        End With

Exit_GraphicsDisposal:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        ' Paint errors are logged and skipped, so one failed drawing step leaves the rest of the
        ' header drawn.
        Dim strErrorDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        Resume Next

    End Sub

#End Region

#Region " Private Methods "
    Private Function GetLengthOfLongestBotName() As Integer

        ' The font is created before On Error is set, so an exception while creating it is not
        ' handled by this routine.
        Dim strText As String = String.Empty
        Dim szText As Size
        Dim fntItem As New Font("Segoe UI", 10.0!)

        On Error GoTo ErrorHandler

        ' Starting at 0 means an error before the measurement still returns 0, which callers treat
        ' as no measurement.
        GetLengthOfLongestBotName = 0

        ' The longest name is chosen by character count, and only that one string is measured in
        ' pixels; strict > keeps the first of several names of equal length.
        For Each objBot As DraroRa.CBot In Me.mobjSession.Bots.Values

            ' Check how wide the text is
            If objBot.BotComputerName.Length > strText.Length Then
                strText = objBot.BotComputerName
            End If

        Next

        ' If there are no bots, strText stays empty and MeasureText returns a width of 0.
        szText = TextRenderer.MeasureText(strText, fntItem)
        GetLengthOfLongestBotName = szText.Width

' The normal path falls through into this block, so the font is disposed on both the normal and
' the error path.
Exit_GetTextWidth:
        On Error Resume Next
        fntItem.Dispose()
        fntItem = Nothing
        Exit Function

ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        ' After logging, the next statement runs, so the function still reaches the font disposal
        ' and returns whatever width it had set.
        Resume Next

    End Function

    Private Function GetLengthOfLongestQueueItemName() As Integer

        Dim strText As String = String.Empty
        Dim szText As Size
        Dim fntItem As New Font("Segoe UI", 10.0!)

        On Error GoTo ErrorHandler

        ' The bots view uses this result for the queue item column and replaces it with
        ' mintCOLUMN_WIDTH_ID when it is 0 or smaller than that default.
        GetLengthOfLongestQueueItemName = 0

        Dim objQueueItem As CQueueItem

        ' Same longest-by-characters rule as for bot names, applied to queue item nicknames from
        ' the session.
        For Each objQueueItem In Me.mobjSession.QueueItems.Values

            ' Check how wide the text is
            If objQueueItem.Nickname.Length > strText.Length Then
                strText = objQueueItem.Nickname
            End If

        Next

        ' Only the longest nickname is measured, in the same Segoe UI 10-point font as the bot
        ' names.
        szText = TextRenderer.MeasureText(strText, fntItem)
        GetLengthOfLongestQueueItemName = szText.Width

Exit_GetTextWidth:
        On Error Resume Next
        ' Disposal runs on both the normal and the error path because the handler resumes back
        ' into this function.
        fntItem.Dispose()
        fntItem = Nothing
        Exit Function

ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Uses the same longest-by-length rule, applied to schedule item names. The caller uses the
    ''' result as the name column width, falling back to the default width when it is 0.
    ''' </summary>
    Private Function GetLengthOfLongestScheduleItemName() As Integer

        Dim strText As String = String.Empty
        Dim szText As Size
        Dim fntItem As New Font("Segoe UI", 10.0!)

        On Error GoTo ErrorHandler

        ' An empty ScheduleItems collection leaves strText empty, so the result stays 0.
        GetLengthOfLongestScheduleItemName = 0

        ' Names are compared by character count in the session's iteration order; the first of
        ' several names of equal length is kept.
        For Each objScheduleItem As CScheduleItem In Me.mobjSession.ScheduleItems.Values

            ' Check how wide the text is
            If objScheduleItem.ScheduleItemName.Length > strText.Length Then
                strText = objScheduleItem.ScheduleItemName
            End If

        Next

        ' Measuring one string in the same font as the other helpers keeps the column widths in
        ' the same units.
        szText = TextRenderer.MeasureText(strText, fntItem)
        GetLengthOfLongestScheduleItemName = szText.Width

Exit_GetTextWidth:
        On Error Resume Next
        ' The font is freed here whether the measurement succeeded or an error was resumed past.
        fntItem.Dispose()
        fntItem = Nothing
        Exit Function

ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
        Resume Next

    End Function


#End Region

End Class
