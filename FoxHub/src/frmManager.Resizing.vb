' Lays out the manager form's controls for each view, runs the last stages of startup, routes
' navigation to a schedule or trigger item, and confirms and carries out exit. Each view's
' DoResize_ method builds the same frame: the main toolbar on top, pnlMain under it, the nav bar
' on the left, that view's control to the right of the nav bar, and a black run-controls strip
' pinned to the bottom of pnlMain. The tracking view instead places a percentage-based divider,
' clamped by EnforceDividerLocRules. Startup goes through DoStartupStep_LogIn, which may stop at
' an experience-level step before DoStartupStep_FinalStep starts the scheduler thread. Every
' method uses On Error GoTo with a handler that logs through MyPrintErr and resumes at the next
' statement, so one failing step does not abort the rest.
#Region " Imports "

Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXEnum
Imports DraroRa
Imports ValleMex
Imports FOXSession
Imports FOXThemes

#End Region

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

#Region " Constants "

#End Region

#Region " Member Variables "

    '/
    '/ This variable keeps track of if the logo is moving from  
    '/ center screen to top screen.  If used, when resizing is
    '/ going on, it keeps the logo from being manipulated via 
    '/ resize then subsequently manipulated via animation.
    '/

#End Region

#Region " Constants "

#End Region

#Region " Properties "

#End Region

#Region " Windows Form Designer generated code "

#End Region

#Region " Resizing "

    ''' <summary>
    ''' Sizes the history view inside the shared frame. Example: pnlMaster 1000x700 and toolbar
    ''' StandardHeight 30 give pnlMain at y 30 with height 670, a nav bar and view height of 640,
    ''' and the run strip at y 640 with height 30. The view therefore ends where the strip begins,
    ''' assuming pnlMain's client height equals its height.
    ''' </summary>
    Private Sub DoResize_HistoryView()
        Dim intTop As Integer = 0
        On Error GoTo ErrorHandler
        ' Layout is suspended while several bounds change and resumed once at the end. The error
        ' handler resumes rather than exits, so the ResumeLayout call below is still reached after
        ' a logged failure.
        Me.SuspendLayout()
        Dim intErrNum As Integer
        Dim strErrDesc As String
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
        End With
        ' The toolbar sits at y 0, so its Bottom equals StandardHeight. intTop is both pnlMain's
        ' top and the height of the strip later reserved at pnlMain's bottom.
        intTop = tbrMain.Bottom
        With pnlMain
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With ucMainNavBar1
            ' Only the height is set here; the nav bar's width and left come from DoResize_Main,
            ' and the view control below reads ucMainNavBar1.Right and Width.
            .Height = pnlMain.Height - intTop
        End With
        With ucHistoryView_FTMgr1
            ' The view fills the width right of the nav bar and stops intTop short of pnlMain's
            ' bottom, leaving room for pnlRunControls.
            .SetBounds(ucMainNavBar1.Right, 0, pnlMain.ClientRectangle.Width - ucMainNavBar1.Width, pnlMain.ClientRectangle.Height - intTop)
        End With
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            ' BringToFront keeps the strip above any view control that overlaps it; it spans
            ' pnlMain's full width at the bottom with the toolbar's standard height.
            .SetBounds(0, pnlMain.Height - tbrMain.StandardHeight, pnlMain.Width, tbrMain.StandardHeight)
        End With
        ' From here errors are ignored, so a failure in ResumeLayout is not routed back to the
        ' handler.
        On Error Resume Next
        Me.ResumeLayout()
        Exit Sub
