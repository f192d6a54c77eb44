Imports System.Threading
Imports ValleMex
Imports FOXDiag
Imports FOXEnum
Imports FOXSession
Imports DraroRa

Partial Public Class ucItemsView_FTMgr
    Inherits System.Windows.Forms.UserControl

    '**********************************************************************************************
    '*   ucItemsView_FTMgr
    '*
    '*   This view is used to display information on Projects, Tasks, Jobs, Bots and ScheduleItems
    '*   It has multiple specialized grid views for each of the item types that can determine what 
    '*   columns to display.
    '*
    '*   So when in JOBS view it will show jobs details information
    '*   When in Bots view it will show bots details information.
    '**********************************************************************************************

    'Column Key constants

    'Member Variables

    'Private objects
    Private ReadOnly mobjBotViewLockObj As Object = New Object()


#Region "Load Items to Grids"

    '************************************************************************************
    'Description:  This routine is called to load or refresh the Jobs in the Jobs view.
    '************************************************************************************
    Private Sub LoadJobs(Optional ByVal blnClearHighlightedRow As Boolean = False, _
                                    Optional ByVal blnHighlightRow As Boolean = False, _
                                    Optional ByVal intRowToHighlight As Integer = 0, _
                                    Optional ByVal blnHighlightedJobByID As Boolean = False, _
                                    Optional ByVal intJobIDToHighlight As Integer = 0, _
                                    Optional ByVal blnShowID As Boolean = False)

        ' Errors are reported through the trace and MyPrintErr and are not raised to the caller.
        On Error GoTo ErrorHandler

        Dim lngRowNo As Integer = Nothing
        Dim objJob As CJob
        Dim intRowCount As Integer
        Dim intRowCounter As Integer

        'Only show if we are in JOBS VIEW
        If mvenmCurrentView <> genmViewCenterViewFTMgr.venmViewIsJob Then Exit Sub

        'Turn-off screen update
        With Me.ucGrid1
            ' Drawing is off during the rebuild so the grid does not repaint once for each added
            ' row.
            .Redraw = False

            'Empty the traversals
            .RemoveAllRows()

            'Now Add the Jobs
            'Add a row for each object in the collection
            For Each objJob In mobjSession.Jobs.Values

                'Add a row for the next object starting with 1
                .AddRow()

                'Get the Row Number of the row just added
                lngRowNo = .RowCount

                '04/27/22 - Use by reference because there will be a problem.
                'if they add a row then the object in the grid becomes stale
                'so if an edit is made through the grid then we will need
                'edit the object attributes in the grid.
                .SetRowTag(lngRowNo, objJob)

                ' ID text is written only while mblnShowId is on, and that flag follows the
                ' diagnostics tools mode.
                If mblnShowId Then
                    .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOBID)).Text = objJob.JobID.ToString
                End If

                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOB)).Text = objJob.JobName

                ' IIf evaluates both branches. Every job type other than Solo shows as "Data".
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOBTYPE)).Text = IIf(objJob.JobType = genmMgrJobType.venmMgrJobTypeSolo, "Solo", "Data")

                'notes
                .SetRowNotes(lngRowNo, objJob.Notes)

            Next objJob

            'reindex the grid rows
            .RefreshRowSort()

            'If we are setting selection then we might want to clear the old selection.
            If blnClearHighlightedRow = True Then .ClearGridHighlights()

            'Now if we need to select a Row
            If blnHighlightRow = True Then
                intRowCount = .RowCount
                ' Rows are numbered from 1. A row index past the end selects the last row instead:
                ' with 5 rows, 8 selects row 5. With no rows nothing is selected.
                If intRowCount >= intRowToHighlight Then
                    .SetSelectedRow(intRowToHighlight)
                    .ScrollRowIntoView(intRowToHighlight)
                Else
                    If intRowCount > 0 Then .SetSelectedRow(intRowCount)
                End If
            End If

            ' The first row whose JobID matches is selected and scrolled into view. If no row
            ' matches, the selection made above is left as it was.
            If blnHighlightedJobByID = True Then
                intRowCount = .RowCount
                For intRowCounter = 1 To intRowCount
                    ' DirectCast expects every row tag to be the CJob set above. Any other tag
                    ' raises an error that ends in ErrorHandler.
                    If DirectCast(.GetRowTag(intRowCounter), CJob).JobID = intJobIDToHighlight Then
                        .SetSelectedRow(intRowCounter, True)
                        .ScrollRowIntoView(intRowCounter)
                        Exit For
                    End If
                Next
            End If

            .Redraw = True
            .Refresh()

        End With

        On Error GoTo 0

        Exit Sub

