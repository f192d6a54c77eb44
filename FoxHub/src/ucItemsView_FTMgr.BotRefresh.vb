Imports System.ComponentModel
Imports System.Reflection
Imports FOXConstants.MyConstants
Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXSession
Imports DraroRa

Partial Public Class ucItemsView_FTMgr
    Inherits System.Windows.Forms.UserControl

    '================================ CONSTANTS FOR COLUMN KEYS
    '================================ END CONSTANTS FOR COLUMN KEYS

    '============================================ MEMBER VARIABLES

    '= True when we have at least one bot with queue item assigned and running.

#Region " CalculateGridColumnWidths() "

    ' Measures the longest bot run state detail and returns the width in pixels.
    Private Function GetLengthOfLongestDetail(Optional ByVal blnByGraphics As Boolean = False) As Integer
        '===================================== VARIABLES
        Dim strLongest As String = String.Empty
        Dim fnt As Font = Nothing
        Dim g As Graphics

        '===================================== START
        If blnByGraphics Then
            fnt = Me.ucGrid1.Font
        Else
            fnt = New Font("Segoe UI", 10)
        End If
        g = Me.CreateGraphics

        On Error GoTo ErrorHandler
        GetLengthOfLongestDetail = 0

        '= Loop through each BOT in mobjSession.Bots.
        '= * If some other BOT detail is longer, it becomes the 
        '= longest BOT detail.
        For Each objBot As CBot In mobjSession.Bots.Values
            ' The candidate is chosen by character count, not pixel width, and only the winner is
            ' measured. For example, "Closing program" (15 chars) beats "Ready" (5 chars) even if
            ' narrow glyphs make it render shorter.
            If mobjSession.FriendlyBotRunState_DetailText(objBot.BotRunState_Detail).Length > strLongest.Length Then
                strLongest = mobjSession.FriendlyBotRunState_DetailText(objBot.BotRunState_Detail)
            End If
        Next

        If blnByGraphics Then
            ' With blnByGraphics the text is measured in the grid's own font through GDI+.
            ' Otherwise it is measured in Segoe UI 10 through TextRenderer, and the two can give
            ' different widths for the same text. Ceiling rounds a fractional width up, so 87.3
            ' becomes 88.
            GetLengthOfLongestDetail = CInt(Math.Ceiling(g.MeasureString(strLongest, fnt).Width))
        Else
            GetLengthOfLongestDetail = Convert.ToInt32(Math.Ceiling(TextRenderer.MeasureText(strLongest, fnt).Width))
        End If

        On Error Resume Next
        If Not blnByGraphics Then fnt.Dispose()
        fnt = Nothing
        g.Dispose()
        g = Nothing

        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrMsg, 0, genmTraceLineColor.RedBrush)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        ' Resume Next continues with the statement after the one that failed. The function then
        ' returns whatever width was assigned so far, which is 0 if the loop or the measuring
        ' failed.
        Resume Next
    End Function

    ' Measures the longest job name and returns the width in pixels.
    Private Function GetLengthOfLongestJobName() As Integer
        '===================================== VARIABLES
        Dim strLongest As String = String.Empty
        Dim sizMeasure As Size
        Dim fnt As New Font("Segoe UI", 10)   ' Used to measure the text size in the grid.

        '===================================== START

        On Error GoTo ErrorHandler
        GetLengthOfLongestJobName = 0

        '= Loop through each JOB in mobjSession.Jobs.
        '= * If some other JOB name is longer, it becomes the 
        '= longest JOB name.
        For Each objJob As CJob In mobjSession.Jobs.Values
            ' Only a strictly longer name replaces the current one, so among names of equal length
            ' the first one in the collection is kept.
            If objJob.JobName.Length > strLongest.Length Then strLongest = objJob.JobName
        Next

        sizMeasure = TextRenderer.MeasureText(strLongest, fnt)
        GetLengthOfLongestJobName = sizMeasure.Width

        On Error Resume Next
        fnt.Dispose()
        fnt = Nothing

        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrMsg, 0, genmTraceLineColor.RedBrush)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        Resume Next
    End Function

    ' Measures the longest status and returns the width in pixels.
    Private Function GetLengthOfLongestStatus() As Integer
        '===================================== VARIABLES
        Dim strLongest As String = String.Empty
        Dim sizMeasure As Size
        Dim fnt As New Font("Segoe UI", 10)   ' Used to measure the text size in the grid.

        '===================================== START

        On Error GoTo ErrorHandler
        GetLengthOfLongestStatus = 0

        '= Loop through each BOT in mobjSession.Bots.
        '= * If some other BOT status is longer, it becomes the 
        '= longest BOT status.
        For Each objBot As CBot In mobjSession.Bots.Values
            If mobjSession.FriendlyBotRunStateText(objBot.BotID, objBot.BotRunState).Length > strLongest.Length Then
                strLongest = mobjSession.FriendlyBotRunStateText(objBot.BotID, objBot.BotRunState)
            End If
        Next

        sizMeasure = TextRenderer.MeasureText(strLongest, fnt)
        ' Ten pixels of padding are added to the measured text, so a 120-pixel status returns 130.
        GetLengthOfLongestStatus = sizMeasure.Width + 10

        On Error Resume Next
        fnt.Dispose()
        fnt = Nothing

        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrMsg, 0, genmTraceLineColor.RedBrush)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        Resume Next
    End Function

