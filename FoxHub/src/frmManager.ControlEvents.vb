' Switches the manager form between its views, restores the window from the tray, keeps a
' template's database output path from clashing with queue items, handles tray, toolbar and
' diagnostics menu clicks, paints the mini logo and lets the user drag the tracking divider. The
' two SwitchView routines read mvenmCurrentMgrView, so it must be set before they are called; they
' show or hide each panel to match it, then switch the toolbar and refresh the views they show.
' Dragging the divider goes MouseDown, which sets mblnMovingMainDivider, then MouseMove, which
' repositions while the flag is set, then MouseUp, which clears it and stores the spot. Each
' routine traps errors with On Error GoTo PROC_ERR, reports them through MyPrintErr, and uses
' Resume Next so it carries on after the statement that failed instead of stopping.
Option Explicit On
Imports FOXWin32.modWin32
Imports FOXSession
Imports DraroRa
Imports FOXControls
Imports ValleMex
Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXCore


Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

    ' Encapsulation for Toolbar key values

    Private Sub SwitchView_Tracking()

        ' With Resume Next in the handler, a control that throws while being shown or hidden is
        ' only reported, and the remaining controls in the list are still set.
        On Error GoTo PROC_ERR

        ' The master panel is shown and the activation and splash panels hidden, so only the view
        ' panels below remain to be chosen.
        With pnlMaster
            .Enabled = True
            .Visible = True
        End With

        'HWL-3781
        With pnlActivationMessages
            .Visible = False
            .Enabled = False
        End With
        'HWL-3781

        With pnlSplash
            .Visible = False
            .Enabled = False
        End With

        ' Each control is enabled and visible only when its own view value equals
        ' mvenmCurrentMgrView. For example, with genmMgrViewTracking, pnlMain, the running view,
        ' the divider and the bot view are shown, while the dashboard, schedule, credential,
        ' history, job, trigger and queue item views are hidden.
        With pnlDashboard
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDashboard)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDashboard)
        End With

        With pnlMain
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
        End With

        With ucRunningView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
        End With

        With pnlDivider_Tracking
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
        End With

        With ucBotView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
        End With

        With ucScheduleView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewSchedulingPackages)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewSchedulingPackages)
        End With

        With ucCredentialView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewCredentials)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewCredentials)
        End With

        With ucHistoryView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewHistory)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewHistory)
        End With

        With ucJobView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewJobs)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewJobs)
        End With

        With ucTriggerView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDispatching)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDispatching)
        End With

        'HWL-7119
        With ucQueueItemView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewQueueItem)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewQueueItem)
        End With
        'HWL-7119

        SwitchView_Toolbar(genmMgrView.genmMgrViewTracking)

        ' The running and bot views are refreshed only after the visibility pass, and the toolbar
        ' is always switched with the Tracking value whatever mvenmCurrentMgrView holds.
        Call ucRunningView_FTMgr1.UpdateRunningView()
        Call ucBotView_FTMgr1.UpdateBotView()

        On Error Resume Next
        Exit Sub