ErrorHandler:

        With Err
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    'Trace the Error
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
                End If
            End If

            ' MyPrintErr always runs. The trace entry is added only when mobjDiag exists and
            ' tracing is on.
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub


    Private Sub LoadScheduleItems(Optional ByVal blnClearHighlightedRow As Boolean = False, _
                                    Optional ByVal blnHighlightRow As Boolean = False, _
                                    Optional ByVal intRowToHighlight As Integer = 0, _
                                    Optional ByVal blnHighlightedScheduleByID As Boolean = False, _
                                    Optional ByVal intScheduleIDToHighlight As Integer = 0, _
                                    Optional ByVal blnShowID As Boolean = False)

        Dim lngRowNo As Integer = Nothing
        Dim objSchedItem As CScheduleItem = Nothing
        Dim strSchedType As String = String.Empty
        Dim strWeekdays As String = String.Empty
        Dim strRecurrencePattern As String = String.Empty
        Dim intRowCount As Integer
        Dim intRowCounter As Integer

        On Error GoTo ErrorHandler

        'Only show if we are in Scheduler VIEW
        If mvenmCurrentView <> genmViewCenterViewFTMgr.venmViewIsScheduleItem Then Exit Sub

        'Turn-off screen update
        With Me.ucGrid1
            .Redraw = False

            'Empty the traversals
            .RemoveAllRows()

            'Add a row for each object in the collection
            For Each objSchedItem In mobjSession.ScheduleItems.Values
                ' Map the schedule type to display text. Any value not listed here shows an empty
                ' cell.
                Select Case objSchedItem.ScheduleType
                    Case genmScheduleType.venmSchdContinuous
                        strSchedType = "Continuous"
                    Case genmScheduleType.venmSchdNumOfRuns
                        strSchedType = "Number of runs"
                    Case genmScheduleType.venmSchdOnce
                        strSchedType = "Once"
                    Case genmScheduleType.venmSchdRecurring
                        strSchedType = "recurring"
                    Case Else
                        strSchedType = ""
                End Select
                Select Case objSchedItem.RecurrenceRule

                    Case Else
                        strWeekdays = "None"
                End Select

                'Add a row for the next object starting with 1
                .AddRow()

                'Get the Row Number of the row just added
                lngRowNo = .RowCount

                '04/27/22 - Use by reference because there will be a problem.
                'if they add a row then the object in the grid becomes stale
                'so if an edit is made through the grid then we will need
                'edit the object attributes in the grid.
                .SetRowTag(lngRowNo, objSchedItem)

                If mblnShowId Then
                    .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_ID)).Text = objSchedItem.ScheduleID.ToString
                End If

                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_SCHEDULETYPE)).Text = strSchedType
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_SCHEDULEITEMTYPE)).Text = objSchedItem.ScheduleItemType.ToString
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_NAME)).Text = objSchedItem.ScheduleItemName
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_RECURRENCE)).Text = strWeekdays
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_START_DATE)).Text = objSchedItem.StartDate
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_START_TIME)).Text = objSchedItem.StartTime
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_END_DATE)).Text = objSchedItem.EndDate
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_END_TIME)).Text = objSchedItem.EndTime
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_LASTOCCUR_DATE)).Text = objSchedItem.LastRunDate
                .Cell(lngRowNo, .ColumnNoByColumnKey(mstrCOLUMN_KEY_SCHEDULEITEM_LASTOCCUR_TIME)).Text = objSchedItem.LastRunTime

                'notes
                .SetRowNotes(lngRowNo, objSchedItem.Notes)

            Next objSchedItem

            'reindex the grid rows
            .RefreshRowSort()

            'If we are setting selection then we might want to clear the old selection.
            If blnClearHighlightedRow = True Then .ClearGridHighlights()

            'Now if we need to select a Row
            If blnHighlightRow = True Then
                intRowCount = .RowCount
                ' Same clamp as the Jobs view: an index past the end selects the last row, and
                ' nothing is selected when there are no rows.
                If intRowCount >= intRowToHighlight Then
                    .SetSelectedRow(intRowToHighlight)
                    .ScrollRowIntoView(intRowToHighlight)
                Else
                    If intRowCount > 0 Then .SetSelectedRow(intRowCount)
                End If
            End If

            'If we are selecting by UID 
            If blnHighlightedScheduleByID = True Then

                'Get number of rows on the grid.
                intRowCount = .RowCount
                For intRowCounter = 1 To intRowCount
                    ' Every row tag is expected to be a CScheduleItem. The first matching
                    ' ScheduleID is selected and the rest are skipped.
                    If DirectCast(.GetRowTag(intRowCounter), CScheduleItem).ScheduleID = intScheduleIDToHighlight Then
                        .SetSelectedRow(intRowCounter, True)
                        .ScrollRowIntoView(intRowCounter)
                        Exit For
                    End If
                Next
            End If

            .Redraw = True
            .Refresh()

        End With

        On Error GoTo 0

        Exit Sub

