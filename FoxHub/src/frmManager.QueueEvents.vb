Option Explicit On
Imports FoxHub.FOXEnum
Imports FoxHub.FOXHubAlerts
Imports FoxHub.FOXSession
Imports FoxHub.DraroRa
Imports FoxHub.FOXWin32
Imports FoxHub.FOXControls
Imports FoxHub.FOXThemes
Imports System.ComponentModel
Imports FoxHub.FOXProject
Imports FoxHub.FOXCore
Imports FoxHub.FOXCollection
Imports FoxHub.ValleMex
Imports FoxHub.FOXDiag

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form


#Region " Methods - Form Events "

    ''' <summary>
    ''' Runs on the thread that raised QueueItemRunStateChanged, so every UI change is marshalled to
    ''' the UI thread. Invoke blocks the raising thread until each marshalled call has finished.
    ''' </summary>
    Private Sub mobjQueueItems_QueueItemRunStateChanged(ByVal objSender As Object, _
             ByVal objQueueItem As DraroRa.CQueueItem) _
             Handles mobjQueueItems.QueueItemRunStateChanged

        Dim objDelegateQueueItemRunStateChanged As Action(Of CQueueItem)
        Dim objDelegateRefreshQueueItemGrid As Action(Of Integer)
        Dim objDelegateUpdateQueueItemView As Action(Of CQueueItem)

        Dim objSyncLock As New Object

        '3/11/09 Language: added err trap for thread unsafe call to queueitemviewonselect
        On Error GoTo PROC_ERR
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod())
#End If
        'NOTE 1
        'Event handlers run on a seperate thread i.e. the thread that Me.CheckForThreads creates
        'So an Invoke call needs to be made to whatever functions are going to handle the event
        'The Invoke Call ensures that the routine is called on the thread that the control was 
        'created on, which is in this case the UI thread.
        'Calls to the delegate that the Invoke call uses need to be bound to the real object before
        'passing to Invoke.
        'IMPORTANT: The Invoke has to be done in the *Event Handler*. 
        'Do not invoke in the routine registered as the Handler.


        'Only handle queue item run state changes after App_Started event has raised
        If (objQueueItem Is Nothing) OrElse (mobjMgrConfig Is Nothing) Then
#If TRACE = 1 Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "objQueueItem is Nothing or mobjMgrConfig EXIT")
#End If
            GoTo PROC_EXIT
        End If

        If mblnStopStatusUpdate = False Then
            ' Latches on the first aborted queue item. This handler only ever sets the flag and
            ' never clears it.
            If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.QueueItemAborted Then
                mblnStopStatusUpdate = True
            End If
        End If

#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Before Synclock objQueueItem.Name ->" & objQueueItem.Nickname)
#End If

        SyncLock objSyncLock

            'Check if we're on a different thread
            If InvokeRequired Then

                'Form modifications need to be done on the thread on which the GUI was created
                objDelegateQueueItemRunStateChanged = New Action(Of CQueueItem)(AddressOf Me.HandleQueueItemRunStateChanged)

#If TRACE = 1 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Invoke Required Bef call to Me.Invoke objDelegateQueueItemRunStateChanged")
#End If
                ' Order matters: the run state is handled first, then the grid row is refreshed
                ' from it, then the properties view.
                Invoke(objDelegateQueueItemRunStateChanged, objQueueItem)
#If TRACE = 1 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Invoke Required Aft call to Me.Invoke objDelegateQueueItemRunStateChanged")
#End If
                objDelegateRefreshQueueItemGrid = New Action(Of Integer)(AddressOf Me.ucRunningView_FTMgr1.UpdateQueueItemGrid)
#If TRACE = 1 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Invoke Required Bef call to Me.Invoke objDelegateRefreshQueueItemGrid")
#End If
                ' Only the ID is passed, so the grid looks the row up by QueueItemID rather than
                ' holding the item.
                Invoke(objDelegateRefreshQueueItemGrid, objQueueItem.QueueItemID)
                ' The properties view is refreshed only while it is the current view, so a hidden
                ' view can hold a stale item.
                If mvenmCurrentMgrView = genmMgrView.FTMgr_Hub_QueueItem_Properties Then
                    objDelegateUpdateQueueItemView = New Action(Of CQueueItem)(AddressOf Me.ucQueueItemView_FTMgr1.SetQueueItem)
                    Invoke(objDelegateUpdateQueueItemView, objQueueItem)
                End If
