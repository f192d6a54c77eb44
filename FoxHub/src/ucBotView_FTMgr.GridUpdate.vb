' Keeps this control's bot grid in step with the bot collection and the bots' run states, and
' handles the control's mouse, theme, diagnostics, scan and queue events. UpdateGrid matches the
' grid rows to mobjBots by adding and removing rows and filling their columns. Outside
' initialisation it then starts GetStatusForBots on a background thread, while
' UpdateGridWithBotStatus fills the status column from each row's tagged CBot. The Show*MenuItem
' functions decide whether menu items appear, based on the run states of the selected rows.
' Handlers that may run on other threads call Invoke to reach the UI thread before touching the
' control, and most methods log errors through MyPrintErr and the trace object, then Resume Next.
Imports ValleMex
Imports FOXControls
Imports FOXDiag
Imports FOXEnum
Imports FOXSession
Imports DraroRa
Imports FOXThemes
Imports System.Threading


Partial Public Class ucBotView_FTMgr
    Inherits UserControl

#Region " Constants "

#End Region

#Region " Fields "

#End Region

#Region " Common UC methods "

    ''' <summary>
    ''' With blnInit True, the queue item, status and details cells get a "refreshing" placeholder;
    ''' with False, they are filled from the bot, and statuses are then requested in the background.
    ''' An intBotID of -1 refreshes every row, and any other value limits the column refresh to that
    ''' bot's row. Adding and removing rows always covers all bots, whatever intBotID is.
    ''' </summary>
    Public Sub UpdateGrid(ByVal blnInit As Boolean, Optional ByVal intBotID As Integer = -1)

        Dim intThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim intForRow As Integer
        Dim strDetail As String = String.Empty
        Dim strDetails As String = String.Empty
        Dim i As Integer
        Dim intCurrentBotID As Integer
        Dim objBot As CBot
        Dim dicCurrentBotIDs As Dictionary(Of Integer, Boolean)
        Dim lstDeletedBotIDs As List(Of Integer)

        ' On an error, control goes to L1, which logs it and resumes at the next statement, so one
        ' bad row or cell does not abort the rest of the refresh.
        On Error GoTo L1

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)

        With UcGrid1

            ' Repainting is switched off while many cells change and is switched back on at the
            ' end of the method.
            .Redraw = False

            '''''''''''''''' REMOVE ITEMS FROM GRID '''''''''''''''''''''''''''''''''''''''''''''''''''

            dicCurrentBotIDs = New Dictionary(Of Integer, Boolean)

            ' Grid rows run from 1 to RowCount. Each bot ID already shown starts as False, meaning
            ' it has not yet been found in mobjBots. If the grid showed the same ID twice, Add
            ' would raise an error, which the handler logs before resuming.
            For i = 1 To .RowCount
                intCurrentBotID = CInt(.Cell(i, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOTID)).Text)
                dicCurrentBotIDs.Add(intCurrentBotID, False)
            Next i

            ' Bots already in the grid are marked True. Any other bot gets a new row at the end,
            ' tagged with its CBot and showing its ID as text, so the loops below can find it.
            ' Example: the grid shows 3 and 5 and the collection holds 5 and 7, giving {3:False,
            ' 5:True, 7:True}, and a row for 7 is appended.
            For Each objBot In mobjBots.Values

                If dicCurrentBotIDs.Keys.Contains(objBot.BotID) Then
                    dicCurrentBotIDs(objBot.BotID) = True
                Else
                    dicCurrentBotIDs.Add(objBot.BotID, True)
                    .AddRow()
                    intForRow = .RowCount
                    .SetRowTag(intForRow, objBot)
                    .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOTID)).Text = objBot.BotID.ToString
                End If

            Next objBot

            '''''''''''''' tag all the bots that dont still exist
            lstDeletedBotIDs = New List(Of Integer)

            ' Collects the IDs still marked False, which are bots shown in the grid but no longer
            ' in mobjBots; in the example above that is only 3.
            For i = 1 To .RowCount
                intCurrentBotID = CInt(.Cell(i, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOTID)).Text)
                If dicCurrentBotIDs(intCurrentBotID) = False Then lstDeletedBotIDs.Add(intCurrentBotID)
            Next i

            ' Each pass removes one matching row and then starts scanning again from row 1,
            ' because RemoveRow shifts the later row numbers and lowers RowCount.
            While lstDeletedBotIDs.Count > 0
                ' remove each bot that no longer exists
                For i = 1 To .RowCount
                    intCurrentBotID = CInt(.Cell(i, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOTID)).Text)
                    If lstDeletedBotIDs.Contains(intCurrentBotID) Then
                        .RemoveRow(i)
                        lstDeletedBotIDs.Remove(intCurrentBotID)
                        Exit For
                    End If
                Next i
            End While

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            For i = 1 To .RowCount

                ' From here on, each row is identified by the bot in its tag rather than by its
                ' text. The bot is then looked up again in mobjBots, so the tag set below points
                ' at the current object.
                intCurrentBotID = CType(.GetRowTag(i), CBot).BotID
                objBot = mobjBots(intCurrentBotID)

                intForRow = i

                ' When a single bot was requested, every other row is skipped by jumping to the
                ' label before Next.
                If intBotID <> -1 AndAlso intBotID <> intCurrentBotID Then
                    GoTo Continue_Next
                End If

                '' if there is a specific queue item, then only add its bot rows
                If mvenmBotViewMode = menmBotViewMode.QueueItem_Bots AndAlso Me.QueueItemContainsBotID(objBot.BotID) = False Then

                Else

                    ' In queue-item mode, rows for bots outside that queue item are left as they
                    ' are; every other row gets its tag and cells rewritten.
                    .SetRowTag(intForRow, objBot)

                    If mblnShowId Then .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOTID)).Text = objBot.BotID.ToString

                    ' The queue item column is only written when it is shown. It holds the
                    ' placeholder during initialisation, otherwise the owner queue item's
                    ' nickname, or blank when the bot has no owner.
                    If blnInit = True AndAlso mblnShowQueueItem Then
                        .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_QUEUEITEM)).Text = mobjSession.Lang("UC_BOTVIEW_GRID_REFRESHING", genmLanguage.English) & "..."
                    Else
                        If mblnShowQueueItem Then
                            If objBot.OwnerQueueItem IsNot Nothing Then
                                .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_QUEUEITEM)).Text = objBot.OwnerQueueItem.Nickname
                            Else
                                .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_QUEUEITEM)).Text = ""
                            End If
                        End If
                    End If

                    .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOT)).Text = objBot.BotComputerName

                    ' Only a Robot-type Windows user shows its actual username; any other type
                    ' shows the localised "active" label instead.
                    If objBot.WindowsUser = genmWindowsUser.Robot Then
                        .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_USERNAME)).Text = objBot.WindowsUsername
                    Else
                        .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_USERNAME)).Text = mobjSession.Lang("UC_BOTVIEW_GRID_ACTIVE", genmLanguage.English)
                    End If

                    ' This method writes the status only as the initialisation placeholder; real
                    ' statuses come from UpdateGridWithBotStatus. A non-empty status in a cell
                    ' narrower than the longest status widens the column. Every autosize call in
                    ' this file passes the column number minus one.
                    If blnInit = True Then .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Text = mobjSession.Lang("UC_BOTVIEW_GRID_REFRESHING", genmLanguage.English) & "..."
                    If .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Text <> "" Then
                        If .GetCellBounds(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Width < Me.GetLengthOfLongestStatus() Then .AutosizeColumn(.ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS) - 1)
                    End If

                    If blnInit = True Then
                        .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS)).Text = mobjSession.Lang("UC_BOTVIEW_GRID_REFRESHING", genmLanguage.English) & "..."
                    Else
                        ' A resetting bot gets a blank detail, and so it also skips the
                        ' column-width check below.
                        If objBot.BotRunState = genmBotRunState.Resetting Then
                            strDetail = ""
                        Else
                            strDetail = mobjSession.FriendlyBotRunState_DetailText(objBot.BotRunState_Detail)
                        End If
                        .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS)).Text = strDetail
                    End If
                    If .Cell(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS)).Text <> "" Then
                        If .GetCellBounds(intForRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS)).Width < Me.GetLengthOfLongestDetail(True) Then .AutosizeColumn(.ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS) - 1)
                    End If

                    ' Row notes are copied from the bot on every refresh, including
                    ' initialisation.
                    .SetRowNotes(intForRow, objBot.Notes)

                End If