ErrorHandler:

        With Err
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    'Trace the Error
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
                End If
            End If

            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Select intIndex, clamped to the last row. With 5 rows, 3 selects row 3, while 5 or 7 both
    ''' select row 5.
    ''' </summary>
    Private Sub SetSelectionHelper(ByVal intIndex As Integer)

        On Error GoTo ErrorHandler

        'If the Item is within the range of the total items then set selection
        If intIndex < ucGrid1.RowCount Then
            ucGrid1.SetSelectedRow(intIndex, True)
        Else
            ucGrid1.SetSelectedRow(ucGrid1.RowCount, True)
        End If

        On Error GoTo 0

        Exit Sub

ErrorHandler:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub

#End Region


#Region "ScanBots Functionality"

    'Delegate for Editing the Bot
    Private Delegate Sub EditUpdateStatus_Delegate(objBot As CBot)

    ''' <summary>
    ''' Rescan bots after an edit. A scan is started when none is running, otherwise this bot is
    ''' added to the scan in progress.
    ''' </summary>
    Private Sub UpdateBotStatusAfterEdit(objBot As CBot)

        Dim blnAlreadyRunning As Boolean = False
        Dim lstrDependencies As List(Of String)

        lstrDependencies = New List(Of String)

        On Error GoTo ErrorHandler

        If mobjScanBotsThread Is Nothing Then
            mobjScanBotsThread = New CScanBotsThread(lstrDependencies)
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, _
                                        "mobjScanBotThread is NOTHING, create a new mbojScanBotThread object.")
            End If
        Else
            ' A Count below 1 is treated as no scans running, so the idle instance is replaced
            ' rather than reused.
            If mobjScanBotsThread.Count < 1 Then
                ' Assigning a new instance to this WithEvents field moves the ScansComplete
                ' handler to the new object, so the old instance no longer reaches this control.
                mobjScanBotsThread = Nothing
                mobjScanBotsThread = New CScanBotsThread(lstrDependencies)
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, _
                                            "mobjScanBotThread already exists with NO running scans, destroy the old and recreate a new mobjScanthread object.")
                End If
            Else
                blnAlreadyRunning = True
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, _
                                            "mobjScanBotThread already exists with running scans")
                End If
            End If
        End If

        ' A fresh scan is started over the whole mobjBots collection and is not given objBot.
        ' objBot is only passed when joining a scan that is already running.
        If blnAlreadyRunning = False Then
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, _
                                        "Start a new Scan.")
            End If

            With mobjScanBotsThread
                .Start(mobjDiag, mobjBots, mobjServiceClient, True)
            End With
        Else
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, _
                                        "Add to an existing Scan.")
            End If

            With mobjScanBotsThread
                ' Join the running scan with this bot's computer name and ID instead of starting a
                ' second scan.
                .AddScan(objBot.BotComputerName, objBot.BotID)
            End With
        End If

        On Error Resume Next

        lstrDependencies = Nothing

        Exit Sub