#If TRACE = 1 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Invoke Required Aft call to Me.Invoke objDelegateRefreshQueueItemGrid")
#End If
            Else
#If TRACE = 1 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Invoke NOT Required Bef call to Me.Invoke HandleQueueItemRunStateChanged")
#End If
                HandleQueueItemRunStateChanged(objQueueItem)
#If TRACE = 1 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Invoke NOT Required Aft call to Me.Invoke HandleQueueItemRunStateChanged")
#End If

#If TRACE = 1 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Invoke NOT Required Bef call to Me.Invoke ucRunningView_FTMgr1.UpdateQueueItemGrid")
#End If
                ucRunningView_FTMgr1.UpdateQueueItemGrid(objQueueItem.QueueItemID)
                If mvenmCurrentMgrView = genmMgrView.FTMgr_Hub_QueueItem_Properties Then
                    Me.ucQueueItemView_FTMgr1.QueueItem = objQueueItem
                End If
#If TRACE = 1 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Invoke NOT Required Aft call to Me.Invoke ucRunningView_FTMgr1.UpdateQueueItemGrid")
#End If
            End If
        End SyncLock

' Normal exit and the early exit for a missing item or config both end here.
PROC_EXIT:
        ' Set before cleanup so a failure in tracing or cleanup cannot jump back to PROC_ERR.
        On Error Resume Next
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod())
#End If

        'Nullify class var obj to remove memory overhead
        objSyncLock = Nothing

        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        ' Logs the error and continues with the statement after the one that failed. A failed step
        ' therefore does not stop the later UI updates.
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs on the scan thread's side, so HandleScanBotsComplete is marshalled to the UI thread
    ''' when needed.
    ''' </summary>
    Private Sub mobjScanBotsThread_ScansComplete(ByVal sender As Object, ByVal e As EventArgs) _
    Handles mobjScanBotsThread.ScansComplete
        Dim objDelegateHandleScanBotsComplete As Action
        Dim objSyncLock As New Object

        'NOTE 1
        'Event handlers run on a seperate thread i.e. the thread that Me.CheckForThreads creates
        'So an Invoke call needs to be made to whatever functions are going to handle the event
        'The Invoke Call ensures that the routine is called on the thread that the control was 
        'created on, which is in this case the UI thread.
        'Calls to the delegate that the Invoke call uses need to be bound to the real object before
        'passing to Invoke.
        'IMPORTANT: The Invoke has to be done in the *Event Handler*. 
        'Do not invoke in the routine registered as the Handler.
        On Error GoTo PROC_ERR

        ' Skips the UI work once the scan thread reference has been cleared.
        If mobjScanBotsThread Is Nothing Then GoTo PROC_EXIT

        SyncLock objSyncLock
            If Me.InvokeRequired Then
                objDelegateHandleScanBotsComplete = New Action(AddressOf HandleScanBotsComplete)
                Me.Invoke(objDelegateHandleScanBotsComplete)
            Else
                HandleScanBotsComplete()
            End If
        End SyncLock

