' Prepares the manager form's main screen by placing the main panel under the toolbar, setting up
' the navigation bar and its view buttons, and fitting each view user control to the right of the
' nav bar. The form hands the same session, image list and queue-item objects to several views, so
' those views and the form work on shared references. Once every control is configured, a resize
' divider is shown and DoResize_Main does the final layout. A runtime error either ends setup
' quietly or is traced and printed, after which execution resumes at the next statement.
Imports System.Reflection
Imports ValleMex
Imports FOXCore
Imports FOXDiag
Imports FOXSession
Imports FOXThemes
Imports FOXTechImages
Imports FoxHubAPI
Imports GalvaTor
Imports FOXEnum
Imports FOXConstants
Imports FOXLanguage
Imports DraroRa
Imports FOXWin32
Imports IxsaZo
Imports MibeVik

Partial Public Class frmManager
    Inherits Form

#Region " Declarations, Properties & Methods "

#End Region

#Region " Resize Screen "

    Private Sub Init_Main_MainScreen()

        ' Sends any runtime error below to ErrorHandler instead of raising it to the caller.
        On Error GoTo ErrorHandler

        With pnlMain
            .BackColor = Color.Green
            .TabStop = False
            .Top = tbrMain.Bottom
            .Left = 0
        End With

        With ucMainNavBar1
            .Session = mobjSession
            .Diag = mobjDiag
            .MainImageList = ilMain

            .Theme = mobjTheme

            .Visible = True
            .Enabled = True

            ' The running screen is the view marked as current when the screen first opens.
            .CurrentMgrView = genmMgrView.RunningScreen
            .ManagerView = True

            ' Each call passes the view's enum name and value, a localized caption, an image key,
            ' a flag, a minimum experience level and the language key used for the caption.
            .AddTopButton(genmMgrView.TrackingScreen.ToString, genmMgrView.TrackingScreen, mobjSession.Lang("MAINNAVBAR_TRACKING"),
                 True, "TRACKING_LIGHT", False, genmExperienceLevel.Raffaello, False, "MAINNAVBAR_TRACKING")

            .AddTopButton(genmMgrView.RunningScreen.ToString, genmMgrView.RunningScreen, mobjSession.Lang("MAINNAVBAR_RUNNING"),
                    True, "RUNNING_LIGHT", False, genmExperienceLevel.Raffaello, False, "MAINNAVBAR_RUNNING")

            .AddTopButton(genmMgrView.ScheduleScreen.ToString, genmMgrView.ScheduleScreen, mobjSession.Lang("MAINNAVBAR_SCHEDULE"),
                    True, "SCHEDULE_LIGHT", False, genmExperienceLevel.Raffaello, False, "MAINNAVBAR_SCHEDULE")

            ' Triggers and credentials are registered with the Michelangelo level, while every
            ' other button here uses Raffaello.
            .AddTopButton(genmMgrView.TriggerScreen.ToString, genmMgrView.TriggerScreen, mobjSession.Lang("MAINNAVBAR_TRIGGERS"),
                   True, "TRIGGERS_LIGHT", False, genmExperienceLevel.Michelangelo, False, "MAINNAVBAR_TRIGGERS")

            .AddTopButton(genmMgrView.HistoryScreen.ToString, genmMgrView.HistoryScreen, mobjSession.Lang("MAINNAVBAR_HISTORY"),
                    True, "HISTORY_LIGHT", False, genmExperienceLevel.Raffaello, False, "MAINNAVBAR_HISTORY")

            .AddBottomButton(genmMgrView.BotScreen.ToString, genmMgrView.BotScreen, mobjSession.Lang("MAINNAVBAR_BOTS"),
                    True, "BOTS_LIGHT", False, genmExperienceLevel.Raffaello, False, "MAINNAVBAR_BOTS")

            ' Credentials is the only button that passes True as the sixth argument.
            .AddBottomButton(genmMgrView.CredentialScreen.ToString, genmMgrView.CredentialScreen, mobjSession.Lang("MAINNAVBAR_CREDENTIALS"),
                    True, "CREDENTIALS_LIGHT", True, genmExperienceLevel.Michelangelo, False, "MAINNAVBAR_CREDENTIALS")

            .AddBottomButton(genmMgrView.JobScreen.ToString, genmMgrView.JobScreen, mobjSession.Lang("MAINNAVBAR_JOBS"),
                    True, "JOBS_LIGHT", False, genmExperienceLevel.Raffaello, False, "MAINNAVBAR_JOBS")

            .AddBottomButton(genmMgrView.AlertScreen.ToString, genmMgrView.AlertScreen, mobjSession.Lang("MAINNAVBAR_ALERTS"),
                    True, "ALERTS_LIGHT", False, genmExperienceLevel.Raffaello, False, "MAINNAVBAR_ALERTS")

            ' Runs after all buttons exist, so the current user's stored experience-level
            ' preference, cast to genmExperienceLevel, can be applied to the registered buttons.
            .ExperienceLevelChanged(CType(mobjUsers.CurrentUser.FTOPref(genmFTO.ExperienceLevel).Value, genmExperienceLevel))
        End With

        With ucRunningView_FTMgr1
            .MainImageList = ilMain
            .Session = mobjSession
            .ShowAddButton = False
            ' The running and job views receive the same mlstQueueItemsLoading reference.
            .QueueItemsLoading = mlstQueueItemsLoading

            ' Places the view right of the nav bar and narrows it by the nav bar's width; with the
            ' nav bar at Left 0 and Width 60, an 800-wide view gets X 60 and width 740.
            .SetBounds(ucMainNavBar1.Left + ucMainNavBar1.Width, 0, .Width - ucMainNavBar1.Width, .Height)
        End With

        With ucJobView_FTMgr1
            .MainImageList = ilMain
            .Session = mobjSession
            .ShowAddButton = True
            .QueueItemsLoading = mlstQueueItemsLoading


            .SetBounds(ucMainNavBar1.Left + ucMainNavBar1.Width, 0, .Width - ucMainNavBar1.Width, .Height)
        End With

        With ucBotView_FTMgr1
            .MainImageList = ilMain
            .Session = mobjSession
            .ShowAddButton = True
            .QueueItems = mobjQueueItems
            .ScanBotsThread = mobjScanBotsThread
            .BotView_Mode = ucBotView_FTMgr.menmBotViewMode.All_Bots
            .Ports = mobjBots.Ports
            .SetBounds(ucMainNavBar1.Left + ucMainNavBar1.Width, 0, .Width - ucMainNavBar1.Width, .Height)
            ' The grid is filled once synchronously before the asynchronous refresh below starts.
            .UpdateGrid(True)
            Dim objRefreshBotView As New RefreshBotViewDelegate(AddressOf Me.RefreshBotView)
            ' BeginInvoke runs RefreshBotView on a thread-pool thread, so setup continues without
            ' waiting for it to finish.
            objRefreshBotView.BeginInvoke(Nothing, Nothing)
        End With

        With ucHistoryView_FTMgr1
            .MainImageList = ilMain
            .Session = mobjSession
            .ShowClearButton = True
            .SetBounds(ucMainNavBar1.Left + ucMainNavBar1.Width, 0, .Width - ucMainNavBar1.Width, .Height)
        End With

        With ucScheduleView_FTMgr1
            .MainImageList = ilMain
            .Session = mobjSession
            .ShowAddButton = True
            .SetBounds(ucMainNavBar1.Left + ucMainNavBar1.Width, 0, .Width - ucMainNavBar1.Width, .Height)
        End With

        With ucCredentialView_FTMgr1
            .MainImageList = ilMain
            .Session = mobjSession
            ' Credential and trigger views start hidden and disabled until their nav button is
            ' chosen.
            .Visible = False
            .Enabled = False
            .SetBounds(ucMainNavBar1.Left + ucMainNavBar1.Width, 0, .Width - ucMainNavBar1.Width, .Height)
        End With

        With ucTriggerView_FTMgr1
            .MainImageList = ilMain
            .Session = mobjSession
            ' Only the trigger view is given the form's nav bar width directly.
            .MainNavBarWidth = Me.MainNavBarWidth
            .Visible = False
            .Enabled = False
            .SetBounds(ucMainNavBar1.Left + ucMainNavBar1.Width, 0, .Width - ucMainNavBar1.Width, .Height)
        End With

        With ucQueueItemView_FTMgr1
            .MainImageList = ilMain
            .Session = mobjSession
            .Visible = True
            .Enabled = True
            .SetBounds(ucMainNavBar1.Left + ucMainNavBar1.Width, 0, .Width - ucMainNavBar1.Width, .Height)
        End With

        ' A 5-pixel divider spanning the main panel's height, with a west-east resize cursor;
        ' BringToFront keeps it above the view controls.
        With pnlDivider_Tracking
            .Height = pnlMain.Height
            .Top = 0
            .Cursor = Cursors.SizeWE
            .TabStop = False
            .Width = 5
            .BackColor = mobjTheme.MainDividerBackcolor
            .BringToFront()
            .Enabled = True
            .Visible = True
        End With

        ' Layout is recalculated only after every control's bounds and visibility have been set.
        Call DoResize_Main

        On Error Resume Next
        ' Leaves before the label so the normal path never runs the handler code.
        Exit Sub

ErrorHandler:

        Select Case Err.Number
            Case gclngERR_BTWMIN ' Invalid input to API call, probably just a minimized window
                Exit Sub

            Case Else
                ' Tracing happens only when a diagnostics object exists and tracing is on;
                ' MyPrintErr is called in either case.
                If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
                MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)

        End Select

        ' Continues with the statement after the failing one, so one bad setting does not abort
        ' the rest of the setup.
        Resume Next
    End Sub


#End Region

End Class
