' Fills the manager's running-queue grid from queue item progress data, and updates single rows as
' items finish loading. RefreshView can first refresh the queue item collection. It then rebuilds
' every row from CalculateQueueItemProgress, marks rows whose IDs appear in the stop or pause
' lists as stopping, and restores the earlier selection. UpdateLoadingQueueItem rewrites one
' existing row from a CQueueItem and removes its nickname from mlstQueueItemsLoading. Both share
' the column keys, mobjSession for localized type text and mobjDiag for optional tracing, and both
' log errors and carry on at the next statement rather than aborting.
Imports FOXEnum
Imports FOXSession
Imports DraroRa
Imports FOXDiag
Imports ValleMex
Imports FOXTokens
Imports FOXThemes
Imports LandeZa
Imports FOXLanguage

Partial Public Class ucRunningView_FTMgr
    Inherits System.Windows.Forms.UserControl

    'Grid

    Public Sub RefreshView(Optional blnRefreshQueueItems As Boolean = True)

        ' enmStatus is declared outside the row loop and is assigned only for the run states
        ' listed in the colour Select further down, so it is not reset between rows.
        Dim enmStatus As ccProgressBar.genmColorMode
        ' Captured once and passed to each trace entry, so every trace line from this refresh
        ' carries the same thread ID.
        Dim intThreadId As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Dim blnOK As Boolean
        Dim strName As String = String.Empty
        Dim strStatus As String = String.Empty
        Dim strProgress As String = String.Empty

        Dim udtQueueItemProgress As List(Of structQueueItemProgress) = Nothing
        ' Holds the stop or pause ID list for a row whose run state calls for a Stopping check.
        ' Nothing means the row is not checked.
        Dim lstQueueItemToInterrupt As List(Of Integer) = Nothing
        Dim strKey As String = String.Empty


        Dim strStatusBars() As String = Nothing

        ' A runtime error jumps to ErrorHandler, which logs it and resumes at the following
        ' statement, so one failing cell or row does not end the rebuild.
        On Error GoTo ErrorHandler

        ' In any view other than RunningQueue or Finished, the grid is left untouched.
        If Me.mvenmCurrentView <> genmMgrView.RunningQueue AndAlso Me.mvenmCurrentView <> genmMgrView.Finished Then Exit Sub

        ' Passing False skips the collection refresh and rebuilds the rows from the data already
        ' held.
        If blnRefreshQueueItems Then

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> mobjQueueItems.RefreshQueueItems()")
                End If
            End If

            ' The result only selects which trace message is written; the rebuild goes ahead
            ' either way.
            blnOK = Me.mobjQueueItems.RefreshQueueItems
            If blnOK Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> mobjQueueItems.RefreshQueueItems() QueueItems have been remved")
                    End If
                End If
            Else
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> mobjQueueItems.RefreshQueueItems() QueueItems have NOT been remved")
                    End If
                End If
            End If

        End If

        ' Each entry becomes one grid row, in list order. All rows are removed and recreated, so
        ' any cell state set elsewhere is replaced.
        udtQueueItemProgress = Me.CalculateQueueItemProgress("")

        With Me.ucGrid1

            ' The selection is copied before RemoveAllRows so it can be put back after the rows
            ' are recreated.
            Dim lstSelectedRows = .SelectedRows.ToList

            ' Painting is suppressed while cells are filled and turned back on after the loop.
            .Redraw = False
            .RemoveAllRows()

            For Each udtQueueItemProgressRead In udtQueueItemProgress

                .AddRow()
                ' AddRow appends, so the new row's number equals RowCount, and rows count from 1.
                ' For example, the third entry fills row 3.
                Dim lngRowNumber As Integer = .RowCount
                ' Reset for each row so the list chosen for the previous row is not checked again.
                lstQueueItemToInterrupt = Nothing

                If Me.mblnShowId Then .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ID), udtQueueItemProgressRead.strQueueItemID)
                .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_NAME), udtQueueItemProgressRead.strName)

                ' Rows stopped with errors always get a red bar and the fixed estimate text. They
                ' never reach the stopping check, because lstQueueItemToInterrupt stays Nothing
                ' for them.
                If udtQueueItemProgressRead.venmQueueItemRunState = genmMgrQueueItemRunState.StoppedWithErrors Then

                    If udtQueueItemProgressRead.venmQueueItemJobType = FOXEnum.genmMgrJobType.Data Then

                        Dim lngProgress As Integer = 0
                        ' IsNumeric guards CInt. "42" gives 42, "42.6" rounds to 43, and text such
                        ' as "" or "n/a" gives 0.
                        If IsNumeric(udtQueueItemProgressRead.strProgress) Then
                            lngProgress = CInt(udtQueueItemProgressRead.strProgress)
                        Else
                            lngProgress = 0
                        End If

                        .SetCellProgressBar(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), lngProgress, ccProgressBar.genmColorMode.Red)

                        .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), Me.mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_DATA"))

                    Else

                        Dim lngProgress As Integer = 0
                        If IsNumeric(udtQueueItemProgressRead.strProgress) Then
                            lngProgress = CInt(udtQueueItemProgressRead.strProgress)
                        Else
                            lngProgress = 0
                        End If
                        .SetCellProgressBar(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), lngProgress, ccProgressBar.genmColorMode.Red)

                        .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), Me.mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO"))

                    End If

                    .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE), "Non recoverable error")
                    .SetCellMainIcon(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_SOURCE), udtQueueItemProgressRead.strSourceIconKey)
                    .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_BOTS), udtQueueItemProgressRead.strBots)
                    .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ISSUES), udtQueueItemProgressRead.strIssues, True)

                Else

                    ' Completed, WaitingToRun, Dispatched and Ready draw green;
                    ' StoppedCanBeRestarted and NotScheduled draw red; Interrupted draws amber.
                    ' NotScheduled rows are checked against the stop list, and Interrupted rows
                    ' against the pause list.
                    Select Case udtQueueItemProgressRead.venmQueueItemRunState
                        Case genmMgrQueueItemRunState.Completed
                            enmStatus = ccProgressBar.genmColorMode.Green
                        Case genmMgrQueueItemRunState.StoppedCanBeRestarted
                            enmStatus = ccProgressBar.genmColorMode.Red
                        Case genmMgrQueueItemRunState.NotScheduled
                            enmStatus = ccProgressBar.genmColorMode.Red
                            lstQueueItemToInterrupt = Me.mlstQueueItemToStop
                        Case genmMgrQueueItemRunState.WaitingToRun
                            enmStatus = ccProgressBar.genmColorMode.Green
                        Case genmMgrQueueItemRunState.Interrupted
                            enmStatus = ccProgressBar.genmColorMode.Amber
                            lstQueueItemToInterrupt = Me.mlstQueueItemToPause
                        Case genmMgrQueueItemRunState.Dispatched
                            enmStatus = ccProgressBar.genmColorMode.Green
                        Case genmMgrQueueItemRunState.Ready
                            enmStatus = ccProgressBar.genmColorMode.Green
                    End Select

                    If udtQueueItemProgressRead.venmQueueItemJobType = FOXEnum.genmMgrJobType.Data Then

                        Dim lngProgress As Integer
                        If IsNumeric(udtQueueItemProgressRead.strProgress) Then
                            lngProgress = CInt(udtQueueItemProgressRead.strProgress)
                        Else
                            lngProgress = 0
                        End If
                        .SetCellProgressBar(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), lngProgress, enmStatus)

                        ' Only the part of strBots before the first slash decides the estimate.
                        ' "3/5" yields 3 and shows strEstimate, while "0/5" or an empty string
                        ' leaves the estimate blank.
                        strStatusBars = Split(udtQueueItemProgressRead.strBots, "/")

                        If IsNumeric(strStatusBars(0)) AndAlso CInt(strStatusBars(0)) > 0 Then
                            .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE), udtQueueItemProgressRead.strEstimate)
                        Else
                            .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE), "")
                        End If

                        .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), Me.mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_DATA"))

                    ElseIf udtQueueItemProgressRead.venmQueueItemJobType = FOXEnum.genmMgrJobType.Solo Then

                        Dim lngProgress As Integer
                        If IsNumeric(udtQueueItemProgressRead.strProgress) Then
                            lngProgress = CInt(udtQueueItemProgressRead.strProgress)
                        Else
                            lngProgress = 0
                        End If
                        .SetCellProgressBar(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), lngProgress, enmStatus)

                        .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), Me.mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO"))

                    Else
                        ' Job types other than Data and Solo get an empty bar in the state colour
                        ' and no type text.
                        .SetCellProgressBar(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), 0, enmStatus)

                    End If

                    ' The icon, bots and issues cells are written for every non-error row,
                    ' whatever its job type.
                    .SetCellMainIcon(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_SOURCE), udtQueueItemProgressRead.strSourceIconKey)
                    .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_BOTS), udtQueueItemProgressRead.strBots)
                    .SetCellText(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ISSUES), udtQueueItemProgressRead.strIssues, True)

                End If

                ' The stopping check runs only for NotScheduled or Interrupted rows, and only
                ' while mblnStoppingQueueItem is True. Otherwise it just writes a trace line.
                If lstQueueItemToInterrupt IsNot Nothing Then

                    If Me.mblnStoppingQueueItem Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & udtQueueItemProgressRead.strQueueItemID & ") The flag mblnStoppingQueueItem, " &
                                                           "for stopping a queueItem is True",, intThreadId:=intThreadId)
                            End If
                        End If

                        Dim blnFound As Boolean = False

                        For Each lngQueueItemIdToStop In lstQueueItemToInterrupt

                            ' The row's string ID is converted with CInt and compared with each
                            ' listed ID, and the first match ends the search. For example, ID "17"
                            ' with the list {12, 17} matches on the second entry. A non-numeric ID
                            ' raises an error that the handler logs.
                            If CInt(udtQueueItemProgressRead.strQueueItemID) = lngQueueItemIdToStop Then
                                ' A match in either the stop list or the pause list produces the
                                ' Stopping button.
                                .SetCellInfoButton(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.Stopping)
                                ' The row tag holds the queue item looked up by its ID, which the
                                ' reselect loop at the end reads back.
                                .SetRowTag(lngRowNumber, Me.mobjQueueItems.QueueItem(udtQueueItemProgressRead.strQueueItemID))
                                blnFound = True

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceDivider("=")
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, $"QueueItem ({udtQueueItemProgressRead.strQueueItemID}) Status -> [STOPPING]", intThreadId:=intThreadId)
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, $"QueueItem ({udtQueueItemProgressRead.strQueueItemID}) Name -> [{udtQueueItemProgressRead.strName}], QueueItemID -> [{udtQueueItemProgressRead.strQueueItemID}]", intThreadId:=intThreadId)
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, $"Progress -> [{udtQueueItemProgressRead.strProgress}], Total Records -> [{udtQueueItemProgressRead.strTotalRecords}],  UnMarked Records -> [{udtQueueItemProgressRead.strUnMarkedRecords}],  Marked Records -> [{udtQueueItemProgressRead.strMarkedRecords}]", intThreadId:=intThreadId)
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, $"Estimate -> [{udtQueueItemProgressRead.strEstimate}],  QueueItemRunState -> [{udtQueueItemProgressRead.venmQueueItemRunState.ToString}]", intThreadId:=intThreadId)
                                        mobjDiag.AddTraceDivider("=")
                                    End If
                                End If

                                Exit For

                            End If


                        Next lngQueueItemIdToStop

                        If blnFound Then
                            ' The grid repaints at once so the Stopping state shows, and Redraw
                            ' stays True for the rows that follow.
                            .Redraw = True
                            .Refresh()
                            ' When a row is marked as stopping, it skips the status button and
                            ' row tag steps below and the loop moves on to the next row.
                            ' Skipping is also what keeps the Stopping button from being
                            ' overwritten.
                            Continue For
                        Else
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, $"QueueItem ({udtQueueItemProgressRead.strQueueItemID}) Status -> [NOT STOPPING]", intThreadId:=intThreadId)
                                End If
                            End If
                        End If

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & udtQueueItemProgressRead.strQueueItemID & ") The flag mblnStoppingQueueItem, " &
                                                           "for stopping a queueItem is False",, intThreadId:=intThreadId)
                            End If
                        End If

                    End If

                End If

                ' Every row not marked as stopping gets its status button from its run state.
                ' Completed gets Complete; WaitingToRun, Dispatched and Ready get Ok; Interrupted
                ' gets Pause; the two stopped states and NotScheduled get Cancel.
                Select Case udtQueueItemProgressRead.venmQueueItemRunState
                    Case genmMgrQueueItemRunState.Completed
                        .SetCellInfoButton(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.Complete)
                    Case genmMgrQueueItemRunState.StoppedCanBeRestarted
                        .SetCellInfoButton(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.Cancel)
                    Case genmMgrQueueItemRunState.NotScheduled
                        .SetCellInfoButton(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.Cancel)
                    Case genmMgrQueueItemRunState.WaitingToRun
                        .SetCellInfoButton(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.Ok)
                    Case genmMgrQueueItemRunState.StoppedWithErrors
                        .SetCellInfoButton(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.Cancel)
                    Case genmMgrQueueItemRunState.Dispatched
                        .SetCellInfoButton(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.Ok)
                    Case genmMgrQueueItemRunState.Interrupted
                        .SetCellInfoButton(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.Pause)
                    Case genmMgrQueueItemRunState.Ready
                        .SetCellInfoButton(lngRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.Ok)
                End Select

                ' Ties the row to its CQueueItem from mobjQueueItems so the reselect loop below
                ' can map the row back to its item.
                .SetRowTag(lngRowNumber, Me.mobjQueueItems.QueueItem(udtQueueItemProgressRead.strQueueItemID))
            Next udtQueueItemProgressRead

            ' The saved selection list replaces whatever selection the grid holds now, and the
            ' local copy is then emptied.
            If lstSelectedRows IsNot Nothing Then
                If .SelectedRows.Count > 0 Then
                    .SelectedRows.Clear()
                End If
                .SelectedRows.AddRange(lstSelectedRows)
                lstSelectedRows.Clear()
                lstSelectedRows = Nothing
            End If

            .Redraw = True

            ' Rows are scanned in order, and the first row whose tagged item has
            ' mintLastSelectedQueueItemID is selected. If none matches, no further row is
            ' selected.
            For i As Integer = 1 To .RowCount

                ' The cast expects each row to carry a CQueueItem tag, which both SetRowTag calls
                ' above supply.
                Dim objQueueItem = CType(.GetRowTag(i), DraroRa.CQueueItem)

                If objQueueItem.QueueItemID = mintLastSelectedQueueItemID Then
                    .SetSelectedRow(i, True, True)
                    Exit For
                End If

            Next

        End With