#End Region


    ' DO command = DoCmd
    ' Event handler = Event

#Region " ShowQueueItem Property and it's functions "

    ' If any bots have a queue item assigned to them return True
    Private Function IsBotWithOwnerQueueItem() As Boolean
        '======================================= START
        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
        End If

        ' The result stays False when mobjBots is empty or when every bot with an owner queue item
        ' is in one of the excluded states below.
        IsBotWithOwnerQueueItem = False

        '= Loop through Bots in FoxTechMgr and check 
        '= that at least one has an owner queue item
        For Each objBot As CBot In mobjBots.Values
            If objBot.OwnerQueueItem IsNot Nothing Then
                '= If bot is running but has a 'special' message, DON'T show the queue item.
                If (objBot.BotRunState_Detail = genmBotRunState_Detail.RUNNING_CLOSING_PROGRAM) OrElse (objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_SHUTDOWN_DO_NOT_RESET_AFTER_SHUTDOWN) Then
                    '= Don't show the queue item because the bot is running some 'special' status or detail
                    Continue For
                Else
                    ' One qualifying bot is enough, so the loop stops at the first match.
                    IsBotWithOwnerQueueItem = True
                    Exit For
                End If
            End If
        Next

        On Error Resume Next
        If mobjDiag Is Nothing Then Exit Function
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrMsg, 0, genmTraceLineColor.RedBrush)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        ' After an error the loop resumes, so the result reflects only the bots checked without
        ' error.
        Resume Next

    End Function