' Records the error number and text before logging. Resume Next then continues with the statement
' after the one that failed, so the remaining controls are still laid out.
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Same frame as DoResize_HistoryView, sizing the job view control instead.
    ''' </summary>
    Private Sub DoResize_JobView()
        Dim intTop As Integer = 0
        On Error GoTo ErrorHandler
        Me.SuspendLayout()
        Dim intErrNum As Integer
        Dim strErrDesc As String
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
        End With
        intTop = tbrMain.Bottom
        With pnlMain
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With ucMainNavBar1
            .Height = pnlMain.Height - intTop
        End With
        With ucJobView_FTMgr1
            .SetBounds(ucMainNavBar1.Right, 0, pnlMain.ClientRectangle.Width - ucMainNavBar1.Width, pnlMain.ClientRectangle.Height - intTop)
        End With
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            .SetBounds(0, pnlMain.Height - tbrMain.StandardHeight, pnlMain.Width, tbrMain.StandardHeight)
        End With
        On Error Resume Next
        Me.ResumeLayout()
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Lays out the frame with no view control; this is the only method here that sets the nav
    ''' bar's left, top and fixed width (mintMAIN_NAVBAR_WIDTH), which the other view layouts rely
    ''' on.
    ''' </summary>
    Private Sub DoResize_Main()
        Dim intTop As Integer = 0
        On Error GoTo ErrorHandler
        Me.SuspendLayout()
        Dim intErrNum As Integer
        Dim strErrDesc As String
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
            ' Refresh redraws the toolbar right after its bounds change, while layout is still
            ' suspended.
            .Refresh()
        End With
        With pnlMain
            intTop = tbrMain.Bottom
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With ucMainNavBar1
            .BringToFront()
            ' BringToFront keeps the nav bar above other children of pnlMain; its height excludes
            ' the intTop-high run strip at the bottom.
            .SetBounds(0, 0, mintMAIN_NAVBAR_WIDTH, pnlMain.Height - intTop)
        End With
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            .SetBounds(0, pnlMain.Height - tbrMain.StandardHeight, pnlMain.Width, tbrMain.StandardHeight)
        End With
        On Error Resume Next
        Me.ResumeLayout()
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Same frame as DoResize_HistoryView, sizing the running view control instead.
    ''' </summary>
    Private Sub DoResize_RunningView()
        Dim intTop As Integer = 0
        On Error GoTo ErrorHandler
        Me.SuspendLayout()
        Dim intErrNum As Integer
        Dim strErrDesc As String
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
        End With
        intTop = tbrMain.Bottom
        With pnlMain
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With ucMainNavBar1
            .Height = pnlMain.Height - intTop
        End With
        With ucRunningView_FTMgr1
            .SetBounds(ucMainNavBar1.Right, 0, pnlMain.ClientRectangle.Width - ucMainNavBar1.Width, pnlMain.ClientRectangle.Height - intTop)
        End With
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            .SetBounds(0, pnlMain.Height - tbrMain.StandardHeight, pnlMain.Width, tbrMain.StandardHeight)
        End With
        On Error Resume Next
        Me.ResumeLayout()
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Same frame as the other views for the schedule view, except that the run strip's top is
    ''' taken from the schedule control's height, not from pnlMain's height.
    ''' </summary>
    Private Sub DoResize_ScheduleItemsView()
        Dim intTop As Integer = 0
        On Error GoTo ErrorHandler
        Me.SuspendLayout()
        Dim intErrNum As Integer
        Dim strErrDesc As String
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
        End With
        ' intTop starts at 0, so this gives the toolbar's Bottom, as in the other resize methods.
        intTop = intTop + tbrMain.Bottom
        With pnlMain
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With ucMainNavBar1
            .Height = pnlMain.Height - intTop
        End With
        With ucScheduleView_FTMgr1
            .SetBounds(ucMainNavBar1.Right, 0, pnlMain.ClientRectangle.Width - ucMainNavBar1.Width, pnlMain.ClientRectangle.Height - intTop)
        End With
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            ' With the schedule view at y 0 and height client height minus intTop, this puts the
            ' strip at the same y as the other views do, e.g. 640 in the 700-high example.
            .SetBounds(0, ucScheduleView_FTMgr1.Height, pnlMain.Width, tbrMain.StandardHeight)
        End With
        On Error Resume Next
        Me.ResumeLayout()
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Lays out the tracking view around a vertical divider whose left edge is a percentage of its
    ''' parent's client width, kept inside fixed margins.
    ''' </summary>
    Private Sub DoResize_TrackingView()
        Dim intDividerLeft As Integer = 0
        Dim intTop As Integer = 0
        On Error GoTo ErrorHandler
        Me.SuspendLayout()
        Dim intErrNum As Integer
        Dim strErrDesc As String
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
            .Refresh()
        End With
        With pnlMain
            intTop = tbrMain.Bottom
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With ucMainNavBar1
            .Height = pnlMain.Height - intTop
        End With
        With pnlDivider_Tracking
            ' Example: parent client width 1000 with mintDividerLocPercent 40 gives 1000 * 0.4 =
            ' 400; CInt rounds halves to even.
            intDividerLeft = CInt(.Parent.ClientSize.Width * (mintDividerLocPercent / 100))
            ' The value is passed ByRef and comes back clamped, and it is applied to .Left only
            ' after clamping.
            EnforceDividerLocRules(intDividerLeft)
            .Left = intDividerLeft
            .Height = pnlMain.Height - intTop
            .BringToFront()
        End With
        ' Runs after the divider has its final Left and Height, before the run strip is placed and
        ' brought to front.
        SnapFillDividerContent(False)
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            .SetBounds(0, pnlMain.Height - tbrMain.StandardHeight, pnlMain.Width, tbrMain.StandardHeight)
        End With
        On Error Resume Next
        Me.ResumeLayout()
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub DoResize_TriggerView()
        Dim intTop As Integer = 0
        On Error GoTo ErrorHandler
        Me.SuspendLayout()
        Dim intErrNum As Integer
        Dim strErrDesc As String
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
        End With
        intTop = tbrMain.Bottom
        With pnlMain
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With ucMainNavBar1
            .Height = pnlMain.Height - intTop
        End With
        With ucTriggerView_FTMgr1
            .SetBounds(ucMainNavBar1.Right, 0, pnlMain.ClientRectangle.Width - ucMainNavBar1.Width, pnlMain.ClientRectangle.Height - intTop)
        End With
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            .SetBounds(0, pnlMain.Height - tbrMain.StandardHeight, pnlMain.Width, tbrMain.StandardHeight)
        End With
        On Error Resume Next
        Me.ResumeLayout()
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Sizes the splash panel and positions the logo, startup status label and activation message
    ''' panel relative to it. Unlike the view layouts, it does not suspend layout.
    ''' </summary>
    Private Sub DoResize_Splash()
        On Error GoTo ErrorHandler
        Dim intErrNum As Integer
        Dim strErrDesc As String
        With pnlSplash
            ' When diagnostic tools are on, the splash panel starts below tbrDiag so the
            ' diagnostic toolbar stays visible; otherwise it covers the whole client area.
            If mobjDiag IsNot Nothing AndAlso mobjDiag.DiagToolsMode <> genmDiagToolsMode.Off Then
                .Location = New Point(0, tbrDiag.Bottom)
                .Size = New Size(ClientSize.Width, ClientSize.Height - tbrDiag.Bottom)
            Else
                .Location = New Point(0, 0)
                .Size = ClientSize
            End If
        End With
        ' During the logo animation only Left is recentered, leaving Top to the animation.
        If mblnLogoIsMoving Then
            With picSplashLogo
                .Left = CInt((pnlSplash.ClientSize.Width - .Width) / 2) - mintCYTEMEX_FOXHUB_LOGO_LEFT_ADJUST
            End With
        Else
            With picSplashLogo
                ' Example: panel 1000 wide and logo 300 wide give Left = 350 minus the fixed left
                ' adjustment; Top is the panel height times the percentage for the current middle
                ' or top position.
                If mvenmCurrentFoxtrotLogoPosition = menmFoxtrotLogoPosition.Middle Then
                    .Location = New Point(CInt((pnlSplash.ClientSize.Width - .Width) / 2) - mintCYTEMEX_FOXHUB_LOGO_LEFT_ADJUST, CInt(pnlSplash.ClientSize.Height * mdblLOGOTOPPERCENT_MIDDLEPOS))
                Else
                    .Location = New Point(CInt((pnlSplash.ClientSize.Width - .Width) / 2) - mintCYTEMEX_FOXHUB_LOGO_LEFT_ADJUST, CInt(pnlSplash.ClientSize.Height * mdblLOGOTOPPERCENT_TOPPOS))
                End If
            End With
        End If
        With lblStartupStatus
            .AutoSize = False
            ' AutoSize is turned off first so the fixed 40-pixel height and full panel width
            ' stick; the label sits 60 pixels below the logo.
            .SetBounds(0, picSplashLogo.Bottom + 60, pnlSplash.ClientSize.Width, 40)
        End With
        With pnlActivationMessages
            ' Leaves a 20-pixel margin on every side below the logo. Example: panel height 700 and
            ' logo bottom 300 give top 320 and height 700 - 320 - 20 = 360.
            .SetBounds(20, picSplashLogo.Bottom + 20, pnlSplash.ClientSize.Width - 40, pnlSplash.ClientSize.Height - (picSplashLogo.Bottom + 20) - 20)
        End With
        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Clamps a proposed divider left edge in place through the ByRef argument.
    ''' </summary>
    Private Sub EnforceDividerLocRules(ByRef intDividerLeft As Integer)
        On Error GoTo ErrorHandler
        ' Upper bound: client width minus nav bar width, divider width and 175 pixels. Example:
        ' 1200 - 200 - 5 - 175 = 820, so 900 becomes 820.
        intDividerLeft = Math.Min(intDividerLeft, ClientSize.Width - ucMainNavBar1.Width - pnlDivider_Tracking.Width - 175)
        ' The lower bound is applied last, so when the client is too narrow and the upper bound
        ' falls below 175, the result is still 175.
        intDividerLeft = Math.Max(intDividerLeft, 175)
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

