Option Compare Binary
Option Explicit On
Option Strict On

Imports System.IO.Compression
Imports System.Reflection
Imports System.Windows
Imports ValleMex
Imports ValleMex.ccToolbar
Imports FOXConstants.modConstants
Imports FOXControls
Imports FOXDiag.modDiag
Imports FOXEncrypt.modEncrypt
Imports FOXEnum
Imports FOXEnum.modenmBots
Imports FOXEnum.modenmEncryption
Imports FOXEnum.modenmSchedule
Imports FOXEnum.modenmTrace
Imports FOXEnum.modenmMgr
Imports FOXHubAlerts.modHubAlerts
Imports FOXLanguage
Imports FOXProject.CProject
Imports FOXSession
Imports FOXSession.CMgrConfig
Imports FOXSession.CMgrSession
Imports MibeVik
Imports GalvaTor
Imports DraroRa
Imports System.Threading
Imports DraroRa.CBot
Imports DraroRa.CBots
Imports LandeZa.CMySQL
Imports FoxHubAPI
Imports FoxHubAPI.CAppAPIClient


Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

#Region "Private Declarations"
#Region "Constants"
#End Region



#End Region

#Region "Methods"



    Private Sub HandleMainNavBar_Click(ByVal venmKey As genmMgrView)
        ' A failing step is skipped and the next one still runs, so the theme is applied even if
        ' SwitchView fails.
        On Error GoTo PROC_ERR
        '' If User enters the same view, return
        If mvenmCurrentMgrView = venmKey AndAlso mvenmCurrentMgrView <> genmMgrView.All_Bots OrElse venmKey = genmMgrView.All_Bots AndAlso
                    mvenmCurrentMgrView = genmMgrView.All_Bots AndAlso ucBotView_FTMgr1.BotView_Mode = ucBotView_FTMgr.menmBotViewMode.All_Bots Then
            ' AndAlso binds tighter than OrElse, so this exits when the same view other than
            ' All_Bots is clicked again, or when All_Bots is clicked while it already shows all
            ' bots. Clicking All_Bots while it shows one queue item's bots falls through, so the
            ' full list comes back.
            Exit Sub
        End If
        '' Get Current View State, if is Queue Item Bot view , Set Back To All Bots to save memory
        If mvenmCurrentMgrView = genmMgrView.All_Bots Then
            ' Leaving the bot view, including to open email settings, resets it first.
            With ucBotView_FTMgr1
                .ResetBotView()
            End With
        End If

        Select Case venmKey
            Case genmMgrView.All_Bots
                '' Mark Next View State
                With ucBotView_FTMgr1
                    ' Add_Project also puts the bot view back to All_Bots, so the next visit there
                    ' shows every bot.
                    .BotView_Mode = ucBotView_FTMgr.menmBotViewMode.All_Bots
                End With
                With ucMainNavBar1
                    .CurrentMgrView = venmKey
                End With
                SwitchView(venmKey, Nothing)
            Case genmMgrView.Add_Project
                '' Mark Next View State
                With ucBotView_FTMgr1
                    .BotView_Mode = ucBotView_FTMgr.menmBotViewMode.All_Bots
                End With
                With ucMainNavBar1
                    .CurrentMgrView = venmKey
                End With
                SwitchView(venmKey, Nothing)
            Case genmMgrView.Email_Settings
                ' Email_Settings never becomes the current view. The nav bar's existing view is
                ' shown again afterwards.
                ShowEmailSetting()
                SwitchView(ucMainNavBar1.CurrentMgrView, Nothing)
            Case Else
                With ucMainNavBar1
                    .CurrentMgrView = venmKey
                End With
                SwitchView(venmKey, Nothing)
        End Select
        ' The theme is reapplied after every switch.
        ucMainNavBar1.Theme = mobjTheme
        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc)
        Resume Next
    End Sub
    Private Sub HandleQueueItemCompletedRecord(ByVal objQueueItem As CQueueItem)
        Dim intThreadId = Thread.CurrentThread.ManagedThreadId
        Dim intTotalDatabaseCount As Integer = 0
        Dim intCompletedRecordCount As Integer = 0
        Dim intActiveBotsCount As Integer = 0
        Dim intProgress As Integer = 0
        Dim blnQueueItemRemoved As Boolean = False
        Dim timeDeleteSpan As TimeSpan = New TimeSpan
        Dim strDeleteDate As String = String.Empty
        Dim objProgress As New Object
        Dim objBotNames As List(Of String)
        Dim lstBotIDs As List(Of Integer)
        Dim objDataProjectHistoricalEntry As CDataProjectHistory.CDataProjectHistoricalEntry

        Try
            ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Black, intThreadId)
            End If
            ' Lock This Function To 1 Thread To Avoid Corruption Of the Objects
            SyncLock objQueueItem
                ' Check If All Database Records Have Been Completed and if Not set to run to end of project and if not multirecord run to end of project

                With objQueueItem
                    If .JobType = genmMgrJobType.Trigger_Project Then
                        SyncLock objProgress
                            intProgress = .GetProgress(intTotalDatabaseCount, intCompletedRecordCount, intActiveBotsCount)
                        End SyncLock
                    End If
                    ' and if not multirecord run to end of project

                    If .JobType = genmMgrJobType.Trigger_Project AndAlso intProgress = 100 AndAlso Not .QueueItemRunState = genmMgrQueueItemRunState.Is_Completed AndAlso Not .RunAfterTask OrElse
                        .JobType = genmMgrJobType.Data_Project AndAlso .QueueItemRunState = genmMgrQueueItemRunState.Is_Completed Then
                        ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
                        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, _
                                "All database records have been COMPLETED for the CQueueItem(" & objQueueItem.QueueItemID & ") object! Mark the CQueueItem's Run State as COMPLETED, log it in History, remove it from " &
                                "mobjQueueItems and FTManager.tblQueueItems.",
                                0, 0, False, genmTraceLineColor.Black, True, False, intThreadId)
                        End If
                        ' Get the ensuing TimeSpan choice in the QueueItem
                        If GetDeleteQueueItemTimeSpan(timeDeleteSpan) Then
                            ' A delete time span is configured, so the item is flagged and its
                            ' delete date is worked out from it. A failed save to tblQueueItems is
                            ' only traced, and completion carries on.
                            objQueueItem.DeletQueueItemAfterTimeSpan = True
                            objQueueItem.CalculateDeleteDate(timeDeleteSpan, strDeleteDate)
                            If Not mobjMgrConfig.SaveQueueItemDeleteDate(objQueueItem.QueueItemID, strDeleteDate) Then
                                If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                          "The QueueItem -> (" & objQueueItem.Nickname & ", " & objQueueItem.QueueItemID & ") failed to save the " &
                                                              "delete date [" & strDeleteDate & "] to tblQueueItems",
                                                          0, 0, True, genmTraceLineColor.Black, True, False, -1)
                                End If
                            End If

                        Else
                            ' No time span is configured, or it cannot be read, so the item is kept.
                            objQueueItem.DeletQueueItemAfterTimeSpan = False
                        End If

                        objQueueItem.FinalizeProject()
                        ' Setting this here means the running view refresh and the API notice
                        ' below still happen even if the later RefreshQueueItems call returns
                        ' False.
                        blnQueueItemRemoved = True
                        ' objBotNames gets only bots this item owned, for the history entry.
                        ' lstBotIDs also gets bots that had no owner at all. Bots owned by another
                        ' queue item are left running and are not refreshed. IDs missing from
                        ' mobjBots are skipped.
                        objBotNames = New List(Of String)
                        lstBotIDs = New List(Of Integer)
                        ' If Any Bots Running this Project then set it to idle
                        For Each intBotID As Integer In objQueueItem.BotIDs

                            If mobjBots.ContainsKey(intBotID) Then
                                If mobjBots(intBotID).OwnerQueueItem IsNot Nothing Then
                                    If mobjBots(intBotID).OwnerQueueItem.QueueItemID = objQueueItem.QueueItemID Then
                                        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                "The Bot(" & mobjBots(intBotID).BotComputerName & ") is being used by the QueueItem(" & objQueueItem.Nickname & ") that Completed the Record",
                                                1, 0, True, genmTraceLineColor.Black, True, False, -1)
                                        End If
                                        ' The owner is cleared before ResetBotRunState, so the
                                        ' reset sees a bot with no queue item.
                                        mobjBots(intBotID).OwnerQueueItem = Nothing
                                        ResetBotRunState(mobjBots(intBotID))

                                        objBotNames.Add(mobjBots(intBotID).BotComputerName)
                                        lstBotIDs.Add(mobjBots(intBotID).BotID)
                                    Else
                                        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                "The Bot(" & mobjBots(intBotID).BotComputerName & ") is being used by another QueueItem(" & mobjBots(intBotID).OwnerQueueItem.Nickname & ") -> QueueItem(" & objQueueItem.Nickname & ") that Completed the Record",
                                                1, 0, True, genmTraceLineColor.Black, True, False, -1)
                                        End If
                                    End If
                                Else
                                    If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                            "The Bot(" & mobjBots(intBotID).BotComputerName & ") is NOT being used by any Queue Item -> QueueItem(" & objQueueItem.Nickname & ") that Completed the Record",
                                            1, 0, True, genmTraceLineColor.Black, True, False, -1)
                                    End If
                                    mobjBots(intBotID).OwnerQueueItem = Nothing
                                    ResetBotRunState(mobjBots(intBotID))
                                    lstBotIDs.Add(mobjBots(intBotID).BotID)
                                End If
                            End If
                        Next
                        ' Only the bots just freed are refreshed. The list may be empty when none
                        ' qualified.
                        ucBotView_FTMgr1.RefreshBotViewAfterQueueItemComplete(lstBotIDs)

                        ' Log Project history entry to disk
                        objDataProjectHistoricalEntry = New CDataProjectHistory.CDataProjectHistoricalEntry(objQueueItem, String.Empty)
                        objDataProjectHistoricalEntry.BotNames = objBotNames
                        objDataProjectHistoricalEntry.StoppedDate = Now.ToString
                        ' StoppedDate is Now.ToString, so its format follows the current culture.
                        mobjDataProjectHistory.AddHistoryEntry(objDataProjectHistoricalEntry)

                        ' Refresh history view to display new entry on queueGrid_History
                        ' Check if ucHistoryView_FTMgr1 is being called on a different thread
                        If InvokeRequired Then
                            Me.Invoke(New Action(Sub() ucHistoryView_FTMgr1.RefreshView(True)), Nothing)
                        Else
                            ucHistoryView_FTMgr1.RefreshView(True)
                        End If


                        ' Remove Project from queueGrid_Schedule and tblQueueItems
                        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                "Bef -> mobjQueueItems.RefreshQueueItems() " & objQueueItem.QueueItemID & ")",
                                0, 0, True, genmTraceLineColor.Black, True, False, -1)
                        End If
                        ' The result of this call is ignored. Only the call after the With block
                        ' decides blnQueueItemRemoved.
                        mobjQueueItems.RefreshQueueItems()


                        '' Remove Project from ucQueueItemWorkspace_FTMgr1 if it is the only one being displayed
                        If mvenmCurrentMgrView = genmMgrView.Queue_Item_Workspace Then
                            ucQueueItemView_FTMgr1.QueueItem = objQueueItem
                        End If

                        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                "Aft -> mobjQueueItems.RefreshQueueItems()" & objQueueItem.QueueItemID & ")",
                                0, 0, True, genmTraceLineColor.Black, True, False, -1)
                        End If
                    End If
                End With
                '' Refresh queueGrid_Schedule
                If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                        "Bef -> mobjQueueItems.RefreshQueueItems(" & objQueueItem.QueueItemID.ToString & ")",
                        0, 0, True, genmTraceLineColor.Black, True, False, -1)
                End If

                ' Filters the list and keep old QueueItems
                If mobjQueueItems.RefreshQueueItems() Then
                    blnQueueItemRemoved = True
                    If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                            "Aft -> mobjQueueItems.RefreshQueueItems(" & objQueueItem.QueueItemID.ToString & ") QueueItems have been remved",
                            0, 0, True, genmTraceLineColor.Black, True, False, -1)
                    End If
                Else
                    If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                            "Aft -> mobjQueueItems.RefreshQueueItems()" & objQueueItem.QueueItemID.ToString & ") QueueItems have NOT been remved",
                            0, 0, True, genmTraceLineColor.Black, True, False, -1)
                    End If
                End If
                '' Refresh Running Grid if needed
                If blnQueueItemRemoved Then
                    If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Calling Call ucRunningView_FTMgr1.RefreshView() objQueueItem.QueueItemID -> " & objQueueItem.QueueItemID,
                            0, 0, False, genmTraceLineColor.Black, True, False, -1)
                    End If
                    ' Set the CompletedDate property to current date and time for this QueueItem
                    objQueueItem.CompletedDate = Date.Now.ToString()
                    ' The whole grid is reloaded because the set of items changed. The Else branch
                    ' only redraws this item's row.
                    ucRunningView_FTMgr1.RefreshView(False)

                    '' Refresh Queue Item Workspace View if it is the only one being displayed
                    If mvenmCurrentMgrView = genmMgrView.Queue_Item_Workspace Then
                        ucQueueItemView_FTMgr1.SetQueueItem(objQueueItem)
                    End If
                Else

                    If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Calling Call ucRunningView_FTMgr1.RefreshQueueItem(" & objQueueItem.QueueItemID & ")",
                            0, 0, False, genmTraceLineColor.Black, True, False, -1)
                    End If
                    ucRunningView_FTMgr1.RefreshQueueItem(objQueueItem.QueueItemID)

                End If
                ' Alert the API Application that the QueueItem was completed 
                If blnQueueItemRemoved AndAlso mobjAPIClient IsNot Nothing AndAlso Not mobjAPIClient.QueueItemCompleted(objQueueItem.QueueItemID) Then
                    ' This is reached only when the item was removed, a client exists and
                    ' QueueItemCompleted returned False. The failure is traced and not retried.
                    If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                            "Failed to notify the API Application that Queue Item(" & objQueueItem.QueueItemID & ") has been completed",
                            0, 0, True, genmTraceLineColor.Black, True, False, -1)
                    End If
                End If
            End SyncLock
        Catch ex As Exception
            ' Exceptions are traced and swallowed, and the lock is released on the way out. Steps
            ' already done, such as freed bots or a saved delete date, are not undone.
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                    "Error = '" & ex.ToString & "'", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
            End If
        Finally
            objProgress = Nothing
            ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Black, intThreadId)
            End If
        End Try
    End Sub

    Private Sub HandleQueueItemRemoved(ByVal objQueueItem As CQueueItem)
        Dim strMsg As String = String.Empty
        On Error GoTo PROC_ERR
        ' A missing queue item is traced and ignored, and nothing is removed.
        If objQueueItem Is Nothing Then
            ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The Queue Item DOES NOT EXIST", 0, 0, True, genmTraceLineColor.DarkRed, True, False, -1)
            End If
            Exit Sub
        End If
        ' A failed removal from tblQueueItems is only traced, and nothing is retried.
        If Not mobjMgrConfig.RemoveQueueItem(objQueueItem) Then
            ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The QueueItem -> " & objQueueItem.Nickname & " failed to be removed from tblQueueItems",
                    0, 0, True, genmTraceLineColor.Black, True, False, -1)
            End If
        Else
            ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The QueueItem -> " & objQueueItem.Nickname & " was SUCCESSFULLY removed from Table -> FTManager.tblQueueItems",
                    0, 0, False, genmTraceLineColor.Black, True, False, -1)
            End If
        End If
        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc, 0, genmTraceLineColor.DarkRed, -1)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc)
        ' Resume Next continues at the statement after the failing one, so the method runs on
        ' after logging.
        Resume Next
    End Sub
    Private Sub HandleQueueItemRunStateChanged(ByVal objQueueItem As CQueueItem)
        Dim strDateStartPauseIdle As String = String.Empty
        Dim objTriggerItem As CTriggerItem = Nothing
        On Error GoTo PROC_ERR
        ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Black, -1)
        End If
        ' Check if Bot is Valid
        If Not objQueueItem Is Nothing Then
            ' Update Session Level for tblTriggerItems
            If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Is_Completed AndAlso
                mobjSession.TriggerItems.ContainsKey(objQueueItem.TriggerItemID) Then
                ' A completed queue item puts its trigger item back to Is_InProgress with zero
                ' idle time. This happens only when the session holds that trigger ID.
                With mobjSession
                    objTriggerItem = .TriggerItems(objQueueItem.TriggerItemID)
                    objTriggerItem.TriggerJobRunState = genmTriggerJobRunState.Is_InProgress
                    objTriggerItem.CurrentIdleTimeLogged = 0
                End With
            End If
            ' Update the Completed Date for a Completed Queue Item in tblQueueItems
            If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Is_Completed Then
                ' CompletedDate is set before the database update below.
                objQueueItem.CompletedDate = Date.Now.ToString()
            End If
            ' Do Database Update
            If Not mobjMgrConfig.UpdateQueueItemRunState(objQueueItem, strDateStartPauseIdle) Then
                ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
                If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                        "The start time and date FAILED to be saved for QueueItemID -> " & objQueueItem.QueueItemID.ToString,
                        0, 0, True, genmTraceLineColor.Black, True, False, -1)
                End If
            Else
                ' Update Queue Items DateStart/PauseIdleTime column with returned datetime
                objQueueItem.UpdateRunStateSettings(strDateStartPauseIdle)
                ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
                If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                        "Successfully updated the new RunState -> " &
                        objQueueItem.QueueItemRunState.ToString & " for Queue Item ID -> " &
                        objQueueItem.QueueItemID.ToString, 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                End If
            End If
        End If

        On Error Resume Next
        ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
        If mobjDiag Is Nothing Then
            ' With no diagnostics object there is no exit trace to write.
            Exit Sub
        ElseIf mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Black, -1)
        End If
        Exit Sub

PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc, 0, genmTraceLineColor.DarkRed, -1)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc)
        Resume Next
    End Sub
    Private Sub HandleScanBotsComplete()
        On Error Resume Next
        If Not mobjScanBotsThread Is Nothing Then
            ' Dispose then drop the reference. The Nothing check turns a repeated completion event
            ' into a no-op.
            mobjScanBotsThread.Dispose()
            mobjScanBotsThread = Nothing
        End If
        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc)
        Resume Next
    End Sub
    Private Sub HandleSessionError(ByVal strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)
        On Error GoTo PROC_ERR
        ' Errors are traced to the session's own Diag, not to mobjDiag.
        If Not (mobjSession.Diag Is Nothing) AndAlso mobjSession.Diag.IsTraceOn Then
            ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
            mobjSession.Diag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNum, strMsg, 0, genmTraceLineColor.DarkRed, -1)
        End If

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc)
        Resume Next
    End Sub
    Private Sub HandleShowBotViewQueueItem(intQueueItemID As Integer)
        On Error GoTo PROC_ERR
        ' The item is looked up by its ID as a string key. IDs below 1 and an empty collection are
        ' rejected before the lookup.
        If ucBotView_FTMgr1 Is Nothing OrElse intQueueItemID < 1 OrElse mobjQueueItems Is Nothing OrElse mobjQueueItems.Count < 1 Then
            ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bot control is Nothing Or INVALID QueueItem or mobjQueueItems is Nothing.",
                    0, 0, True, genmTraceLineColor.DarkRed, True, False, -1)
            End If
            Exit Sub
        ElseIf mobjQueueItems.Contains(intQueueItemID.ToString()) Then
            ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "SUCCESSFULLY found the QueueIteme to be Displayed",
                    0, 0, False, genmTraceLineColor.Black, True, False, -1)
            End If
        Else
            ' Check if Diag is Nothing or Not Tracing (Diag line can not continue to execute and not log)
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "QueueItem no longer EXISTS in mobjQueueItems",
                    0, 0, True, genmTraceLineColor.DarkRed, True, False, -1)
            End If
            Exit Sub
        End If
        ' Set the intCurrentQueueItemID in the ucBotView_FTMgr
        With ucBotView_FTMgr1
            ' SwitchView is called directly, so ResetBotView is skipped and the nav bar's
            ' CurrentMgrView is left as it was. A later All_Bots click then sees QueueItem_Bots
            ' mode and goes back to the full list.
            .QueueItemID = intQueueItemID
            .BotView_Mode = ucBotView_FTMgr.menmBotViewMode.QueueItem_Bots
        End With
        SwitchView(genmMgrView.All_Bots, Nothing)

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc)
        Resume Next
    End Sub