ErrorHandler:

        With Err
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                'Trace the Error
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, _
                                        .Description)
            End If

            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error Resume Next

    End Sub

#End Region


#Region "Update Context Menu Routines"


    ''' <summary>
    ''' Edit and delete stay enabled only in the Job and ScheduleItem views. Every other view
    ''' disables both.
    ''' </summary>
    Private Sub UpdateEditDeleteIcons()

        On Error GoTo ErrorHandler

        'Check what is selected and set the Icons Accordingly.
        Select Case mvenmCurrentView
            Case genmViewCenterViewFTMgr.venmViewIsJob
                With ucGrid1
                    .EnableIcons(True, True)
                End With
            Case genmViewCenterViewFTMgr.venmViewIsScheduleItem
                With ucGrid1
                    .EnableIcons(True, True)
                End With
            Case Else
                With ucGrid1
                    .EnableIcons(False, False)
                End With
        End Select

        On Error GoTo 0

        Exit Sub

ErrorHandler:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub

#End Region


    Private Sub ucGrid1_DeleteClicked() Handles ucGrid1.DeleteClicked

        On Error GoTo ErrorHandler

        Me.DoCmd_Delete()

        On Error Resume Next

        Exit Sub

ErrorHandler:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub

    Private Sub ucGrid1_EditClicked() Handles ucGrid1.EditClicked

        On Error GoTo ErrorHandler

        Me.DoCmd_Edit()

        On Error Resume Next

        Exit Sub

ErrorHandler:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub


    Private Sub ucGrid1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ucGrid1.MouseDown

        On Error GoTo ErrorHandler

        'Check to see if the user right clicks on an item.
        If Me.Enabled = False Then Exit Sub

        'If they are not clicking on the header then show the context menu
        If e.Y > mintHEADER_HEIGHT Then
            ' Only clicks with e.Y greater than mintHEADER_HEIGHT (41) get here. A right-click at
            ' Y 41 or less is on the header and shows no menu.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Select Case mvenmCurrentView
                    Case Else
                        ' PointToScreen turns the grid-relative click into screen coordinates,
                        ' which is what ShowContextMenu handlers receive along with the current
                        ' view.
                        RaiseEvent ShowContextMenu(ucGrid1.PointToScreen(e.Location), mvenmCurrentView)
                End Select
            End If
        End If

        On Error Resume Next

        Exit Sub

ErrorHandler:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error Resume Next

    End Sub

    Private Sub ucGrid1_SelectionChanged() Handles ucGrid1.SelectionChanged

        Dim strItemName As String = String.Empty

        'Return if Grids have no Rows
        On Error GoTo ucGrid1_SelectionChange_Error

        'If we have no rows then we are outta here
        If ucGrid1.RowCount = 0 Then Exit Sub

        'If we don't have any selected rows then exit
        If ucGrid1.SelectedRows.Count = 0 Then Exit Sub

        ' This is reached only with at least one row and one selected row. Otherwise the icons
        ' keep their previous state.
        Select Case mvenmCurrentView
            Case Else
                UpdateEditDeleteIcons()
        End Select

        On Error Resume Next

        Exit Sub

ucGrid1_SelectionChange_Error:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub

    Private Sub mobjProjectBar_ViewChanged(venmNewView As genmViewCenterViewFTMgr) Handles mobjProjectBar.ViewChanged

        On Error GoTo ErrorHandler

        'Only Continue if were in the FTMgr Manager
        If mvenmCurrentMgrView <> genmMgrView.venmGrpMgrIsFTMgr Then Exit Sub

        'Handle the NEW View
        If venmNewView = genmViewCenterViewFTMgr.venmViewIsJob Then
            SwitchView(venmNewView, True)
        Else
            SwitchView(venmNewView, False)
        End If

        Me.Refresh()

        On Error Resume Next

        Exit Sub