#Region " Startup "

    ''' <summary>
    ''' Finishes startup: initializes the main screen, applies the theme, starts the scheduler,
    ''' shows the current step and sets mblnFinalized.
    ''' </summary>
    Private Sub DoStartupStep_FinalStep()
        On Error GoTo ErrorHandler
        Init_Main()
        ApplyTheme()
        ' The session's schedule items are handed to the scheduler thread before StartThread.
        mobjSchedulerThread.ScheduleItems = mobjSession.ScheduleItems
        mobjSchedulerThread.StartThread()
        ShowStep(mvenmStartupStep)
        ' Because the handler resumes, this flag is still set after a logged failure in an earlier
        ' step.
        mblnFinalized = True
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs the logon initialization, then branches on mvenmStartupStep as it stands after that
    ''' call; any step other than LogIn or FinalStep falls through with no further action.
    ''' </summary>
    Private Sub DoStartupStep_LogIn()
        On Error GoTo ErrorHandler
        Init_App_DuringSplashScreen_Logon()
        If mvenmStartupStep = genmManagerStartupStep.LogIn Then
            ShowStep(mvenmStartupStep)
        ElseIf mvenmStartupStep = genmManagerStartupStep.FinalStep Then
            ' An experience level still NotSet must be resolved before finalizing.
            If DirectCast(mobjSession.CurrentUser.FTOPrefVal(genmFTO.ExperienceLevel), genmExperienceLevel) = genmExperienceLevel.NotSet Then
                ' Command() returns the process command-line arguments; when any are present,
                ' Advanced is applied without asking.
                If Command().Trim() <> String.Empty Then
                    ApplyExperienceLevel(genmExperienceLevel.Advanced)
                Else
                    ' With no arguments the user is asked for an experience level, and the method
                    ' returns without finalizing startup.
                    ShowStep(genmManagerStartupStep.ExperienceLevel)
                    Exit Sub
                End If
            End If
            DoStartupStep_FinalStep()
        End If
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

