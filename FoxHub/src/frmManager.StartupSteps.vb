' Drives the manager window's startup screens and its switching between working views. ShowStep
' records the current startup step and shows or hides the master, activation and splash areas for
' it. The startup message methods first slide the splash logo up with SlideLogoUp, then place a
' message control in the activation panel below it. SwitchView keeps three things in step: the
' form's current view field, the view field of each child view control, and which panels are
' visible. It falls back to the previous view when the license edition blocks the requested one.
' Every method logs errors through MyPrintErr and resumes at the next statement, so a failure part
' way through still lets the later steps run.
Imports FOXDiag.modDiag

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

    ' =====================================================================================================================================================================================================================================================================================================================================
    ' MEMBER VARS
    ' =====================================================================================================================================================================================================================================================================================================================================
#Region "Member Vars"
#End Region

    ' =====================================================================================================================================================================================================================================================================================================================================
    ' MEMBER PROPERTIES
    ' =====================================================================================================================================================================================================================================================================================================================================
#Region "Member Properties"
#End Region

#Region "Methods"
#Region "Startup Procedures"
    ''' <summary>
    ''' Shows a startup message with a close button. The logo slides up first, then a new message
    ''' control replaces whatever the activation panel held. The control is kept in
    ''' mobjStartupMsg_MsgWithClose, so each call replaces the previous reference.
    ''' </summary>
    Private Sub ShowStartupMsgWithCloseBtn(ByVal strMsg As String)
        On Error GoTo ErrorHandler

        ' Must run before SetBounds below, because SlideLogoUp resets pnlActivationMessages' Top
        ' and Height, and the message control takes the panel's size at that moment.
        SlideLogoUp()

        mobjStartupMsg_MsgWithClose = New FOXControls.ucStartupMsg_MsgWithClose
        With mobjStartupMsg_MsgWithClose
            .Diag = mobjDiag
            .MainImageList = ilMain
            .FoxHub = True
            .Theme = mobjTheme
            .Message = strMsg
            ' Fills the whole panel; with all four anchors set, the control also follows later
            ' resizes of the panel.
            .SetBounds(0, 0, pnlActivationMessages.Width, pnlActivationMessages.Height)
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End With
        ' Clearing first leaves this message control as the panel's only child, whichever message
        ' or form was shown there before.
        pnlActivationMessages.Controls.Clear()
        pnlActivationMessages.Controls.Add(mobjStartupMsg_MsgWithClose)

        ' Switches off the handler before leaving, so the ErrorHandler block below is reached only
        ' through a jump from an error.
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' Logs the method with the error number and text; Resume Next then continues after the
        ' statement that failed, so the control may still be added after a failed property set.
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Follows the same flow as the close-button version, but builds an OK-button message control
    ''' and keeps it in mobjStartupMsg_MsgWithOk.
    ''' </summary>
    Private Sub ShowStartupMsgWithOkBtn(ByVal strMsg As String, ByVal venmNextStartupStepAfterOk As Integer)
        On Error GoTo ErrorHandler

        ' Slides first for the same reason as in ShowStartupMsgWithCloseBtn: SetBounds reads the
        ' panel size that SlideLogoUp sets.
        SlideLogoUp()

        mobjStartupMsg_MsgWithOk = New FOXControls.ucStartupMsg_MsgWithOk
        With mobjStartupMsg_MsgWithOk
            .Diag = mobjDiag
            .MainImageList = ilMain
            .FoxHub = True
            .Theme = mobjTheme
            .Message = strMsg
            .SetBounds(0, 0, pnlActivationMessages.Width, pnlActivationMessages.Height)
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End With
        ' Removes any earlier message so only the OK message remains in the panel.
        pnlActivationMessages.Controls.Clear()
        pnlActivationMessages.Controls.Add(mobjStartupMsg_MsgWithOk)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Sets the form's layout for one startup step. The step is stored before any layout change, so
    ''' mvenmStartupStep holds the requested step even if a later statement fails and is skipped.
    ''' </summary>
    Private Sub ShowStep(ByVal venmStepToShow As FOXEnum.genmManagerStartupStep)
        On Error GoTo ErrorHandler

        mvenmStartupStep = venmStepToShow

        Select Case venmStepToShow
            ' These steps hide the master panel and show the activation area (the login's, for
            ' GetLoginInfo). Of them, only InitializeSplash explicitly shows the logo and status label.
            Case FOXEnum.genmManagerStartupStep.InitializeSplash, FOXEnum.genmManagerStartupStep.ActivatingLicense, FOXEnum.genmManagerStartupStep.UpgradeEnvironment, FOXEnum.genmManagerStartupStep.ApplyingCountriesPreferences, FOXEnum.genmManagerStartupStep.GetLoginInfo
                With pnlMaster
                    .Enabled = False
                    .Visible = False
                End With
                With pnlActivationMessages
                    .Enabled = True
                    .Visible = True
                End With
                ' This branch and the embedded branch both call Init_Splash; they differ in the
                ' flag passed to ResetWindow, False here and True for Startup_Embedded.
                Init_Splash()
                ResetWindow(False)
                If venmStepToShow = FOXEnum.genmManagerStartupStep.InitializeSplash Then
                    picSplashLogo.Visible = True
                    lblStartupStatus.Visible = True
                End If

            ' Embedded startup hides the master panel like the group above, but leaves
            ' pnlActivationMessages as it was and always shows the logo and status label.
            Case FOXEnum.genmManagerStartupStep.Startup_Embedded
                With pnlMaster
                    .Enabled = False
                    .Visible = False
                End With
                Init_Splash()
                ResetWindow(True)
                picSplashLogo.Visible = True
                lblStartupStatus.Visible = True

            ' Hides only pnlMain, leaving pnlMaster as it is, and then opens the experience level
            ' form.
            Case FOXEnum.genmManagerStartupStep.SelectExperienceLevel
                With pnlMain
                    .Enabled = False
                    .Visible = False
                End With
                ResetWindow(False)
                ShowSelectExperienceLevelForm()

            ' Both steps land on the running view; SwitchView handles the panels for it.
            Case FOXEnum.genmManagerStartupStep.CredentialsForm, FOXEnum.genmManagerStartupStep.StartFoxManager
                SwitchView(FOXEnum.genmMgrView.Running_FTMgr)

            ' Loading changes no layout; only the stored step and the repaint below apply.
            Case FOXEnum.genmManagerStartupStep.Loading
                Exit Select

        End Select
        ' Repaints immediately instead of waiting for a later paint message, so the new layout
        ' appears before control returns to the caller.
        Me.Refresh()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Opens the theme submenu panel beside the account panel. It builds a fresh ucAccountSubPanel
    ''' on each call, after any existing one has been passed to HideThemePanel.
    ''' </summary>
    Private Sub ShowThemePanel()
        ' Static, so it keeps its value between calls. It acts as a re-entry guard: a call that
        ' arrives while an earlier one is still running returns at once instead of building a
        ' second panel.
        Static blnShowingThemePanelAlready As Boolean = False
        On Error GoTo ErrorHandler

        If blnShowingThemePanelAlready Then
            Exit Sub
        Else
            ' Raised before any work, so a nested call from inside the steps below sees it set.
            blnShowingThemePanelAlready = True
        End If

        ' Hide Theme Panel before showing it
        If Me.mobjThemePanel IsNot Nothing Then Me.HideThemePanel()

        ' Create Theme Panel
        Me.mobjThemePanel = New FOXControls.ucAccountSubPanel

        ' Set properties
        With Me.mobjThemePanel
            ' mobjSession must already exist, since its CurrentUser is read on the next lines.
            .SessionStarter = Me.mobjSessionStarter
            .ControlCore = Me.mobjSession
            .CurrentUser = Me.mobjSession.CurrentUser
            ' ThemesMenu makes the sub panel show theme choices. After it is added to pnlMaster,
            ' its right edge sits one pixel left of the account panel: with the account panel at
            ' Left 500 and a theme panel 200 wide, Left is 299. Its Top is the account panel's Top
            ' plus the account panel's ThemeTop offset.
            .MenuType = FOXEnum.genmAccountPanelMenuType.ThemesMenu

            ' Add Theme Panel to the master panel
            Me.pnlMaster.Controls.Add(Me.mobjThemePanel)

            ' Position Theme Panel to the left of the Account Panel
            .Location = New Point((Me.mobjAccountPanel.Left - .Width) - 1, Me.mobjAccountPanel.Top + Me.mobjAccountPanel.ThemeTop)

            ' Show Theme Panel above other resources
            .BringToFront()

            ' Move focus to Theme Panel
            .Focus()

            ' Ensure Theme Panel is drawn completely on the screens
            .Refresh()
        End With

        ' Cleared on the way out. Because the handler resumes at the next statement, an error
        ' above still reaches this line and the guard does not stay set.
        blnShowingThemePanelAlready = False

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows the unauthorized-version form inside the activation panel, given the running version's
    ''' info and the last official version that is still allowed. Both arguments are only read here.
    ''' Enter and exit traces are written only when mobjDiag exists and tracing is on.
    ''' </summary>
    Private Sub ShowUnauthorizedVersionMsg(ByRef objCurrentVersionInfo As FOXClientLicense.CVersionInfo, ByRef objLastAllowedOfficialVersionInfo As FOXClientLicense.CVersionInfo)
        Dim objUnauthorizedVersionForm As FOXControls.frmMsg_UnauthorizedVersion = Nothing

        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)

        ' Resets the pointer to the default arrow before the form is shown.
        Cursor.Current = Cursors.Default

        objUnauthorizedVersionForm = New FOXControls.frmMsg_UnauthorizedVersion
        With objUnauthorizedVersionForm
            .CurrentVersionInfo = objCurrentVersionInfo
            .LastAllowedOfficialVersionInfo = objLastAllowedOfficialVersionInfo
            ' The form is hosted as a child of pnlActivationMessages, added alongside whatever the
            ' panel already holds, rather than opened as its own window.
            pnlActivationMessages.Controls.Add(objUnauthorizedVersionForm)
            .Show()
        End With

