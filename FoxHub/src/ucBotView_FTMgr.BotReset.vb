' Handles the bot grid's column widths, the rescan of an edited bot, a background reset of stopped
' bots, and pass-through column creation on UcGrid1. Column widths come from the
' GetLengthOfLongest helpers, are raised to a floor of 100 and are written to columns found by
' key. The rescan either reuses or replaces the shared mobjScanBotsThread, depending on how many
' scans it still has. The reset worker holds mobjResetBotsLockObj while it queries and resets each
' bot, then nudges the queue-items thread and marks bots that are not Ready as Stopped. Every
' method sends errors to an ERROR_Renamed label that reports them and uses Resume Next to carry on
' with the following statement.
Imports System.ComponentModel
Imports FoxHub.MySession
Imports FOXControls
Imports FOXDiag
Imports FOXEnum
Imports FOXSession
Imports IxsaZo
Imports DraroRa

Partial Public Class ucBotView_FTMgr
    Inherits System.Windows.Forms.UserControl

#Region "Classes, Structures, Enums..."


#End Region 'Classes, Structures, Enums...

#Region "Functions And Subs"

    ''' <summary>
    ''' Sizes each visible column to its widest text, with a floor of 100, and hides the ID and
    ''' queue-item columns by setting their width to 0. It leaves the grid untouched when there is
    ''' no session or no LanguageEngine.
    ''' </summary>
    Private Sub ResetGridColumnWidths()

        Dim lngTID As Integer
        ' The thread id is passed to both the trace enter and the trace exit, so the two lines can
        ' be matched when several threads trace at once.
        lngTID = System.Threading.Thread.CurrentThread.ManagedThreadId

        Dim intMinimumWidthBotRunState As Integer = 0
        Dim intMinimumWidthBotDetails As Integer = 0
        Dim intMinimumWidthQueueItem As Integer = 0
        Dim intMinimumWidthBot As Integer = 0
        Dim intMinimumWidthUsername As Integer = 0
        ' After the handler runs, Resume Next continues with the statement after the failing one,
        ' so one bad column lookup does not stop the remaining columns from being sized.
        On Error GoTo ERROR_Renamed
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Black, lngTID)
            End If
        End If
        If mobjSession Is Nothing Then
            GoTo EXIT_SUB
        End If

        If mobjSession.LanguageEngine Is Nothing Then
            GoTo EXIT_SUB
        End If

        intMinimumWidthUsername = GetLengthOfLongestUserName()

        If mblnShowQueueItem Then

            ' The queue-item width is only measured when that column is shown. Otherwise it stays
            ' 0, which matches the hidden width set below.
            intMinimumWidthQueueItem = GetLengthOfLongestQueueItemName

        End If

        ' Adds 40 of extra room to the bot column before the floor is applied. For example, a
        ' longest name of 70 gives 110, which stays; a longest name of 50 gives 90, which is
        ' raised to 100.
        intMinimumWidthBot = GetLengthOfLongestBotName() + 40

        intMinimumWidthBotRunState = GetLengthOfLongestStatus()

        intMinimumWidthBotDetails = GetLengthOfLongestDetail(False)

        If mblnShowQueueItem Then

            ' IIf picks the larger of the measured width and 100, so 80 becomes 100 and 130 stays
            ' 130. IIf evaluates both branches, which is harmless here because both are plain
            ' values.
            intMinimumWidthQueueItem = IIf(intMinimumWidthQueueItem > 100, intMinimumWidthQueueItem, 100)
        End If

        ' The same floor of 100 applies to the user name, bot, status and detail columns, whether
        ' or not anything was measured.
        intMinimumWidthUsername = IIf(intMinimumWidthUsername > 100, intMinimumWidthUsername, 100)
        intMinimumWidthBot = IIf(intMinimumWidthBot > 100, intMinimumWidthBot, 100)
        intMinimumWidthBotRunState = IIf(intMinimumWidthBotRunState > 100, intMinimumWidthBotRunState, 100)
        intMinimumWidthBotDetails = IIf(intMinimumWidthBotDetails > 100, intMinimumWidthBotDetails, 100)

        With Me.UcGrid1
            If mblnShowId Then
                ' The code subtracts 1 from ColumnNoByColumnKey before indexing Columns, so the
                ' key lookup is treated as one-based and Columns as zero-based. Every width
                ' assignment below follows the same pattern.
                .Columns.Item(.ColumnNoByColumnKey(mstrCOLUMN_KEY_BOTID) - 1).Width = mintCOLUMN_WIDTH_ID
            Else
                ' Hiding by zero width keeps the column in place, so the column numbers that other
                ' keys resolve to do not shift.
                .Columns.Item(.ColumnNoByColumnKey(mstrCOLUMN_KEY_BOTID) - 1).Width = 0
                ' While the ID is hidden, a sort on index 0 or 1 is moved to index 2, so the grid
                ' is not left sorted on one of its leading columns.
                If .SortedColumnIndex = 1 OrElse .SortedColumnIndex = 0 Then
                    .SortedColumnIndex = 2
                End If
            End If

            If mblnShowQueueItem Then
                .Columns.Item(.ColumnNoByColumnKey(mstrCOLUMN_KEY_QUEUEITEM) - 1).Width = intMinimumWidthQueueItem
            Else
                .Columns.Item(.ColumnNoByColumnKey(mstrCOLUMN_KEY_QUEUEITEM) - 1).Width = 0
            End If
            .Columns.Item(.ColumnNoByColumnKey(mstrCOLUMN_KEY_BOT) - 1).Width = intMinimumWidthBot
            .Columns.Item(.ColumnNoByColumnKey(mstrCOLUMN_KEY_USERNAME) - 1).Width = intMinimumWidthUsername
            .Columns.Item(.ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS) - 1).Width = intMinimumWidthBotRunState
            .Columns.Item(.ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS) - 1).Width = intMinimumWidthBotDetails
        End With

' Reached both after sizing and through the early GoTo. Resume Next here stops a failing trace
' call from jumping back into the handler.
EXIT_SUB:
        On Error Resume Next


        If mobjDiag Is Nothing Then
            Exit Sub
        End If
        If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Black, lngTID)
        End If
        Exit Sub
' Err is copied first so the trace and print calls cannot overwrite the number and description.
' The error is traced in red, reported through MyPrintErr, and then execution resumes after the
' failing statement.
ERROR_Renamed:
        Dim lngErrNo As Integer
        Dim strErrDesc As String
        lngErrNo = Err.Number
        strErrDesc = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNo, strErrDesc, 0, genmTraceLineColor.Red)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNo, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Gets one edited bot rescanned through the shared mobjScanBotsThread, following one of three
    ''' cases. With no thread object, a new one is built for this bot and started. With an object
    ''' whose Count is below 1, that object is replaced by a new one and started. With an object
    ''' that still has scans, the bot is only added through AddScan and nothing new is started.
    ''' </summary>
    Private Sub UpdateBotStatusAfterEdit(ByVal objBot As CBot)
        Dim blnScanIsRunning As Boolean = False
        ' The list holds only the edited bot's computer name. It is used only when a new
        ' CScanBotsThread is constructed; the AddScan path passes the name and ID directly
        ' instead.
        Dim lstBotComputerNames As New List(Of String)
        On Error GoTo ERROR_Renamed

        ' do not want to start All Scans thread for just one bot -> so I'd like to check if the Scan-Thread is already running and
        ' then just add the bot to that running Scan

        lstBotComputerNames.Add(objBot.BotComputerName)
        ' need to make the thread nothing if the number of running scans <= 0 or still running even though the count is greater than 0,
        ' it could actually be finished, if it is finished there is no way to add scans to that thread, hence there is no way to scan
        ' the bot again, if we set it to nothing and start a new "scan", it still scans the existing bots,
        ' if a bot has already been scanned it doesn't scan again -> I think there is a check of serial number and nothing changed
        ' for now we end up unnecessary scanning bots, that is probably Ok, it needs to be checked though that the thread doesn't rescan
        ' changed bots.

        If mobjScanBotsThread Is Nothing Then
            mobjScanBotsThread = New DraroRa.CScanBotsThread(lstBotComputerNames)
            ' scanning Bot is not running 
            If Not mobjDiag Is Nothing Then

                If mobjDiag.IsTraceOn Then

                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjScanBotThread is NOTHING, create a new mbojScanBotThread object.", 0)

                End If

            End If
        Else

            ' A Count below 1 is taken to mean the existing object has no scans left. It is
            ' discarded and not reused, because scans are only added to one that still reports
            ' work.
            If mobjScanBotsThread.Count < 1 Then

                mobjScanBotsThread = Nothing
                mobjScanBotsThread = New DraroRa.CScanBotsThread(lstBotComputerNames)

                If Not mobjDiag Is Nothing Then

                    If mobjDiag.IsTraceOn Then

                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjScanBotThread already exists with NO running scans, destroy the old and recreate a new mobjScanthread object.", 0)

                    End If

                End If

            Else

                ' scan already running
                blnScanIsRunning = True

                If Not mobjDiag Is Nothing Then

                    If mobjDiag.IsTraceOn Then

                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjScanBotThread already exists with running scans", 0)

                    End If

                End If

            End If

        End If

        ' Start is called only when this call created mobjScanBotsThread. It gets the diagnostics
        ' object, the bot collection and the service client, so the scan uses the same objects as
        ' this view.
        If blnScanIsRunning = False Then

            If Not mobjDiag Is Nothing Then

                If mobjDiag.IsTraceOn Then

                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Start a new Scan.", 0)

                End If

            End If

            With mobjScanBotsThread

                Call .Start(mobjDiag, mobjBots, mobjServiceClient, True, "")

            End With

        Else

            If Not mobjDiag Is Nothing Then

                If mobjDiag.IsTraceOn Then

                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Add to an existing Scan.", 0)

                End If

            End If

            With mobjScanBotsThread

                ' Adds the bot to the scan already in progress by computer name and ID. This
                ' avoids starting a second scan thread for a single bot.
                Call .AddScan(objBot.BotComputerName, objBot.BotID)

            End With

        End If

        On Error Resume Next

        ' Cleanup runs under Resume Next, so releasing the list can never re-enter the error
        ' handler.
        lstBotComputerNames = Nothing

        Exit Sub

' Same pattern as the other handlers: the error is traced, printed, and execution resumes after
' the failing statement.
ERROR_Renamed:

        Dim lngErrNo As Integer
        Dim strErrDesc As String

        lngErrNo = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then

            If mobjDiag.IsTraceOn Then

                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNo, strErrDesc, 0, genmTraceLineColor.Red)

            End If

        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNo, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Runs once per call over the list it is handed. A bot already Ready with no detail is skipped.
    ''' Every other bot gets ResetErroredBot, including one whose state query failed. Bots still not
    ''' Ready at the end are marked Stopped, and the list is cleared on every exit path.
    ''' </summary>
    Private Sub ThreadWorker_ResetStoppedBots(ByVal objBotsToReset As Object)
        ' The parameter is typed Object, which fits a parameterized thread start, and CType turns
        ' it back into the bot list. If the argument is not a List(Of CBot), the conversion raises
        ' an error that goes to the handler.
        Dim lstBotsToReset As List(Of CBot) = CType(objBotsToReset, List(Of CBot))
        Dim objErrBot As CBot = Nothing
        Dim objBotClient As CBotClient = Nothing
        Dim intBotCount As Integer = 0
        ' Every run of this worker locks the same shared object, so two workers started close
        ' together reset their lists one after the other, never interleaved.
        Dim objThreadLock As Object = mobjResetBotsLockObj
        On Error GoTo ERROR_Renamed
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Black)
            End If
        End If
        ' A missing or empty list still goes through EXIT_SUB, so the clear and the trace exit
        ' happen on this path too.
        If lstBotsToReset Is Nothing OrElse lstBotsToReset.Count = 0 Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Either mlstBotsToReset is NOTHING or the count -> 0 Exit!", 0, 0, True, genmTraceLineColor.Red)
                End If
            End If
            GoTo EXIT_SUB
        End If

        ' A single CBotClient serves the whole list and is disposed at EXIT_SUB. The manager's exe
        ' version is set on it before any reset is sent.
        objBotClient = New CBotClient
        objBotClient.Diag = mobjDiag
        objBotClient.MgrExeVersion = mobjSession.SessionSettings.GetExeVersionAsString()

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Resetting " & lstBotsToReset.Count.ToString() & " Bots")
            End If
        End If

        ' The lock is held across the whole loop, including every service call, so other code
        ' waiting on mobjResetBotsLockObj waits for the entire list to finish.
        SyncLock objThreadLock

            With lstBotsToReset
                For Each objErrBot In lstBotsToReset

                    intBotCount += 1

                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "(" & intBotCount.ToString() & ") Resetting Bot -> [" & objErrBot.BotComputerName & "]")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef GetBotCurrentRunState(" & objErrBot.BotComputerName & "), the Bot RunState -> " & objErrBot.BotRunState.ToString & ", Bot RunState_Detail -> " & objErrBot.BotRunState_Detail.ToString())
                        End If
                    End If

                    ' GetBotCurrentRunState returns True on success and refreshes the bot's state
                    ' fields, which are read right after. Only Ready together with detail None
                    ' skips the reset. Ready with any other detail is still reset, and so is any
                    ' bot whose query failed.
                    If mobjSession.ServiceClient.GetBotCurrentRunState(objErrBot) Then

                        If objErrBot.BotRunState = genmBotRunState.Ready AndAlso
                        objErrBot.BotRunState_Detail = genmBotRunState_Detail.None Then
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft GetBotCurrentRunState -> NO Restart necessary for  " & objErrBot.BotComputerName & " Bot RunState -> " & objErrBot.BotRunState.ToString & " Bot RunState_Detail -> " & objErrBot.BotRunState_Detail.ToString)
                                End If
                            End If
                            Continue For
                        Else

                            If Not mobjDiag Is Nothing Then

                                If mobjDiag.IsTraceOn Then

                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft GetBotCurrentRunState -> Restart NECESSARY for  " & objErrBot.BotComputerName & " Bot RunState -> " & objErrBot.BotRunState.ToString & " Bot RunState_Detail -> " & objErrBot.BotRunState_Detail.ToString)

                                End If

                            End If

                        End If

                    Else

                        If Not mobjDiag Is Nothing Then

                            If mobjDiag.IsTraceOn Then

                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft GetBotCurrentRunState CALL FAILED -> Assume Restart NECESSARY for  " & objErrBot.BotComputerName & " Bot RunState -> " & objErrBot.BotRunState.ToString & " Bot RunState_Detail -> " & objErrBot.BotRunState_Detail.ToString)

                            End If

                        End If
                    End If

                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef objBotClient.ResetErroredBot(" & objErrBot.BotComputerName & ") Bot RunState -> " & objErrBot.BotRunState.ToString & " Bot RunState_Detail -> " & objErrBot.BotRunState_Detail.ToString)
                        End If
                    End If

                    ' ResetErroredBot returning True leads to a second state query. Its result is
                    ' only traced here, and the final pass below is what acts on it. A False
                    ' result is traced in red and the loop moves on to the next bot.
                    If objBotClient.ResetErroredBot(objErrBot) = True Then

                        ' NO point in doing a scan when resetting bot, as bot is likely lost before the scan can occur
                        If Not mobjDiag Is Nothing Then

                            If mobjDiag.IsTraceOn Then

                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft objBotClient.ResetErroredBot(" & objErrBot.BotComputerName & ") -> the Bot RunState -> " & objErrBot.BotRunState.ToString & " Bot RunState_Detail -> " & objErrBot.BotRunState_Detail.ToString)

                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef GetBotCurrentRunState(" & objErrBot.BotComputerName & ") -> the Bot RunState -> " & objErrBot.BotRunState.ToString & " Bot RunState_Detail -> " & objErrBot.BotRunState_Detail.ToString)

                            End If

                        End If

                        ' This refresh updates the bot's BotRunState, which the pass after the
                        ' lock checks to decide whether the bot becomes Stopped.
                        If mobjSession.ServiceClient.GetBotCurrentRunState(objErrBot) Then

                            If objErrBot.BotRunState = genmBotRunState.Ready AndAlso
                        objErrBot.BotRunState_Detail = genmBotRunState_Detail.None Then

                                If Not mobjDiag Is Nothing Then

                                    If mobjDiag.IsTraceOn Then

                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft GetBotCurrentRunState -> NO Restart necessary for  " & objErrBot.BotComputerName & " Bot RunState -> " & objErrBot.BotRunState.ToString & " Bot RunState_Detail -> " & objErrBot.BotRunState_Detail.ToString)

                                    End If

                                End If

                            Else

                                If Not mobjDiag Is Nothing Then

                                    If mobjDiag.IsTraceOn Then

                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft GetBotCurrentRunState the call to objBotClient.ResetErroredBot(" & objErrBot.BotComputerName & ") FAILED to Reset: BotRunState -> " & objErrBot.BotRunState.ToString & ": BotRunState_Detail -> " & objErrBot.BotRunState_Detail.ToString)

                                    End If

                                End If
                            End If

                        End If
                    Else


                        If Not mobjDiag Is Nothing Then

                            If mobjDiag.IsTraceOn Then

                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft objBotClient.ResetErroredBot(" & objErrBot.BotComputerName & ") returned 'False' and FAILED: Bot RunState_Detail -> " & objErrBot.BotRunState_Detail.ToString, 0, 0, True, genmTraceLineColor.Red)

                            End If

                        End If
                    End If
                Next
            End With
        End SyncLock

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft resetting  " & intBotCount.ToString & " Bots mobjQueueItems.Count -> " & mobjQueueItems.Count.ToString)
            End If
        End If

        ' After the lock is released, the queue-items thread is told to recheck bot availability,
        ' but only when mobjQueueItems holds at least one item.
        If mobjQueueItems.Count > 0 Then

            If Not mobjDiag Is Nothing Then

                If mobjDiag.IsTraceOn Then

                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft resetting  " & intBotCount.ToString & " Bots Bef -> Calling mobjSession.QueueItemsThread.ResetBotAvailable()", 0, 0, False, genmTraceLineColor.Blue)

                End If

            End If

            mobjSession.QueueItemsThread.ResetBotAvailable()

        End If

        ' Runs over every bot in the list, including those skipped as already Ready. Only
        ' BotRunState is checked, not the detail. So a bot whose reset failed and still reports a
        ' non-Ready state becomes Stopped, while a Ready bot keeps Ready whatever its detail is.
        For Each objErrBot In lstBotsToReset
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft restting " & intBotCount.ToString & " bots: [" & objErrBot.BotComputerName & "] BotRunStare -> " & objErrBot.BotRunState.ToString & ", BotRunState_Detail -> " & objErrBot.BotRunState_Detail.ToString & "")
                End If
            End If
            If objErrBot.BotRunState <> genmBotRunState.Ready Then
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to reset Bot: [" & objErrBot.BotComputerName & "] to BotRunState.Ready the current run state is -> " & objErrBot.BotRunState.ToString & " Changing the BotRunState to objBot.BotRunState = genmBotRunState.Stopped")
                    End If
                End If
                objErrBot.BotRunState = genmBotRunState.Stopped
            End If
        Next