#End Region

    Private Sub HandleAddButtonClick()
        On Error GoTo ErrorHandler

        ' The Add button's action depends on which view is current. Views other than Bots and Jobs
        ' only log a message.
        Select Case mvenmCurrentView
            Case genmViewCenterViewFTMgr.ItemsView_FTMgr_Bots
                DoCmd_AddBotPrompt()
            Case genmViewCenterViewFTMgr.ItemsView_FTMgr_Jobs
                DoCmd_SelectJobType()
            Case Else
                MyPrintMsg(MethodBase.GetCurrentMethod(), "Add code here.")
        End Select

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        Resume Next
    End Sub

    Private Sub HandleScanBotsComplete()
        On Error Resume Next

        ' The field is cleared after Dispose so that a repeated call finds Nothing and does
        ' nothing.
        If mobjScanBotsThread IsNot Nothing Then
            mobjScanBotsThread.Dispose()
            mobjScanBotsThread = Nothing
        End If

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        Resume Next
    End Sub

    '= Determine if a refresh is necessary
    Private Function RefreshBotView(ByVal venmRunState As genmBotRunState) As Boolean

        '=================================================== VARIABLES
        Dim blnRefreshView As Boolean = False

        On Error GoTo ErrorHandler
        ' The function returns True only when this call rebuilt the Bots grid through SwitchView.
        ' Callers can use that to skip their own redraw.
        RefreshBotView = False

        '================================================== FUNCTION
        Select Case venmRunState

            '==================================================== QUEUE ITEM COLUMN DISPLEAYED ONLY CERTAIN STATUSES
            Case genmBotRunState.STILL_ALIVE_BOT_RUNNING_JOB, genmBotRunState.STILL_ALIVE_BOT_PAUSED_QUEUE_ITEM, genmBotRunState.STILL_ALIVE_BOT_PAUSED_JOB, genmBotRunState.STILL_ALIVE_BOT_RUNNING_JOB_QUEUE_ITEM, genmBotRunState.STILL_ALIVE_BOT_SHUTDOWN_DO_NOT_RESET_AFTER_SHUTDOWN
                '= If queue item column is not being displayed, display it, now 
                '= that a bot is running a queue item
                If Not mblnShowQueueItem Then
                    '= A Queue Item is now being run
                    '= Set the blnShowQueueItem flag.
                    mblnShowQueueItem = True
                    '= Redisplay this entire grid now that we need to show two columns
                    '  --> To do this, call SwitchView with ViewID = 1
                    If mvenmCurrentView = genmViewCenterViewFTMgr.ItemsView_FTMgr_Bots Then
                        ' This case only ever turns the queue item column on. It sets the flag
                        ' without consulting IsBotWithOwnerQueueItem, so a bot in
                        ' STILL_ALIVE_BOT_SHUTDOWN_DO_NOT_RESET_AFTER_SHUTDOWN turns the column on
                        ' here even though that function ignores such bots.
                        Me.SwitchView(genmViewCenterViewFTMgr.ItemsView_FTMgr_Bots, True)
                        blnRefreshView = True
                    End If
                End If
                '==================================================== QUEUE ITEM COLUMN RE-CALCULATED FOR OTHER STATUSES
            Case genmBotRunState.STILL_ALIVE_BOT_RUNNING, genmBotRunState.STILL_ALIVE_BOT_READY, genmBotRunState.STILL_ALIVE_BOT_SELECTING_QUEUE_ITEM, genmBotRunState.STILL_ALIVE_BOT_SHUTDOWN, genmBotRunState.NOT_RUNNING_BOT_SHUTDOWN_COMPLETE, genmBotRunState.NOT_RUNNING_FOLDER_WATCH_SHUTDOWN_COMPLETE
                '= If any run state was displayed and it is now updated to a different
                '  state, then re-calculate if the Queue Item should be displayed
                '= Re-calculate the display of blnShowQueueItem
                Dim blnPrevShowQueueItem As Boolean = mblnShowQueueItem
                '= See if the queue item should be displayed or not
                mblnShowQueueItem = IsBotWithOwnerQueueItem()
                ' The grid is rebuilt only when the flag actually changed, which avoids a full
                ' redraw on every state update. The flag itself is updated whatever the current
                ' view is, and only the rebuild is limited to the Bots view.
                If mblnShowQueueItem <> blnPrevShowQueueItem Then
                    '= The Queue Item column setting has changed!
                    If mvenmCurrentView = genmViewCenterViewFTMgr.ItemsView_FTMgr_Bots Then
                        Me.SwitchView(genmViewCenterViewFTMgr.ItemsView_FTMgr_Bots, True)
                        blnRefreshView = True
                    End If
                End If
        End Select

        ' Run states not listed in either case leave the flag and the grid as they were and return
        ' False.
        RefreshBotView = blnRefreshView

        '================================================== EXIT
        On Error Resume Next
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        Resume Next
    End Function

    Private Sub RefreshBotStatus(objBot As CBot)
        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
        End If

        DoCmd_RefreshBotStateOnLoad(objBot)

        On Error Resume Next
        If mobjDiag Is Nothing Then Exit Sub
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrMsg, 0, genmTraceLineColor.RedBrush)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        Resume Next
    End Sub

    ''' <summary>
    ''' This clears the grid and rebuilds every row from mobjBots, then optionally highlights a row
    ''' by position or by BotID. It only acts when the Bots view is current.
    ''' </summary>
    Private Sub RefreshBotDisplay(Optional ByVal blnClearHighlightedRow As Boolean = False,
                                  Optional ByVal blnHighlightRow As Boolean = False, Optional intRowToHighlight As Integer = 0,
                                  Optional ByVal blnHighlightedBotByID As Boolean = False, Optional intBotIDToHighlight As Integer = 0,
                                  Optional ByVal blnShowID As Boolean = False)
        '=================================================== VARIABLES 
        Dim intNewRow As Integer = 0
        Dim strStatus As String = String.Empty
        Dim objQueueItem As CQueueItem = Nothing
        Dim objAssignedRecord As CAssignedRecord = Nothing
        Dim strDetails As String = String.Empty

        On Error GoTo ErrorHandler

        If mvenmCurrentView = genmViewCenterViewFTMgr.ItemsView_FTMgr_Bots Then
            With Me.ucGrid1

                '=================================================== START
                .Redraw = False
                '================================ CLEAR ALL ROWS
                .RemoveAllRows()

                '= Loop through Bots in FoxTechMgr and draw a row for each Bot
                '  in the grid.
                For Each objBot As CBot In mobjBots.Values
                    '= Add a new row in the worksheet for the new Bot
                    .AddRow()
                    '= Keep track of which row is being changed so it
                    '  can easily be set as the selected row.
                    intNewRow = .RowCount
                    ' Rows are 1-based: after AddRow, RowCount is the number of the row just
                    ' added.
                    .SetRowTag(intNewRow, objBot)

                    '= If set to display Object ID then display it 
                    If mblnShowId = True Then .Cell(intNewRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOTID)).Text = objBot.BotID.ToString

                    '= Display the current Queue Item under which the bot is running
                    If mblnShowQueueItem Then
                        '= Only show the OWNER Queue Item particularly when RESETTING
                        If (objBot.OwnerQueueItem IsNot Nothing) Then
                            ' Only the bot's owner queue item is shown, so a bot being reset still
                            ' shows the item it belongs to.
                            .Cell(intNewRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_QUEUEITEM)).Text = objBot.OwnerQueueItem.Nickname
                        Else
                            .Cell(intNewRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_QUEUEITEM)).Text = ""
                        End If
                    End If

                    ' Display the Bot Computer Name
                    .Cell(intNewRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOT)).Text = objBot.BotComputerName

                    '= Status: Set Run/Pause/Stop status, if running test or production mode, and record number being processed.
                    strStatus = objBot.BotRunState.ToString
                    ' Status starts as the enum name of the run state. For these states, when the
                    ' owner queue item has a data engine and an assigned record for this bot, the
                    ' record position is appended, for example
                    ' "STILL_ALIVE_BOT_RUNNING_JOB_QUEUE_ITEM - Record 12 of 500". If any of those
                    ' pieces is missing, the plain enum name is shown.
                    If (objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_RUNNING_JOB_QUEUE_ITEM) OrElse
                    (objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_PAUSED_QUEUE_ITEM) OrElse
                    (objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_PAUSED_JOB) OrElse
                    (objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_SHUTDOWN_DO_NOT_RESET_AFTER_SHUTDOWN) OrElse
                    (objBot.BotRunState = genmBotRunState.NOT_RUNNING_BOT_SHUTDOWN_COMPLETE) OrElse
                        (objBot.BotRunState = genmBotRunState.NOT_RUNNING_FOLDER_WATCH_SHUTDOWN_COMPLETE) Then
                        '= Use a CObject with a reference to a CQueueItem
                        objQueueItem = objBot.OwnerQueueItem
                        If objQueueItem IsNot Nothing Then
                            If objQueueItem.DataEng IsNot Nothing Then
                                '= Add record number information to strStatus.
                                objAssignedRecord = objQueueItem.AssignedRecords.AssignedRecordByBotID(objBot.BotID)
                                If objAssignedRecord IsNot Nothing Then
                                    strStatus = strStatus & " - Record " & objAssignedRecord.AssignedRecordNumber & " of " & objQueueItem.DataEng.RecordCount
                                End If
                            End If
                        End If
                    ElseIf (objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_SHUTDOWN_RESET_AFTER_SHUTDOWN) Then
                        ' A bot being reset after shutdown shows RESETTING instead of its enum
                        ' name, and its Details cell is left blank below.
                        strStatus = "RESETTING"
                    End If
                    .Cell(intNewRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Text = strStatus

                    '= Details
                    If (objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_SHUTDOWN_RESET_AFTER_SHUTDOWN) Then
                        strDetails = ""
                    Else
                        strDetails = mobjSession.FriendlyBotRunState_DetailText(objBot.BotRunState_Detail)
                    End If
                    .Cell(intNewRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS)).Text = strDetails

                    .SetRowNotes(intNewRow, objBot.Notes)
                Next 'Bots

                ' Rows are sorted after they are filled, so a row number passed in
                ' intRowToHighlight refers to the sorted order, not the order of mobjBots.
                .RefreshRowSort()

                ' If desired, clear the highlighted row after the refresh.
                If blnClearHighlightedRow Then .ClearGridHighlights()

                '= Highlighting of the correct record selected goes here.
                If blnHighlightRow Then
                    ' A row number past the end of the grid selects the last row instead. An empty
                    ' grid selects nothing.
                    If .RowCount >= intRowToHighlight Then
                        .SetSelectedRow(intRowToHighlight, False, True)
                        .ScrollRowIntoView(intRowToHighlight)
                    Else
                        ' Assume the bot to highlight is the last row.
                        If .RowCount > 0 Then .SetSelectedRow(.RowCount)
                    End If
                End If

                '= Highlight the correct BOT
                '= Find the correct BotID to highlight.
                If blnHighlightedBotByID Then
                    ' This search runs after any highlight by row number. It selects the first row
                    ' whose tagged bot has the given BotID, and selects nothing if no row matches.
                    For intRow As Integer = 1 To .RowCount
                        If CType(.GetRowTag(intRow), CBot).BotID = intBotIDToHighlight Then
                            .SetSelectedRow(intRow, True, True)
                            .ScrollRowIntoView(intRow)
                            Exit For
                        End If
                    Next
                End If

                '= Set the Redraw object to true in order to draw the grid with the new results
                .Redraw = True
                ' Redraw is switched off during the rebuild and only turned back on here, so the
                ' grid is painted once with the finished rows.
                .Refresh()

            End With
        End If

        '=================================================== EXIT
        '= Release objects
        On Error Resume Next
        objQueueItem = Nothing
        objAssignedRecord = Nothing

        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrMsg, 0, genmTraceLineColor.RedBrush)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        Resume Next
    End Sub

    ''' <summary>
    ''' This updates the cells of the existing row or rows for one bot without adding or removing
    ''' rows. If no row carries that BotID, nothing changes apart from the redraw. Every row is
    ''' scanned, so each row tagged with that BotID is updated.
    ''' </summary>
    Public Sub Event_RefreshBotDisplay(ByVal intBotID As Integer)

        '=================================================== VARIABLES 
        Dim intBotRow As Integer = 0
        Dim strStatus As String = String.Empty
        Dim objQueueItem As CQueueItem = Nothing
        Dim objAssignedRecord As CAssignedRecord = Nothing
        Dim objBot As CBot = Nothing

        On Error GoTo ErrorHandler

        If mvenmCurrentView = genmViewCenterViewFTMgr.ItemsView_FTMgr_Bots Then
            With Me.ucGrid1

                '=================================================== START
                .Redraw = False

                '=Find the bot row in the grid, display and update information.
                For intBotRow = 1 To Me.ucGrid1.RowCount

                    ' Every row tag is expected to be a CBot. RefreshBotDisplay always sets one.
                    If CType(.GetRowTag(intBotRow), CBot).BotID <> intBotID Then Continue For

                    objBot = CType(.GetRowTag(intBotRow), CBot)

                    '= If set to display Object ID then display it 
                    If mblnShowId = True Then .Cell(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOTID)).Text = objBot.BotID.ToString
                    '= Display the current Queue Item under which the bot is running
                    If mblnShowQueueItem Then
                        '= Only show the OWNER Queue Item particularly when RESETTING.
                        If objBot.OwnerQueueItem IsNot Nothing Then
                            .Cell(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_QUEUEITEM)).Text = objBot.OwnerQueueItem.Nickname
                        Else
                            .Cell(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_QUEUEITEM)).Text = ""
                        End If
                    End If

                    ' Display the Bot Computer Name
                    .Cell(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOT)).Text = objBot.BotComputerName

                    '= Status: Set Run/Pause/Stop status, if running test or production mode, and record number being processed.
                    strStatus = objBot.BotRunState.ToString

                    ' This uses the same rule as the full rebuild: the record position is appended
                    ' only when the owner queue item, its data engine and this bot's assigned
                    ' record all exist.
                    If objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_RUNNING_JOB_QUEUE_ITEM OrElse
                        objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_PAUSED_QUEUE_ITEM OrElse
                        objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_PAUSED_JOB OrElse
                        objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_SHUTDOWN_DO_NOT_RESET_AFTER_SHUTDOWN OrElse
                        objBot.BotRunState = genmBotRunState.NOT_RUNNING_BOT_SHUTDOWN_COMPLETE OrElse
                        objBot.BotRunState = genmBotRunState.NOT_RUNNING_FOLDER_WATCH_SHUTDOWN_COMPLETE Then
                        '= Use a CObject with a reference to a CQueueItem
                        objQueueItem = objBot.OwnerQueueItem
                        If objQueueItem IsNot Nothing Then
                            If objQueueItem.DataEng IsNot Nothing Then
                                '= Add record number information to strStatus.
                                objAssignedRecord = objQueueItem.AssignedRecords.AssignedRecordByBotID(objBot.BotID)
                                If objAssignedRecord IsNot Nothing Then
                                    strStatus = strStatus & " - Record " & objAssignedRecord.AssignedRecordNumber & " of " & objQueueItem.DataEng.RecordCount
                                End If
                            End If
                        End If
                    ElseIf objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_SHUTDOWN_RESET_AFTER_SHUTDOWN Then
                        strStatus = "RESETTING"
                    End If

                    .Cell(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Text = strStatus
                    If .Cell(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Text <> "" Then
                        ' The status column is widened only when this cell is narrower than the
                        ' longest status of all bots plus padding. Each check remeasures every
                        ' bot's status text.
                        If .GetCellBounds(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Width < GetLengthOfLongestStatus() Then
                            .AutosizeColumn(.ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS) - 1)
                        End If
                    End If

                    .Cell(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS)).Text =
                        If(objBot.BotRunState = genmBotRunState.STILL_ALIVE_BOT_SHUTDOWN_RESET_AFTER_SHUTDOWN, "", mobjSession.FriendlyBotRunState_DetailText(objBot.BotRunState_Detail))
                    If .Cell(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS)).Text <> "" Then
                        ' The details width is measured in the grid's own font through GDI+, while
                        ' the status width above uses Segoe UI 10 through TextRenderer.
                        If .GetCellBounds(intBotRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS)).Width < GetLengthOfLongestDetail(True) Then
                            .AutosizeColumn(.ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS) - 1)
                        End If
                    End If

                    .SetRowNotes(intBotRow, objBot.Notes)
                Next 'Bots

                '= Set the Redraw object to true in order to draw the grid with the new results
                .Redraw = True
                .Refresh()

            End With
        End If

        '=================================================== EXIT
        '= Release objects
        On Error Resume Next
        objQueueItem = Nothing
        objAssignedRecord = Nothing

        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrMsg, 0, genmTraceLineColor.RedBrush)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        Resume Next

    End Sub

    '= Trace an error message raised by a module-level class loaded in mobjSession.
    Private Sub HandleSessionError(ByVal strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)

        On Error GoTo ErrorHandler
        ' Errors are traced through the session's own diagnostics object, not mobjDiag, so they
        ' are recorded even when mobjDiag was never set.
        If mobjSession.Diag IsNot Nothing Then
            If mobjSession.Diag.IsTraceOn Then mobjSession.Diag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNum, strMsg, 0, genmTraceLineColor.RedBrush)
        End If

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        Resume Next
    End Sub

    ''' <summary>
    ''' This unmarks completed records and clears the RPA results in a queue item's database when
    ''' any completed records were counted at startup. Depending on settings, it may ask the user
    ''' first.
    ''' </summary>
    Private Sub InitializeQueueItemDataBase(ByRef objQueueItem As CQueueItem,
                                            Optional ByVal blnSuppressMessages As Boolean = False)
        Dim objImport As New FOXControls.CImport
        Dim csrPointer As Cursor
        Dim blnDbError As Boolean = False
        ' The cursor is saved before anything can fail, so CleanUp can always restore it,
        ' including after the early exits.
        csrPointer = Cursor.Current

        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
        End If

        '=False: User chooses NOT to unmark records when prompted in a msg-box window
        '=True: Automatically unmark all records in the Queue Item's Database

        If objQueueItem Is Nothing OrElse objQueueItem.DataEng Is Nothing Then GoTo CleanUp

        ' Nothing is unmarked when CompletedRecordsOnStartUp is zero or negative. Only a trace
        ' line is written.
        If objQueueItem.CompletedRecordsOnStartUp > 0 Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Before adding this QueueItem there are " & objQueueItem.CompletedRecordsOnStartUp.ToString() & " completed records in the database and blnSuppressMessages is " & blnSuppressMessages.ToString())
            End If
            '= RESET all completed records in args.dataEng ?
            '= Automatically set so that the user is NOT prompted for unmarking.
            If mobjDiag Is Nothing OrElse Not mobjDiag.UnmarkQueueItemRecords Then

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjDiag.UnmarkQueueItemRecords = " & mobjDiag.UnmarkQueueItemRecords & " -> Do NOT automatically Unmark all records in the Queue Item's Database")
                End If

                '= Prompt the User as to whether or not RECORDS should be Unmarked in the Queue Item's Database.
                If Not blnSuppressMessages Then
                    ' DefaultButton2 makes No the default, so pressing Enter keeps the records
                    ' marked. Any answer other than Yes leaves the database untouched.
                    If MsgBox("Some records have been run '" & objQueueItem.DataEng.DatabaseName & "'." & vbCrLf & "Would you like to unmark all records?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Warning") <> MsgBoxResult.Yes Then
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The User has chosen to Not unmark Records after being prompted")
                        End If
                        GoTo CleanUp
                    End If
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The User has chosen to UNMARK Records after being prompted")
                    End If
                End If
            Else
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mobjDiag.UnmarkQueueItemRecords = " & mobjDiag.UnmarkQueueItemRecords & " -> Automatically Unmark all records in the Queue Item's Database")
                End If

            End If

            ' A database that was closed is opened, unmarked and closed again, so it ends in the
            ' state it was found. An already open database is unmarked and left open.
            If Not objQueueItem.DataEng.IsOpen Then ' Database to work on is not open
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The database '" & objQueueItem.FullDataPath & "' is not OPEN!")
                End If

                objImport = New FOXControls.CImport

                ' The wait cursor stays in place until CleanUp restores the saved cursor.
                Cursor.Current = Cursors.WaitCursor

                With objImport
                    .ControlCore = mobjSession
                    .CurrentUser = mobjSession.CurrentUser

                    .DataEng = objQueueItem.DataEng
                    .DataImport = mobjSession.DataImport
                    .EngineTokens = mobjSession.EngineTokens
                    .DemoMode = False
                End With
                ' If the database cannot be opened, nothing is unmarked and
                ' CompletedRecordsOnStartUp keeps its startup value.
                blnDbError = False
                If objImport.OpenDatabase(mobjSession.FTWin32Helper.FinishPath(objQueueItem.DataEng.DatabasePath, objQueueItem.DataEng.DatabaseName)) Then
                    With objQueueItem.DataEng
                        .UnmarkRecords()
                        .ClearRPA_Result()
                        .CloseDatabase()
                    End With
                    If Not blnDbError Then objQueueItem.CompletedRecordsOnStartUp = 0
                    If objQueueItem.CompletedRecordsOnStartUp = 0 Then
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "SUCCESSFULLY unmarked All records!")
                        End If
                    Else
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FAILED to unmark all records.",,, True)
                        End If
                    End If
                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FAILED to open the database to UNMARK All records.",,, True)
                    End If
                End If
            Else ' Database to work on is open
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The database '" & objQueueItem.FullDataPath & "' is OPEN!")
                End If
                '= Unmark all records.
                blnDbError = False
                With objQueueItem.DataEng
                    .UnmarkRecords()
                    .ClearRPA_Result()
                End With
                If Not blnDbError Then objQueueItem.CompletedRecordsOnStartUp = 0

                If objQueueItem.CompletedRecordsOnStartUp = 0 Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "SUCCESSFULLY unmarked All records!")
                    End If
                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FAILED to unmark all records.",,, True)
                    End If
                End If
            End If

        Else
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "There are NO MARKED records in the Database '" & objQueueItem.FullDataPath & "'.")
            End If
        End If
        '= Release objects.

CleanUp:
        ' CleanUp is reached both by falling through and by the GoTo exits above. Errors here are
        ' ignored so that the cursor is always restored.
        On Error Resume Next
        If objImport IsNot Nothing Then
            objImport = Nothing
        End If
        Cursor.Current = csrPointer
        csrPointer = Nothing
        If mobjDiag Is Nothing Then Exit Sub
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrMsg As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrMsg, 0, genmTraceLineColor.RedBrush)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrMsg)
        blnDbError = True
        ' Resume Next continues after the failed statement. For example, if UnmarkRecords raises
        ' an error, ClearRPA_Result and CloseDatabase still run and CompletedRecordsOnStartUp
        ' keeps its value.
        Resume Next

    End Sub

End Class