' Reached by falling through after Show as well as after an error, so the block below runs on
' every path.
CloseAndExit:
        On Error Resume Next  ' If an error occurred, don't return to any 'routine', and just exit
        ' Disposes the form and drops the reference whenever one was created.
        If objUnauthorizedVersionForm IsNot Nothing Then
            objUnauthorizedVersionForm.Dispose()
            objUnauthorizedVersionForm = Nothing
        End If

        ' Without mobjDiag the method returns without an exit trace, matching the enter trace that
        ' was skipped for the same reason.
        If mobjDiag Is Nothing Then Exit Sub
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' The error goes to the trace when tracing is on and always to MyPrintErr; Resume Next
        ' then continues after the failing line and eventually falls into CloseAndExit.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Animates the splash logo from its current Top up to a fixed fraction of the client height
    ''' over about 300 ms, then places pnlActivationMessages under it. The two startup message
    ''' methods call this before they fill that panel.
    ''' </summary>
    Private Sub SlideLogoUp()
        Dim objSlideTimer As New FOXTimer.CHighPerformanceTimer
        Dim lngElapsedMillisecs As Integer
        Dim dblSlideUpPercentage As Double
        Dim lngNewFoxtrotLogoTop As Integer
        ' A second timer, used only for its Pause calls.
        Dim objPauseCtrl As New FOXTimer.CHighPerformanceTimer
        ' Captured before anything moves; every frame interpolates from this starting value.
        Dim lngStartingLogoTop As Integer = picSplashLogo.Top
        Dim dtEndTimeForSlideUp As DateTime
        Dim lngFinalFoxtrotLogoTop_TopPos As Integer

        On Error GoTo ErrorHandler

        ' Let the timers know that the logo is moving now
        mblnLogoIsMoving = True

        ' Record the new logo position
        mvenmCurrentFoxtrotLogoPosition = menmFoxtrotLogoPosition.Top

        ' Calculate Slide Up parameters
        dtEndTimeForSlideUp = Now
        dtEndTimeForSlideUp.AddMilliseconds(300)

        ' Waits 100 ms before the status label is hidden and the slide timer starts, so the 300 ms
        ' slide begins after this pause.
        objPauseCtrl.Pause(100)

        ' Hide Status Label
        With lblStartupStatus
            .Visible = False
            .Enabled = False
        End With

        ' Start Slide Up Timer
        objSlideTimer.StartTimer()

        ' Calc final logo top
        lngFinalFoxtrotLogoTop_TopPos = CInt(Me.ClientSize.Height * mdblLOGOTOPPERCENT_TOPPOS)


        ' Slide Up
        Do
            ' Each frame takes its position from elapsed time rather than from a frame count, so a
            ' slow frame skips ahead instead of making the slide longer.
            lngElapsedMillisecs = objSlideTimer.GetElapsedMillisecs()
            ' The fraction runs from 1 at the start down to 0 at 300 ms, and goes negative after
            ' that.
            dblSlideUpPercentage = (300 - lngElapsedMillisecs) / 300
            ' Example: start Top 400 and final Top 100, with 150 ms elapsed, give 0.5, so Top =
            ' 100 + 300 * 0.5 = 250. Past 300 ms the formula drops below 100 and Math.Max holds it
            ' at 100. If the logo starts at or above the final Top, Math.Max returns the final Top
            ' on the first pass and the logo jumps there.
            lngNewFoxtrotLogoTop = Math.Max(lngFinalFoxtrotLogoTop_TopPos + CInt((lngStartingLogoTop - lngFinalFoxtrotLogoTop_TopPos) * dblSlideUpPercentage), lngFinalFoxtrotLogoTop_TopPos)
            picSplashLogo.Top = lngNewFoxtrotLogoTop
            ' Repaints the logo at its new position right away rather than waiting for a later
            ' paint.
            picSplashLogo.Refresh()

            ' Stops when the time is used up or the logo has reached its final Top; the second
            ' condition also covers the start-above-final case.
            If dblSlideUpPercentage <= 0 OrElse lngNewFoxtrotLogoTop = lngFinalFoxtrotLogoTop_TopPos Then Exit Do
            objPauseCtrl.Pause(10) ' Pause minimum number of Millisecs needed to allow for processing other events
        Loop

        ' Show the messages panel below the logo
        With pnlActivationMessages
            ' The panel's Left doubles as a margin. Top is the logo's Bottom plus that margin, and
            ' Height leaves the same margin at the bottom of pnlSplash. Example: logo Bottom 180,
            ' Left 12 and pnlSplash Height 600 give Top 192 and Height 396.
            .Top = picSplashLogo.Bottom + .Left
            .Height = pnlSplash.Height - .Left - .Top
            .Enabled = True
            .Visible = True
        End With

' Also reached on normal completion, so mblnLogoIsMoving is always cleared and the slide timer is
' always stopped.
CloseAndExit:
        On Error Resume Next  ' If an error occurred, don't return to any 'routine', and just exit
        mblnLogoIsMoving = False

        objPauseCtrl = Nothing

        objSlideTimer.StopTimer()
        objSlideTimer = Nothing
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Lays out the two views on either side of the divider panel inside pnlMain. The running view
    ''' spans from the nav bar's right edge to the divider's left edge; the bot view spans from the
    ''' divider's right edge to pnlMain's width. Both take the divider's Top and Height. Example:
    ''' nav bar Right 60, divider Left 400 and Right 406, pnlMain Width 1000 give a running view 340
    ''' wide at 60 and a bot view 594 wide at 406.
    ''' </summary>
    Private Sub SnapFillDividerContent(Optional ByVal blnTriggeredByDividerMove As Boolean = False)
        On Error GoTo ErrorHandler

        With Me.ucRunningView_FTMgr1
            .SetBounds(Me.ucMainNavBar1.Right, Me.pnlDivider_Tracking.Top, Me.pnlDivider_Tracking.Left - Me.ucMainNavBar1.Right, Me.pnlDivider_Tracking.Height)
            ' Only a divider move forces an immediate repaint, so the views follow the drag; other
            ' callers leave painting to the normal cycle.
            If blnTriggeredByDividerMove Then .Refresh()
        End With
        With Me.ucBotView_FTMgr1
            .SetBounds(Me.pnlDivider_Tracking.Right, Me.pnlDivider_Tracking.Top, Me.pnlMain.Width - Me.pnlDivider_Tracking.Right, Me.pnlDivider_Tracking.Height)
            If blnTriggeredByDividerMove Then .Refresh()
        End With

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