PROC_EXIT:
        On Error Resume Next
        objSyncLock = Nothing
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    Private Sub mobjStartupMsg_Login_UserLogOut() Handles mobjStartupMsg_Login.btnLogOutClickEvent
        DoCmd_LogOut()
    End Sub

    '*************************************************************************
    'Purpose: Handles the login permission check.
    'Inputs:  Boolean, username if Authenticted, profileID if authentication 
    '         is true
    'Outputs: none
    'Notes: Called by mobjStartupMsg_Login.UserLogon
    Private Sub mobjStartupMsg_Login_UserLogon(ByVal blnAuthenticated As Boolean, _
                                               ByVal strAuthenticatedUsername As String, _
                                               ByVal intAuthenticatedProfileID As Integer) Handles mobjStartupMsg_Login.UserLogon
        Dim sender As Object = Nothing
        Dim e As System.EventArgs = Nothing

        Dim lblLoginFailed As Label = New Label
        Dim lblPleaseWait As Label = New Label
        Dim strActivationMessageLabel As String = String.Empty
        Dim fntNameMain As Font = New Font("Segoe UI", 13, FontStyle.Bold)
        ' Width is taken before the panel is touched so the failure branch can restore it.
        Dim intWidth As Integer = pnlActivationMessages.Width
        Dim blnUserRead As Boolean = False


        On Error GoTo PROC_ERR

        lblLoginFailed.ForeColor = Color.White
        lblLoginFailed.Font = fntNameMain
        lblLoginFailed.Text = "Login Failed."
        lblLoginFailed.AutoSize = True
        lblLoginFailed.Visible = True

        'Init the please wait label
        With lblPleaseWait
            .Font = New Font("Segoe UI", 13, FontStyle.Regular)
            .ForeColor = mobjTheme.AboutBoxSecondaryForecolor
            .BackColor = Color.Transparent
            .TextAlign = ContentAlignment.MiddleCenter
            .AutoSize = True
            .Text = "Please wait..."
        End With

        'Clear Session Controls
        With pnlActivationMessages
            ' Removes whatever control sits first in the panel. With an empty panel the indexer
            ' throws, and Resume Next still runs the Add below.
            .Controls.Remove(.Controls(0))
            .Controls.Add(lblPleaseWait)
            .Controls(0).Left = ((pnlActivationMessages.Width - lblPleaseWait.Width) / 2)
        End With

        ' Shown before the authentication result is acted on, in both the success and failure
        ' cases.
        ShowStep(genmManagerStartupStep.CurrentUserCheck)
        ' The profile ID is only meaningful when authenticated, so it is read only then. A user
        ' whose record cannot be read is not signed in; the login fails as a wrong password does.
        If blnAuthenticated Then blnUserRead = mobjUsers.ReadUser(intAuthenticatedProfileID)
        If blnAuthenticated AndAlso blnUserRead Then
            mobjSession.CurrentUser = mobjUsers.CurrentUser

            ' This call will update the database record.    
            mobjSessionStarter.UpdateSessionRecord(False, True)

            mobjSessionStarter.HistoryLogger.UpdateSessionHistoryRecord(strAuthenticatedUsername, True)


            If mobjStartupMsg_Login IsNot Nothing Then
                ' Setting a WithEvents field to Nothing also detaches its UserLogon and logout
                ' handlers, so the disposed control raises nothing more here.
                mobjStartupMsg_Login.Dispose()
                mobjStartupMsg_Login = Nothing
            End If

            'decide next part of the flow
            If mblnLoggedOut = False AndAlso mblnHubLocked = False AndAlso mblnLoggedOutComplete = False Then
                'Normal Login sequence
                mvenmStartupStep = genmManagerStartupStep.DisplayBotGrid
                ' Re-enters the startup sequence at mvenmStartupStep. The sender and e values are
                ' Nothing, so frmManager_Shown must not rely on them.
                frmManager_Shown(sender, e)
            ElseIf mblnHubLocked Then
                'login screen was invoked after the Lock menu was activated.
                UnlockHub()
            ElseIf mblnLoggedOutComplete OrElse mblnLoggedOut Then
                'when DoCmd_LogOutComplete sets this then ReLogin
                'reset the switchuser control state
                SwitchUser()

                'Restart Trigger Items
                With mobjSession.TriggerItems
                    ' Every trigger is reset to not executed before the new scheduler thread
                    ' starts, so none keeps a run state from the earlier session.
                    For Each objTrigger As CTriggerItem In .Values
                        'Reset Trigger run status
                        'do this here so that it is not rehashed
                        objTrigger.TriggerItemRunState = genmTriggerItemRunState.TriggerItemNotExecuted
                        'the handler has to be added, otherwise no jobs will be executed
                        AddHandler objTrigger.RunTriggerItemJobs, AddressOf ucTriggerView_FTMgr1.HandleTriggerItemRunJobs
                        ' Raised once per trigger, so N triggers raise the event N times.
                        mobjSession.TriggerItems.RaiseEvent_AddedTriggerItem()
                    Next
                End With

                'Restart Trigger Manager -- create your threads again!
                mobjSchedulerThread = New CScheduleThread
                mobjSession.SchedulerThread = mobjSchedulerThread
                ' Schedule items must be set before StartThread, or the thread starts with none.
                mobjSchedulerThread.ScheduleItems = mobjSession.ScheduleItems
                mobjSchedulerThread.StartThread()
                ' Only the relogin branch marks startup complete here. The normal branch leaves
                ' that to the startup sequence.
                ShowStep(genmManagerStartupStep.ManagerStartupComplete)
            End If
        Else
            'Clear Session Controls
            With pnlActivationMessages
                ' Restores the width captured on entry before the failure label is placed.
                .Width = intWidth
                .Controls.Remove(.Controls(0))
                .Controls.Add(lblLoginFailed)
                .Controls(0).Left = ((pnlActivationMessages.Width - lblLoginFailed.Width) / 2)
            End With
            ' A failed sign-in returns the sequence to the user access check, which shows the
            ' login again.
            mvenmStartupStep = genmManagerStartupStep.UserAccessCheck
            frmManager_Shown(sender, e)
        End If