ErrorHandler:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub

    Private Sub mobjDiag_DiagToolsModeChanged(venmDiagToolsMode As genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged

        On Error GoTo ErrorHandler

        'Only Continue if were in the FTMgr Manager
        If mvenmCurrentMgrView <> genmMgrView.venmGrpMgrIsFTMgr Then Exit Sub

        ' Any diagnostics mode other than DisplayNormal turns the ID column on. RefreshView(True)
        ' then reloads so the loaders fill in or leave out the IDs.
        If venmDiagToolsMode <> genmDiagToolsMode.venmDiagToolsDisplayNormal Then
            mblnShowId = True
        Else
            mblnShowId = False
        End If

        RefreshView(True)

        On Error Resume Next

        Exit Sub

ErrorHandler:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub

    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged
        'Refresh the look of the Project View
        On Error GoTo ErrorHandler

        Me.Invalidate()

        On Error Resume Next

        Exit Sub

ErrorHandler:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

        On Error GoTo 0

    End Sub

    Private Sub mobjScanBotsThread_ScansComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles mobjScanBotsThread.ScansComplete
        On Error GoTo ErrorHandler

        Dim objScanBotsLockObj As Object = New Object()

        'Updates the Bot View with the Bot ID
        If mobjScanBotsThread Is Nothing Then
            ' With no scan thread object there is nothing to handle, and ScanBotsComplete is not
            ' raised.
            Exit Sub
        Else
            ' Invoke is synchronous, so HandleScanBotsComplete has finished on the UI thread
            ' before ScanBotsComplete is raised below.
            SyncLock objScanBotsLockObj
                'If the object is being used on a calling thread, marshal the code to the main thread.
                If Me.InvokeRequired Then
                    'Marshal the call
                    Dim MyDelegate As [Delegate] = New Action(AddressOf HandleScanBotsComplete)

                    'Invoke the delegate
                    Me.Invoke(MyDelegate, New Object() {})
                Else
                    'Just call the standard sub
                    HandleScanBotsComplete()
                End If
            End SyncLock

            ' This is raised on whichever thread raised ScansComplete, which may be the scan
            ' thread, so subscribers that touch controls must marshal the call themselves.
            RaiseEvent ScanBotsComplete()
        End If

        On Error Resume Next

        Exit Sub

ErrorHandler:

        With Err
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, .Number, .Description)
        End With

    End Sub

    Private Sub mobjBots_BotRunStateChanged(ByVal sender As Object, ByVal intBotID As Integer) Handles mobjBots.BotRunStateChanged

        'Delegate Methods
        Dim MyDelegateEvent_RefreshBotDisplay As Action(Of Integer)
        Dim MyDelegateFunct_BotView As Func(Of genmBotRunState, Boolean)
        Dim objBotRunState As genmBotRunState = genmBotRunState.venmBotRunStateNoScanYet
        Dim intCurrentThreadId As Integer = Thread.CurrentThread.ManagedThreadId
        Dim objBotViewLockObj As Object = mobjBotViewLockObj
        Dim strBotComputerName As String = String.Empty
        Dim objBotRunState_Detail As genmBotRunState_Detail = genmBotRunState_Detail.venmBotRunState_DetailNothing

        Try
            'Enter Method
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, _
                                        , , intCurrentThreadId)
            End If

            ' This Exit Sub is inside the Try, so the Finally block still writes the exit trace.
            If mvenmCurrentMgrView <> genmMgrView.venmGrpMgrIsFTMgr Then Exit Sub

            'Get the Bot RunState
            If Not sender Is Nothing Then

                ' sender must be a CBots, otherwise the cast throws and the Catch below ends the
                ' handler before any refresh. With sender Nothing the state stays NoScanYet and
                ' the computer name stays empty, and the view is refreshed with those values.
                With CType(sender, CBots).Item(intBotID)
                    objBotRunState = .BotRunState
                    objBotRunState_Detail = .BotRunState_Detail
                    strBotComputerName = .BotComputerName
                End With
            End If

            'Trace the BefRefreshBotDisplay
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, _
                                        "Bef -> RefreshBotDisplay() -> Bot(" & intBotID & IIf(Not mobjBots.Bot(intBotID) Is Nothing, ", " & mobjBots.Bot(intBotID).BotComputerName, "").ToString & ")", , , , , , , intCurrentThreadId)
            End If

            'Set the Status and progress bar depending on the current status
            'Create the required delegate instance
            MyDelegateFunct_BotView = AddressOf RefreshBotView

            'Invoke the delegate instance MyDelegateFunct_BotView
            'Only update the screen if there needs to be an update
            If Me.InvokeRequired Then

                ' Invoke blocks until RefreshBotView returns on the UI thread and hands its
                ' Boolean back. Only a False result triggers the full Event_RefreshBotDisplay
                ' for this bot.
                If Me.Invoke(MyDelegateFunct_BotView, New Object() {objBotRunState}) = False Then
                    'Create the required delegate instance
                    MyDelegateEvent_RefreshBotDisplay = New Action(Of Integer)(AddressOf Event_RefreshBotDisplay)

                    'Invoke the delegate instance
                    Me.Invoke(MyDelegateEvent_RefreshBotDisplay, New Object() {intBotID})
                End If
            Else

                If RefreshBotView(objBotRunState) = False Then
                    Event_RefreshBotDisplay(intBotID)
                End If
            End If

            'Trace the AftRefreshBotDisplay
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, _
                                        "Aft -> RefreshBotDisplay() -> Bot(" & intBotID & IIf(Not mobjBots.Bot(intBotID) Is Nothing, ", " & mobjBots.Bot(intBotID).BotComputerName, "").ToString & ")", , , , , , , intCurrentThreadId)
            End If

            ' Alerts go out only for CompleteWithErrors and only when the session has
            ' SendAlerts set. They run after the view refresh, using the state, detail and
            ' computer name read from sender at the start. One thread at a time sends them; the
            ' lock is not held across the Invoke calls above, so a bot state set on the UI thread
            ' never waits on a worker that waits on the UI thread.
            SyncLock objBotViewLockObj
                If objBotRunState = genmBotRunState.venmBotRunStateCompleteWithErrors Then
                    If Not mobjSession Is Nothing AndAlso mobjSession.SendAlerts = True Then
                        mobjSession.HandleBotAlerts(objBotRunState, objBotRunState_Detail, strBotComputerName, intBotID)
                    End If
                End If
            End SyncLock

        Catch ex As Exception
            ' Exceptions stop here and are not rethrown. They are recorded only when tracing is
            ' on, otherwise nothing is reported.
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, _
                                        "Error = '" & ex.ToString & "'")
            End If
        Finally
            MyDelegateEvent_RefreshBotDisplay = Nothing
            MyDelegateFunct_BotView = Nothing
            objBotViewLockObj = Nothing

            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, _
                                        , , intCurrentThreadId)
            End If
        End Try
    End Sub

    Public Delegate Sub RefreshManagerViewEventHandler(venmManagerStep As genmManagerStartupStep)
    Public Delegate Sub ScanBotsCompleteEventHandler()
    Public Delegate Sub SetMenuItemCheckEventHandler(strMenuItemName As String, blnChecked As Boolean)
    Public Delegate Sub SetMenuItemVisibilityEventHandler(strMenuItemName As String, blnVisible As Boolean, blnEnabled As Boolean)
    Public Delegate Sub ShowContextMenuByNameEventHandler(strMenuName As String, pntMouseLoc As Point)
    ''' <summary>
    ''' pntMouseLoc arrives in screen coordinates, not grid coordinates.
    ''' </summary>
    Public Delegate Sub ShowContextMenuEventHandler(pntMouseLoc As Point, venmCurrentView As genmViewCenterViewFTMgr)
    Public Delegate Sub StartBlackoutEventHandler()
    Public Delegate Sub StopBlackoutEventHandler()
    Public Delegate Sub ViewChangedEventHandler(venmNewView As genmViewCenterViewFTMgr)

End Class
