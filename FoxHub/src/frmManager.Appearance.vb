' Translates and themes the main manager form. ApplyTheme first calls ApplyLang, which writes
' translated captions onto the toolbar's menus and popup menus, re-themes the nav bar and asks the
' manager view being shown to update itself. ApplyTheme then colours the form, panels and toolbar,
' picks light or dark icon variants for menu entries, and hands the theme and culture to the
' calendar. Two helpers serve the queue: CreateCancelledHistoryEntry records a cancelled job in
' the project history and refreshes the history view on the form's thread, and
' GetDeleteQueueItemTimeSpan turns the user's archive preferences into a TimeSpan. All four
' methods log errors through MyPrintErr; three of them resume after logging, while
' GetDeleteQueueItemTimeSpan leaves with False.
Option Explicit On
Option Strict On

Imports System.Threading

Imports FOXDiag.modDiag
Imports FOXEnum
Imports DraroRa


Partial Public Class frmManager
    Inherits Form

#Region "Functions: Screen Formatting"
    ''' <summary>
    ''' Sets menu captions from mobjSession.Lang in the current language, then refreshes the
    ''' controls that show text. ApplyTheme calls it before applying colours, so a theme change also
    ''' re-applies captions and refreshes the active view.
    ''' </summary>
    Private Sub ApplyLang()

        ' With this handler, a failure on one caption is logged and execution resumes at the
        ' statement after it, so the remaining menus are still translated.
        On Error GoTo ErrorHandler

        'check to see that the session object is available
        If (mobjSession Is Nothing) OrElse (mobjSession.LanguageEngine Is Nothing) Then
            ' With no session or language engine there is no source for text, so the method leaves
            ' quietly and the existing captions stay as they are.
            On Error Resume Next
            Exit Sub
        End If

        'grab a reference to the toolbar as we will be working with it a lot throughout the method
        With tbrMain

#Region "Main Menu"
            'Help Menu
            If .Item(mstrMENU_HELP) IsNot Nothing Then .Item(mstrMENU_HELP).Text = mobjSession.Lang("MAINFORM_MENU_HELP", genmLanguage.modlngCurLang)
            ' Top-level entries are reached through Item and nested entries through MenuItem. Each
            ' one is tested for Nothing, so a toolbar built without that entry is skipped instead
            ' of raising.
            If .MenuItem(mstrMENU_HELP_HELP) IsNot Nothing Then .MenuItem(mstrMENU_HELP_HELP).Text = mobjSession.Lang("MAINFORM_MENU_HELP_HELP", genmLanguage.modlngCurLang)
            If .MenuItem(mstrMENU_HELP_ABOUT) IsNot Nothing Then .MenuItem(mstrMENU_HELP_ABOUT).Text = mobjSession.Lang("MAINFORM_MENU_HELP_ABOUT", genmLanguage.modlngCurLang)

            'Account Menu
            If .Item(mstrMENU_ACCOUNT) IsNot Nothing Then .Item(mstrMENU_ACCOUNT).Text = mobjSession.Lang("MAINFORM_MENU_ACCOUNT", genmLanguage.modlngCurLang)

#End Region

#Region "SysTray Menu"
            ' Popup menus hang off a toolbar item whose Menu holds the entries. Both the item and
            ' each entry are checked before a caption is written.
            If (.Item(mstrPOPUPMENU_SYSTRAY) IsNot Nothing) Then
                With .Item(mstrPOPUPMENU_SYSTRAY).Menu
                    ' The trailing "..." is appended here after translation, so the language text
                    ' itself must not contain it.
                    If .Item(mstrPOPUPMENU_SYSTRAY_SHOW) IsNot Nothing Then .Item(mstrPOPUPMENU_SYSTRAY_SHOW).Text = mobjSession.Lang("CONTEXTMENU_SYSTRAY_SHOW", genmLanguage.modlngCurLang) & "..."
                    If .Item(mstrPOPUPMENU_SYSTRAY_EXIT) IsNot Nothing Then .Item(mstrPOPUPMENU_SYSTRAY_EXIT).Text = mobjSession.Lang("CONTEXTMENU_SYSTRAY_EXIT", genmLanguage.modlngCurLang)
                End With
            End If
#End Region

#Region "Queue Menu"
            If (.Item(mstrPOPUPMENU_QUEUE) IsNot Nothing) Then
                With .Item(mstrPOPUPMENU_QUEUE).Menu
                    ' Delete and Details use the general keys that several popups below share, so
                    ' changing those translations changes all of those menus together.
                    If .Item(mstrPOPUPMENU_QUEUE_TRIGGER) IsNot Nothing Then .Item(mstrPOPUPMENU_QUEUE_TRIGGER).Text = mobjSession.Lang("CONTEXTMENU_RUNNINGVIEW_GOTOTRIGGER", genmLanguage.modlngCurLang)
                    If .Item(mstrPOPUPMENU_QUEUE_DELETE) IsNot Nothing Then .Item(mstrPOPUPMENU_QUEUE_DELETE).Text = mobjSession.Lang("CONTEXTMENU_GENERAL_DELETE", genmLanguage.modlngCurLang)
                    If .Item(mstrPOPUPMENU_QUEUE_DETAILS) IsNot Nothing Then .Item(mstrPOPUPMENU_QUEUE_DETAILS).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_DETAILS", genmLanguage.modlngCurLang) & "...")
                End With
            End If
#End Region


#Region "Bots Menu"
            If (.Item(mstrPOPUPMENU_BOTS) IsNot Nothing) Then
                With .Item(mstrPOPUPMENU_BOTS).Menu
                    ' Find, Add, Edit and Details get the appended "..." while Delete and Reset do
                    ' not.
                    If .Item(mstrPOPUPMENU_BOTS_FIND) IsNot Nothing Then .Item(mstrPOPUPMENU_BOTS_FIND).Text = (mobjSession.Lang("CONTEXTMENU_BOTSVIEW_FIND", genmLanguage.modlngCurLang) & "...")
                    If .Item(mstrPOPUPMENU_BOTS_ADD) IsNot Nothing Then .Item(mstrPOPUPMENU_BOTS_ADD).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_ADD", genmLanguage.modlngCurLang) & "...")
                    If .Item(mstrPOPUPMENU_BOTS_EDIT) IsNot Nothing Then .Item(mstrPOPUPMENU_BOTS_EDIT).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_EDIT", genmLanguage.modlngCurLang) & "...")
                    If .Item(mstrPOPUPMENU_BOTS_DELETE) IsNot Nothing Then .Item(mstrPOPUPMENU_BOTS_DELETE).Text = mobjSession.Lang("CONTEXTMENU_GENERAL_DELETE", genmLanguage.modlngCurLang)
                    If .Item(mstrPOPUPMENU_BOTS_RESET) IsNot Nothing Then .Item(mstrPOPUPMENU_BOTS_RESET).Text = mobjSession.Lang("CONTEXTMENU_BOTSVIEW_RESET", genmLanguage.modlngCurLang)
                    If .Item(mstrPOPUPMENU_BOTS_DETAILS) IsNot Nothing Then .Item(mstrPOPUPMENU_BOTS_DETAILS).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_DETAILS", genmLanguage.modlngCurLang) & "...")
                End With
            End If
#End Region

#Region "Jobs Menu"
            If (.Item(mstrPOPUPMENU_JOBS) IsNot Nothing) Then
                With .Item(mstrPOPUPMENU_JOBS).Menu
                    ' Run takes a key specific to the jobs view. Add, Edit and Details reuse the
                    ' general keys with "...".
                    If .Item(mstrPOPUPMENU_JOBS_RUN) IsNot Nothing Then .Item(mstrPOPUPMENU_JOBS_RUN).Text = mobjSession.Lang("CONTEXTMENU_JOBSVIEW_RUN", genmLanguage.modlngCurLang)
                    If .Item(mstrPOPUPMENU_JOBS_ADD) IsNot Nothing Then .Item(mstrPOPUPMENU_JOBS_ADD).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_ADD", genmLanguage.modlngCurLang) & "...")
                    If .Item(mstrPOPUPMENU_JOBS_EDIT) IsNot Nothing Then .Item(mstrPOPUPMENU_JOBS_EDIT).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_EDIT", genmLanguage.modlngCurLang) & "...")
                    If .Item(mstrPOPUPMENU_JOBS_DELETE) IsNot Nothing Then .Item(mstrPOPUPMENU_JOBS_DELETE).Text = mobjSession.Lang("CONTEXTMENU_GENERAL_DELETE", genmLanguage.modlngCurLang)
                    If .Item(mstrPOPUPMENU_JOBS_DETAILS) IsNot Nothing Then .Item(mstrPOPUPMENU_JOBS_DETAILS).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_DETAILS", genmLanguage.modlngCurLang) & "...")
                End With
            End If
#End Region

#Region "History Menu"
            If (.Item(mstrPOPUPMENU_HISTORY) IsNot Nothing) Then
                With .Item(mstrPOPUPMENU_HISTORY).Menu
                    ' The history popup has only a Delete caption to set.
                    If .Item(mstrPOPUPMENU_HISTORY_DELETE) IsNot Nothing Then .Item(mstrPOPUPMENU_HISTORY_DELETE).Text = mobjSession.Lang("CONTEXTMENU_GENERAL_DELETE", genmLanguage.modlngCurLang)
                End With
            End If
#End Region

#Region "Calendar Items Menu"

#Region "Schedule Items Menu"
            ' Schedule items follow the same pattern as jobs: Add, Edit and Details get "..." and
            ' Delete does not.
            If (.Item(mstrPOPUPMENU_SCHEDULEITEMS) IsNot Nothing) Then
                With .Item(mstrPOPUPMENU_SCHEDULEITEMS).Menu
                    If .Item(mstrPOPUPMENU_SCHEDULEITEMS_ADD) IsNot Nothing Then .Item(mstrPOPUPMENU_SCHEDULEITEMS_ADD).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_ADD", genmLanguage.modlngCurLang) & "...")
                    If .Item(mstrPOPUPMENU_SCHEDULEITEMS_EDIT) IsNot Nothing Then .Item(mstrPOPUPMENU_SCHEDULEITEMS_EDIT).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_EDIT", genmLanguage.modlngCurLang) & "...")
                    If .Item(mstrPOPUPMENU_SCHEDULEITEMS_DELETE) IsNot Nothing Then .Item(mstrPOPUPMENU_SCHEDULEITEMS_DELETE).Text = mobjSession.Lang("CONTEXTMENU_GENERAL_DELETE", genmLanguage.modlngCurLang)
                    If .Item(mstrPOPUPMENU_SCHEDULEITEMS_DETAILS) IsNot Nothing Then .Item(mstrPOPUPMENU_SCHEDULEITEMS_DETAILS).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_DETAILS", genmLanguage.modlngCurLang) & "...")
                End With
            End If
#End Region

#Region "Trigger Items Menu"
            If (.Item(mstrPOPUPMENU_TRIGGERITEMS) IsNot Nothing) Then
                With .Item(mstrPOPUPMENU_TRIGGERITEMS).Menu
                    If .Item(mstrPOPUPMENU_TRIGGERITEMS_ADD) IsNot Nothing Then .Item(mstrPOPUPMENU_TRIGGERITEMS_ADD).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_ADD", genmLanguage.modlngCurLang) & "...")
                    If .Item(mstrPOPUPMENU_TRIGGERITEMS_EDIT) IsNot Nothing Then .Item(mstrPOPUPMENU_TRIGGERITEMS_EDIT).Text = (mobjSession.Lang("CONTEXTMENU_GENERAL_EDIT", genmLanguage.modlngCurLang) & "...")
                    If .Item(mstrPOPUPMENU_TRIGGERITEMS_DELETE) IsNot Nothing Then .Item(mstrPOPUPMENU_TRIGGERITEMS_DELETE).Text = mobjSession.Lang("CONTEXTMENU_GENERAL_DELETE", genmLanguage.modlngCurLang)
                    ' Disable uses a key specific to the triggers view and gets no ellipsis. This
                    ' menu has no Details entry.
                    If .Item(mstrPOPUPMENU_TRIGGERITEMS_DISABLE) IsNot Nothing Then .Item(mstrPOPUPMENU_TRIGGERITEMS_DISABLE).Text = mobjSession.Lang("CONTEXTMENU_TRIGGERSVIEW_DISABLE", genmLanguage.modlngCurLang)
                End With
            End If
#End Region

#End Region

        End With

#Region "Nav Bar"
        ' The nav bar is re-themed each time captions are re-applied.
        With ucMainNavBar1
            .ApplyTheme()
        End With
#End Region

#Region "Manager Views"
        ' Only the views that match mvenmCurrentMgrView are rebuilt here.
        Select Case mvenmCurrentMgrView

            Case genmMgrView.genmMgrViewBots
                ucBotView_FTMgr1.UpdateBotView()

            Case genmMgrView.genmMgrViewHistory
                ucHistoryView_FTMgr1.UpdateHistoryView()

            Case genmMgrView.genmMgrViewJobs
                ucJobView_FTMgr1.UpdateJobView()

            Case genmMgrView.genmMgrViewRunning 'Need to update the view.
                ucRunningView_FTMgr1.UpdateRunningView()

            Case genmMgrView.genmMgrViewSchedule
                ucScheduleView_FTMgr1.UpdateScheduleView()

            ' The combined view refreshes both of its parts, the running view first and then the
            ' bots view.
            Case genmMgrView.genmMgrViewRunningAndBots
                ucRunningView_FTMgr1.UpdateRunningView()
                ucBotView_FTMgr1.UpdateBotView()

            Case genmMgrView.genmMgrViewTriggers
                ucTriggerView_FTMgr1.UpdateTriggerView()

            ' The triggers-with-logs view has no update call, so its content is left as it is.
            Case genmMgrView.genmMgrViewTriggerwLogs

        End Select
#End Region

        'also need to apply the theme for the account control
        If (mobjAccountPanel IsNot Nothing) Then mobjAccountPanel.Refresh()

        ' Normal exit path. Exit Sub keeps execution from falling into the handler block below.
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        ' Logs the failing method with the error number and description. Resume Next then
        ' continues at the statement after the one that raised.
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Applies mobjTheme to the form, the toolbar, the menu icons and colours, and the calendar,
    ''' after refreshing captions through ApplyLang. The user's profile is also updated with the
    ''' theme type.
    ''' </summary>
    Private Sub ApplyTheme()

        Dim strIconKey As String = String.Empty

        On Error GoTo ErrorHandler

        'now apply the current theme
        If (mobjTheme Is Nothing) Then
            ' With no theme nothing is applied, including the language pass, because ApplyLang is
            ' only reached after this check.
            On Error Resume Next
            Exit Sub
        End If

        'apply language to the menus
        Call ApplyLang()

        'need to see if we have an auto theme and if so we need to switch to its curent Auto/weekday/weekend/nightime theme
        If (mobjTheme.ThemeType = genmAppThemes.modAutoTheme) Then mobjTheme.SwitchTheme(genmAppThemes.modWeekdayTheme, False)

        'save the theme to the current user profile
        If (mobjSession IsNot Nothing) AndAlso (mobjSession.CurrentUser IsNot Nothing) Then
            ' ThemeType is read after the auto-theme switch above, so the stored value is whatever
            ' the theme reports once SwitchTheme has run. It is written as a Long.
            Call mobjSession.CurrentUser.FTOPref(genmFTO.genmFTOUserProfile__General_Theme).SetValue(mobjTheme.ThemeType, genmPrefDataType.modDataType_Long, True)
        End If

        ' Inside this block, bare members such as .IsThemeDark refer to mobjTheme. The nested With
        ' blocks for Details entries shadow it, which is why those lines name mobjTheme
        ' explicitly.
        With mobjTheme

            'apply to the form
            Me.BackColor = .BackgroundColor_Enabled

            'master and main panels
            pnlMaster.BackColor = .TextboxBackcolor_Enabled
            ' Both panels use the theme's textbox colour rather than its background colour, which
            ' the form itself uses.
            pnlMain.BackColor = .TextboxBackcolor_Enabled

            ' The diagnostic toolbar is themed before the main toolbar's colour and icons are set.
            Call ApplyDiagToolbarTheme()

            tbrMain.BackColor = .ToolbarBackcolor

            ' Icon variants run opposite to the theme: a light theme (IsThemeDark False) gets the
            ' _DARK icon and a dark theme gets the _LIGHT one. For example, with IsThemeDark True
            ' this entry gets "DELETE_LIGHT". strIconKey is shared by every block, so each branch
            ' assigns it before use.
            If (tbrMain.MenuItem(mstrPOPUPMENU_QUEUE_DELETE) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "DELETE_DARK"
                Else
                    strIconKey = "DELETE_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_QUEUE_DELETE).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_QUEUE_TRIGGER) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "TRIGGERS_DARK"
                Else
                    strIconKey = "TRIGGERS_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_QUEUE_TRIGGER).IconKey = strIconKey
            End If

            ' This entry gets an icon here, but ApplyLang sets no caption for it.
            If (tbrMain.MenuItem(mstrPOPUPMENU_QUEUE_SCHEDULE) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "SCHEDULE_DARK"
                Else
                    strIconKey = "SCHEDULE_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_QUEUE_SCHEDULE).IconKey = strIconKey
            End If

            ' Details entries get no icon. Instead they take the theme's diagnostic menu colours
            ' for the normal and hovered states, on both background and text.
            If (tbrMain.MenuItem(mstrPOPUPMENU_QUEUE_DETAILS) IsNot Nothing) Then
                With tbrMain.MenuItem(mstrPOPUPMENU_QUEUE_DETAILS)
                    .CustomBackcolor = mobjTheme.DiagMenuBackcolor
                    .CustomBackcolorHovered = mobjTheme.DiagMenuBackcolorHovered
                    .CustomForecolor = mobjTheme.DiagMenuForecolor
                    .CustomForecolorHovered = mobjTheme.DiagMenuForecolorHovered
                End With
            End If

            ' Add, Edit and Delete in each popup use the same three icon pairs, so one key name
            ' change must be made in every block that uses it.
            If (tbrMain.MenuItem(mstrPOPUPMENU_BOTS_ADD) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "ADD_DARK"
                Else
                    strIconKey = "ADD_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_BOTS_ADD).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_BOTS_EDIT) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "EDIT_DARK"
                Else
                    strIconKey = "EDIT_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_BOTS_EDIT).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_BOTS_DELETE) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "DELETE_DARK"
                Else
                    strIconKey = "DELETE_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_BOTS_DELETE).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_BOTS_DETAILS) IsNot Nothing) Then
                With tbrMain.MenuItem(mstrPOPUPMENU_BOTS_DETAILS)
                    .CustomBackcolor = mobjTheme.DiagMenuBackcolor
                    .CustomBackcolorHovered = mobjTheme.DiagMenuBackcolorHovered
                    .CustomForecolor = mobjTheme.DiagMenuForecolor
                    .CustomForecolorHovered = mobjTheme.DiagMenuForecolorHovered
                End With
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_JOBS_ADD) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "ADD_DARK"
                Else
                    strIconKey = "ADD_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_JOBS_ADD).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_JOBS_EDIT) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "EDIT_DARK"
                Else
                    strIconKey = "EDIT_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_JOBS_EDIT).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_JOBS_DELETE) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "DELETE_DARK"
                Else
                    strIconKey = "DELETE_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_JOBS_DELETE).IconKey = strIconKey
            End If

            ' Run is the only entry in the jobs popup with its own icon pair.
            If (tbrMain.MenuItem(mstrPOPUPMENU_JOBS_RUN) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "RUN_DARK"
                Else
                    strIconKey = "RUN_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_JOBS_RUN).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_JOBS_DETAILS) IsNot Nothing) Then
                With tbrMain.MenuItem(mstrPOPUPMENU_JOBS_DETAILS)
                    .CustomBackcolor = mobjTheme.DiagMenuBackcolor
                    .CustomBackcolorHovered = mobjTheme.DiagMenuBackcolorHovered
                    .CustomForecolor = mobjTheme.DiagMenuForecolor
                    .CustomForecolorHovered = mobjTheme.DiagMenuForecolorHovered
                End With
            End If

            ' The history popup's only entry gets the shared delete icons.
            If (tbrMain.MenuItem(mstrPOPUPMENU_HISTORY_DELETE) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "DELETE_DARK"
                Else
                    strIconKey = "DELETE_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_HISTORY_DELETE).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_ADD) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "ADD_DARK"
                Else
                    strIconKey = "ADD_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_ADD).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_EDIT) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "EDIT_DARK"
                Else
                    strIconKey = "EDIT_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_EDIT).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_DELETE) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "DELETE_DARK"
                Else
                    strIconKey = "DELETE_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_DELETE).IconKey = strIconKey
            End If

            ' Trigger items get Add, Edit and Delete icons. Their Disable entry gets neither an
            ' icon nor colours here.
            If (tbrMain.MenuItem(mstrPOPUPMENU_TRIGGERITEMS_ADD) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "ADD_DARK"
                Else
                    strIconKey = "ADD_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_TRIGGERITEMS_ADD).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_TRIGGERITEMS_EDIT) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "EDIT_DARK"
                Else
                    strIconKey = "EDIT_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_TRIGGERITEMS_EDIT).IconKey = strIconKey
            End If

            If (tbrMain.MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DELETE) IsNot Nothing) Then
                If .IsThemeDark = False Then
                    strIconKey = "DELETE_DARK"
                Else
                    strIconKey = "DELETE_LIGHT"
                End If
                tbrMain.MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DELETE).IconKey = strIconKey
            End If

            ' The schedule-item Details entry is styled like the other Details entries, placed
            ' after the trigger-item blocks.
            If (tbrMain.MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_DETAILS) IsNot Nothing) Then
                With tbrMain.MenuItem(mstrPOPUPMENU_SCHEDULEITEMS_DETAILS)
                    .CustomBackcolor = mobjTheme.DiagMenuBackcolor
                    .CustomBackcolorHovered = mobjTheme.DiagMenuBackcolorHovered
                    .CustomForecolor = mobjTheme.DiagMenuForecolor
                    .CustomForecolorHovered = mobjTheme.DiagMenuForecolorHovered
                End With
            End If

            'after loading the toolbar we need to set the menu back ground colors
            If mvenmStartupStep = genmStartupStep.genmStartBeginLoadFinish Then
                ' The DASHBOARD item is looked up by a literal key. Its placeholder colours are
                ' set only when startup has reached genmStartBeginLoadFinish; at other steps they
                ' are left unchanged.
                With tbrMain.Item("DASHBOARD")
                    .MenuPlaceholderBackcolorExpanded = mobjTheme.SecondaryHeaderBackcolor
                    .MenuPlaceholderBackcolorNotExpanded = mobjTheme.SecondaryHeaderBackcolor
                End With
            End If

            'added News and Notifications Panel backcolor change to check on an default user on an app start.
            pnlDashboard.BackColor = mobjTheme.SecondaryHeaderBackcolor


            ' The calendar is given the theme object itself and the culture of mobjLanguage, so it
            ' follows both theme and language changes through this method.
            If (mobjCalendar IsNot Nothing) Then
                With mobjCalendar
                    .Theme = mobjTheme
                    .Culture = mobjLanguage.Culture
                End With
            End If

        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        ' Same logging as ApplyLang. Resume Next lets the remaining colours and icons be applied
        ' after one assignment fails.
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Creates a history entry when a queueItem was cancelled ... if no QI is passed, assume everything is cancelled
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateCancelledHistoryEntry(ByVal objJob As CJob, ByVal venmMgrSourceType As genmMgrSourceType, Optional ByVal objQueueItem As CQueueItem = Nothing)
        ' Names are added in the same order as objJob.BotIDs, so the entry receives the IDs and
        ' the names side by side.
        Dim lstBotComputerNames As List(Of String) = New List(Of String)
        Dim strQueuedDate As String = String.Empty
        Dim strStartDate As String = String.Empty
        Dim objHistoricalEntry As CDataProjectHistory.CDataProjectHistoricalEntry = Nothing
        Dim objRefreshView As Action
        On Error GoTo ErrorHandler
        ' Each ID is looked up in mobjBots. If a lookup raises an error, the handler logs it and
        ' Resume Next moves on to the next ID, so the name list ends up shorter than BotIDs.
        For Each intBotID In objJob.BotIDs
            lstBotComputerNames.Add(mobjBots.Item(intBotID).BotComputerName)
        Next

        'if we have a valid QI then use it's queued and start date, otherwise set all to now()
        If (objQueueItem Is Nothing) Then
            ' Without a queue item, queued, start and end are all taken from Now. The entry then
            ' shows three timestamps from the same moment.
            strQueuedDate = Now.ToString
            strStartDate = Now.ToString
        Else
            ' The queue item's dates are passed through unchanged, while the end time below is
            ' still the moment of cancellation.
            strQueuedDate = objQueueItem.CreateDate
            strStartDate = objQueueItem.StartDate
        End If

        'create historical entry for the cancelled queueItem
        objHistoricalEntry = New CDataProjectHistory.CDataProjectHistoricalEntry( _
            -1,
            objJob.BotIDs,
            lstBotComputerNames,
            objJob.JobName,
            objJob.FullProjectPath,
            objJob.FullDatabasePath,
            strQueuedDate,
            strStartDate,
            Now.ToString,
            objJob.JobType,
            genmMgrQueueItemRunState.genmMgrQueueItemRunState_Cancelled,
            venmMgrSourceType,
            "0%",
            "")

        'add it to the dataproject history 
        Call mobjDataProjectHistory.AddHistoryEntry(objHistoricalEntry)

        'now refresh the dataHistory view
        If Me.InvokeRequired Then
            ' Invoke runs the refresh on the form's thread and waits for it to finish. Both
            ' branches pass True to RefreshView.
            Me.Invoke(New Action(Of Boolean)(AddressOf ucHistoryView_FTMgr1.RefreshView), True)
        Else
            Call ucHistoryView_FTMgr1.RefreshView(True)
        End If

        ' Resume Next here means a failure in the cleanup assignments cannot reach the handler and
        ' re-enter the logging path.
        On Error Resume Next
        objHistoricalEntry = Nothing
        lstBotComputerNames = Nothing
        objRefreshView = Nothing
        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True, with tspTimeSpan set, only when queue-item archiving is on and the interval
    ''' parses. It returns False in three cases: with no session, user or prefs, tspTimeSpan is left
    ''' as passed in; with archiving off, it is zero; after an error past the reset, it is zero.
    ''' </summary>
    Private Function GetDeleteQueueItemTimeSpan(ByRef tspTimeSpan As TimeSpan) As Boolean

        ' These locals are declared and set but not read anywhere in the method body.
        Dim lngThreadID As Integer = Thread.CurrentThread.ManagedThreadId()
        Dim dtmStartTime As DateTime = Date.Now
        Dim dtmEndTime As DateTime = Nothing
        Dim strTimeSpan As String = String.Empty
        Dim venmTimeUnit As genmMgrTimeUnit = Nothing
        Dim blnRemoveQueueItems As Boolean = False

        'default to failure
        On Error GoTo ErrorHandler
        GetDeleteQueueItemTimeSpan = False

        'if we have an invalid session, don't try to write to our FTOUser usage
        If (mobjSession Is Nothing) OrElse (mobjSession.CurrentUser Is Nothing) OrElse (mobjSession.CurrentUser.FTOPrefs Is Nothing) Then
            ' This exit happens before tspTimeSpan is reset, so the caller's value comes back
            ' untouched.
            On Error Resume Next
            Exit Function
        End If

        'set to default
        tspTimeSpan = Nothing

        'determine if the user wants to remove Queue Items
        blnRemoveQueueItems = CBool(mobjSession.CurrentUser.FTOPrefVal(genmFTO.genmFTOUserProfile__General_Archive_Queue_Items))

        'if not, nothing to do
        If (blnRemoveQueueItems = False) Then
            ' With archiving off the function returns False and tspTimeSpan at zero, because
            ' assigning Nothing to a TimeSpan gives its default value.
            On Error Resume Next
            Exit Function
        End If

        'set the time span
        strTimeSpan = CStr(mobjSession.CurrentUser.FTOPrefVal(genmFTO.genmFTOUserProfile__General_Archive_Queue_Interval_Number))
        ' The unit preference is cast directly to genmMgrTimeUnit. If either preference read or
        ' the cast raises an error, the handler returns False.
        venmTimeUnit = DirectCast(mobjSession.CurrentUser.FTOPrefVal(genmFTO.genmFTOUserProfile__General_Archive_Queue_Interval_Time_Unit), genmMgrTimeUnit)

        'As the datetime standar string is dd:hh:mm:ss, I need to add 0's in 
        'the proper place to make 2 digit the new 'strTimeSpan'
        Select Case venmTimeUnit

            ' Each unit puts the stored number into its field of d:h:m:s. An interval of 5 gives
            ' "5:0:0:0" for days, "0:5:0:0" for hours, "0:0:5:0" for minutes and "0:0:0:5" for
            ' seconds. Immediate is a zero span, whatever number its disabled box still holds. A
            ' unit not listed leaves the bare number, which TimeSpan.Parse reads as a count of days.
            Case genmMgrTimeUnit.defMgrTimeUnit_Immediate
                strTimeSpan = "0"

            Case genmMgrTimeUnit.genmMgrTimeUnit_Hours
                strTimeSpan = "0:" & strTimeSpan & ":0:0"

            Case genmMgrTimeUnit.genmMgrTimeUnit_Minutes
                strTimeSpan = "0:0:" & strTimeSpan & ":0"

            Case genmMgrTimeUnit.genmMgrTimeUnit_Seconds
                strTimeSpan = "0:0:0:" & strTimeSpan

            Case genmMgrTimeUnit.genmMgrTimeUnit_Days
                ' For a String, += concatenates just as & does in the other branches.
                strTimeSpan += ":0:0:0"

        End Select

        'convert for a .net timespan 'usage, to replace datediff, to be 
        'readay for .net 2.0
        tspTimeSpan = TimeSpan.Parse(strTimeSpan)

        'if we made it to here... lets make sure that the return value is set to True
        GetDeleteQueueItemTimeSpan = True

        On Error Resume Next
        Exit Function
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        'print the error
        If (mobjDiag IsNot Nothing) AndAlso (mobjDiag.IsTraceOn) Then
            ' A trace line is written only when a diagnostics object exists and tracing is on.
            ' MyPrintErr below runs in either case.
            Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, genmTraceLineColor.genmTraceLineColor_Red, -1)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' An interval the parse refuses (e.g. 75 minutes) returns False, as set at the start,
        ' rather than going on to return True with a zero span.
        Exit Function

    End Function

#End Region

End Class