#End Region

#Region "ACCOUNT PANEL METHODS"
    Private Sub HideAccountPanel()
        ' Static keeps blnBusy between calls, so a re-entrant call made while panels are being
        ' removed exits at once. Because PROC_ERR resumes at the next statement, a failure still
        ' reaches blnBusy = False.
        Static blnBusy As Boolean
        On Error GoTo PROC_ERR
        If blnBusy Then Exit Sub
        blnBusy = True
        ' Set the account button to collapse
        With tbrMain
            ' The toolbar's account item is collapsed before the panels go, so the button matches
            ' what is shown.
            .ToolbarItem(mstrMENU_ACCOUNT).Expanded = False
            .Refresh()
        End With
        ' Hide the Account Panel if it is being shown
        If Not mobjAccountPanel Is Nothing Then
            ' Each panel is removed from pnlMaster before Dispose, then set to Nothing so the
            ' Nothing checks treat it as hidden.
            pnlMaster.Controls.Remove(mobjAccountPanel)
            mobjAccountPanel.Dispose()
            mobjAccountPanel = Nothing
        End If
        ' Hide the Language Panel if it is being shown
        If Not mobjLanguagePanel Is Nothing Then
            ' Each sub-panel closes through its own method, which has its own busy flag.
            HideLanguagePanel()
        End If
        ' Hide the Experience Level Panel if it is being shown
        If Not mobjExperienceLevelPanel Is Nothing Then
            HideExperienceLevelPanel()
        End If
        ' Hide the Theme Panel if it is being shown
        If Not mobjThemePanel Is Nothing Then
            HideThemePanel()
        End If
        blnBusy = False
        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc)
        Resume Next
    End Sub
    Private Sub HideExperienceLevelPanel()
        ' This flag is separate from HideAccountPanel's, so being called from there is not
        ' blocked.
        Static blnBusy As Boolean
        On Error GoTo PROC_ERR
        If blnBusy Then Exit Sub
        blnBusy = True
        ' Hide the Experience Level Panel if it is being shown
        If Not mobjExperienceLevelPanel Is Nothing Then
            pnlMaster.Controls.Remove(mobjExperienceLevelPanel)
            mobjExperienceLevelPanel.Dispose()
            mobjExperienceLevelPanel = Nothing
        End If
        blnBusy = False
        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc)
        Resume Next
    End Sub
    Private Sub HideLanguagePanel()
        ' This flag is separate from HideAccountPanel's, so being called from there is not
        ' blocked.
        Static blnBusy As Boolean
        On Error GoTo PROC_ERR
        If blnBusy Then Exit Sub
        blnBusy = True
        ' Hide the Language Panel if it is being shown
        If Not mobjLanguagePanel Is Nothing Then
            pnlMaster.Controls.Remove(mobjLanguagePanel)
            mobjLanguagePanel.Dispose()
            mobjLanguagePanel = Nothing
        End If
        blnBusy = False
        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNumber, strErrDesc)
        Resume Next
    End Sub


#End Region

End Class