Continue_Next:

            Next

            ' Widths are reset and sorting is reapplied only after all row changes, since new rows
            ' were appended at the end, out of sort order.
            Call ResetGridColumnWidths()

            .RefreshRowSort()

            ' Outside initialisation, GetStatusForBots runs through BeginInvoke on a thread-pool
            ' thread with the same bot filter, and this method does not wait for it. During
            ' initialisation the grid is redrawn straight away.
            If blnInit = False Then

                Dim hdlGetStates As GetStatusForBotsDelegate = AddressOf Me.GetStatusForBots
                hdlGetStates.BeginInvoke(intBotID, Nothing, Nothing)

            Else
                .Redraw = True
                .Refresh()
            End If

            .Redraw = True
            .Refresh()

        End With

        ' From here on, errors are ignored so that the trace exit is still attempted.
        On Error Resume Next

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)

        Exit Sub

L1:

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Sub

    ''' <summary>
    ''' Writes the status column for every row, or only for the row whose tagged bot has the ID
    ''' intBotIDParam when it is not -1. The bot is read from the row tag, so rows must already
    ''' carry the CBot tags set by UpdateGrid.
    ''' </summary>
    Public Sub UpdateGridWithBotStatus(ByVal intBotIDParam As Integer)

        Dim intThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim i As Integer
        Dim objBot As CBot
        Dim intBotID As Integer = 0
        Dim objQueueItem As CQueueItem = Nothing
        Dim objAssignedRecord As CAssignedRecord = Nothing
        Dim blnBotInvalid As Boolean = False
        Dim strStatus As String = ""

        On Error GoTo L0

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)

        With UcGrid1

            .Redraw = False

            For i = 1 To .RowCount

                intBotID = DirectCast(.GetRowTag(i), CBot).BotID

                If intBotIDParam <> -1 AndAlso intBotIDParam <> intBotID Then
                    GoTo Continue_Next
                End If

                blnBotInvalid = False
                ' A bot listed in mlstInvalidUsersForBots shows as offline whatever its run state
                ' is; when the list is Nothing, no bot is treated as invalid.
                If IsNothing(Me.mlstInvalidUsersForBots) = False Then
                    If Me.mlstInvalidUsersForBots.Contains(intBotID) Then blnBotInvalid = True
                End If

                If blnBotInvalid Then
                    .Cell(i, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Text = mobjSession.Lang("UC_BOTVIEW_GRID_OFFLINE", genmLanguage.English)
                Else
                    objBot = DirectCast(.GetRowTag(i), CBot)
                    ' The status text starts as the run state's enum name. For the six active
                    ' states, it gains record progress when the owner queue item has a data engine
                    ' and an assigned record for this bot. Example: a Running bot on record 4 of a
                    ' 120-record data engine shows "Running - Record 4 of 120".
                    strStatus = objBot.BotRunState.ToString

                    If objBot.BotRunState = FOXEnum.genmBotRunState.Running _
                    OrElse objBot.BotRunState = FOXEnum.genmBotRunState.AddedToQueue _
                    OrElse objBot.BotRunState = FOXEnum.genmBotRunState.MonitorEmail _
                    OrElse objBot.BotRunState = FOXEnum.genmBotRunState.MonitorProcess _
                    OrElse objBot.BotRunState = FOXEnum.genmBotRunState.Paused _
                    OrElse objBot.BotRunState = FOXEnum.genmBotRunState.Waiting Then

                        objQueueItem = objBot.OwnerQueueItem
                        If objQueueItem IsNot Nothing Then
                            If objQueueItem.DataEng IsNot Nothing Then
                                objAssignedRecord = objQueueItem.AssignedRecords.AssignedRecordByBotID(objBot.BotID)
                                If objAssignedRecord IsNot Nothing Then
                                    strStatus &= " - Record " & CStr(objAssignedRecord.AssignedRecordNumber) & " of " & CStr(objQueueItem.DataEng.RecordCount)
                                End If
                            End If
                        End If

                    ElseIf objBot.BotRunState = FOXEnum.genmBotRunState.Resetting Then

                        ' A resetting bot shows a fixed upper-case label; any state not tested
                        ' here keeps its plain enum name.
                        strStatus = "RESETTING"

                    End If


                    .Cell(i, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Text = strStatus

                End If

                ' The width check runs for offline rows too, so a long offline label can also
                ' widen the column.
                If .Cell(i, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Text <> "" Then
                    If .GetCellBounds(i, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS)).Width < Me.GetLengthOfLongestStatus() Then .AutosizeColumn(.ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS) - 1)
                End If
Continue_Next:

            Next

            ' Only repainting is switched back on here; unlike UpdateGrid, this method does not
            ' call Refresh.
            .Redraw = True

        End With

        On Error Resume Next

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(),,, intThreadID)

        Exit Sub

L0:

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Sub

    ''' <summary>
    ''' Returns True only when exactly one row is selected and that row's bot is Running.
    ''' SelectedRows holds grid row numbers, which are passed to GetRowTag.
    ''' </summary>
    Public Function ShowPauseBotMenuItem() As Boolean

        On Error GoTo L0

        ShowPauseBotMenuItem = False
        Dim i As Integer

        With UcGrid1

            ' A selection of zero or of several rows jumps straight to the exit, so the result
            ' stays False.
            If .SelectedRows.Count <> 1 Then
                GoTo L1
            End If

            For i = 0 To .SelectedRows.Count - 1
                If DirectCast(.GetRowTag(.SelectedRows(i)), CBot).BotRunState = genmBotRunState.Running Then
                    ShowPauseBotMenuItem = True
                    Exit For
                End If
            Next i

        End With

L1:

        On Error Resume Next

        Exit Function

L0:

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Function

    ''' <summary>
    ''' Returns True only when at least one row is selected and none of the selected bots is
    ''' Resetting. Example: Running plus Paused gives True; Running plus Resetting gives False, and
    ''' so does a single Resetting bot.
    ''' </summary>
    Public Function ShowResetBotMenuItem() As Boolean

        Dim blnActiveBots As Boolean = False
        Dim blnInActiveBots As Boolean = False
        Dim blnshow As Boolean = False

        On Error GoTo L1

        ShowResetBotMenuItem = False
        Dim i As Integer

        With UcGrid1

            If .SelectedRows.Count = 0 Then
                GoTo L0
            End If

            ' The loop stops as soon as both kinds of bot have been seen, because the result can
            ' no longer change.
            For i = 0 To .SelectedRows.Count - 1
                If DirectCast(.GetRowTag(.SelectedRows(i)), CBot).BotRunState <> genmBotRunState.Resetting Then
                    blnActiveBots = True
                Else
                    blnInActiveBots = True
                End If
                If blnInActiveBots AndAlso blnActiveBots Then
                    Exit For
                End If
            Next i

        End With

        If blnInActiveBots AndAlso blnActiveBots Then
            GoTo L0
        End If

        If blnInActiveBots Then
            GoTo L0
        End If

        If blnActiveBots Then
            blnshow = True
        End If

