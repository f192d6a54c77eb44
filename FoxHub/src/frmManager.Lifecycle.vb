Imports FOXCore
Imports FOXSession
Imports DraroRa
Imports FOXLanguage
Imports FOXTokens
Imports FOXConstants
Imports FOXDiag
Imports FOXThemes
Imports FOXControls
Imports FOXEnum
Imports FOXDiag.modDiag
Imports FOXEnum.genmExperienceLevel
Imports FOXEnum.genmFTO
Imports FOXEnum.genmDiagToolsMode
Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

    '*************************************************************************************************************
    ' mnuDiag
    '*************************************************************************************************************
    '*** 2 of the 3 toggling Language Engine selections
    '*************************************************************************************************************
    '*************************************************************************************************************

    '*************************************************************************************************************
    ' Components for this FTMgr session
    '*************************************************************************************************************
    '*** Hub Listener
    '*** Service Broker
    '*** Single 'Live' Session Controller (Linked to UI)
    '*** Data Objects linked to the CMgrSession object
    '*** Forms
    '*** Threads
    '*** Controls
    '*** Command Line
    '*** State Pattern Assist
    '*** Managed Lists
    '*************************************************************************************************************
    '*************************************************************************************************************

    '*** Required by the Form Designer

    '*************************************************************************************************************
    ' Shown Event Handler
    '*************************************************************************************************************
    Private Sub frmManager_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        On Error GoTo ErrorHandler

        Refresh()

        ' Because of AndAlso, the trace text, including mobjBuildDef.ToString, is built only when
        ' diag exists and tracing is on.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "mobjBuildDef = " & mobjBuildDef.ToString, 0, 0, False, genmTraceLineColor.TraceLineColor_Normal, True, False, -1)

        ' This code is vital to the proper, overall operation of FT Mgr as it contains the logic that
        '   allows the startup process to be interrupted at any stage and then properly restarted.
        Select Case mvenmStartupStep
            Case genmManagerStartupStep.Step1_Splash
                ' We must be starting up for the very first time or restarting the initialization
                '   process from step #1 [SPLASH]. Instantiate any variables necessary to get started
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Always the first step [SPLASH]", 0, 0, False, genmTraceLineColor.TraceLineColor_Normal, True, False, -1)

                ' This routine loads various Data objects during the display of the FoxBot splash screen
                Init_App_DuringSplashScreen_InstantiateObjects()

                ' This serves as the start-point for a timed session
                mobjSessionStarter.HistoryLogger.LogHistory(genmHistoryEventID.Agent_Start_Time, "", "", "", mobjSessionStarter.FTWin32Helper.FinishPath(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".exe"), "", "", "", "", "", False, "", False, "", 0)

                If mstrCommandLine.Trim <> "" Then
                End If

                ' mvenmStartupStep is checked again after the objects are instantiated. Step3,
                ' Step4 or a refused licence's message is shown directly and login is skipped (the
                ' users are read only behind the licence); any other value goes on to login.
                If mvenmStartupStep = genmManagerStartupStep.Step3_CreateRPB OrElse mvenmStartupStep = genmManagerStartupStep.Step4_CreateTrigger OrElse mvenmStartupStep = genmManagerStartupStep.Startup_Step_ShowMsgBoxBlkFeat Then
                    '   If the Create Project has a command line overriding the state to "Add" then the power to change the startup step is given to the command line.
                    '   Otherwise, proceed to perform the normal tasks
                    ShowStep(mvenmStartupStep)
                Else
                    DoStartupStep_LogIn()
                End If

            Case genmManagerStartupStep.Step2_LoginPage
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Typically Step #2 (after any Broadcast msg has been displayed on the Splash Screen). Display User Logon control (ucStartupMsg_Login) in pnlActivationMessages (in Splash screen, pnlSplash) [LOGIN]", 0, 0, False, genmTraceLineColor.TraceLineColor_Normal, True, False, -1)
                DoStartupStep_LogIn()
            Case genmManagerStartupStep.Step5_StartApp
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "This step is only executed if the app is allowed to Start", 0, 0, False, genmTraceLineColor.TraceLineColor_Normal, True, False, -1)

                ' An Inactive user is promoted to Expert only when the process was started with
                ' command-line arguments (Command returns them, not mstrCommandLine). With no
                ' arguments the abort step is shown and Exit Sub skips the rest of this handler,
                ' so mblnInitializing is not cleared and the startup page and command line are not
                ' processed.
                If mobjSession.CurrentUser.FTOPrefVal(genmFTO.System_ExperienceLevel) = genmExperienceLevel.Inactive Then
                    If Command.Trim <> String.Empty Then
                        ApplyExperienceLevel(genmExperienceLevel.Expert)
                    Else
                        ShowStep(genmManagerStartupStep.Step800_Abort)
                        Exit Sub
                    End If
                End If

                ' This will apply Experience level from the User. Setting the Navigation bar settings depending on the users' ExperienceLevelSetting Preference value.
                DoStartupStep_FinalStep()
            ' At this point we would allow app maintenance pages to be shown to the user
            ' (if their permissions allow it) but are currently not allowing maintenance
            ' We could alternatively and so not make the final step "invisible" then include
            ' a Main maintenance menu Step in this Case that could contain navigation buttons
            ' for the Scheduler, RPA Bot, System Info, etc.

            Case genmManagerStartupStep.STEP0_UNINITIALIZED
                ShowStep(genmManagerStartupStep.Step1_Splash)

        End Select


        ' At this point initialization is complete...
        mblnInitializing = False
        ' A close requested while initializing is carried out only here, after mblnInitializing is
        ' cleared. In that case the startup page and command line are never processed.
        If mblnCloseRequested Then
            Close()
        Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Initialize the Startup page and process all command line parameters", 0, 0, False, genmTraceLineColor.TraceLineColor_Highlight, True, False, -1)

            Init_StartupPage_And_ProcessCommandLine()
        End If

        ' This is reached on the normal path, so Exit Sub leaves before the handler. With Resume
        ' Next active, an error here is not logged again.
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ' The error is logged and execution resumes at the statement after the failing one. A
        ' failing startup step therefore does not stop later steps or the reset of
        ' mblnInitializing below.
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub


    Protected Overrides Sub Dispose(disposing As Boolean)
        On Error GoTo ErrorHandler

        ' The form is hidden and toolbar redraw is stopped before teardown, so nothing is painted
        ' against half-released objects.
        Visible = False
        tbrDiag.Redraw = False
        tbrMain.Redraw = False

        '*** Always dispose of managed resources first
        mobjBuildDef = Nothing ' Passed to CSessionStarter

        '*************************************************************************************************************
        ' Objects passed to mobjSessionStarter
        '*************************************************************************************************************
        mobjHubListener = Nothing
        mobjServiceClient = Nothing
        '*************************************************************************************************************
        '*************************************************************************************************************

        ' Controls
        If mobjAccountPanel IsNot Nothing Then
            ' The account panel is disposed here rather than only released, unlike the
            ' session-linked objects below.
            mobjAccountPanel.Dispose()
            mobjAccountPanel = Nothing
        End If

        '*************************************************************************************************************
        ' Objects owned by Manager Session
        '*************************************************************************************************************
        ' Session Starter
        If mobjTheme IsNot Nothing Then mobjTheme = Nothing
        ' Only the reference is dropped here. The objects passed to the session starter are
        ' released by their owners.
        mobjSessionStarter = Nothing
        mobjConstants = Nothing
        ' Config & User data objects
        mobjUsers = Nothing ' Link from Session
        mobjMgrConfig = Nothing ' Link from Session
        ' Config related data objects
        mobjDataProjectHistory = Nothing ' Link from Session
        mobjDelegatedRecords = Nothing ' Link from Session
        mobjQueueItems = Nothing ' Link from Session
        mobjBots = Nothing ' Link from Session
        mobjDataImport = Nothing ' Link from Session
        mobjEngineTokens = Nothing
        '*************************************************************************************************************
        '*************************************************************************************************************

        '*************************************************************************************************************
        ' Forms created by Manager
        '*************************************************************************************************************
        If mobjNotifyForm IsNot Nothing Then
            mobjNotifyForm.Close()
            mobjNotifyForm = Nothing
        End If
        If mobjLiveDiagForm IsNot Nothing Then
            mobjLiveDiagForm.Close()
            mobjLiveDiagForm = Nothing
        End If
        '*************************************************************************************************************
        '*************************************************************************************************************

        '*************************************************************************************************************
        ' Session
        '*************************************************************************************************************
        If mobjSession IsNot Nothing Then
            '*** Terminate all 'Live' connections to FoxHubAPI
            For Each objItem As CTriggerItem In mobjSession.TriggerItems.Values
                ' Handlers are detached before the session is disposed, so trigger items can no
                ' longer call into the trigger view during or after teardown.
                RemoveHandler objItem.RunTriggerItemJobs, AddressOf ucTriggerView_FTMgr1.HandleTriggerItemRunJobs
            Next
            ' The session is disposed here because it is owned by this form. The fields cleared
            ' above only held links into it.
            mobjSession.Dispose()
            mobjSession = Nothing
        End If
        '*************************************************************************************************************
        '*************************************************************************************************************

        '*************************************************************************************************************
        ' Threads and Managed Lists
        '*************************************************************************************************************
        '*** Threads
        If mobjLoadBotStatusThread IsNot Nothing Then
            ' Abort raises ThreadAbortException inside the thread. Clearing the field makes a
            ' repeated Dispose skip this block.
            mobjLoadBotStatusThread.Abort()
            mobjLoadBotStatusThread = Nothing
        End If
        If mobjResetBotThread IsNot Nothing Then
            mobjResetBotThread.Abort()
            mobjResetBotThread = Nothing
        End If
        If mlstBotsToReset IsNot Nothing Then
            If mlstBotsToReset.Count > 0 Then
                ' Bots waiting for reset are owned by this list and are disposed with it. The list
                ' itself is cleared afterwards.
                For Each objBot As CBot In mlstBotsToReset
                    objBot.Dispose()
                    objBot = Nothing
                Next
            End If
            mlstBotsToReset.Clear()
            mlstBotsToReset = Nothing
        End If
        If mobjScanBotsThread IsNot Nothing Then
            mobjScanBotsThread.Dispose()
            mobjScanBotsThread = Nothing
        End If
        '*** Managed Lists
        If mlstQueueItemsLoading IsNot Nothing Then
            mlstQueueItemsLoading.Clear()
            mlstQueueItemsLoading = Nothing
        End If
        '*************************************************************************************************************
        '*************************************************************************************************************

        '*** Diag is disposed for every process exit
        '*** Must remain the last disposal since we utilize a stop watch object here
        If mobjDiag IsNot Nothing Then
            mobjDiag.Dispose()
            mobjDiag = Nothing
        End If

        ' This follows the designer pattern: components are released only on an explicit Dispose,
        ' not from a finalizer.
        If disposing AndAlso Not components Is Nothing Then components.Dispose()
        MyBase.Dispose(disposing)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub


    ''' <summary>
    ''' This stops triggers first, then the scheduler, then queue threads. Because of Resume Next, a
    ''' failure in one stage is logged and the later stages still run.
    ''' </summary>
    Private Sub StopHubActivity()
        Dim lblMessage As New Label

        On Error GoTo ErrorHandler

        '*** Stop all Triggers
        For Each objItem As CTriggerItem In mobjSession.TriggerItems.Values
            ' Each trigger is disabled through the trigger view's own handler, so the view
            ' reflects the stopped state.
            ucTriggerView_FTMgr1_TriggerDisabled(objItem)
        Next

        '*** Stop the Scheduling Thread
        mobjSchedulerThread.Dispose()

        '*** Stop all Queue Threads
        For Each objThread As CQueueItemThread In mobjSession.QueueItemsThread
            '*** Advises Thread to set Stop flag. The thread terminates normally at Thread level in the Start method of CQueuItemThread 
            objThread.StopThread()
        Next

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim blnShortcutKeyFound As Boolean = False

        On Error GoTo ErrorHandler

        ' Ctrl+Shift+Alt+D toggles the diag tools. From Off or AllPreferences it switches to
        ' CoreOnly; from any other mode it switches to Off. The key is consumed either way.
        If keyData = (Keys.D Or Keys.Shift Or Keys.Control Or Keys.Alt) Then
            '*** Special Diag hotkey handler
            Select Case mobjDiag.DiagToolsMode
                Case genmDiagToolsMode.DiagToolsMode_Off, genmDiagToolsMode.DiagToolsMode_AllPreferences
                    ShowDiagTools(genmDiagToolsMode.DiagToolsMode_CoreOnly)
                Case Else
                    ShowDiagTools(genmDiagToolsMode.DiagToolsMode_Off)
            End Select
            blnShortcutKeyFound = True
        Else
            ' The main toolbar gets first claim on hotkeys. tbrDiag is consulted only when tbrMain
            ' is disabled or blacked out, and then only if tbrDiag is itself visible, enabled and
            ' not blacked out.
            With tbrMain
                If .Enabled AndAlso Not (.BlackedOut) Then
                    blnShortcutKeyFound = .HandleHotkeys(keyData)
                Else
                    With tbrDiag
                        If .Visible AndAlso .Enabled AndAlso Not (.BlackedOut) Then blnShortcutKeyFound = .HandleHotkeys(keyData)
                    End With
                End If
            End With
        End If

        On Error Resume Next
        ' Returning True consumes the key. Otherwise the base form processes it normally.
        If blnShortcutKeyFound Then
            Return True
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
        Exit Function