PROC_EXIT:
        On Error Resume Next
        lblLoginFailed = Nothing
        fntNameMain = Nothing
        sender = Nothing
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod())
#End If

        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Closing the startup message exits the hub through HandleExit.
    ''' </summary>
    Private Sub mobjStartupMsg_MsgWithClose_Close() Handles mobjStartupMsg_MsgWithClose.Close
        On Error GoTo PROC_ERR

#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod())
#End If
        HandleExit()

        On Error Resume Next

#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod())
#End If
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' The Integer is stored straight into the enum field, so it must be a valid
    ''' genmManagerStartupStep value.
    ''' </summary>
    Private Sub mobjStartupMsg_MsgWithOk_Ok(ByVal venmNextStartupStepAfterOk As Integer) Handles mobjStartupMsg_MsgWithOk.Ok
        Dim sender As Object = Nothing
        Dim e As System.EventArgs = Nothing

        On Error GoTo PROC_ERR

        mvenmStartupStep = venmNextStartupStepAfterOk
        ' Resumes the startup sequence at the step the message was created with.
        frmManager_Shown(sender, e)

        On Error Resume Next
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod())
#End If
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    '**********************************************************************************************
    'Purpose: handles theme change
    'Scope: handles mobjTheme.ThemeChanged
    '**********************************************************************************************
    Private Sub mobjThemes_ThemeChanged() Handles mobjTheme.ThemeChanged
        On Error GoTo PROC_ERR

        ApplyTheme()

        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    '*************************************************************************
    'Purpose: Eventhandler for WithEvents mobjUsers.UserChangeCompleted
    'Inputs:  strPrevUserName as String
    'Outputs: None
    Private Sub mobjUsers_UserChangeCompleted(ByRef strPrevUserName As String) Handles mobjUsers.UserChangeCompleted
        ' Nothing for an enum is its zero value. It is replaced on every path below.
        Dim venmThemeToApply As FOXEnum.genmAppThemes = Nothing


        On Error GoTo PROC_ERR

        'set the theme to apply. Get the user pref stored on the currentuser.
        If mobjUsers Is Nothing OrElse mobjUsers.CurrentUser Is Nothing Then
            ' With no current user, the default theme is used.
            venmThemeToApply = genmAppThemes.FOXTECH_V3
        Else
            venmThemeToApply = mobjUsers.CurrentUser.FTOPrefVal(genmFTO.General_App_Theme)
        End If

        ' A stored preference of Invalid also falls back to the default theme.
        If venmThemeToApply = genmAppThemes.Invalid Then
            venmThemeToApply = genmAppThemes.FOXTECH_V3
        End If

        'apply the theme
        mobjTheme.SwitchTheme(venmThemeToApply)

        On Error Resume Next
        Exit Sub

PROC_ERR:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub mobjSchedulerThread_AddJob(ByVal objSender As Object, ByVal e As DraroRa.AddJobEventArgs) Handles mobjSchedulerThread.AddJob
        On Error GoTo PROC_ERR
        ' Forwards the job and schedule IDs from the scheduler event unchanged.
        DoCmd_AddJobFromSchedule(e.intJobID, e.intScheduleID)
        On Error Resume Next
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub mobjSchedulerThread_UpdateScheduleItem(ByVal objSender As Object, ByVal objSchedule As DraroRa.CScheduleItem) Handles mobjSchedulerThread.UpdateScheduleItem
        On Error GoTo PROC_ERR
        ' Persists the schedule item the scheduler thread has changed, through the config object.
        mobjMgrConfig.UpdateScheduleItem(objSchedule)
        On Error Resume Next
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    '*************************************************************************
    'Purpose: Eventhandler for ucTriggerView_FTMgr1.RunTriggerJobs
    'Inputs:  Trigger Item
    Private Sub ucTriggerView_FTMgr1_RunJobs(ByVal objTriggerItem As CTriggerItem) Handles ucTriggerView_FTMgr1.RunTriggerJobs
        On Error GoTo PROC_ERR

        DoCmd_RunTriggerJobs(objTriggerItem)

        On Error Resume Next
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub ucQueueItemView1_RunningButtonClicked() Handles ucQueueItemView_FTMgr1.RunningButtonClicked
        On Error GoTo PROC_ERR

        SwitchView(genmMgrView.RunningView, Nothing)
        On Error Resume Next
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub


    ''' <summary>
    ''' The bot popup's item states persist between calls, so every item is set on each call before
    ''' the popup is shown.
    ''' </summary>
    Private Sub ucQueueItemView1_ShowBotTileContextMenu(ByVal objBotTile As ValleMex.ccBotTile, ByVal objPoint As Point) Handles ucQueueItemView_FTMgr1.ShowBotTileContextMenu
        On Error GoTo PROC_ERR

        With tbrMain
            ' The restart item is both hidden and disabled for bot tiles in the queue item view.
            .MenuItem(mstrPOPUPMENU_BOTS_RESET).Visible = False
            .MenuItem(mstrPOPUPMENU_BOTS_RESET).Enabled = False
            .MenuItem(mstrPOPUPMENU_BOTS_DELETE).Visible = True
            .MenuItem(mstrPOPUPMENU_BOTS_EDIT).Visible = True
            .MenuItem(mstrPOPUPMENU_BOTS_FIND).Visible = True
            .MenuItem(mstrPOPUPMENU_BOTS_FINDDIV).Visible = True

            .ShowContextMenu(mstrPOPUPMENU_BOTS, objPoint)
        End With
        On Error Resume Next
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub ucQueueItemView1_QueueItemStatusChanged(ByVal objQueueItem As CQueueItem, ByVal objInfoButton As ccInfoButton) _
        Handles ucQueueItemView_FTMgr1.QueueItemStatusChanged
        On Error GoTo PROC_ERR
        ' The running grid is updated before the queue item view is refreshed from the same item.
        ucRunningView_FTMgr1.HandleQueueItemStatusChange(objQueueItem, False, -1)
        ucQueueItemView_FTMgr1.SetQueueItem(objQueueItem)
        On Error Resume Next
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub ucQueueItemView1_QueueItemAddBot(ByVal objQueueItem As CQueueItem, ByVal objInfoButton As ccInfoButton) _
        Handles ucQueueItemView_FTMgr1.QueueItemAddBot
        Dim objFrmAddBot As New frmAddBot
        Dim intBotID As Integer

        On Error GoTo PROC_ERR

        With objFrmAddBot
            .Session = mobjSession
            .ControlCore = mobjSession
            .QueueItem = objQueueItem
            ' Modal: the queue item is changed only after the dialog closes.
            .ShowDialog()
            ' On Cancel the bot list is left as it was, but the view below is still refreshed.
            If .DialogResult = DialogResult.OK Then
                intBotID = objFrmAddBot.BotSelectedId
                objQueueItem.BotIDs.Add(intBotID)
                ' The thread is resumed only after the bot ID has been added, so it sees the new
                ' bot.
                mobjSession.QueueItemsThread.ResumeQueueItemThread(objQueueItem.QueueItemID)
            End If
        End With
        ' Runs on both OK and Cancel.
        ucQueueItemView_FTMgr1.SetQueueItem(objQueueItem)
        On Error Resume Next
        objFrmAddBot.Dispose()
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub ucQueueItemView1_QueueItemEditJob(ByVal objQueueItem As CQueueItem, ByVal objInfoButton As ccInfoButton) _
        Handles ucQueueItemView_FTMgr1.QueueItemEditJob

        Dim objJob As CJob = Nothing
        On Error GoTo PROC_ERR
        'First get Job item

        objJob = mobjSession.Jobs.Job(objQueueItem.JobID)

        With ucJobView_FTMgr1
            .DoCmd_EditJob(False, objJob)
        End With
        ' Refreshes the queue item view after the edit, so changes to the job show at once.
        ucQueueItemView_FTMgr1.SetQueueItem(objQueueItem)


        On Error Resume Next
        Exit Sub

PROC_ERR:
#If TRACE = 1 Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
#End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

End Class
