Imports System.Net.Mail
Imports System.Reflection
Imports System.Threading.Thread
Imports ValleMex
Imports ValleMex.ucGrid
Imports FOXConstants.GlobalConstants
Imports FOXControls.frmEx_TransactionManager
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXHubAlerts.modAlerts
Imports FOXProject.modProject
Imports FOXSession.modSession
Imports MibeVik.modExcelGlobalDeclarations
Imports DraroRa
Imports DraroRa.modCloudSend_API
Imports DraroRa.modRPAGlobals
Imports FOXThemes.modTheme
Imports FOXTimer
Imports System.Threading
Imports FoxHubAPI

Partial Public Class ucRunningView_FTMgr
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds one progress row per queue item. An empty or blank ID recalculates every item and
    ''' then appends a placeholder row for each nickname still loading. Any other ID returns at most
    ''' one row, or an empty list when nothing matches.
    ''' </summary>
    Private Function CalculateQueueItemProgress(Optional strQueueItemID As String = "") As List(Of structQueueItemProgress)
        Const strPROCEDURE As String = "CalculateQueueItemProgress"

        Dim intManagedThreadId As Integer = Thread.CurrentThread.ManagedThreadId

        Dim intTotalRecords As Integer = 0
        Dim intUnMarkedRecords As Integer = 0
        Dim intMarkedRecords As Integer = 0

        Dim objQueueItem As DraroRa.CQueueItem = Nothing
        Dim udtQueueItemProgress As New structQueueItemProgress()

        Dim lstQueueItemProgress As New List(Of structQueueItemProgress)
        Dim intQueueItemCounter As Integer = 0

        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrHandler

        If mobjDiag?.IsTraceOn Then
            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(),
                              , , intManagedThreadId)
        End If

        CalculateQueueItemProgress = Nothing

        If String.IsNullOrWhiteSpace(strQueueItemID) Then
            If mobjDiag?.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                      "There is no Specific QueueItem Id to Calculate do a complete recalculation of all current and LOADING QueueItems.")
            End If

            'Initialize the Progress Variables.
            'Iterate through the mobjQueueItems Collection.
            For Each objQueueItem In mobjQueueItems.Values
                ' A fresh instance for each item, so no field set for the previous item carries
                ' into this row.
                udtQueueItemProgress = New structQueueItemProgress()
                intTotalRecords = 0
                intUnMarkedRecords = 0
                intMarkedRecords = 0

                If objQueueItem.JobType = genmMgrJobType.BOT Then
                    If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.COMPLETE Then
                        'There are no Records to Bot. The Project must have finished.
                        intTotalRecords = 0
                        intUnMarkedRecords = 0
                        intMarkedRecords = 0

                        ' A completed BOT item shows 100 with all counts zeroed, and GetProgress
                        ' is not called.
                        udtQueueItemProgress.strProgress = "100"
                    Else
                        ' The three counters passed here are the ones written into this row's
                        ' record counts below.
                        udtQueueItemProgress.strProgress = objQueueItem.GetProgress(intTotalRecords, intUnMarkedRecords, intMarkedRecords)
                    End If
                Else
                    If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.COMPLETE Then
                        udtQueueItemProgress.strProgress = "100"
                    Else
                        udtQueueItemProgress.strProgress = "0"
                    End If
                End If

                ' The integer counts go into string fields by implicit conversion, so 42 records
                ' become "42".
                udtQueueItemProgress.strTotalRecords = intTotalRecords
                udtQueueItemProgress.strUnMarkedRecords = intUnMarkedRecords
                udtQueueItemProgress.strMarkedRecords = intMarkedRecords

                ' This ID text is what the single item branch compares against strQueueItemID.
                udtQueueItemProgress.strQueueItemID = objQueueItem.QueueItemID.ToString
                udtQueueItemProgress.strName = objQueueItem.Nickname

                udtQueueItemProgress.strSourceIconKey = objQueueItem.GetSourceTypeIconKey

                udtQueueItemProgress.strBots = objQueueItem.GetNumBotsAssigned(False)
                udtQueueItemProgress.strIssues = objQueueItem.GetNumIssues()

                If objQueueItem.JobType = genmMgrJobType.BOT Then
                    'If the QueueItem is a Project get the Estimate.
                    If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.COMPLETE Then
                        udtQueueItemProgress.strEstimate = "Complete"
                    Else
                        'The QueueItem is a Project and it is not in a COMPLETE state.
                        udtQueueItemProgress.strEstimate = objQueueItem.GetEstimate(False)
                    End If
                Else
                    'We only need to calculate the Estimate for a Project.
                    'We will set the Estimate to 0 for Workflows.
                    If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.COMPLETE Then
                        udtQueueItemProgress.strEstimate = "Complete"
                    Else
                        udtQueueItemProgress.strEstimate = "0"
                    End If
                End If

                'Set the extra hidden columns.
                udtQueueItemProgress.venmQueueItemRunState = objQueueItem.QueueItemRunState
                ' Run state and job type go with the row but are not shown as text.
                udtQueueItemProgress.venmQueueItemJobType = objQueueItem.JobType

                If mobjDiag?.IsTraceOn Then
                    ' The item counter only numbers the trace lines and advances only while
                    ' tracing is on.
                    intQueueItemCounter += 1

                    mobjDiag.AddTraceDivider("=", , mintCOLUMN_WIDTH_MINIMUM)
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                    "QueueItem (" & intQueueItemCounter.ToString & ") Name -> [" & udtQueueItemProgress.strName & "]" &
                    ", QueueItemID -> [" & udtQueueItemProgress.strQueueItemID & "]",
                                          , 0, , , , , intManagedThreadId)
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                          "Progress -> [" & udtQueueItemProgress.strProgress & "]" &
                                          ", Total Records -> [" & udtQueueItemProgress.strTotalRecords & "]" &
                                          ",  UnMarked Records -> [" & udtQueueItemProgress.strUnMarkedRecords & "]" &
                                          ",  Marked Records -> [" & udtQueueItemProgress.strMarkedRecords & "]",
                                          , , , , , , intManagedThreadId)
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                          "Estimate -> [" & udtQueueItemProgress.strEstimate & "]" &
                                          ",  QueueItemRunState -> [" & udtQueueItemProgress.venmQueueItemRunState.ToString & "]" &
                                          ",  Marked Records -> [" & udtQueueItemProgress.strMarkedRecords & "]",
                                          , , , , , , intManagedThreadId)
                    mobjDiag.AddTraceDivider("=", , mintCOLUMN_WIDTH_MINIMUM)
                End If

                lstQueueItemProgress.Add(udtQueueItemProgress)

            Next

            If mobjDiag?.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                      "The total number of QueueItems running -> " & lstQueueItemProgress.Count &
                                      ", mblnLoadingQueueItems -> " & mblnLoadingQueueItems.ToString &
                                      " mlstQueueItemsLoading.Count -> " & mlstQueueItemsLoading.Count.ToString)
            End If

            'Add the LOADING Queue Items.
            'Add the LOADING QueueItems.
            If mblnLoadingQueueItems Then
                'We may not have any LOADING QueueItems.  We may be finished.
                If mlstQueueItemsLoading.Count > 0 Then
                    For Each strQueueItemNickname As String In mlstQueueItemsLoading
                        If mobjDiag?.IsTraceOn Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                                  "Adding row number[" & (lstQueueItemProgress.Count + 1).ToString & "]" &
                                                  " LOADING -> " & strQueueItemNickname)
                        End If

                        udtQueueItemProgress = New structQueueItemProgress()
                        udtQueueItemProgress.strProgress = ""
                        udtQueueItemProgress.strTotalRecords = ""
                        udtQueueItemProgress.strUnMarkedRecords = ""
                        udtQueueItemProgress.strMarkedRecords = ""

                        ' A loading row has no ID, so it can never be requested through
                        ' strQueueItemID.
                        udtQueueItemProgress.strQueueItemID = ""
                        udtQueueItemProgress.strName = strQueueItemNickname
                        udtQueueItemProgress.strEstimate = "0"
                        ' LOADING with job type none is what marks the row as a placeholder rather
                        ' than a real queue item.
                        udtQueueItemProgress.venmQueueItemRunState = genmMgrQueueItemRunState.LOADING
                        udtQueueItemProgress.venmQueueItemJobType = genmMgrJobType.none

                        udtQueueItemProgress.strSourceIconKey = ""
                        udtQueueItemProgress.strBots = ""
                        udtQueueItemProgress.strIssues = ""

                        If mobjDiag?.IsTraceOn Then
                            intQueueItemCounter += 1

                            mobjDiag.AddTraceDivider("=", , mintCOLUMN_WIDTH_MINIMUM)
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                            "QueueItem (" & intQueueItemCounter.ToString & ") Name -> [" & udtQueueItemProgress.strName & "]" &
                            ", QueueItemID -> [" & udtQueueItemProgress.strQueueItemID & "]",
                                                  , 0, , , , , intManagedThreadId)
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                                  "Progress -> [" & udtQueueItemProgress.strProgress & "]" &
                                                  ", Total Records -> [" & udtQueueItemProgress.strTotalRecords & "]" &
                                                  ",  UnMarked Records -> [" & udtQueueItemProgress.strUnMarkedRecords & "]" &
                                                  ",  Marked Records -> [" & udtQueueItemProgress.strMarkedRecords & "]",
                                                  , , , , , , intManagedThreadId)
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                                  "Estimate -> [" & udtQueueItemProgress.strEstimate & "]" &
                                                  ",  QueueItemRunState -> [" & udtQueueItemProgress.venmQueueItemRunState.ToString & "]" &
                                                  ",  Marked Records -> [" & udtQueueItemProgress.strMarkedRecords & "]",
                                                  , , , , , , intManagedThreadId)
                            mobjDiag.AddTraceDivider("=", , mintCOLUMN_WIDTH_MINIMUM)
                        End If

                        lstQueueItemProgress.Add(udtQueueItemProgress)
                    Next
                End If
            End If
        Else
            For Each objQueueItem In mobjQueueItems.Values
                'We are only trying to calculate this one QueueItem.
                If String.CompareOrdinal(objQueueItem.QueueItemID.ToString, strQueueItemID) = 0 Then
                    udtQueueItemProgress = New structQueueItemProgress()

                    If objQueueItem.JobType = genmMgrJobType.BOT Then
                        If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.COMPLETE Then
                            'There are no Records to Bot. The Project must have finished.
                            intTotalRecords = 0
                            intUnMarkedRecords = 0
                            intMarkedRecords = 0

                            udtQueueItemProgress.strProgress = "100"
                        Else
                            udtQueueItemProgress.strProgress = objQueueItem.GetProgress(intTotalRecords, intUnMarkedRecords, intMarkedRecords)
                        End If
                    Else
                        If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.COMPLETE Then
                            udtQueueItemProgress.strProgress = "100"
                        Else
                            udtQueueItemProgress.strProgress = "0"
                        End If
                    End If

                    udtQueueItemProgress.strTotalRecords = intTotalRecords
                    udtQueueItemProgress.strUnMarkedRecords = intUnMarkedRecords
                    udtQueueItemProgress.strMarkedRecords = intMarkedRecords

                    udtQueueItemProgress.strQueueItemID = objQueueItem.QueueItemID.ToString
                    udtQueueItemProgress.strName = objQueueItem.Nickname

                    udtQueueItemProgress.strSourceIconKey = objQueueItem.GetSourceTypeIconKey

                    udtQueueItemProgress.strBots = objQueueItem.GetNumBotsAssigned(False)
                    udtQueueItemProgress.strIssues = objQueueItem.GetNumIssues()

                    If objQueueItem.JobType = genmMgrJobType.BOT Then
                        'If the QueueItem is a Project get the Estimate.
                        If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.COMPLETE Then
                            udtQueueItemProgress.strEstimate = "Complete"
                        Else
                            'The QueueItem is a Project and it is not in a COMPLETE state.
                            udtQueueItemProgress.strEstimate = objQueueItem.GetEstimate(False)
                        End If
                    Else
                        'We only need to calculate the Estimate for a Project.
                        'We will set the Estimate to 0 for Workflows.
                        If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.COMPLETE Then
                            udtQueueItemProgress.strEstimate = "Complete"
                        Else
                            udtQueueItemProgress.strEstimate = "0"
                        End If
                    End If

                    'Set the extra hidden columns.
                    udtQueueItemProgress.venmQueueItemRunState = objQueueItem.QueueItemRunState
                    udtQueueItemProgress.venmQueueItemJobType = objQueueItem.JobType

                    If mobjDiag?.IsTraceOn Then
                        intQueueItemCounter += 1

                        mobjDiag.AddTraceDivider("=", , mintCOLUMN_WIDTH_MINIMUM)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                        "QueueItem (" & intQueueItemCounter.ToString & ") Name -> [" & udtQueueItemProgress.strName & "]" &
                        ", QueueItemID -> [" & udtQueueItemProgress.strQueueItemID & "]",
                                              , 0, , , , , intManagedThreadId)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                              "Progress -> [" & udtQueueItemProgress.strProgress & "]" &
                                              ", Total Records -> [" & udtQueueItemProgress.strTotalRecords & "]" &
                                              ",  UnMarked Records -> [" & udtQueueItemProgress.strUnMarkedRecords & "]" &
                                              ",  Marked Records -> [" & udtQueueItemProgress.strMarkedRecords & "]",
                                              , , , , , , intManagedThreadId)
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                              "Estimate -> [" & udtQueueItemProgress.strEstimate & "]" &
                                              ",  QueueItemRunState -> [" & udtQueueItemProgress.venmQueueItemRunState.ToString & "]" &
                                              ",  Marked Records -> [" & udtQueueItemProgress.strMarkedRecords & "]",
                                              , , , , , , intManagedThreadId)
                        mobjDiag.AddTraceDivider("=", , mintCOLUMN_WIDTH_MINIMUM)
                    End If

                    lstQueueItemProgress.Add(udtQueueItemProgress)

                    ' Only the first match is used, so duplicate IDs still produce a single row.
                    Exit For
                End If
            Next
        End If

        CalculateQueueItemProgress = lstQueueItemProgress

        ' From here on, errors are ignored so cleanup and the exit trace always run.
        On Error Resume Next

        objQueueItem = Nothing
        ' The function's return value already holds the list reference, so clearing this local
        ' does not empty what the caller receives.
        lstQueueItemProgress = Nothing

        If mobjDiag?.IsTraceOn Then
            mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(),
                          , , intManagedThreadId)
        End If

        Exit Function

ErrHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        If mobjDiag?.IsTraceOn Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, , genmTraceLineColor.RED)
        End If

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        ' Execution continues at the statement after the one that failed. A failing call leaves
        ' that field at its default, and the function still returns the list built so far.
        Resume Next

    End Function

    ''' <summary>
    ''' Queues the IDs of the selected rows, or of the given item when not in running view mode, for
    ''' pausing. It starts one background worker unless one is already running and can pick up the
    ''' new IDs.
    ''' </summary>
    Public Sub DoCmd_PauseSelectedQueueItem(ByRef objQueueItem As DraroRa.CQueueItem, blnRunningViewMode As Boolean)
        Dim strProcedure As String = "DoCmd_PauseSelectedQueueItem"

        Dim intManagedThreadId As Integer = Thread.CurrentThread.ManagedThreadId

        Dim objCursorBefore As Cursor = Cursor.Current

        Dim blnPauseQueueItemThreadAlreadyRunning As Boolean = False

        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrHandler

        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)

        ' Nothing happens without a session. In running view mode, the QUEUES or RUNNING view must
        ' be showing with at least one row and one selection. Outside that mode objQueueItem is
        ' used directly.
        If mobjSession Is Nothing OrElse
            (blnRunningViewMode AndAlso
            ((mvenmCurrentView <> genmMgrView.QUEUES AndAlso mvenmCurrentView <> genmMgrView.RUNNING) OrElse
            ucGrid1.RowCount < 1 OrElse ucGrid1.SelectedRows.Count < 1)) Then
            GoTo ExitProcedure
        End If

        'Change the cursor to WaitCursor to give the user some feedback that we are processing records.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        'If we are currently pausing some QueueItem we should let it finish and then let.
        'the latest selection of QueueItems will get catched up and get processed.
        If mlstQueueItemToPause Is Nothing Then
            mlstQueueItemToPause = New List(Of Integer)
        Else
            If mlstQueueItemToPause.Count < 1 Then
                'If we just finished previous pause queue item then clean up.
                If Not mobjPauseQueueItemsThread Is Nothing Then
                    mobjPauseQueueItemsThread = Nothing
                End If
            Else

                ' Any live worker counts, including one that is sleeping or blocked, and it
                ' picks up the new IDs.
                If Not mobjPauseQueueItemsThread Is Nothing AndAlso mobjPauseQueueItemsThread.IsAlive Then
                    blnPauseQueueItemThreadAlreadyRunning = True
                Else
                    'Just in case we have a left over row selection let's clear those event is they are a mirage.
                    mlstQueueItemToPause.Clear()
                End If
            End If
        End If

        'Preventing multiple rapid clicking of PauseProcess from spawning multiple background threads to pause QueueItems.
        If blnRunningViewMode Then
            With Me.ucGrid1
                ' Redraw stays off while rows are read, and Redraw and Refresh follow once the IDs
                ' are collected.
                .Redraw = False

                'Add the objQueueItem.QueueItemID to the list of QueueItems to Pause.
                For Each intRowNumber As Integer In .SelectedRows
                    ' Only row numbers up to RowCount are taken, so a selection beyond the last
                    ' row is skipped.
                    If intRowNumber <= .RowCount Then
                        ' The row tag must be a CQueueItem. A row whose tag is Nothing raises an
                        ' error, and the handler skips that row.
                        SyncLock mlstQueueItemToPause
                            mlstQueueItemToPause.Add(CType(.GetRowTag(intRowNumber), DraroRa.CQueueItem).QueueItemID)
                        End SyncLock
                    End If
                Next

                .Redraw = True

                .Refresh()

                mblnStoppingQueueItem = True
            End With
        Else
            'Add the objQueueItem.QueueItemID to the list of QueueItems to Pause.
            SyncLock mlstQueueItemToPause
                mlstQueueItemToPause.Add(objQueueItem.QueueItemID)
            End SyncLock
            mblnStoppingQueueItem = True
        End If

        ' A new worker is created only when none is running. It is a background thread, so it does
        ' not keep the process alive at exit, and it runs in a single threaded apartment.
        ' A worker that gave up its place (see ThreadWorker_PauseQueueItems) after the check above
        ' takes none of the new IDs, so a new one is started.
        SyncLock mlstQueueItemToPause
            If mobjPauseQueueItemsThread Is Nothing OrElse Not mobjPauseQueueItemsThread.IsAlive Then blnPauseQueueItemThreadAlreadyRunning = False
        End SyncLock
        If Not blnPauseQueueItemThreadAlreadyRunning Then
            mobjPauseQueueItemsThread = New Thread(AddressOf ThreadWorker_PauseQueueItems)
            mobjPauseQueueItemsThread.Name = "mobjPauseQueueItemsThread"
            mobjPauseQueueItemsThread.IsBackground = True
            mobjPauseQueueItemsThread.SetApartmentState(Threading.ApartmentState.STA)

            If mobjPauseQueueItemsThread.ThreadState <> System.Threading.ThreadState.Running Then
                mobjPauseQueueItemsThread.Start()
            End If
        End If