' All early exits arrive here, and the result is taken from blnshow, which is only set when every
' selected bot is active; every other path returns False.
L0:

        On Error Resume Next

        ShowResetBotMenuItem = blnshow

        Exit Function

L1:

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Function

    ''' <summary>
    ''' Uses the same single-selection rule as the pause item, but checks for the Paused state.
    ''' </summary>
    Public Function ShowResumeBotMenuItem() As Boolean
        On Error GoTo L0
        ' default to false
        ShowResumeBotMenuItem = False
        Dim i As Integer

        With Me.UcGrid1

            If .SelectedRows.Count <> 1 Then
                GoTo L1
            End If

            For i = 0 To .SelectedRows.Count - 1
                If DirectCast(.GetRowTag(.SelectedRows(i)), CBot).BotRunState = genmBotRunState.Paused Then
                    ShowResumeBotMenuItem = True
                    Exit For
                End If
            Next i

        End With

L1:

        On Error Resume Next

        Exit Function

L0:

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Function

#End Region

#Region " Common UC event handlers "

    ''' <summary>
    ''' When the theme changes, it is applied again and the control is invalidated so that it
    ''' repaints in the new colours.
    ''' </summary>
    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged

        On Error GoTo L0
        On Error Resume Next

        Call ApplyTheme()
        Me.Invalidate()

        Exit Sub

L0:

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Sub

    ''' <summary>
    ''' Passes the new diagnostics tools mode on to Handled_DiagnosticModeChanged.
    ''' </summary>
    Private Sub mobjDiag_DiagToolsModeChanged(ByVal venmDiagToolsMode As genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged

        On Error GoTo L0
        On Error Resume Next

        Call Handled_DiagnosticModeChanged(venmDiagToolsMode)

        Exit Sub

L0:

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Sub

#Region " Bottom Toolbar "

    ''' <summary>
    ''' Records which mouse button was pressed, for the painting code; a middle or other button
    ''' leaves mblnRightClick unchanged. Presses are ignored while the control is disabled.
    ''' </summary>
    Private Sub ucBotView_FTMgr_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown

        On Error GoTo L0

        If Not Me.Enabled Then Exit Sub

        If e.Button = Windows.Forms.MouseButtons.Left Then
            mblnRightClick = False
        End If

        If e.Button = Windows.Forms.MouseButtons.Right Then
            mblnRightClick = True
        End If

        mblnMouseDown = True

        Me.Invalidate()

        On Error Resume Next

        Exit Sub

L0:

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)

        Resume Next

    End Sub

    ''' <summary>
    ''' Clears the hover and pressed state when the pointer leaves, so the painted toolbar shows no
    ''' highlighted button.
    ''' </summary>
    Private Sub ucBotView_FTMgr_MouseLeave(sender As Object, e As System.EventArgs) Handles Me.MouseLeave

        On Error GoTo L0

        mblnMouseDown = False
        mblnAddButtonHovered = False
        mstrActiveButton_Name = String.Empty

        Me.Invalidate()

        On Error Resume Next

        Exit Sub

