' Refreshes one queue item's row in the running-view grid from freshly computed progress data. The
' method reloads the queue item collection, calls CalculateQueueItemProgress for the given ID,
' then finds every grid row whose tag is the matching CQueueItem and rewrites its ID, name,
' progress bar, type, estimate, source icon, bots, issues and status button. It also reads the
' shared stop list and stop flag so that a queue item being stopped shows the undoing button.
' Painting is suspended while the cells change. Errors are logged and execution then resumes at
' the next statement.
Imports ValleMex
Imports FOXDiag
Imports FOXEnum
Imports FOXSession
Imports DraroRa

Partial Public Class ucRunningView_FTMgr
    Inherits System.Windows.Forms.UserControl

    ' CONSTANTS ==================================================================================
    ' RUNNING VIEW COLUMN =============================================================

    ' GLOBALS ====================================================================================

    Public Sub RefreshQueueItem(ByVal intQueueItemID As Integer)

        ' Declared once for the whole method and never reset, so in the non-failed branch an entry
        ' whose state is not listed in the colour Select (such as Executing or Finished) keeps the
        ' colour the previous entry set. On first use it is the enum's zero value.
        Dim venmColorMode As ccProgressBar.genmColorMode
        ' Passed to the stop-related trace calls so their entries record which thread refreshed
        ' the row.
        Dim lngCurThreadID As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Dim strProjectID As String = String.Empty
        Dim strQueueItemRunState As String = String.Empty
        Dim strStoppingError As String = ""
        Dim structQueueItemProgress As List(Of structQueueItemProgress) = Nothing
        Dim arrstrDataSplit() As String = Nothing

        ' Any runtime error jumps to PROC_ERR, which logs it and resumes at the statement after
        ' the one that failed, so one bad cell does not abandon the rest of the refresh.
        On Error GoTo PROC_ERR

        ' Only the Execution and Queue views show this grid layout; in any other view the call
        ' returns before any data is reloaded.
        If mvenmCurrentView <> genmMgrView.genmMgrViewExecution AndAlso mvenmCurrentView <> genmMgrView.genmMgrViewQueue Then
            Exit Sub
        End If

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> mobjQueueItems.RefreshQueueItems() " & intQueueItemID.ToString & ")")
            End If
        End If
        ' Runs before the grid is touched. The CQueueItem objects later written into row tags come
        ' from this same collection.
        mobjQueueItems.RefreshQueueItems()
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> mobjQueueItems.RefreshQueueItems()" & intQueueItemID.ToString & ")")
            End If
        End If

        With Me.ucGrid1
            ' Redraw stays off until every matching row is rewritten, and it is switched back on
            ' together with the explicit Refresh at the end.
            .Redraw = False

            ' Returns a list of progress entries for this ID. Each entry is applied to every
            ' matching row, so if the list has several entries, the last one's values win.
            structQueueItemProgress = CalculateQueueItemProgress(intQueueItemID.ToString())

            'Locating the QueueItem
            For intRow As Integer = 1 To .RowCount
                ' Rows with no tag are skipped. The search does not stop at the first match, so
                ' every row tagged with this ID is updated.
                If CType(.GetRowTag(intRow), CQueueItem) Is Nothing Then
                    Continue For
                End If

                If (CType(.GetRowTag(intRow), CQueueItem).QueueItemID = intQueueItemID) Then

                    'We already located QueueItem in row, now it is updating
                    For Each structProgress As structQueueItemProgress In structQueueItemProgress

                        ' The ID column is written only when the control is set to show IDs.
                        If mblnShowId Then
                            .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ID), structProgress.strQueueItemID, False)
                        End If

                        .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_NAME), structProgress.strName, False)

                        ' A failed item always gets a red bar and the fixed "Non recoverable
                        ' error" estimate, whatever state-based colour the other branch would
                        ' pick.
                        If structProgress.venmQueueItemRunState = genmMgrQueueItemRunState.genmMgrQueueItemRunStateFailed Then
                            If structProgress.venmQueueItemJobType = genmMgrJobType.genmMgrJobTypeDataJob Then
                                Dim intProgress As Integer = 0

                                ' IsNumeric guards the implicit string-to-Integer conversion. For
                                ' example, "42" gives 42, while an empty or text value gives an
                                ' empty bar.
                                If IsNumeric(structProgress.strProgress) = True Then
                                    intProgress = structProgress.strProgress
                                Else
                                    intProgress = 0
                                End If

                                .SetCellProgressBar(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), intProgress, ccProgressBar.genmColorMode.genmColorMode4_Red)
                                'Type
                                .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_DATA", genmLanguage.genmLanguageDefault), False)
                            Else
                                ' A failed item that is not a data job shows an empty red bar and
                                ' the Solo type label.
                                .SetCellProgressBar(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), 0, ccProgressBar.genmColorMode.genmColorMode4_Red)
                                'Type
                                .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO", genmLanguage.genmLanguageDefault), False)
                            End If

                            .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE), "Non recoverable error", False)
                            .SetCellMainIcon(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_SOURCE), structProgress.strSourceIconKey)
                            .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_BOTS), structProgress.strBots, False)
                            .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ISSUES), structProgress.strIssues, True)
                        Else

                            ' Pausing, Paused and Ready give orange; Stopping and Stopped give
                            ' red. This colour is used only by the progress bars in this branch.
                            Select Case structProgress.venmQueueItemRunState
                                Case genmMgrQueueItemRunState.genmMgrQueueItemRunStatePausing
                                    venmColorMode = ccProgressBar.genmColorMode.genmColorMode3_Orange
                                Case genmMgrQueueItemRunState.genmMgrQueueItemRunStateStopping
                                    venmColorMode = ccProgressBar.genmColorMode.genmColorMode4_Red
                                Case genmMgrQueueItemRunState.genmMgrQueueItemRunStateStopped
                                    venmColorMode = ccProgressBar.genmColorMode.genmColorMode4_Red
                                Case genmMgrQueueItemRunState.genmMgrQueueItemRunStatePaused
                                    venmColorMode = ccProgressBar.genmColorMode.genmColorMode3_Orange
                                Case genmMgrQueueItemRunState.genmMgrQueueItemRunStateReady
                                    venmColorMode = ccProgressBar.genmColorMode.genmColorMode3_Orange
                            End Select

                            'Type is 'Data Job'
                            If structProgress.venmQueueItemJobType = genmMgrJobType.genmMgrJobTypeDataJob Then
                                Dim intProgressBarProgress As Integer

                                ' Same numeric guard as in the failed branch, so a non-numeric
                                ' progress string shows as 0.
                                If IsNumeric(structProgress.strProgress) = True Then
                                    intProgressBarProgress = structProgress.strProgress
                                Else
                                    intProgressBarProgress = 0
                                End If

                                .SetCellProgressBar(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), intProgressBarProgress, venmColorMode)

                                'Now I would like to verify if we have none bot (0/0), then not to show the estimate related that kind of bot status
                                ' It will verify to know if we really have bot working on it.
                                arrstrDataSplit = Split(structProgress.strBots, "/")

                                ' A numeric count above zero shows the estimate; a count of 0
                                ' blanks it. If the first part is not numeric, the estimate cell
                                ' keeps its previous text.
                                If IsNumeric(arrstrDataSplit(0)) Then
                                    If arrstrDataSplit(0) > 0 Then
                                        .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE), structProgress.strEstimate, False)
                                    Else
                                        .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ESTIMATE), "", False)
                                    End If
                                End If
                                'Type is Solo
                            Else
                                ' Only Solo jobs get their type label written here. Any other
                                ' non-data job type just gets an empty bar in the state colour.
                                If structProgress.venmQueueItemJobType = genmMgrJobType.genmMgrJobTypeSoloJob Then
                                    .SetCellProgressBar(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), 0, venmColorMode)
                                    'TYPE
                                    .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_TYPE), mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO", genmLanguage.genmLanguageDefault), False)
                                Else
                                    .SetCellProgressBar(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_PROGRESS), 0, venmColorMode)
                                End If
                            End If

                            .SetCellMainIcon(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_SOURCE), structProgress.strSourceIconKey)
                            .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_BOTS), structProgress.strBots, False)
                            .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_ISSUES), structProgress.strIssues, True)

                        End If

                        ' It is needed to know if this queueItem should be stopped
                        If mlstQueueItemToStop IsNot Nothing Then
                            If mblnStoppingQueueItem Then

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & structProgress.strQueueItemID & ") The flag mblnStoppingQueueItem, for stopping a queueItem is True",, , False,,,, lngCurThreadID)
                                    End If
                                End If

                                ' Records whether this entry's ID is in the stop list, so the code
                                ' after the loop can decide whether to skip the normal status
                                ' handling.
                                Dim blnIsStoppingQueueItem As Boolean = False

                                For Each intQueueItemToStopID As Integer In mlstQueueItemToStop

                                    ' The string ID is compared with each integer in the stop list
                                    ' through implicit conversion, and the search ends at the
                                    ' first match.
                                    If structProgress.strQueueItemID = intQueueItemToStopID Then

                                        ' It turns on the STOP icon
                                        .SetCellInfoButton(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.genmInfoButtonTypeUndoing)

                                        ' The row tag is refreshed here because the Continue For
                                        ' below skips the tag assignment at the end of the entry
                                        ' loop.
                                        .SetRowTag(intRow, mobjQueueItems.QueueItem(structProgress.strQueueItemID))

                                        blnIsStoppingQueueItem = True

                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn Then
                                                mobjDiag.AddTraceDivider("=")
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & structProgress.strQueueItemID & ") Status -> [STOPPING]",, , False,,,, lngCurThreadID)
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & structProgress.strQueueItemID & ") Name -> [" & structProgress.strName & "], QueueItemID -> [" & structProgress.strQueueItemID & "]",, , False,,,, lngCurThreadID)
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Progress -> [" & structProgress.strProgress & "], Total Records -> [" & structProgress.strTotalRecords & "]" & ",  UnMarked Records -> [" & structProgress.strUnMarkedRecords & "]" & ",  Marked Records -> [" & structProgress.strMarkedRecords & "]",, , False,,,, lngCurThreadID)
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Estimate -> [" & structProgress.strEstimate & "],  QueueItemRunState -> [" & structProgress.venmQueueItemRunState.ToString & "]",, , False,,,, lngCurThreadID)
                                                mobjDiag.AddTraceDivider("=")
                                            End If
                                        End If

                                        Exit For
                                    End If
                                Next

                                If blnIsStoppingQueueItem Then
                                    ' Moves on to the next progress entry. This keeps the undoing
                                    ' button from being replaced by the run-state button below.
                                    Continue For
                                Else

                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & structProgress.strQueueItemID & ") Status -> [NOT STOPPING]",, , False,,,, lngCurThreadID)
                                        End If
                                    End If
                                End If
                            Else

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & structProgress.strQueueItemID & ") The flag mblnStoppingQueueItem, for stopping a queueItem is False",, , False,,,, lngCurThreadID)
                                    End If
                                End If

                            End If
                        End If

                        ' Sets the status button from the run state. Executing, Finished and Ready
                        ' show the Paused button type; Stopped, Paused and Failed show the Queued
                        ' type; Pausing shows Pausing.
                        Select Case structProgress.venmQueueItemRunState

                            Case genmMgrQueueItemRunState.genmMgrQueueItemRunStatePausing
                                .SetCellInfoButton(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.genmInfoButtonTypePausing)
                            Case genmMgrQueueItemRunState.genmMgrQueueItemRunStateStopping
                                ' Same [STOPPING] icon as a queue item being stopped above
                                .SetCellInfoButton(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.genmInfoButtonTypeUndoing)
                            Case genmMgrQueueItemRunState.genmMgrQueueItemRunStateStopped
                                ' this ones is not correct, it needs icon [STOPPING], not [STOP]
                                .SetCellInfoButton(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.genmInfoButtonTypeQueued)
                            Case genmMgrQueueItemRunState.genmMgrQueueItemRunStateExecuting 'Executing
                                .SetCellInfoButton(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.genmInfoButtonTypePaused)
                            Case genmMgrQueueItemRunState.genmMgrQueueItemRunStatePaused
                                .SetCellInfoButton(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.genmInfoButtonTypeQueued)
                            Case genmMgrQueueItemRunState.genmMgrQueueItemRunStateFailed 'Failed
                                .SetCellInfoButton(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.genmInfoButtonTypeQueued)
                            Case genmMgrQueueItemRunState.genmMgrQueueItemRunStateFinished 'Completed
                                .SetCellInfoButton(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.genmInfoButtonTypePaused)
                            Case genmMgrQueueItemRunState.genmMgrQueueItemRunStateReady 'Pending
                                .SetCellInfoButton(intRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_RUNVIEW_STATUS), CGridCell.menmInfoButtonType.genmInfoButtonTypePaused)
                        End Select

                        ' Rebinds the row to the current CQueueItem from the refreshed collection.
                        ' Later refreshes and the row-tag check above then read its updated data.
                        .SetRowTag(intRow, mobjQueueItems.QueueItem(structProgress.strQueueItemID))

                    Next 'End Loop QueueItemProgress structure

                End If 'Is the right QueueItem
            Next

            ' Redraw is turned back on before the explicit Refresh so the rewritten cells are
            ' painted in one pass.
            .Redraw = True
            .Refresh()

        End With

        ' From here on, errors are ignored so that the cleanup cannot re-enter the error handler.
        On Error Resume Next

        ' The list is Nothing if the method stopped before CalculateQueueItemProgress ran, so it
        ' is only cleared when it exists.
        If structQueueItemProgress IsNot Nothing Then
            structQueueItemProgress.Clear()
            structQueueItemProgress = Nothing
        End If

        ' Keeps the normal path from falling into the error handler below.
        Exit Sub

PROC_ERR:
        ' The number and description are copied right away, because later calls can reset Err.
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Returns to the statement after the one that failed. Inside the row loop this continues
        ' with the next cell update, so a partly refreshed row can result.
        Resume Next
    End Sub

End Class