NormalExit:
        ' Cleanup runs with errors ignored, so a failure here cannot re-enter ErrorHandler. The
        ' progress list is emptied and released.
        On Error Resume Next
        If udtQueueItemProgress IsNot Nothing Then
            udtQueueItemProgress.Clear()
            udtQueueItemProgress = Nothing
        End If

        Exit Sub

ErrorHandler:
        ' Err.Number and Err.Description are read first, because the logging call may change Err.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        ' Resume Next returns to the statement after the one that failed, so the loop continues
        ' with that row's remaining cells and with the following rows.
        Resume Next

    End Sub

    ''' <summary>
    ''' Rewrites an existing grid row in place from objQueueItem, without rebuilding the grid or
    ''' checking the current view. intRowNumber must already exist and counts from 1, like the rows
    ''' RefreshView adds. objQueueItem is never reassigned here, even though it is passed ByRef.
    ''' </summary>
    Public Sub UpdateLoadingQueueItem(ByVal intRowNumber As Integer, intThreadId As Integer, ByRef objQueueItem As CQueueItem)

        ' These zero-initialized values are handed to GetProgress, and their values after the call
        ' are not read.
        Dim intIgnore As Integer = 0
        Dim intTotalRecords As Integer = 0
        Dim intMarkedRecords As Integer = 0

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, $"Updating QueueItem [{objQueueItem.Nickname}] Row no. -> {intRowNumber.ToString}{objQueueItem.Nickname}",, intThreadId:=intThreadId)
            End If
        End If

        ' Removes the first loading entry equal to the item's nickname. Exit For stops after one
        ' removal, so a duplicate nickname stays in the list. Removing inside the index loop
        ' causes no skipped index, because the loop ends right away.
        If Me.mlstQueueItemsLoading.Count > 0 Then

            For intIndex As Integer = 0 To Me.mlstQueueItemsLoading.Count - 1
                If objQueueItem.Nickname = Me.mlstQueueItemsLoading.Item(intIndex) Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, $"Removing from mlstQueueItemsLoading row number[{intIndex.ToString}] grid Row number [{intRowNumber.ToString}] Loading -> {objQueueItem.Nickname}", intThreadId:=intThreadId)
                        End If
                    End If
                    Me.mlstQueueItemsLoading.RemoveAt(intIndex)
                    Exit For
                End If
            Next intIndex

        End If


        With ucGrid1

            ' Redraw is off while the cells change and is turned back on with Refresh, so the row
            ' repaints once.
            .Redraw = False

            If Me.mblnShowId Then .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ID), objQueueItem.QueueItemID.ToString)
            .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_NAME), objQueueItem.Nickname)

            ' In the error branch, Data rows keep their computed progress drawn in red, and Solo
            ' rows show 0.
            If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.StoppedWithErrors Then

                If objQueueItem.JobType = FOXEnum.genmMgrJobType.Data Then
                    .SetCellProgressBar(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), objQueueItem.GetProgress(intTotalRecords, intMarkedRecords, intIgnore), ccProgressBar.genmColorMode.Red)
                    .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), Me.mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_DATA"))
                Else
                    .SetCellProgressBar(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), 0, ccProgressBar.genmColorMode.Red)
                    .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), Me.mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO"))
                End If

                .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE), "Non recoverable error")

            Else

                ' Non-error rows are always green here whatever their run state, whereas
                ' RefreshView colours by state. Only Data rows get an estimate, taken from
                ' GetEstimate(False).
                If objQueueItem.JobType = FOXEnum.genmMgrJobType.Data Then
                    .SetCellProgressBar(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), objQueueItem.GetProgress(intTotalRecords, intMarkedRecords, intIgnore), ccProgressBar.genmColorMode.Green)
                    .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE), objQueueItem.GetEstimate(False))
                    .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), Me.mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_DATA"))
                Else
                    .SetCellProgressBar(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), 0, ccProgressBar.genmColorMode.Green)
                    .SetCellText(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), Me.mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO"))
                End If

            End If

            ' The status button is Cancel for items stopped with errors and Ok for every other run state.
            .SetCellInfoButton(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), If(objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.StoppedWithErrors, CGridCell.menmInfoButtonType.Cancel, CGridCell.menmInfoButtonType.Ok))

            ' The bots and issues cells are not written here, so they keep what the row held
            ' before. The row tag is set to this item so later lookups by row find it.
            .SetCellMainIcon(intRowNumber, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_SOURCE), objQueueItem.GetSourceTypeIconKey)
            .SetRowTag(intRowNumber, objQueueItem)

            .Redraw = True
            .Refresh()

        End With

NormalExit:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ' Traces the error when tracing is on, then logs it the same way RefreshView does and
        ' resumes at the next statement, so the remaining cells are still written.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
            End If
        End If
        FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub

End Class