#Region " Toolbars and Navigation "

    ''' <summary>
    ''' Enables or disables the diagnostic and main toolbars together, with trace entry and exit
    ''' lines when tracing is on.
    ''' </summary>
    Private Sub EnableMainToolbars(ByVal blnEnable As Boolean)
        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
        End If
        tbrDiag.Enabled = blnEnable
        tbrMain.Enabled = blnEnable
        On Error Resume Next
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
        End If
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Switches to the schedule view and refreshes it for the given item; a Nothing item leaves the
    ''' view unchanged.
    ''' </summary>
    Private Sub HandleGoToSchedule(ByVal objScheduleItem As CScheduleItem)
        On Error GoTo ErrorHandler
        Dim intErrNum As Integer
        Dim strErrDesc As String
        If objScheduleItem IsNot Nothing Then
            With ucMainNavBar1
                .CurrentMgrView = genmMgrView.Schedule
            End With
            ' The nav bar's current view is set before SwitchView, and the calendar and refresh
            ' run after it.
            SwitchView(genmMgrView.Schedule, Nothing)
            With ucScheduleView_FTMgr1
                ' The calendar is moved to today's date, and then the view is refreshed with the
                ' item's ScheduleID.
                .ccCalendar1.SelectDate(Now)
                .RefreshView(False, False, 0, True, objScheduleItem.ScheduleID, False)
            End With
            ' The current theme is assigned to the nav bar again after the switch.
            ucMainNavBar1.Theme = mobjTheme
        End If
        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Same sequence as HandleGoToSchedule for the trigger view, passing the item's TriggerItemID
    ''' to RefreshView, with no calendar step.
    ''' </summary>
    Private Sub HandleGoToTrigger(ByVal objTriggerItem As CTriggerItem)
        On Error GoTo ErrorHandler
        Dim intErrNum As Integer
        Dim strErrDesc As String
        If objTriggerItem IsNot Nothing Then
            With ucMainNavBar1
                .CurrentMgrView = genmMgrView.Trigger
            End With
            SwitchView(genmMgrView.Trigger, Nothing)
            With ucTriggerView_FTMgr1
                .RefreshView(False, False, 0, True, objTriggerItem.TriggerItemID, False)
            End With
            ucMainNavBar1.Theme = mobjTheme
        End If
        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