#Region "Toolbar Actions"
    ''' <summary>
    ''' Returns the window to the running view for the user who is now current. It reapplies the
    ''' theme stored in that user's preferences, marks startup as StartFoxManager and clears the
    ''' logged-out flag.
    ''' </summary>
    Private Sub SwitchUser()
        On Error GoTo ErrorHandler

        SwitchView(FOXEnum.genmMgrView.Running_FTMgr)

        ' Load Theme Data
        If Me.mobjSession IsNot Nothing Then
            ' Skipped when there is no session or no current user; ApplyTheme below still runs
            ' with whatever theme is already loaded.
            If Me.mobjSession.CurrentUser IsNot Nothing Then Me.mobjSession.Theme.SwitchTheme(Me.mobjSession.CurrentUser.FTOPrefVal(FOXEnum.genmFTO.SelectedTheme), False)
        End If
        ApplyTheme()

        ' ShowStep sets the same field itself, and for StartFoxManager it calls
        ' SwitchView(Running_FTMgr) a second time.
        Me.mvenmStartupStep = FOXEnum.genmManagerStartupStep.StartFoxManager
        ShowStep(FOXEnum.genmManagerStartupStep.StartFoxManager)
        ' Cleared last, after the view and theme are in place.
        mblnLoggedOut = False

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Central view switch. It stores the requested view in mvenmCurrentMgrView, pushes it to all
    ''' eight child view controls, then calls the matching SwitchView_ helper to show the panels.
    ''' History, Schedule and Trigger are gated by the license edition's features; a blocked request
    ''' shows the blocked-feature message and restores the previous view everywhere. objQueueItem is
    ''' used only for QueueItemForm.
    ''' </summary>
    Private Sub SwitchView(ByVal venmViewToShow As FOXEnum.genmMgrView, Optional ByVal objQueueItem As DraroRa.CQueueItem = Nothing)
        ' Nothing gives the enum's zero value; the next statement overwrites it before use.
        Dim venmPreviousMgrView As FOXEnum.genmMgrView = Nothing
        On Error GoTo ErrorHandler

        ' Record the current View
        venmPreviousMgrView = mvenmCurrentMgrView

        ' Show the new view
        Me.mvenmCurrentMgrView = venmViewToShow

        ' Implement view type on all controls that need to know the current view
        Me.ucBotView_FTMgr1.CurrentMgrView = venmViewToShow
        Me.ucCredentialView_FTMgr1.CurrentMgrView = venmViewToShow
        Me.ucJobView_FTMgr1.CurrentMgrView = venmViewToShow
        Me.ucHistoryView_FTMgr1.CurrentMgrView = venmViewToShow
        Me.ucRunningView_FTMgr1.CurrentMgrView = venmViewToShow
        Me.ucScheduleView_FTMgr1.CurrentMgrView = venmViewToShow
        Me.ucTriggerView_FTMgr1.CurrentMgrView = venmViewToShow
        Me.ucQueueItemView_FTMgr1.CurrentMgrView = venmViewToShow

        ' Show and hide controls accordingly
        Select Case venmViewToShow
            ' Views without a case here, such as Dashboard, get no helper call; only the fields
            ' above change, followed by the toolbar refresh and resize at the end.
            Case FOXEnum.genmMgrView.QueueItemForm
                SwitchView_QueueItem(objQueueItem)
            Case FOXEnum.genmMgrView.BotView_FTMgr
                SwitchView_Bots()

            Case FOXEnum.genmMgrView.CredentialView_FTMgr
                SwitchView_Credential()

            Case FOXEnum.genmMgrView.History_FTMgr
                ' Blocked when the feature's value is Disallowed or FeatureDisabled; any other
                ' value opens the history view.
                If Me.mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.FT_HISTORY_PANEL).Value = FOXEnum.genmFeaturePermissionType2.Disallowed OrElse Me.mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.FT_HISTORY_PANEL).Value = FOXEnum.genmFeaturePermissionType2.FeatureDisabled Then
                    'The feature is disabled.
                    Me.mobjSession.LicenseActivationHelper.Edition.ShowBlockedFeatureMsg(FOXEnum.genmBlockableFeatures.FT_HISTORY_PANEL)
                    ' Rollback: every child control and the form's field return to the view that
                    ' was active before this call.
                    Me.ucBotView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucCredentialView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucJobView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucHistoryView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucRunningView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucScheduleView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucTriggerView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucQueueItemView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.mvenmCurrentMgrView = venmPreviousMgrView
                    ' Redisplays the previous view. Unknown shows nothing, and any view without
                    ' its own case falls back to the running view. QueueItemForm reuses this
                    ' call's objQueueItem.
                    Select Case venmPreviousMgrView
                        Case FOXEnum.genmMgrView.BotView_FTMgr
                            SwitchView_Bots()
                        Case FOXEnum.genmMgrView.CredentialView_FTMgr
                            SwitchView_Credential()
                        Case FOXEnum.genmMgrView.History_FTMgr
                            SwitchView_History()

                        Case FOXEnum.genmMgrView.Jobs_FTMgr
                            SwitchView_Jobs()
                        Case FOXEnum.genmMgrView.QueueItemForm
                            SwitchView_QueueItem(objQueueItem)
                        Case FOXEnum.genmMgrView.Running_FTMgr
                            SwitchView_Running()
                        Case FOXEnum.genmMgrView.Schedule_FTMgr
                            SwitchView_Schedule()

                        Case FOXEnum.genmMgrView.Tracking_FTMgr
                            SwitchView_Tracking()
                        Case FOXEnum.genmMgrView.Trigger_FTMgr
                            SwitchView_Trigger()
                        Case FOXEnum.genmMgrView.Unknown
                            Exit Select
                        Case Else
                            SwitchView_Running()
                    End Select
                    ' Lays out and updates the nav bar here, because Exit Sub skips the toolbar
                    ' refresh and resize at the end. The nav bar is set only on this rollback
                    ' path.
                    Me.frmManager_Resize(Nothing, Nothing)
                    Me.ucMainNavBar1.CurrentMgrView = venmPreviousMgrView
                    Exit Sub
                Else
                    SwitchView_History()
                End If

            Case FOXEnum.genmMgrView.Jobs_FTMgr
                SwitchView_Jobs()
            Case FOXEnum.genmMgrView.Running_FTMgr
                SwitchView_Running()
            Case FOXEnum.genmMgrView.Schedule_FTMgr
                ' Same gate and rollback as History, keyed on FT_SCHEDULE_PANEL.
                If Me.mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.FT_SCHEDULE_PANEL).Value = FOXEnum.genmFeaturePermissionType2.Disallowed OrElse Me.mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.FT_SCHEDULE_PANEL).Value = FOXEnum.genmFeaturePermissionType2.FeatureDisabled Then
                    'The feature is disabled.
                    Me.mobjSession.LicenseActivationHelper.Edition.ShowBlockedFeatureMsg(FOXEnum.genmBlockableFeatures.FT_SCHEDULE_PANEL)
                    Me.ucBotView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucCredentialView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucJobView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucHistoryView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucRunningView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucScheduleView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucTriggerView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.ucQueueItemView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                    Me.mvenmCurrentMgrView = venmPreviousMgrView
                    Select Case venmPreviousMgrView
                        Case FOXEnum.genmMgrView.BotView_FTMgr
                            SwitchView_Bots()
                        Case FOXEnum.genmMgrView.CredentialView_FTMgr
                            SwitchView_Credential()
                        Case FOXEnum.genmMgrView.History_FTMgr
                            SwitchView_History()

                        Case FOXEnum.genmMgrView.Jobs_FTMgr
                            SwitchView_Jobs()
                        Case FOXEnum.genmMgrView.QueueItemForm
                            SwitchView_QueueItem(objQueueItem)
                        Case FOXEnum.genmMgrView.Running_FTMgr
                            SwitchView_Running()
                        Case FOXEnum.genmMgrView.Schedule_FTMgr
                            SwitchView_Schedule()

                        Case FOXEnum.genmMgrView.Tracking_FTMgr
                            SwitchView_Tracking()
                        Case FOXEnum.genmMgrView.Trigger_FTMgr
                            SwitchView_Trigger()
                        Case FOXEnum.genmMgrView.Unknown
                            Exit Select
                        Case Else
                            SwitchView_Running()
                    End Select
                    Me.frmManager_Resize(Nothing, Nothing)
                    Me.ucMainNavBar1.CurrentMgrView = venmPreviousMgrView
                    Exit Sub
                Else
                    SwitchView_Schedule()
                End If
            Case FOXEnum.genmMgrView.Tracking_FTMgr
                SwitchView_Tracking()
            Case FOXEnum.genmMgrView.Trigger_FTMgr
                ' Triggers are blocked only when both TRIGGERS_FT and TRIGGERS_FT_FSO are
                ' Disallowed or FeatureDisabled. If either one is allowed, the trigger view opens.
                ' The message always names FT_TRIGGERS.
                If Me.mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.TRIGGERS_FT).Value = FOXEnum.genmFeaturePermissionType2.Disallowed OrElse Me.mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.TRIGGERS_FT).Value = FOXEnum.genmFeaturePermissionType2.FeatureDisabled Then
                    If Me.mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.TRIGGERS_FT_FSO).Value = FOXEnum.genmFeaturePermissionType2.Disallowed OrElse Me.mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.TRIGGERS_FT_FSO).Value = FOXEnum.genmFeaturePermissionType2.FeatureDisabled Then
                        'The feature is disabled.
                        Me.mobjSession.LicenseActivationHelper.Edition.ShowBlockedFeatureMsg(FOXEnum.genmBlockableFeatures.FT_TRIGGERS)
                        Me.ucBotView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                        Me.ucCredentialView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                        Me.ucJobView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                        Me.ucHistoryView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                        Me.ucRunningView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                        Me.ucScheduleView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                        Me.ucTriggerView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                        Me.ucQueueItemView_FTMgr1.CurrentMgrView = venmPreviousMgrView
                        Me.mvenmCurrentMgrView = venmPreviousMgrView
                        Select Case venmPreviousMgrView
                            Case FOXEnum.genmMgrView.BotView_FTMgr
                                SwitchView_Bots()
                            Case FOXEnum.genmMgrView.CredentialView_FTMgr
                                SwitchView_Credential()
                            Case FOXEnum.genmMgrView.History_FTMgr
                                SwitchView_History()

                            Case FOXEnum.genmMgrView.Jobs_FTMgr
                                SwitchView_Jobs()
                            Case FOXEnum.genmMgrView.QueueItemForm
                                SwitchView_QueueItem(objQueueItem)
                            Case FOXEnum.genmMgrView.Running_FTMgr
                                SwitchView_Running()
                            Case FOXEnum.genmMgrView.Schedule_FTMgr
                                SwitchView_Schedule()

                            Case FOXEnum.genmMgrView.Tracking_FTMgr
                                SwitchView_Tracking()
                            Case FOXEnum.genmMgrView.Trigger_FTMgr
                                SwitchView_Trigger()
                            Case FOXEnum.genmMgrView.Unknown
                                Exit Select
                            Case Else
                                SwitchView_Running()
                        End Select
                        Me.frmManager_Resize(Nothing, Nothing)
                        Me.ucMainNavBar1.CurrentMgrView = venmPreviousMgrView
                        Exit Sub
                    Else
                        SwitchView_Trigger()
                    End If
                Else
                    SwitchView_Trigger()
                End If
        End Select

        ' Refresh Toolbar
        Me.tbrMain.Refresh()
        ' Calling the resize handler directly lays out the newly shown panels for the current
        ' client size.
        frmManager_Resize(Nothing, Nothing)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows the master panel and hides the activation and splash panels. Each remaining panel or
    ''' view is then shown and enabled only when mvenmCurrentMgrView matches it, so the result
    ''' depends on the caller having set that field first. From SwitchView the field is
    ''' QueueItemForm, which leaves pnlMain and the queue item view shown and the rest hidden.
    ''' </summary>
    Private Sub SwitchView_QueueItem(ByVal objQueueItem As DraroRa.CQueueItem)
        On Error GoTo ErrorHandler

        With Me.pnlMaster
            .Enabled = True
            .Visible = True
        End With

        ' Because the current view can be the Dashboard (Main Menu), we must show which panel that contains the Queue Item View Panel should be shown
        With Me.pnlActivationMessages
            .Visible = False
            .Enabled = False
        End With
        With Me.pnlSplash
            .Visible = False
            .Enabled = False
        End With
        With Me.pnlDashboard
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Dashboard)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Dashboard)
        End With
        With Me.pnlMain
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.QueueItemForm)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.QueueItemForm)
        End With
        With Me.ucRunningView_FTMgr1
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Running_FTMgr)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Running_FTMgr)
        End With
        With Me.pnlDivider_Tracking
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Tracking_FTMgr)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Tracking_FTMgr)
        End With
        With Me.ucBotView_FTMgr1
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.BotView_FTMgr)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.BotView_FTMgr)
        End With
        With Me.ucCredentialView_FTMgr1
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.CredentialView_FTMgr)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.CredentialView_FTMgr)
        End With
        With Me.ucHistoryView_FTMgr1
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.History_FTMgr)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.History_FTMgr)
        End With
        With Me.ucJobView_FTMgr1
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Jobs_FTMgr)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Jobs_FTMgr)
        End With
        With Me.ucScheduleView_FTMgr1
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Schedule_FTMgr)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Schedule_FTMgr)
        End With
        With Me.ucTriggerView_FTMgr1
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Trigger_FTMgr)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.Trigger_FTMgr)
        End With
        With Me.ucQueueItemView_FTMgr1
            .Enabled = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.QueueItemForm)
            .Visible = (Me.mvenmCurrentMgrView = FOXEnum.genmMgrView.QueueItemForm)
            ' The item is assigned even when the view stays hidden; when the caller passed no
            ' item, Nothing is assigned.
            .QueueItem = objQueueItem
        End With

        ' Show proper buttons on Toolbar
        SwitchView_Toolbar(FOXEnum.genmMgrView.QueueItemForm)
        ' Repaints after SwitchView_Toolbar, which is always given QueueItemForm whatever the
        ' current view field holds.
        Me.tbrMain.Refresh()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' Writes the error to the trace when tracing is on, then always logs it and continues with
        ' the next statement.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region
#End Region

End Class