ErrorHandler:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function
    '*************************************************************************************************************
    '*************************************************************************************************************

    '*************************************************************************************************************
    ' Diag Tools
    ' The MenuItems Text strings are Key fields in the tbrDiag.MenuItems collection and therefore do not
    ' require translation.
    '*************************************************************************************************************
    ''' <summary>Private subroutine to adjust the states of the Diag Tools</summary>
    Private Sub AdjustDiagTools()
        Dim blnChecked As Boolean

        On Error GoTo ErrorHandler

        blnChecked = mobjDiag.IsTraceOn

        With tbrDiag
            ' IIf returns Object, hence ToString. The START button shows the stop icon only while
            ' tracing is on.
            .Item("START").IconKey = IIf(Not (blnChecked), "LOG_LIGHT", "DIAG_STOPLOG").ToString
            .Item("CANCEL").Enabled = blnChecked

            '*** MenuItems
            .MenuItem(mstrMENU_DIAG_LOG_START).Enabled = Not (blnChecked)
            ' The start items and the stop/cancel items are kept mutually exclusive: exactly one
            ' group is enabled, depending on IsTraceOn.
            .MenuItem(mstrMENU_DIAG_LOG_STARTTOFILE).Enabled = Not (blnChecked)
            .MenuItem(mstrMENU_DIAG_LOG_STOP).Enabled = blnChecked
            .MenuItem(mstrMENU_DIAG_LOG_CANCEL).Enabled = blnChecked
        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub ApplyDiagShowFutureFeaturesSetting()
        Dim blnShowFutureFeatures As Boolean = False

        On Error GoTo ErrorHandler

        ' The preference value is converted to Boolean implicitly. The menu check mark and the
        ' three views are kept in step with it.
        blnShowFutureFeatures = mobjSession.CurrentUser.FTOPrefVal(genmFTO.System_FutureFeatures)
        tbrDiag.MenuItem(mstrMENU_DIAG_TOOLS_SHOWFUTUREFEATURES).Checked = blnShowFutureFeatures

        If blnShowFutureFeatures = False Then
            If ucMainNavBar1 IsNot Nothing Then ucMainNavBar1.ShowFutureFeatures = False
            If ucBotView_FTMgr1 IsNot Nothing Then ucBotView_FTMgr1.ShowFutureFeatures = False
            If ucJobView_FTMgr1 IsNot Nothing Then ucJobView_FTMgr1.ShowFutureFeatures = False
        Else
            ucMainNavBar1.ShowFutureFeatures = True
            If ucBotView_FTMgr1 IsNot Nothing Then ucBotView_FTMgr1.ShowFutureFeatures = True
            If ucJobView_FTMgr1 IsNot Nothing Then ucJobView_FTMgr1.ShowFutureFeatures = True
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub ApplyDiagTestLanguageEngineSetting()
        Dim blnMarkerText As Boolean = False
        Dim blnNumbered As Boolean = False

        On Error GoTo ErrorHandler

        blnMarkerText = mobjSession.CurrentUser.FTOPrefVal(genmFTO.System_TestLanguageEngine)
        blnNumbered = mobjSession.CurrentUser.FTOPrefVal(genmFTO.System_TestLanguageEngine_Numbered)

        tbrDiag.MenuItem(mstrMENU_DIAG_TOOLS_LANGUAGEMARKERS).Checked = blnMarkerText
        tbrDiag.MenuItem(mstrMENU_DIAG_TOOLS_LANGUAGEMARKERSNUMBERED).Checked = blnNumbered

        mobjLanguage.Testing = blnMarkerText
        mobjLanguage.TestingNumbered = blnNumbered

        ' The current language is re-applied with the same value so the testing flags set just
        ' above take effect on the displayed text. The flags must be set before this call.
        mobjLanguage.SetLanguage(mobjLanguage.CurrentLanguage, True) ' Rerun language settings

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' This copies the current theme colors onto tbrDiag. It has to run again whenever mobjTheme
    ''' changes, since nothing here tracks the theme.
    ''' </summary>
    Private Sub ApplyDiagToolbarTheme()
        On Error GoTo ErrorHandler

        With tbrDiag
            .BackColor = mobjTheme.DiagToolbarBackcolor
            .LineColor = mobjTheme.DiagToolbarLineColor
            .LabelDimmedForecolor = mobjTheme.DiagToolbarLabelDimmedForecolor
            .BackcolorHovered = mobjTheme.DiagToolbarBackcolorHovered
            .BackcolorExpanded = mobjTheme.DiagToolbarBackcolorExpanded
            .ForecolorExpanded = mobjTheme.DiagToolbarForecolorExpanded
            .MenuBackcolor = mobjTheme.DiagMenuBackcolor
            .MenuForecolor = mobjTheme.DiagMenuForecolor
            .MenuBackcolorHovered = mobjTheme.DiagMenuBackcolorHovered
            .MenuForecolorHovered = mobjTheme.DiagMenuForecolorHovered
            .MenuLineColor = mobjTheme.DiagMenuLineColor
            .BlackOutColor = mobjTheme.BlackoutColor
        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    'This will let the base form know which Nav bar we will use.
    Private Sub ApplyExperienceLevel(venmExperienceLevel As genmExperienceLevel)
        On Error GoTo ErrorHandler

        ' Both the current and the _OLD preference are written, and the _OLD scheme has no Expert.
        ' The mapping is Beginner to Beginner, Intermediate to Intermediate, Expert to
        ' Intermediate, and anything else to Inactive with Beginner.
        Select Case venmExperienceLevel
            Case genmExperienceLevel.Beginner
                mobjSession.CurrentUser.FTOPref(genmFTO.System_ExperienceLevel).SetValue(genmExperienceLevel.Beginner, genmPrefDataType.PrefDataType_Integer, True)
                mobjSession.CurrentUser.FTOPref(genmFTO.System_ExperienceLevel_OLD).SetValue(genmExperienceLevel_OLD.Beginner, genmPrefDataType.PrefDataType_Integer, True)
            Case genmExperienceLevel.Intermediate
                mobjSession.CurrentUser.FTOPref(genmFTO.System_ExperienceLevel).SetValue(genmExperienceLevel.Intermediate, genmPrefDataType.PrefDataType_Integer, True)
                mobjSession.CurrentUser.FTOPref(genmFTO.System_ExperienceLevel_OLD).SetValue(genmExperienceLevel_OLD.Intermediate, genmPrefDataType.PrefDataType_Integer, True)
            Case genmExperienceLevel.Expert
                mobjSession.CurrentUser.FTOPref(genmFTO.System_ExperienceLevel).SetValue(genmExperienceLevel.Expert, genmPrefDataType.PrefDataType_Integer, True)
                mobjSession.CurrentUser.FTOPref(genmFTO.System_ExperienceLevel_OLD).SetValue(genmExperienceLevel_OLD.Intermediate, genmPrefDataType.PrefDataType_Integer, True)
            Case Else
                mobjSession.CurrentUser.FTOPref(genmFTO.System_ExperienceLevel).SetValue(genmExperienceLevel.Inactive, genmPrefDataType.PrefDataType_Integer, True)
                mobjSession.CurrentUser.FTOPref(genmFTO.System_ExperienceLevel_OLD).SetValue(genmExperienceLevel_OLD.Beginner, genmPrefDataType.PrefDataType_Integer, True)
        End Select

        ' The nav bar gets the level as passed, even in the Case Else branch where the stored
        ' preference is forced to Inactive. For example, an unlisted value is saved as Inactive
        ' but still reaches ucMainNavBar1.
        If ucMainNavBar1 IsNot Nothing Then ucMainNavBar1.ExperienceLevel = venmExperienceLevel

        On Error Resume Next
        Exit Sub
ErrorHandler:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

End Class