' Both the early exit and the normal path come here, so the cursor is always restored.
ExitProcedure:
        On Error Resume Next

        'Change the cursors back to what it was prior to.
        System.Windows.Forms.Cursor.Current = objCursorBefore

        Exit Sub

ErrHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Resume marks each selected row's status cell as RUN_WAIT and refreshes before any resume
    ''' call, so the user sees the change while the calls run. Each item's thread is then resumed
    ''' with a timer pause before and after every call.
    ''' </summary>
    Public Sub DoCmd_ResumeSelectedQueueItem(ByRef objQueueItemParam As DraroRa.CQueueItem, blnRunningViewMode As Boolean)
        Dim strProcedure As String = "DoCmd_ResumeSelectedQueueItem"
        Dim objQueueItem As DraroRa.CQueueItem = Nothing

        Dim objHighPerformanceTimer As CHighPerformanceTimer = Nothing

        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrHandler

        objHighPerformanceTimer = New CHighPerformanceTimer()
        objHighPerformanceTimer.StartTimer()

        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)

        If blnRunningViewMode Then
            With Me.ucGrid1

                'Set the selected QueueItem to Running in the Grid.
                For Each intRowNumber As Integer In .SelectedRows
                    .SetCellInfoButton(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), ValleMex.CGridCell.menmInfoButtonType.RUN_WAIT)
                Next

                .Refresh()

                'Now change the QueueItem RunState.
                For Each intRowNumber As Integer In .SelectedRows
                    'Get the objQueueItem from the selected row.
                    objQueueItem = CType(.GetRowTag(intRowNumber), DraroRa.CQueueItem)

                    ' A row without a queue item tag is skipped, but the pause after it still
                    ' runs.
                    If Not objQueueItem Is Nothing Then
                        objHighPerformanceTimer.Pause(100, 0)

                        mobjSession.QueueItemsThread.ResumeQueueItemThread(objQueueItem.QueueItemID)
                    End If

                    objHighPerformanceTimer.Pause(100, 0)
                Next

            End With
        Else
            objQueueItem = objQueueItemParam

            If Not objQueueItem Is Nothing Then
                objHighPerformanceTimer.Pause(100, 0)

                mobjSession.QueueItemsThread.ResumeQueueItemThread(objQueueItem.QueueItemID)
            End If

            objHighPerformanceTimer.Pause(100, 0)
        End If

        On Error Resume Next

        objHighPerformanceTimer = Nothing

        ' The live diagnostics form is repopulated only when diagnostics exist and the form is
        ' visible.
        If Not mobjDiag Is Nothing Then
            If Not mobjLiveDiagForm Is Nothing Then
                If mobjLiveDiagForm.Visible Then
                    mobjLiveDiagForm.PopulateGridWithRunningProjects()
                End If
            End If

            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod())
            End If
        End If

        Exit Sub

ErrHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' Start runs the same sequence as resume but marks rows RUN_START. Each item is initialized as
    ''' a running item before its thread is resumed, and the start itself goes through
    ''' ResumeQueueItemThread.
    ''' </summary>
    Public Sub DoCmd_StartSelectedProject(ByRef objQueueItemParam As DraroRa.CQueueItem, blnRunningViewMode As Boolean)
        Dim strProcedure As String = "DoCmd_StartSelectedProject"
        Dim objQueueItem As DraroRa.CQueueItem = Nothing

        Dim objHighPerformanceTimer As CHighPerformanceTimer = Nothing

        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrHandler

        objHighPerformanceTimer = New CHighPerformanceTimer()
        objHighPerformanceTimer.StartTimer()

        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)

        If blnRunningViewMode Then
            With Me.ucGrid1

                'Set the selected QueueItem to Running in the Grid.
                For Each intRowNumber As Integer In .SelectedRows
                    .SetCellInfoButton(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), ValleMex.CGridCell.menmInfoButtonType.RUN_START)
                Next

                .Refresh()

                'Now change the QueueItem RunState.
                For Each intRowNumber As Integer In .SelectedRows
                    'Get the objQueueItem from the selected row.
                    objQueueItem = CType(.GetRowTag(intRowNumber), DraroRa.CQueueItem)

                    ' A row without a queue item tag is neither initialized nor resumed, but the
                    ' pause after it still runs.
                    If Not objQueueItem Is Nothing Then
                        'Initialize the objQueueItem.
                        objQueueItem.InitializeRunningQueueItem(True, genmMgrSourceType.UNDEFINED)

                        objHighPerformanceTimer.Pause(100, 0)

                        mobjSession.QueueItemsThread.ResumeQueueItemThread(objQueueItem.QueueItemID)
                    End If

                    objHighPerformanceTimer.Pause(100, 0)
                Next

            End With
        Else
            objQueueItem = objQueueItemParam

            If Not objQueueItem Is Nothing Then
                'Initialize the objQueueItem.
                objQueueItem.InitializeRunningQueueItem(True, genmMgrSourceType.UNDEFINED)

                objHighPerformanceTimer.Pause(100, 0)

                mobjSession.QueueItemsThread.ResumeQueueItemThread(objQueueItem.QueueItemID)
            End If

            objHighPerformanceTimer.Pause(100, 0)
        End If

        ' FinalizeLoadingQueueItems runs under Resume Next, so a failure there does not stop the
        ' rest of the cleanup.
        On Error Resume Next
        FinalizeLoadingQueueItems()
        objHighPerformanceTimer = Nothing

        If Not mobjDiag Is Nothing Then
            If Not mobjLiveDiagForm Is Nothing Then
                If mobjLiveDiagForm.Visible Then
                    mobjLiveDiagForm.PopulateGridWithRunningProjects()
                End If
            End If

            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod())
            End If
        End If

        Exit Sub

ErrHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' Stop follows the same rules as pause, with its own list and worker thread. New IDs join a
    ''' running stop worker, and otherwise a fresh worker is started.
    ''' </summary>
    Public Sub DoCmd_StopSelectedQueueItem(ByRef objQueueItem As DraroRa.CQueueItem, blnRunningViewMode As Boolean)
        Dim strProcedure As String = "DoCmd_StopSelectedQueueItem"

        Dim intManagedThreadId As Integer = Thread.CurrentThread.ManagedThreadId

        Dim objCursorBefore As Cursor = Cursor.Current

        Dim blnStopQueueItemThreadAlreadyRunning As Boolean = False

        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrHandler

        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)

        ' Nothing happens without a session. In running view mode, the QUEUES or RUNNING view must
        ' be showing with at least one row and one selection.
        If mobjSession Is Nothing OrElse
            (blnRunningViewMode AndAlso
            ((mvenmCurrentView <> genmMgrView.QUEUES AndAlso mvenmCurrentView <> genmMgrView.RUNNING) OrElse
            ucGrid1.RowCount < 1 OrElse ucGrid1.SelectedRows.Count < 1)) Then
            GoTo ExitProcedure
        End If

        'Change the cursor to WaitCursor to give the user some feedback that we are processing records.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        'If we are currently stopping some QueueItem we should let it finish and then let.
        'the latest selection of QueueItems will get catched up and get processed.
        If mlstQueueItemToStop Is Nothing Then
            mlstQueueItemToStop = New List(Of Integer)
        Else
            ' An empty list means the previous stop worker has finished, so its thread reference
            ' is dropped whatever its state.
            If mlstQueueItemToStop.Count < 1 Then
                'If we just finished previous stop queue item then clean up.
                mobjStopQueueItemsThread = Nothing
            Else

                ' Any live worker counts, including one that is sleeping or blocked, so its
                ' queued IDs are kept.
                If Not mobjStopQueueItemsThread Is Nothing AndAlso mobjStopQueueItemsThread.IsAlive Then
                    blnStopQueueItemThreadAlreadyRunning = True
                Else
                    'Just in case we have a left over row selection let's clear those event is they are a mirage.
                    mlstQueueItemToStop.Clear()
                End If
            End If
        End If

        'Preventing multiple rapid clicking of STOP from spawning multiple background threads to stop QueueItems.
        If blnRunningViewMode Then
            With Me.ucGrid1
                'Redraw should be set to False while show waitcursors etc.
                .Redraw = False

                'Add the objQueueItem.QueueItemID to the list of QueueItems to Stop.
                For Each intRowNumber As Integer In .SelectedRows
                    ' Only row numbers up to RowCount are taken, and a row whose tag is Nothing
                    ' raises an error that the handler skips.
                    If intRowNumber <= .RowCount Then
                        SyncLock mlstQueueItemToStop
                            mlstQueueItemToStop.Add(CType(.GetRowTag(intRowNumber), DraroRa.CQueueItem).QueueItemID)
                        End SyncLock
                    End If
                Next

                .Redraw = True

                .Refresh()

                mblnStoppingQueueItem = True
            End With
        Else
            'Add the objQueueItem.QueueItemID to the list of QueueItems to Stop.
            SyncLock mlstQueueItemToStop
                mlstQueueItemToStop.Add(objQueueItem.QueueItemID)
            End SyncLock
            mblnStoppingQueueItem = True
        End If

        ' A new stop worker is created only when none is running. It is a background thread in a
        ' single threaded apartment.
        ' A worker that gave up its place (see ThreadWorker_StopQueueItems) after the check above
        ' takes none of the new IDs, so a new one is started.
        SyncLock mlstQueueItemToStop
            If mobjStopQueueItemsThread Is Nothing OrElse Not mobjStopQueueItemsThread.IsAlive Then blnStopQueueItemThreadAlreadyRunning = False
        End SyncLock
        If Not blnStopQueueItemThreadAlreadyRunning Then
            'Get the ThreadWorker going!
            mobjStopQueueItemsThread = New Thread(AddressOf ThreadWorker_StopQueueItems)
            mobjStopQueueItemsThread.Name = "mobjStopQueueItemsThread"
            mobjStopQueueItemsThread.IsBackground = True
            mobjStopQueueItemsThread.SetApartmentState(Threading.ApartmentState.STA)

            If mobjStopQueueItemsThread.ThreadState <> System.Threading.ThreadState.Running Then
                mobjStopQueueItemsThread.Start()
            End If
        End If

' Both the early exit and the normal path come here, so the cursor is always restored.
ExitProcedure:
        On Error Resume Next

        'Change the cursors back to what it was prior to.
        System.Windows.Forms.Cursor.Current = objCursorBefore

        Exit Sub

ErrHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        Resume Next
    End Sub

End Class
