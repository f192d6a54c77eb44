#Region "Imports"

Imports FOXDiag
Imports FOXEnum
Imports DraroRa
#End Region

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

#Region "Event Handlers"

    ''' <summary>
    ''' This gets called whenever a button on the toolbar is clicked. It must call the 
    ''' matching routied in the various manager views.
    ''' </summary>
    ''' <param name="strKey"></param>
    ''' <param name="strDetail"></param>
    ''' <param name="blnKeyHandled"></param>
    ''' <remarks></remarks>
    Private Sub tbrMain_MenuItemClicked(ByVal strKey As String, _
                                        ByVal strDetail As String, _
                                        ByRef blnKeyHandled As Boolean) _
                                        Handles tbrMain.MenuItemClicked

        ' Any runtime error jumps to PROC_ERR, which logs it and resumes at the next statement. A
        ' failing dispatch never reaches the toolbar as an exception.
        On Error GoTo PROC_ERR

        ' Reported back to the toolbar through ByRef. It stays False on every path in this
        ' handler.
        blnKeyHandled = False

        Select Case strKey

            Case mstrPOPUPMENU_SYSTRAY_SHOW
                UnminimizeMe()

            Case mstrPOPUPMENU_SYSTRAY_EXIT
                HandleExit()

            Case mstrMENU_HELP_HELP
                mobjSession.ShowHelp("Overview.htm")

            Case mstrMENU_HELP_ABOUT
                ShowAboutBox()

            ' Keys other than the four shared ones are routed by the current manager view. A popup
            ' key only acts when the view that owns it is current. Views not listed below, such as
            ' RunningViewDetails, drop the key without logging it.
            Case Else
                'We should now be only processing menu items popped up by a view.
                Select Case mvenmCurrentMgrView

                    Case genmMgrView.RunningView

                        Select Case strKey
                            Case mstrPOPUPMENU_QUEUE_RUN
                                ' As the row's status button: a paused item resumes, any other starts.
                                Dim objQueueItem As CQueueItem = ucRunningView_FTMgr1.GetSelectedQueueItem()
                                If objQueueItem IsNot Nothing AndAlso objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Paused Then
                                    ucRunningView_FTMgr1.DoCmd_ResumeSelectedQueueItem(objQueueItem, False)
                                Else
                                    ucRunningView_FTMgr1.DoCmd_StartSelectedProject(objQueueItem, False)
                                End If

                            Case mstrPOPUPMENU_QUEUE_STOP
                                ucRunningView_FTMgr1.DoCmd_StopSelectedQueueItem(ucRunningView_FTMgr1.GetSelectedQueueItem(), False)

                            Case mstrPOPUPMENU_QUEUE_PAUSE
                                ucRunningView_FTMgr1.DoCmd_PauseSelectedQueueItem(ucRunningView_FTMgr1.GetSelectedQueueItem(), False)

                            Case mstrPOPUPMENU_QUEUE_DELETE
                                ucRunningView_FTMgr1.DoCmd_DeleteSelectedQueueItem()

                            Case mstrPOPUPMENU_QUEUE_TRIGGER
                                Dim objTriggerItem As CTriggerItem = ucRunningView_FTMgr1.GetSelectedQueueItemTriggerItem()
                                HandleGoToTrigger(objTriggerItem)

                            Case mstrPOPUPMENU_QUEUE_SCHEDULE
                                Dim objScheduleItem As CScheduleItem = ucRunningView_FTMgr1.GetSelectedQueueItemScheduleItem()
                                HandleGoToSchedule(objScheduleItem)

                            Case mstrPOPUPMENU_QUEUE_DETAILS
                                ' This passes the selected queue item to the details view being
                                ' opened.
                                SwitchView(genmMgrView.RunningViewDetails, ucRunningView_FTMgr1.GetSelectedQueueItem())

                            Case Else
                                ' An unknown key for the current view is logged, not raised, and
                                ' no command runs.
                                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "tbrMain_MenuItemClicked() -> UNHANDLED KEY: '" & strKey & "'")
                        End Select

                    Case genmMgrView.BotView
                        Select Case strKey
                            Case mstrPOPUPMENU_BOTS_FIND
                                ucBotView_FTMgr1.DoCmd_FindBots()
                            Case mstrPOPUPMENU_BOTS_ADD
                                ucBotView_FTMgr1.DoCmd_AddBotPrompt()
                            Case mstrPOPUPMENU_BOTS_EDIT
                                ucBotView_FTMgr1.DoCmd_EditBot()
                            Case mstrPOPUPMENU_BOTS_DELETE
                                ucBotView_FTMgr1.DoCmd_DeleteBot()
                            Case mstrPOPUPMENU_BOTS_RESET
                                ucBotView_FTMgr1.DoCmd_ResetStoppedBots()
                            Case mstrPOPUPMENU_BOTS_PAUSE
                                ucBotView_FTMgr1.DoCmd_PauseBot()
                            Case mstrPOPUPMENU_BOTS_RESUME
                                ucBotView_FTMgr1.DoCmd_ResumeBot()
                            Case mstrPOPUPMENU_BOTS_DETAILS
                                ucBotView_FTMgr1.DoCmd_ShowBotDetails()
                            Case Else
                                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "tbrMain_MenuItemClicked() -> UNHANDLED KEY: '" & strKey & "'")
                        End Select

                    Case genmMgrView.JobView
                        Select Case strKey
                            Case mstrPOPUPMENU_JOBS_ADD : ucJobView_FTMgr1.DoCmd_SelectJobType()
                            Case mstrPOPUPMENU_JOBS_EDIT : ucJobView_FTMgr1.DoCmd_EditJob(True, Nothing)
                            Case mstrPOPUPMENU_JOBS_DELETE : ucJobView_FTMgr1.DoCmd_DeleteJob()
                            Case mstrPOPUPMENU_JOBS_RUN : ucJobView_FTMgr1.DoCmd_RunJob()
                            Case mstrPOPUPMENU_JOBS_DETAILS : ucJobView_FTMgr1.DoCmd_ShowJobDetails()
                            Case Else
                                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "tbrMain_MenuItemClicked() -> UNHANDLED KEY: '" & strKey & "'")
                        End Select

                    Case genmMgrView.HistoryView
                        Select Case strKey
                            Case mstrPOPUPMENU_HISTORY_DELETE : ucHistoryView_FTMgr1.DoCmd_DeleteSelectedHistoryItems()
                            Case Else
                                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "tbrMain_MenuItemClicked() -> UNHANDLED KEY: '" & strKey & "'")
                        End Select

                    Case genmMgrView.ScheduleView
                        Select Case strKey
                            Case mstrPOPUPMENU_SCHEDULEITEMS_ADD : ucScheduleView_FTMgr1.DoCmd_AddScheduleItem()
                            Case mstrPOPUPMENU_SCHEDULEITEMS_DELETE : ucScheduleView_FTMgr1.DoCmd_DeleteScheduleItem()
                            Case mstrPOPUPMENU_SCHEDULEITEMS_DETAILS : ucScheduleView_FTMgr1.DoCmd_ShowScheduleItemDetails()
                            Case mstrPOPUPMENU_SCHEDULEITEMS_EDIT : ucScheduleView_FTMgr1.DoCmd_EditScheduleItem()
                            Case mstrPOPUPMENU_SCHEDULEITEMS_ENABLE : ucScheduleView_FTMgr1.DoCmd_SetActiveScheduleItem(Not tbrMain.MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_ENABLE).Checked)
                            Case Else
                                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "tbrMain_MenuItemClicked() -> UNHANDLED KEY: '" & strKey & "'")
                        End Select

                    Case genmMgrView.TriggersView
                        Select Case strKey

                            Case mstrPOPUPMENU_TRIGGERITEMS_ADD : ucTriggerView_FTMgr1.ShowRichMenu()
                            Case mstrPOPUPMENU_TRIGGERITEMS_DELETE : ucTriggerView_FTMgr1.DoCmd_DeleteTrigger()
                            Case mstrPOPUPMENU_TRIGGERITEMS_EDIT : ucTriggerView_FTMgr1.DoCmd_EditTrigger()
                            Case mstrPOPUPMENU_TRIGGERITEMS_ENABLE : ucTriggerView_FTMgr1.DoCmd_SetTriggerStatus(False)
                            Case mstrPOPUPMENU_TRIGGERITEMS_DISABLE
                                ' The menu item's Checked state is the source of truth for the
                                ' toggle. It is flipped first, and the new value is passed on. For
                                ' example, Checked True becomes False and calls
                                ' DoCmd_SetTriggerStatus(False).
                                If tbrMain.MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DISABLE).Checked = True Then
                                    tbrMain.MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DISABLE).Checked = False
                                    ucTriggerView_FTMgr1.DoCmd_SetTriggerStatus(False)
                                Else
                                    tbrMain.MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DISABLE).Checked = True
                                    ucTriggerView_FTMgr1.DoCmd_SetTriggerStatus(True)
                                End If
                            Case Else
                                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "tbrMain_MenuItemClicked() -> UNHANDLED KEY: '" & strKey & "'")
                        End Select

                End Select

        End Select

        ' This stops a normal exit from falling into PROC_ERR or tripping it again.
        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        ' This continues after the failing statement, so the remaining steps of the handler still
        ' run.
        Resume Next
    End Sub

    ''' <summary>
    ''' ucBotView_FTMgr1_ButtonClicked
    ''' </summary>
    ''' <param name="objSender"></param>
    ''' <param name="strButtonName"></param>
    ''' <param name="blnRight"></param>
    ''' <remarks></remarks>
    Private Sub ucBotView_FTMgr1_ButtonClickedClick(ByRef objSender As ucBotView_FTMgr, _
                                                    ByVal strButtonName As String, _
                                                    ByVal blnRight As Boolean) _
                                                    Handles ucBotView_FTMgr1.ButtonClickedClick

        On Error GoTo PROC_ERR

        If objSender Is Nothing Then Exit Sub

        Select Case strButtonName

            ' This literal must match the button name the bot view raises. Any other name is only
            ' logged.
            Case "RETURNTORUVIEW_BUTTON"
                Dim intQueueItemID As Integer = 0
                'Get the QueueID that user clicked before switching views
                intQueueItemID = objSender.QueueItemID

                With ucRunningView_FTMgr1.Grid
                    'Select the queue item we are returning to.
                    For i As Integer = 1 To .RowCount
                        ' Every row tag must be a CQueueItem. Any other tag makes CType raise, and
                        ' that error is logged through PROC_ERR.
                        If CType(.GetRowTag(i), CQueueItem).QueueItemID = intQueueItemID Then
                            .SelectedRows.Clear()
                            .SelectedRows.Add(i)
                        End If
                    Next
                End With

                'Now our selection is realized, reset the global variable
                objSender.QueueItemID = 0

                'Switch view back to the RunningView
                SwitchView(genmMgrView.RunningView, Nothing)

            Case Else
                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "Unexpeced Button name -> " & strButtonName)
        End Select

        On Error Resume Next
        Exit Sub

PROC_ERR:
        ' Err is copied to locals first so that the trace call and MyPrintErr both log the same
        ' number and text, even if the trace call changes Err.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handler for when the scan for available bots has completed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ucBotView_FTMgr1_ScanBotsComplete() _
                                           Handles ucBotView_FTMgr1.ScanBotsComplete

        ' This is a new object on every call, so the SyncLock below only serialises work within
        ' this one call.
        Dim objLock As New Object

        On Error GoTo PROC_ERR

        ' A completion raised when no scan thread is recorded is ignored.
        If mobjScanBotsThread Is Nothing Then Exit Sub

        SyncLock objLock
            ' The scan may complete off the UI thread. Invoke runs HandleScanBotsComplete on the
            ' form's thread and blocks until it returns, so grid updates always happen on the UI
            ' thread.
            If Me.InvokeRequired Then
                Dim d As New Action(AddressOf HandleScanBotsComplete)
                Me.Invoke(d, New Object() {})
            Else
                HandleScanBotsComplete()
            End If
        End SyncLock

        On Error Resume Next
        objLock = Nothing

        Exit Sub

PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handler for when the system has completed validating a users permission to run a Bot. 
    ''' It will pass in an ID to the Bot it has completed the check on.
    ''' </summary>
    ''' <param name="intBotID"></param>
    ''' <remarks></remarks>
    Private Sub ucBotView_FTMgr1_AllBotUserValidTestsComplete(ByVal intBotID As Integer) _
                                                     Handles ucBotView_FTMgr1.AllBotUserValidTestsComplete

        On Error GoTo PROC_ERR

        ' Raised once per bot when its user checks finish, possibly off the UI thread. The bot ID
        ' is passed through Invoke's argument array so UpdateGridWithBotStatus runs on the form's
        ' thread.
        If Me.InvokeRequired Then
            Dim d As New Action(Of Integer)(AddressOf ucBotView_FTMgr1.UpdateGridWithBotStatus)
            Me.Invoke(d, New Object() {intBotID})
        Else
            ucBotView_FTMgr1.UpdateGridWithBotStatus(intBotID)
        End If

        On Error Resume Next
        Exit Sub

PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handler to mark a specific Bot as Paused
    ''' </summary>
    ''' <param name="intBotID">Integer value that matches a Bot in the HUB_Bots table</param>
    ''' <remarks></remarks>
    Private Sub ucBotView_FTMgr1_PauseBot(ByVal intBotID As Integer) _
                                  Handles ucBotView_FTMgr1.PauseBot

        On Error GoTo PROC_ERR

        PauseRunningBot(intBotID)

        On Error Resume Next
        Exit Sub

PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handler to Resume a running Bot from a paused state
    ''' </summary>
    ''' <param name="intBotID">Integer value that matches a Bot in the HUB_Bots table</param>
    ''' <remarks></remarks>
    Private Sub ucBotView_FTMgr1_ResumeBot(ByVal intBotID As Integer) _
                                   Handles ucBotView_FTMgr1.ResumeBot

        On Error GoTo PROC_ERR

        ResumeRunningBot(intBotID)
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' This gets called by the Bots view whenever a context menu needs to show
    ''' </summary>
    ''' <param name="pntMouseLoc"></param>
    ''' <param name="venmCurrentView"></param>
    ''' <param name="intSelectedCount">Number of items currently selected</param>
    ''' <remarks></remarks>
    Private Sub ucBotView_FTMgr1_ShowContextMenu(ByVal pntMouseLoc As Point, _
                                                 ByVal venmCurrentView As genmMgrView, _
                                                 ByVal intSelectedCount As Integer) _
                                                 Handles ucBotView_FTMgr1.ShowContextMenu

        On Error GoTo PROC_ERR

        ' The Reset item is hidden and disabled together, so it cannot be reached while the view
        ' reports nothing to reset.
        If ucBotView_FTMgr1.ShowResetBotMenuItem() = True Then
            With tbrMain
                .MenuItem(mstrPOPUPMENU_BOTS_RESET).Visible = True
                .MenuItem(mstrPOPUPMENU_BOTS_RESET).Enabled = True
            End With
        Else
            With tbrMain
                .MenuItem(mstrPOPUPMENU_BOTS_RESET).Visible = False
                .MenuItem(mstrPOPUPMENU_BOTS_RESET).Enabled = False
            End With
        End If

        With tbrMain

            ' Actions on a single bot are enabled only when exactly one bot is selected. Zero or
            ' several selected disables Delete, Edit, Pause and Resume. Find stays enabled either
            ' way, but its divider is enabled only with one selection.
            If intSelectedCount = 1 Then

                'Run/Debug should both be enabled because our selection count is one.
                .MenuItem(mstrPOPUPMENU_BOTS_DELETE).Enabled = True
                .MenuItem(mstrPOPUPMENU_BOTS_EDIT).Enabled = True
                .MenuItem(mstrPOPUPMENU_BOTS_FIND).Enabled = True
                .MenuItem(mstrPOPUPMENU_BOTS_FINDDIV).Enabled = True

                ' Pause is checked before Resume, so the two are never enabled together. When the
                ' view offers neither, both are disabled.
                If ucBotView_FTMgr1.ShowPauseBotMenuItem() Then
                    .MenuItem(mstrPOPUPMENU_BOTS_PAUSE).Enabled = True
                    .MenuItem(mstrPOPUPMENU_BOTS_RESUME).Enabled = False
                Else
                    If ucBotView_FTMgr1.ShowResumeBotMenuItem() Then
                        .MenuItem(mstrPOPUPMENU_BOTS_RESUME).Enabled = True
                        .MenuItem(mstrPOPUPMENU_BOTS_PAUSE).Enabled = False
                    Else
                        .MenuItem(mstrPOPUPMENU_BOTS_RESUME).Enabled = False
                        .MenuItem(mstrPOPUPMENU_BOTS_PAUSE).Enabled = False
                    End If
                End If
            Else
                'Run/Debug should be disabled because there is no item selected.
                .MenuItem(mstrPOPUPMENU_BOTS_DELETE).Enabled = False
                .MenuItem(mstrPOPUPMENU_BOTS_EDIT).Enabled = False
                .MenuItem(mstrPOPUPMENU_BOTS_FIND).Enabled = True
                .MenuItem(mstrPOPUPMENU_BOTS_FINDDIV).Enabled = False

                .MenuItem(mstrPOPUPMENU_BOTS_RESUME).Enabled = False
                .MenuItem(mstrPOPUPMENU_BOTS_PAUSE).Enabled = False
            End If

            .ShowContextMenu(mstrPOPUPMENU_BOTS, pntMouseLoc)

        End With

        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' This gets called by the History view whenever a context menu needs to show
    ''' </summary>
    ''' <param name="pntMouseLoc"></param>
    ''' <param name="venmCurrentView"></param>
    ''' <param name="intSelectedCount">Number of items selected when the shpow context menu is called</param>
    ''' <remarks></remarks>
    Private Sub ucHistoryView_FTMgr1_ShowContextMenu(ByVal pntMouseLoc As Point, _
                                                     ByVal venmCurrentView As genmMgrView, _
                                                     ByVal intSelectedCount As Integer) _
                                                     Handles ucHistoryView_FTMgr1.ShowContextMenu

        On Error GoTo PROC_ERR

        With tbrMain
            ' With nothing selected no history menu is shown at all, because Delete is its only
            ' command.
            If intSelectedCount > 0 Then
                .ShowContextMenu(mstrPOPUPMENU_HISTORY, pntMouseLoc)
            End If
        End With

        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' This function is called from the Bot view whenever it needs to check if the 
    ''' current user is in the Bot users group.
    ''' In the event Bot groups are activated and this particular user is NOT in any
    ''' associated Bot users groups, the Bot will fail to show. Therefore if the 
    ''' Bot fails to show even in the event we return True, we still want to return 
    ''' the genmBotStatusForSpecificUser enum value.
    ''' </summary>
    ''' <param name="objBot"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ucBotView_FTMgr1_TestBotUserIsValid(ByVal objBot As CBot) As genmBotStatusForSpecificUser _
                                                   Handles ucBotView_FTMgr1.TestBotUserIsValid

        On Error GoTo PROC_ERR

        'So, only if the user assigned a Bot group(s) to their Bot do we know if
        'this will be valid or not. Therefore, we always want to return the 
        'genmBotStatusForSpecificUser enum value. However, for legacy support we 
        'know if they have NOT assigned a Bot group, then the default will be to 
        'priviedge the Bot to run. Therefore for that condition we will show it.
        Dim enmBotStatusForSpecificUser As genmBotStatusForSpecificUser = TestBotUserIsValid(objBot)

        ' The return value is assigned before the InvalidUsersForBot update. If the Add fails, the
        ' error is logged and the caller still gets the tested status.
        ucBotView_FTMgr1_TestBotUserIsValid = enmBotStatusForSpecificUser

        ' Only an Invalid result records the bot ID. Other results leave InvalidUsersForBot
        ' untouched.
        If enmBotStatusForSpecificUser = genmBotStatusForSpecificUser.Invalid Then
            ucBotView_FTMgr1.InvalidUsersForBot.Add(objBot.BotID)
        End If

        On Error Resume Next
        Exit Function

PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Handler that is actvated when the Job view begins loading items
    ''' </summary>
    ''' <param name="blnLoading">Boolean value where the user can pass [true] in the event it is loading Queue items</param>
    ''' <remarks></remarks>
    Private Sub ucJobView_FTMgr1_LoadingQueueItems(ByVal blnLoading As Boolean) _
                                           Handles ucJobView_FTMgr1.LoadingQueueItems

        On Error GoTo PROC_ERR

        ucRunningView_FTMgr1.LoadingQueueItems = blnLoading

        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' This routine will control how the running and history views interact from the job view.
    ''' As of right now, just switching between the manager views and splitting queue between
    ''' history and running.
    ''' </summary>
    ''' <param name="venmMgrView"></param>
    ''' <remarks></remarks>
    Private Sub ucJobView_FTMgr1_RefreshManagerView(ByVal venmMgrView As genmMgrView) _
                                            Handles ucJobView_FTMgr1.RefreshManagerView

        On Error GoTo PROC_ERR

        Select Case venmMgrView
            ' Only the running and history views are refreshed. Any other view value is ignored.
            Case genmMgrView.RunningView : ucRunningView_FTMgr1.UpdateRunningView()
            Case genmMgrView.HistoryView : ucHistoryView_FTMgr1.UpdateHistoryView()
        End Select

        On Error Resume Next
        Exit Sub

PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' This gets called by the Job view whenever a context menu needs to show
    ''' </summary>
    ''' <param name="pntMouseLoc"></param>
    ''' <param name="venmCurrentView"></param>
    ''' <param name="intSelectedCount">Number of items selected when the context menu is requested</param>
    ''' <remarks></remarks>
    Private Sub ucJobView_FTMgr1_ShowContextMenu(ByVal pntMouseLoc As Point, ByVal venmCurrentView As genmMgrView, ByVal intSelectedCount As Integer) Handles ucJobView_FTMgr1.ShowContextMenu

        On Error GoTo PROC_ERR

        With tbrMain
            ' The job menu still opens with zero or several items selected. Only the single-item
            ' commands are disabled then.
            If intSelectedCount = 1 Then
                .MenuItem(mstrPOPUPMENU_JOBS_DELETE).Enabled = True
                .MenuItem(mstrPOPUPMENU_JOBS_EDIT).Enabled = True
                .MenuItem(mstrPOPUPMENU_JOBS_RUN).Enabled = True
                .MenuItem(mstrPOPUPMENU_JOBS_RUNDIV).Enabled = True
            Else
                .MenuItem(mstrPOPUPMENU_JOBS_DELETE).Enabled = False
                .MenuItem(mstrPOPUPMENU_JOBS_EDIT).Enabled = False
                .MenuItem(mstrPOPUPMENU_JOBS_RUN).Enabled = False
                .MenuItem(mstrPOPUPMENU_JOBS_RUNDIV).Enabled = False
            End If
            .ShowContextMenu(mstrPOPUPMENU_JOBS, pntMouseLoc)
        End With

        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handler for when a bot is associated with a job but is discovered to be a missing Bot project. We
    ''' alert of this condition using a message box warning
    ''' </summary>
    ''' <param name="objJob">Instance of a CJob object</param>
    ''' <remarks></remarks>
    Private Sub ucJobView_FTMgr1_InvalidJobProject(ByVal objJob As CJob) _
                                       Handles ucJobView_FTMgr1.InvalidJobProject

        Dim strMsg As String = String.Empty

        On Error GoTo PROC_ERR

        ' The message is always fetched in English. Its placeholders are replaced in every place
        ' they occur: ~#1 becomes the job name, ~#2 a line break, and ~#3 the project path.
        strMsg = mobjLanguage.Lang("ALERT_JOB_MISSING_BOTFLOW", genmLanguage.English)
        strMsg = strMsg.Replace("~#1", objJob.JobName)
        strMsg = strMsg.Replace("~#2", ControlChars.NewLine)
        strMsg = strMsg.Replace("~#3", objJob.FullProjectPath)

        MsgBox(strMsg, MsgBoxStyle.Exclamation, "Warning")

        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handler that is activated by the context menu when viewing a Queue Item in the Running Items view,
    ''' the user right-clicks and shows a context menu which includes an option to show the History view of
    ''' Queue items
    ''' </summary>
    ''' <param name="intQueueItemID">Integer value that ties to the QueueItemID column in the Queue table</param>
    ''' <remarks></remarks>
    Private Sub ucRunningView_FTMgr1_ShowBotViewQueueItem(ByVal intQueueItemID As Integer) _
                                                  Handles ucRunningView_FTMgr1.ShowBotViewQueueItem

        ' The On Error Resume Next that follows replaces this handler before the call runs. Errors
        ' raised by HandleShowBotViewQueueItem are therefore skipped without being logged, and
        ' PROC_ERR is never reached from here.
        On Error GoTo PROC_ERR

        On Error Resume Next
        HandleShowBotViewQueueItem(intQueueItemID)

        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' This gets called by the Running view whenever a context menu is requested to be shown
    ''' </summary>
    ''' <param name="pntMouseLoc">Point value of the current mouse location</param>
    ''' <param name="venmCurrentView">Current view active in the manager</param>
    ''' <param name="blnTrigger">Boolean value, if true then show the trigger menu related to a selected Queue item</param>
    ''' <param name="blnSchedule">Boolean value, if true then show the schedule menu related to a selected Queue item</param>
    ''' <remarks></remarks>
    Private Sub ucRunningView_FTMgr1_ShowContextMenu(ByVal pntMouseLoc As Point, _
                                                     ByVal venmCurrentView As genmMgrView, _
                                                     ByVal blnTrigger As Boolean, _
                                                     ByVal blnSchedule As Boolean) _
                                                     Handles ucRunningView_FTMgr1.ShowContextMenu

        On Error GoTo PROC_ERR

        With tbrMain
            ' Each divider follows its menu item, so a hidden trigger or schedule item leaves no
            ' stray separator.
            .MenuItem(mstrPOPUPMENU_QUEUE_TRIGGERDIV).Visible = blnTrigger
            .MenuItem(mstrPOPUPMENU_QUEUE_TRIGGER).Visible = blnTrigger
            .MenuItem(mstrPOPUPMENU_QUEUE_SCHEDULEDIV).Visible = blnSchedule
            .MenuItem(mstrPOPUPMENU_QUEUE_SCHEDULE).Visible = blnSchedule

            ' Details is shown only when the user's QueueDetails preference converts to True with
            ' CBool.
            If CBool(mobjSession.CurrentUser.FTOPref(genmFTO.QueueDetails).Value) Then
                .MenuItem(mstrPOPUPMENU_QUEUE_DETAILSDIV).Visible = True
                .MenuItem(mstrPOPUPMENU_QUEUE_DETAILS).Visible = True
            Else
                .MenuItem(mstrPOPUPMENU_QUEUE_DETAILSDIV).Visible = False
                .MenuItem(mstrPOPUPMENU_QUEUE_DETAILS).Visible = False
            End If
            .ShowContextMenu(mstrPOPUPMENU_QUEUE, pntMouseLoc)
        End With

        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' This gets called by the Schedle view whenever a context menu is requested to be shown
    ''' </summary>
    ''' <param name="pntMouseLoc"></param>
    ''' <param name="venmCurrentView"></param>
    ''' <param name="blnActive">Boolean value showing when a schedule is associated with an active Tag</param>
    ''' <param name="intSelectedCount">Number of items selected when a context menu is requested</param>
    ''' <remarks></remarks>
    Private Sub ucScheduleView_FTMgr1_ShowContextMenu(ByVal pntMouseLoc As Point, ByVal venmCurrentView As genmMgrView, ByVal blnActive As Boolean, ByVal intSelectedCount As Integer) Handles ucScheduleView_FTMgr1.ShowContextMenu

        On Error GoTo PROC_ERR

        With tbrMain
            ' Delete, Edit and Enable need exactly one selected schedule item. Otherwise the menu
            ' opens with them disabled.
            .MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_ENABLE).Checked = blnActive
            If intSelectedCount = 1 Then
                .MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_DELETE).Enabled = True
                .MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_EDIT).Enabled = True
                .MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_ENABLE).Enabled = True
            Else
                .MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_DELETE).Enabled = False
                .MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_EDIT).Enabled = False
                .MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_ENABLE).Enabled = False
            End If

            .ShowContextMenu(mstrPOPUPMENU_SCHEDULEITEMS, pntMouseLoc)
        End With

        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub


#End Region


End Class