' Err.Number and Err.Description are copied first, because the trace and print calls that follow
' could change the Err object before the values are reported.
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If (mobjDiag IsNot Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorError, -1)

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' Works like SwitchView_Tracking, but pnlMain follows the Dispatching view, the running view
    ''' follows genmMgrViewRunning and the bot view follows genmMgrViewBots, while the divider still
    ''' follows Tracking. As a result, in the Dispatching view the divider and bot panels are hidden
    ''' and pnlMain and the trigger view are shown.
    ''' </summary>
    Private Sub SwitchView_Trigger()
        On Error GoTo PROC_ERR

        With pnlMaster
            .Enabled = True
            .Visible = True
        End With

        'HWL-3781
        With pnlActivationMessages
            .Visible = False
            .Enabled = False
        End With
        'HWL-3781

        With pnlSplash
            .Visible = False
            .Enabled = False
        End With

        With pnlDashboard
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDashboard)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDashboard)
        End With

        With pnlMain
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDispatching)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDispatching)
        End With

        With ucRunningView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewRunning)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewRunning)
        End With

        With pnlDivider_Tracking
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewTracking)
        End With

        With ucCredentialView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewCredentials)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewCredentials)
        End With

        With ucBotView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewBots)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewBots)
        End With

        With ucHistoryView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewHistory)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewHistory)
        End With

        With ucJobView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewJobs)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewJobs)
        End With

        With ucScheduleView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewSchedulingPackages)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewSchedulingPackages)
        End With

        With ucTriggerView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDispatching)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewDispatching)
        End With

        'HWL-7119
        With ucQueueItemView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.genmMgrViewQueueItem)
            .Visible = (mvenmCurrentMgrView = genmMgrView.genmMgrViewQueueItem)
        End With
        'HWL-7119

        SwitchView_Toolbar(genmMgrView.genmMgrViewDispatching)

        ' Only the trigger view is refreshed here, after the toolbar has been switched to the
        ' Dispatching value.
        Call ucTriggerView_FTMgr1.UpdateTriggerView()

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If (mobjDiag IsNot Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorError, -1)

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Shows the stored step in mvenmLockHubStep, then clears mblnHubLocked. The flag is still True
    ''' while ShowStep runs. If ShowStep raises an error, the handler resumes at the next line, so
    ''' the hub is marked unlocked either way.
    ''' </summary>
    Private Sub UnlockHub()

        On Error GoTo PROC_ERR

        Call ShowStep(mvenmLockHubStep)

        mblnHubLocked = False

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If (mobjDiag IsNot Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorError, -1)

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub
    Private mblnUnminimizing As Boolean

    Private Sub UnminimizeMe()

        On Error GoTo PROC_ERR

        ' mblnUnminimizing blocks a nested call while an earlier call is still restoring the window. Any error
        ' resumes forward to the line that clears mblnUnminimizing, so the block cannot stay set.
        If mblnUnminimizing Then Exit Sub
        mblnUnminimizing = True

        ' The form is made visible before its state is changed, so a form hidden to the tray comes
        ' back. A minimized window is set to Normal, while a maximized one keeps its state.
        Me.Visible = True

        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        End If

        Me.Activate()

        ' The tray icon is hidden once the window is back on screen. A left click on the icon is
        ' the path that reaches this method.
        NotifyIcon1.Visible = False

        On Error Resume Next

        ' Resume Next is in force from here, so this reset runs even when an earlier line jumped
        ' to the handler and resumed forward.
        mblnUnminimizing = False

        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next

    End Sub

    ' HWL-3278
    '    This method is to validate available database names and take out name existing
    '          tested database names being used by other configurations
    Private Sub ValidateAvailableDatabaseNames(ByRef objTemplate As CImportTemplate)

        ' blnIsBreak ends the outer loop. blnRename records whether the current pass found a clash
        ' and renamed the path.
        Dim blnIsBreak As Boolean = False
        Dim blnRename As Boolean = False
        Dim colNative As New List(Of String)
        Dim strTempFilePath As String = String.Empty
        On Error GoTo PROC_ERR

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.genmTraceLineColorNormal, -1)

        ' Without queue items, a session or its FTWin32Helper, the template is left unchanged and
        ' only the missing pieces are traced.
        If (mobjQueueItems Is Nothing OrElse mobjQueueItems.Count = 0 OrElse mobjSession Is Nothing OrElse mobjSession.FTWin32Helper Is Nothing) Then

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then

                If (mobjQueueItems Is Nothing) Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mobjQueueItems Is Nothing!", 0, 0, False, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
                End If

                If (mobjSession Is Nothing) Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mobjSession Is Nothing!", 0, 0, False, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
                End If

                If (mobjSession IsNot Nothing AndAlso mobjSession.FTWin32Helper Is Nothing) Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mobjSession.FTWin32Helper Is Nothing!", 0, 0, False, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
                End If
            End If
        Else

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Before assign of strTempFilePath", 0, 0, False, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)

                If objTemplate Is Nothing Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "objTemplate = Nothing", 0, 0, False, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
                Else
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "objTemplate.DatabaseOutfile = " & objTemplate.DatabaseOutfile, 0, 0, False, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
                End If
            End If

            ' The work is done on a local copy of the path, which is written back to the template
            ' only after no clash remains.
            strTempFilePath = objTemplate.DatabaseOutfile

            ' Every successful rename restarts a full pass over all queue items, so the new name
            ' is checked again against items already passed. For example, if the path matches item
            ' A, it is renamed; if the new name then matches item B, it is renamed again. The loop
            ' ends after a pass in which no item matches, or when RenameOutPutFile returns False.
            While Not blnIsBreak
                For Each objQueueItem As CQueueItem In mobjQueueItems.Values
                    ' Queue items without a DataEng have no database path to compare, so they are
                    ' skipped.
                    If objQueueItem.DataEng Is Nothing Then Continue For
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "objQueueItem found:" & "ID -> " & objQueueItem.QueueItemID, 0, 0, False, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)

                    ' Paths are compared ordinally ignoring case, so two paths that differ only in
                    ' letter case count as a clash and a rename happens.
                    If String.Compare(strTempFilePath, objQueueItem.DataEng.DatabasePath, StringComparison.OrdinalIgnoreCase) = 0 Then
                        blnRename = RenameOutPutFile(strTempFilePath)
                        ' The pass stops at the first clash, so the rescan starts again from the
                        ' first item with the renamed path.
                        Exit For
                    End If

                Next
                ' False here means either that the whole pass found no clash or that the rename
                ' reported failure. Both end the loop; otherwise the flag is reset for the next
                ' pass.
                If Not blnRename Then
                    blnIsBreak = True
                Else
                    blnRename = False
                End If
            End While

            ' The checked path is stored on the template object, and the caller sees the change
            ' through that shared object.
            objTemplate.DatabaseOutfile = strTempFilePath
        End If

        On Error Resume Next

        ' The exit trace is written only when a diagnostics object exists and tracing is on.
        If mobjDiag Is Nothing Then Exit Sub

        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.genmTraceLineColorNormal, -1)

        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If (mobjDiag IsNot Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorError, -1)

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next

    End Sub

    ' #**# Notify Icon code

    Private Sub NotifyIcon1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick

        On Error GoTo PROC_ERR

        ' A left click restores the window and a right click opens the system tray popup menu at
        ' the cursor. Other mouse buttons do nothing.
        Select Case e.Button
            Case MouseButtons.Left
                Call UnminimizeMe()
            Case MouseButtons.Right
                tbrMain.ShowContextMenu(mstrPOPUPMENU_SYSTRAY, Cursor.Position)
        End Select

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub


    Private Sub tbrDiag_ItemClicked(venmItemType As ccToolbar.genmToolbarItemType, strKey As String, rectItemLoc As Rectangle) Handles tbrDiag.ItemClicked
        On Error GoTo PROC_ERR

        ' START acts as a toggle decided by mobjDiag.IsTraceOn: it starts logging when tracing is
        ' off and stops it when tracing is on.
        Select Case strKey

            Case "START"
                If (mobjDiag.IsTraceOn = False) Then
                    Call DoCmd_DiagStartLog()
                Else
                    Call DoCmd_DiagStopLog()
                End If
            Case "CANCEL"
                Call DoCmd_DiagCancelLog()
            Case "CLOSE"
                ' CLOSE does not hide the diagnostic tools but switches them to popup mode.
                Call ShowDiagTools(genmDiagToolsMode.genmDiagToolsModePopup)

        End Select

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub


    Private Sub tbrDiag_MenuItemClicked(strKey As String, strDetail As String, ByRef blnKeyHandled As Boolean) Handles tbrDiag.MenuItemClicked

        On Error GoTo PROC_ERR

        ' Each checkable setting receives the negation of its menu item's current Checked state.
        ' For example, a checked item passes False and an unchecked one passes True.
        Select Case strKey

            Case mstrMENU_DIAG_TOOLS_DIAGVIEW1
                Call DoCmd_ShowNotifyForm()

            Case mstrMENU_DIAG_TOOLS_DIAGVIEW2
                'enable new Live Diagnostic Tracing Form
                Call DoCmd_ShowLiveDiagForm()

            Case mstrMENU_DIAG_TOOLS_SHOWFUTUREFEATURES
                Call SetDiagShowFutureFeaturesSetting((tbrDiag.MenuItem(mstrMENU_DIAG_TOOLS_SHOWFUTUREFEATURES).Checked = False))

            Case mstrMENU_DIAG_TOOLS_CLEAREXPERIENCELEVEL
                ' Clearing the experience level resets it to the Administrator level.
                Call ApplyExperienceLevel(FOXEnum.genmExperienceLevel.genmExperienceLevelAdministrator)

            Case mstrMENU_DIAG_TOOLS_LANGUAGEMARKERS
                Call SetDiagTestLanguageEngineSetting((tbrDiag.MenuItem(mstrMENU_DIAG_TOOLS_LANGUAGEMARKERS).Checked = False))

            Case mstrMENU_DIAG_TOOLS_LANGUAGEMARKERSNUMBERED
                Call SetDiagTestLanguageNumberedSetting((tbrDiag.MenuItem(mstrMENU_DIAG_TOOLS_LANGUAGEMARKERSNUMBERED).Checked = False))

            Case mstrMENU_DIAG_TOOLS_GO_TO_FTMANAGER_MDB
                Call DoCmd_GoToFTConfigurationMdb()

            Case mstrMENU_DIAG_LOG_STARTTOFILE
                Call DoCmd_DiagStartLogToFile()
            Case mstrMENU_DIAG_LOG_START
                Call DoCmd_DiagStartLog()
            Case mstrMENU_DIAG_LOG_STOP
                Call DoCmd_DiagStopLog()
            Case mstrMENU_DIAG_LOG_CANCEL
                Call DoCmd_DiagCancelLog()

            Case Else
                ' Keys that are not listed are only reported as unhandled, and no action is taken.
                Call MyPrintMsg(Reflection.MethodBase.GetCurrentMethod, "tbrDiag_MenuItemClicked() - > UNHANDLED KEY: '" & strKey & "'")
        End Select

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub

    ' #**# Toolbar button code

    Private Sub tbrMain_ItemClicked(venmItemType As ccToolbar.genmToolbarItemType, strKey As String, rectItemLoc As Rectangle) Handles tbrMain.ItemClicked

        On Error GoTo PROC_ERR

        ' DASHBOARD and RETURN each go to a fixed startup step through ShowStep. The help, history
        ' and queue keys are matched so they do not fall into the unhandled message.
        Select Case strKey
            Case "DASHBOARD"
                Call ShowStep(genmManagerStartupStep.genmFTStartupEndspring)

            Case "RETURN"
                Call ShowStep(genmManagerStartupStep.genmFTStartupGodzilla)

            Case mstrMENU_HELP
                'Do nothing, handled by toolbar

            Case mstrMENU_ACCOUNT

                ' The account button is a toggle decided by whether mobjAccountPanel currently
                ' exists.
                If mobjAccountPanel Is Nothing Then
                    Call ShowAccountPanel()
                Else
                    Call HideAccountPanel()
                End If
            Case mstrBUTTON_HISTORY, mstrBUTTON_QUEUE
                'Do nothing, handled by toolbar
            Case Else
                Call MyPrintMsg(Reflection.MethodBase.GetCurrentMethod, "tbrMain_ItemClicked() - > UNHANDLED KEY: '" & strKey & "'")
        End Select

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub

    ' #**# Paint Events

    Private Sub picMiniLogo_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles picMiniLogo.Paint

        On Error GoTo PROC_ERR

        ' The logo resource is stretched to the control's current width and height on each paint,
        ' so it scales with picMiniLogo. The smoothing mode is switched to HighSpeed after
        ' drawing.
        With e.Graphics
            .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            .DrawImage(My.Resources.CYTEMEX_FOXHUB_LOGO, 0, 0, picMiniLogo.Width, picMiniLogo.Height)
            .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        End With

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub

    ' #**# DIVIDERS

    Private Sub pnlDivider_Tracking_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlDivider_Tracking.MouseDown

        'Drag the composite?
        On Error GoTo PROC_ERR

        ' Dragging is allowed only in the tracking view, the only view that shows this divider.
        If mvenmCurrentMgrView <> genmMgrView.genmMgrViewTracking Then Exit Sub

        'HWL-7954, HWL-7997: set focus to the form when user mousedown the Left divider
        If Me.Enabled AndAlso e.Button = MouseButtons.Left Then Me.Focus()
        ' The flag gates MouseMove, so the divider follows the mouse only between a MouseDown and
        ' the next MouseUp.
        mblnMovingMainDivider = True

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If (mobjDiag IsNot Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorError, -1)

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub
    Private Sub pnlDivider_Tracking_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlDivider_Tracking.MouseMove

        Dim iLoc As Integer = 0

        On Error GoTo PROC_ERR

        ' Moves are ignored outside the tracking view and when no drag started on this divider.
        If mvenmCurrentMgrView <> genmMgrView.genmMgrViewTracking OrElse Not mblnMovingMainDivider Then Exit Sub

        ' The divider is centred under the cursor in form coordinates. For example, with the
        ' cursor at X 400 and a width of 6, iLoc is 400 - 3 = 397. With a width of 5, the Double
        ' 397.5 is rounded by CInt to the even value 398.
        iLoc = CInt(Me.PointToClient(Control.MousePosition).X - (pnlDivider_Tracking.Width / 2))

        ' iLoc goes through EnforceDividerLocRules before it is applied to the divider's Left.
        Call EnforceDividerLocRules(iLoc)

        pnlDivider_Tracking.Left = iLoc

        ' The content on both sides is laid out again after every move, so the panels track the
        ' divider during the drag rather than only at its end.
        Call SnapFillDividerContent(True)

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If (mobjDiag IsNot Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorError, -1)

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub
    Private Sub pnlDivider_Tracking_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlDivider_Tracking.MouseUp

        On Error GoTo PROC_ERR

        If mvenmCurrentMgrView <> genmMgrView.genmMgrViewTracking Then Exit Sub

        ' The drag flag is cleared before the final position is stored, so no later MouseMove can
        ' shift the divider after the stored location.
        mblnMovingMainDivider = False

        Call RememberDividerLoc()

        On Error Resume Next
        Exit Sub
PROC_ERR:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If (mobjDiag IsNot Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColorError, -1)

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)

        Resume Next
    End Sub

End Class