L0:

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)

        Resume Next

    End Sub

    ''' <summary>
    ''' Hit-tests the add button first and then the custom button hotspots, and the first match
    ''' wins. The matched rectangle is kept so that MouseUp can check it. A hotspot with no entry in
    ''' mdicButtonNames is named "UNKNOWN_" followed by its location.
    ''' </summary>
    Private Sub ucBotView_FTMgr_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove

        Dim blnPreviouslyHovered As Boolean = mblnAddButtonHovered
        Dim blnHovered As Boolean = False
        Dim strPreviousActive As String = mstrActiveButton_Name

        On Error GoTo L0
        If Not Me.Enabled Then Exit Sub

        If mrectAddButtonHotspot.Contains(e.Location) Then
            mblnAddButtonHovered = True
            mstrActiveButton_Name = mstrADDBUTTON_NAME
            mrectActiveButton_HotSpot = mrectAddButtonHotspot
            blnHovered = True
        Else
            mblnAddButtonHovered = False
            For Each rectTest As Rectangle In Me.mlstbuttonHotSpots
                If rectTest.Contains(e.Location) Then
                    blnHovered = True
                    mrectActiveButton_HotSpot = rectTest
                    If mdicButtonNames.ContainsKey(rectTest) Then
                        mstrActiveButton_Name = mdicButtonNames(rectTest)
                    Else
                        mstrActiveButton_Name = "UNKNOWN_" & rectTest.Location.ToString
                    End If
                    Exit For
                End If
            Next
        End If

        If blnHovered = False Then
            mstrActiveButton_Name = ""
            mblnAddButtonHovered = False
            ' Setting the Rectangle structure to Nothing gives an empty rectangle, which contains
            ' no point, so a MouseUp made away from any button does nothing.
            mrectActiveButton_HotSpot = Nothing
            Me.Cursor = Cursors.Default
        Else
            Me.Cursor = Cursors.Hand
        End If

        ' Repaints only when the active button changes, not on every mouse move.
        If strPreviousActive <> mstrActiveButton_Name Then Me.Invalidate()

        On Error Resume Next

        Exit Sub

L0:

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)

        Resume Next

    End Sub

    ''' <summary>
    ''' Acts only if the pointer is released inside the hotspot that MouseMove last made active. A
    ''' release on the add button calls the add handler, and a release on any other hotspot counts
    ''' as a custom button click.
    ''' </summary>
    Private Sub ucBotView_FTMgr_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp

        On Error GoTo L0

        If Not Me.Enabled Then Exit Sub

        ' need to check if the active mouse down button is still active
        If mrectActiveButton_HotSpot.Contains(e.Location) Then

            If mrectAddButtonHotspot.Contains(e.Location) Then
                Call HandleAddButton_Clicked()
            End If

            If mrectAddButtonHotspot.Contains(e.Location) = False Then
                Call HandleCustomButton_Clicked()
            End If

        End If

        On Error Resume Next

        Exit Sub