' Also the target of the early exit. The client is disposed and the caller's list is cleared under
' Resume Next, so a failure here cannot loop back into the handler.
EXIT_SUB:
        On Error Resume Next
        If Not objBotClient Is Nothing Then
            objBotClient.Dispose()
            objBotClient = Nothing
        End If
        objErrBot = Nothing
        If Not lstBotsToReset Is Nothing Then
            ' Runs on every path, including the early exit for an empty list. Each run is handed
            ' a new list.
            lstBotsToReset.Clear()
        End If
        If mobjDiag Is Nothing Then
            Exit Sub
        End If
        If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Black)
        End If
        Exit Sub
' Unlike the other handlers, this one only prints through MyPrintErr and does not trace. Resume
' Next then continues after the failing statement, which can be the next step inside the loop.
ERROR_Renamed:
        Dim lngErrNo As Integer
        Dim strErrDesc As String
        lngErrNo = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNo, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Passes straight through to UcGrid1.AddColumn. By default the column has width 0 and minimum
    ''' width 0, is resizable, is not sortable or selectable, and has no icons and no tag. Errors
    ''' are printed and then skipped.
    ''' </summary>
    Public Sub AddColumn(ByVal strText As String, Optional ByVal intWidth As Integer = 0, Optional ByVal intMinWidth As Integer = 0, Optional ByVal blnResizeable As Boolean = True, Optional ByVal blnSortable As Boolean = False, Optional ByVal blnSelectable As Boolean = False, Optional ByVal intIconCount As Integer = 0, Optional ByVal objTag As Object = Nothing)

        On Error GoTo ERROR_Renamed

        With UcGrid1

            .AddColumn(strText, intWidth, intMinWidth, blnResizeable, blnSortable, blnSelectable, intIconCount, objTag)

        End With


EXIT_SUB:
        On Error Resume Next

        Exit Sub
ERROR_Renamed:
        Dim lngErrNo As Integer
        Dim strErrDesc As String

        lngErrNo = Err.Number
        strErrDesc = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNo, strErrDesc)
        Resume Next

    End Sub

#End Region 'Functions And Subs

End Class