#Region " Exit "

    ''' <summary>
    ''' Asks for confirmation, stops queue items, deletes the completed ones and closes the form;
    ''' answering No leaves everything running.
    ''' </summary>
    Private Sub HandleExit()
        Dim lstCompletedItems As List(Of CQueueItem) = Nothing
        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
        End If
        Dim intErrNum As Integer
        Dim strErrDesc As String
        ' DefaultButton2 makes No the default answer, so pressing Enter does not exit.
        If MsgBox("Closing FoxHub means bots will stop receiving work." & vbCrLf & "Are you sure you would like to exit?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Warning") = MsgBoxResult.Yes Then
            lstCompletedItems = New List(Of CQueueItem)
            If mobjQueueItems.Count > 0 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef checking the " & mobjQueueItems.Count.ToString() & " QueueItems run state.", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                End If
                For Each objQueueItem As CQueueItem In mobjQueueItems.Values
                    ' Stopped and NonRecoverable items are only traced. Completed items are
                    ' stopped and collected for deletion, and every other state is stopped without
                    ' deletion.
                    Select Case objQueueItem.QueueItemRunState
                        Case genmMgrQueueItemRunState.Stopped
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "QueueItem " & objQueueItem.Nickname & " is 'STOPPED'", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                            End If
                        Case genmMgrQueueItemRunState.NonRecoverable
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "QueueItem " & objQueueItem.Nickname & " is 'NON - RECOVERABLE'", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                            End If
                        Case genmMgrQueueItemRunState.Completed
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "QueueItem " & objQueueItem.Nickname & " is 'COMPLETED'", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Calling mobjSession.QueueItemsThread.StopQueueItem(" & CStr(objQueueItem.QueueItemID) & ")", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                            End If
                            ' Completed items are stopped here, but deleted only after the loop,
                            ' so the loop over mobjQueueItems.Values is free of any change
                            ' DeleteQueueItem may make.
                            mobjSession.QueueItemsThread.StopQueueItem(objQueueItem.QueueItemID)
                            lstCompletedItems.Add(objQueueItem)
                        Case Else
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "QueueItem " & objQueueItem.Nickname & " is '" & objQueueItem.QueueItemRunState.ToString() & "'", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Calling mobjSession.QueueItemsThread.StopQueueItem(" & CStr(objQueueItem.QueueItemID) & ")", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                            End If
                            mobjSession.QueueItemsThread.StopQueueItem(objQueueItem.QueueItemID)
                    End Select
                Next
            End If
            If lstCompletedItems IsNot Nothing AndAlso lstCompletedItems.Count > 0 Then
                For Each objCompletedItem As CQueueItem In lstCompletedItems
                    DeleteQueueItem(objCompletedItem)
                Next
            End If
            ' The flag is set before Close() so it is already true while the form closes.
            mblnAllowExit = True
            Close()
        End If
        ' Cleanup runs with errors ignored, whether or not the user confirmed.
        On Error Resume Next
        If lstCompletedItems IsNot Nothing AndAlso lstCompletedItems.Count > 0 Then
            lstCompletedItems.Clear()
            lstCompletedItems = Nothing
        End If
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
        End If
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

End Class