L0:

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)

        Resume Next

    End Sub

#End Region

    ''' <summary>
    ''' Runs HandleScanBotsComplete on the UI thread through a synchronous Invoke when it is called
    ''' from another thread. It then raises ScanBotsComplete on the calling thread once that
    ''' handling has finished. Nothing happens if the scan thread object has already been cleared.
    ''' </summary>
    Private Sub mobjScanBotsThread_ScansComplete(sender As Object, e As EventArgs) Handles mobjScanBotsThread.ScansComplete

        On Error GoTo L0

        Dim objSerial As New Object

        On Error GoTo L0

        If mobjScanBotsThread Is Nothing Then
            GoTo L1
        End If

        SyncLock objSerial
            If Me.InvokeRequired Then
                Dim hdlScansCompleted As New Action(AddressOf Me.HandleScanBotsComplete)
                Me.Invoke(hdlScansCompleted)
            Else
                Me.HandleScanBotsComplete()
            End If
        End SyncLock

        RaiseEvent ScanBotsComplete()

L1:

        On Error Resume Next

        Exit Sub

L0:

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Sub

    ''' <summary>
    ''' Errors in this handler go only to the trace, through the Catch block, and MyPrintErr is not
    ''' called.
    ''' </summary>
    Private Sub mobjBots_BotRunStateChanged(sender As Object, intBotID As Integer) Handles mobjBots.BotRunStateChanged

        Dim intThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim hdlUpdateBotState As Action(Of Integer) = Nothing
        Dim hdlCheckBotRunState As Func(Of genmBotRunState, Boolean) = Nothing
        Dim enmBotRunState As genmBotRunState = Nothing
        Dim objSerial As New Object
        Dim strBotName As String = String.Empty
        Dim enmDetail As genmBotRunState_Detail = Nothing

#Region "Different Events - BotView"

        Try

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID)

            ' do this before we try to lock the botview, as lock may take a second or two while the form refreshes
            ' backup thread should still be free to check for automation down Alerts!
            If sender IsNot Nothing Then
                ' The sender is cast to the CBots collection to read the changed bot's state,
                ' detail and name before any UI work. A sender of any other type raises an
                ' exception, which the Catch block logs.
                Dim objBot As CBot = DirectCast(sender, CBots).Item(intBotID)
                enmBotRunState = objBot.BotRunState
                enmDetail = objBot.BotRunState_Detail
                strBotName = objBot.BotComputerName
            End If

            ' Alerts for AutomationIsDown are sent before the view check below, so they go out
            ' even when the bot grid is not the current view.
            If enmBotRunState = FOXEnum.genmBotRunState.AutomationIsDown AndAlso mobjSession IsNot Nothing AndAlso mobjSession.SendAlerts Then
                mobjSession.HandleBotAlerts(enmBotRunState, enmDetail, strBotName, intBotID)
            End If

            ' Only the Dashboard and Bots views refresh the bot display; any other view stops
            ' here.
            If mvenmCurrentView <> genmMgrView.Dashboard AndAlso mvenmCurrentView <> genmMgrView.Bots Then
                Exit Sub
            End If

            SyncLock objSerial

                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef -> RefreshBotDisplay() -> Bot(" & intBotID & IIf(mobjBots.Bot(intBotID) IsNot Nothing, ", " & mobjBots.Bot(intBotID).BotComputerName, "").ToString & ")", 0, 0, False, genmTraceLineColor.Black, True, False, intThreadID)

                If Me.InvokeRequired Then
                    hdlCheckBotRunState = AddressOf Me.RefreshBotView
                    ' RefreshBotView runs on the UI thread, and Invoke returns its Boolean as an
                    ' Object, hence the cast. When it returns False, only this bot's display is
                    ' refreshed through Event_RefreshBotDisplay, also on the UI thread.
                    If DirectCast(Me.Invoke(hdlCheckBotRunState, enmBotRunState), Boolean) = False Then
                        hdlUpdateBotState = AddressOf Me.Event_RefreshBotDisplay
                        Me.Invoke(hdlUpdateBotState, intBotID)
                    End If
                ElseIf Me.RefreshBotView(enmBotRunState) = False Then
                    Me.Event_RefreshBotDisplay(intBotID)
                End If

                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> RefreshBotDisplay() -> Bot(" & intBotID & IIf(mobjBots.Bot(intBotID) IsNot Nothing, ", " & mobjBots.Bot(intBotID).BotComputerName, "").ToString & ")", 0, 0, False, genmTraceLineColor.Black, True, False, intThreadID)

            End SyncLock

        Catch ex As Exception

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Error = '" & ex.ToString & "'", 0, 0, False, genmTraceLineColor.Black, True, False, -1)

        Finally

            hdlUpdateBotState = Nothing
            hdlCheckBotRunState = Nothing
            objSerial = Nothing

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadID)

        End Try

#End Region

    End Sub

    ''' <summary>
    ''' Reacts only when this control is bound to a queue item with the same ID as the completed one
    ''' and is in queue-item mode, and then runs HandleQueueItemEvent on the UI thread.
    ''' </summary>
    Private Sub mobjQueueItems_QueueItemCompletedRecord(sender As Object, e As CQueueItem) Handles mobjQueueItems.QueueItemCompletedRecord

        On Error GoTo L0

        If mobjQueueItem Is Nothing Then
            GoTo L1
        End If

        If e.QueueItemID = mobjQueueItem.QueueItemID Then

            If mvenmBotViewMode = menmBotViewMode.QueueItem_Bots Then

                If Me.InvokeRequired Then
                    Dim hdlHandleQueueItemEvent As New Action(AddressOf Me.HandleQueueItemEvent)
                    Me.Invoke(hdlHandleQueueItemEvent)
                Else
                    Me.HandleQueueItemEvent()
                End If

            End If

        End If

L1:

        On Error Resume Next

        Exit Sub

L0:

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description,,,)

        Resume Next

    End Sub

#End Region


End Class
