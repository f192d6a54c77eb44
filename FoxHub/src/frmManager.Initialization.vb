' Builds the manager form's startup chain: one method creates the session objects, checks the
' license, starts a background Windows service and loads stored data; another decides whether to
' show a login; others lay out the main panel and home screen, and one removes the theme panel.
' The methods share form fields, chiefly mobjSession, mobjSessionStarter and mobjBuildDef.
' mvenmStartupStep records how far startup got. The logon step reads mobjSessionStarter,
' mobjBuildDef and mobjSession, so it depends on the instantiation step having run first. Each
' method logs errors through MyPrintErr and resumes at the next statement, so one failing step
' does not stop the rest.
Imports FOXControls
Imports FOXDiag
Imports FOXEnum
Imports FOXProject
Imports DraroRa
Imports FOXWin32
Imports FOXThemes
Imports FOXImapAPI
Imports FOXTokens
Imports ValleMex
Imports FOXHubAlerts
Imports FOXCore
Imports FOXConstants
Imports FOXLanguage
Imports FOXSession
Imports FOXControls.clsCustomControls
Imports FoxHubAPI
Imports SS = System.ServiceProcess
Imports FOXImages
Imports GalvaTor
Imports IxsaZo
Imports FOXCollection
Imports FOXClientLicense
Partial Public Class frmManager
    Inherits Form


#Region " Print Functions "
    ''' <summary>
    ''' Removes the theme panel from pnlMaster and disposes it. A second call while the first is
    ''' still running returns at once. After the panel is gone, further calls do nothing because the
    ''' field is Nothing.
    ''' </summary>
    Private Sub HideThemePanel()
        ' Static, so its value survives between calls. It acts as a re-entrancy guard for this one
        ' method on this form. If an error occurs after it is set, the handler resumes at the next
        ' statement, so execution still reaches the reset below.
        Static blnIsHiding As Boolean = False
        Const strPROCNAME As String = "HideThemePanel"

        On Error GoTo procError
        If blnIsHiding Then Exit Sub
        blnIsHiding = True
        If mobjThemePanel IsNot Nothing Then
            ' The panel is detached from its parent before Dispose. The field is then cleared so
            ' the If above skips it next time.
            pnlMaster.Controls.Remove(mobjThemePanel)
            mobjThemePanel.Dispose()
            mobjThemePanel = Nothing
        End If
        blnIsHiding = False

        ' Lets the routine exit without another error being trapped.
        On Error Resume Next
        Exit Sub

procError:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number : strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Resume Next continues at the statement after the one that failed. A fault while removing
        ' or disposing the panel is logged, and the rest of the method still runs.
        Resume Next
    End Sub
#End Region

#Region " Init Functions: etc "
    ''' <summary>
    ''' Decides at startup whether the user must log in. It sets mvenmStartupStep to record which
    ''' branch was taken: Users when no login is needed, Logon when the login form was shown.
    ''' </summary>
    Private Sub Init_App_DuringSplashScreen_Logon()                                         'IT564mod, IT564mod
        Const strPROCNAME As String = "Init_App_DuringSplashScreen_Logon"             'IT564mod

        On Error GoTo procError

        ' A locked hub always asks for its user's password.
        If (mobjSessionStarter.RequireLogin = False OrElse (mobjBuildDef.IgnoreLogins = True)) AndAlso Not mblnHubLocked Then 'IT1052mod
            mvenmStartupStep = genmManagerStartupStep.Startup_Step_Users
            ' Without a login, the session simply takes the users collection's current user.
            mobjSession.CurrentUser = mobjUsers.CurrentUser
        Else
            Dim strUserDatabasePath As String = String.Empty
            ' The user database lives under the users' configuration folder. CombinePath joins the
            ' folder and file name with the correct separator.
            strUserDatabasePath = FileIO.FileSystem.CombinePath(mobjUsers.UserCfgPath, "FTConfiguration.mdb")    'IT1364mod
            If (mobjDiag IsNot Nothing) Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod _
                     , "Bef Call to mobjSession.Core.AppSecurity.DatabasePath strUserDatabasePath -> " _
                     & strUserDatabasePath, 1)
                End If

            End If
            ' Set on the security object before the login form is opened, so the form works
            ' against this same database path.
            mobjSession.Core.AppSecurity.DatabasePath = strUserDatabasePath
            ' IIf returns an Object, so the second argument is passed as a boxed True or False. It
            ' is True only when the session's authentication method is Auth_Method_Provided.
            ShowLoginForm(strUserDatabasePath,
                          IIf(mobjSession.Globals.AuthMethod = genmAuthenticationMethods.Auth_Method_Provided,
                              True, False), 0, "", False)

            mvenmStartupStep = genmManagerStartupStep.Startup_Step_Logon                'IT564mod
        End If

        On Error Resume Next
        Exit Sub

procError:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number : strErrDesc = Err.Description
        ' The error is traced only when diagnostics exist and tracing is on. It is always sent to
        ' MyPrintErr.
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod _
             , lngErrNum, strErrDesc)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod _
   , lngErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Creates and wires the session objects, then gates startup on the license. It opens a trace
    ''' when the command line asks for one, loads the image list, makes sure the background service
    ''' runs, and reads stored bots, ports, queue, trigger and schedule items. If the license blocks
    ''' startup, it sets the startup step, shows a message and jumps to procExit. The rest is then
    ''' skipped: no session is started and no API listener is created.
    ''' </summary>
    Private Sub Init_App_DuringSplashScreen_InstantiateObjects()                                            'IT564mod, IT564mod

        Dim objBuildDefs As CBuildDefs = Nothing                                                            'IT2077
        Dim lblMessage As New Label                                                                         'IT2324
        Dim strAppPath As String = String.Empty                                                             'IT2324
        Dim fntBasicFont As New Font("Segoe UI", 13, FontStyle.Regular)                                     'IT2324

        On Error GoTo procError

        lblMessage.Font = fntBasicFont                                                                      'IT2324
        lblMessage.ForeColor = Color.White                                                                  'IT2324
        lblMessage.AutoSize = True                                                                          'IT2324
        strAppPath = My.Application.Info.DirectoryPath                                                      'IT2324
        ' The image list is cleared first, so a repeated call does not add duplicate keys.
        ilMain.Images.Clear()
        ' The two True arguments tell the resource manager to create the resource set if needed
        ' and to fall back to parent cultures when the current culture has none.
        Dim imageResSet As Resources.ResourceSet =
            My.Resources.ResourceManager.GetResourceSet(Globalization.CultureInfo.CurrentCulture,
                                                        True,
                                                        True)
        Dim resource As DictionaryEntry

        ' Each entry is a key/value pair. Only values that are images go into ilMain, keyed by the
        ' resource name, so other resource types are skipped.
        For Each resource In imageResSet.OfType(Of Object)()
            If TypeOf resource.Value Is Image Then
                ilMain.Images.Add(resource.Key.ToString(), DirectCast(resource.Value, Image))
            End If
        Next    'next resource item in the resources

        objBuildDefs = New CBuildDefs()                                                                     'IT2077
        ' Selects this build's definition from the collection by the build-type constant. Later
        ' checks depend on it, such as the PowerUp test below and the login decision.
        mobjBuildDef = objBuildDefs(mvenmBUILD_TYPE)                                                        'IT1244mod, IT1484mod, IT2077, IT2245mod
        'Call BuildDefs collections Default Property, could possibly set the active build to something different than active property is set to
        'determine if user entered /StartLog on command line
        mstrCommandLine = Command().Trim
        ' UCase makes the search case-insensitive. InStr returns 0 when the text is absent, so any
        ' position above 0 means the option is somewhere on the command line.
        Dim intOptFndPos As Integer = InStr(UCase(mstrCommandLine), "/STARTLOG")
        If intOptFndPos > 0 Then
            ' The trace file goes in the application folder and is named StartLog_ plus a
            ' timestamp, such as StartLog_240315_093012.txt, so each run writes a new file.
            mobjDiag.StartTrace(False,
                                FileIO.FileSystem.CombinePath(strAppPath,
                                                              "StartLog_" & Now.ToString("yyMMdd_hhmmss") & ".txt"), True)   'IT1848
        End If   'If user wants to start trace
        mobjDiag.UseNewQueueItemThreads = True                                                              'IT3645

        Dim objFTWin32 As New CWin32Helper
        objFTWin32.Diag = mobjDiag
        Dim strExpectedFoxServiceDispName As String = "FoxService"
        Dim objFTSvcCtrlr As SS.ServiceController = Nothing
        ' Reads a setting from the session control configuration file in the program data folder,
        ' with "0" as the default. When the key is missing, CBool("0") gives False. A value CBool
        ' cannot convert raises an error, which the handler logs, and the flag is left unchanged.
        mobjDiag.UnmarkQueueItemRecords = CBool(objFTWin32.GetPrivateProfileString("Testing", "UnmarkQueueItemRecords",
                                                                             "0", objFTWin32.FinishPath(objFTWin32.GetFoxtrotProgramDataFolder, "FTSessionControl.cfg")))
        ' Checks that the service exists before trying to start it.
        If objFTWin32.ServiceExists(strExpectedFoxServiceDispName, objFTSvcCtrlr) Then
            Dim strErrMsg As String = String.Empty
            If objFTWin32.IsServiceRunning("FoxService") = False Then
                ' Failing to start the service is only traced. Startup continues whether or not it
                ' is running.
                If objFTWin32.SetServiceState("FoxService", SS.ServiceControllerStatus.Running, strErrMsg, True) = False Then
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then _
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                                    "FoxService Failed to Start! ErrMsg: """ & strErrMsg & """", 0, 0, True)
                End If  'If service does NOT get started
            Else   'Else if service is running
                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then _
                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                                "FoxService IS Running", 0)
            End If  'If service is running
        Else    'Else if FT Service Does NOT exist
            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then _
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                        "FoxService DOES NOT Exist!", 0, 0, True)
        End If  ' If the Foxtrot server service
        ' The helper is needed only for the service and configuration checks above.
        objFTWin32 = Nothing

        ' The session must exist before the language engine, scheduler thread and the fields below
        ' are taken from it.
        mobjSession = New CMgrSession(mobjDiag)                                                             'IT578

        '##################################################################################################################################################
        '--------------------------------------------------------------------------------------------------------------------------------------------------
        'Start mobjSessionStarter that begins both mobjSession and mobjClientSession
        '#####  NOTE MUST PASS VARIABLIES BY REFERENCE INSTEAD OF VALUE AS WAS THE CASE WHEN I WAS INITIALIZING THE CSessionStarter FROM THE
        '#####  OLD frmManager CODE --- OR THEY DO NOT STICK
        '--------------------------------------------------------------------------------------------------------------------------------------------------
        '##################################################################################################################################################
        mobjSession.LanguageEngine = mobjLanguage                                                           'IT1445
        mobjSchedulerThread = New CScheduleThread                                                           'IT2361
        mobjSession.SchedulerThread = mobjSchedulerThread                                                   'IT2361

        ' These form fields are read from the session's properties right after it is built. Later
        ' code in the form uses them instead of going through mobjSession.
        With mobjSession
            mobjHubListener = .HubListener                                                                  'IT55mod
            mobjMgrConfig = .MgrConfig                                                                      'IT2113
            mobjServiceClient = .ServiceClient                                                              'ARP8784
            mobjDataImport = .DataImport                                                                    'IT2159
            mobjEngineTokens = .EngineTokens                                                                'IT595mod
            mobjQueueItems = .QueueItems

            mobjBots = .Bots                                                                                   'VID 31789
            mobjEmailAccount = .EmailAccount                                                                'ARP6783
            mobjSession.MainForm = Me                                                                       'VB2414
        End With    'With mobjSession

        '###########################################################################################################################################################################
        'Session Starter Code + the Webservice...
        mobjSessionStarter = New CSessionStarter(mobjSession, mobjDiag, mobjTheme, ilMain)                  'IT578
        mobjSession.Engine_Encryption = mobjSessionStarter.EncryptonEngine                                  'IT1544

        ' The help path, window handle, build definition and exe name are set before
        ' InitializePaths. The Workstation paths used below are read only after that call.
        With mobjSessionStarter
            .MgrHelpFilePath = .FTWin32Helper.FinishPath(strAppPath, "FoxtrotHelp.chm")        'IT1233, IT2324
            .FTAppHandle = Me.Handle                                                                        'IT1275
            .BuildDef = mobjBuildDef                                                                        'IT317mod
            .AppExeName = My.Application.Info.AssemblyName & ".exe"                                         'IT1089, IT2063, IT2324
            .InitializePaths()                                                                              'IT564mod,IT1338
            mobjLicenseActivationHelper = .LicActivationHelper
            With .LicActivationHelper                                                                       'IT2035
                .CurrentProduct = genmProduct.Product_FoxHub                                                'IT2035mod
                .LicensePath = mobjSessionStarter.Workstation.LicenseSvrPath                                'IT2035mod
                Dim strValLicMsg As String = String.Empty                                                   'IT2035
                Dim venmStartupStep As menmStartupStep = Nothing                                            'IT2362
                ' VerifyLicense fills strValLicMsg by reference. The outcome picks one of three
                ' routes: verified and not Enterprise checks the queue-item limit feature;
                ' verified Enterprise loads Enterprise edition data; failed blocks startup.
                If .VerifyLicense(.LicensePath, False, strValLicMsg, venmStartupStep) = True Then                                '------ IF VERIFY LICENSE PASSED THEN
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then _
                   mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "License Verified", 0)
                    If .Edition.EditionID <> genmEditionID.Edition_Enterprise Then                          'If it is NOT a Enterprise Edition
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then _
                       mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "License is NOT an Enterprise License. Try populating Edition Info for the Activation Server", 0)
                        .PopulateEditionInfo()
                        ' For editions other than Enterprise, the maximum queue-items feature is
                        ' checked. Both Red_Stop and Red_Warning_OK block startup; any other value
                        ' lets it continue.
                        Select Case CType(.Edition.Features _
                      .ItemByFeatureID(genmFeatureID.Feature_FoxtrotManager_MaxNbrQueueItems).Value, FOXEnum.genmFeaturePermissionType2)
                            Case genmFeaturePermissionType2.Red_Stop_Permimission, genmFeaturePermissionType2.Red_Warning_OK_Permimission
                                mvenmStartupStep = genmManagerStartupStep.Startup_Step_ShowMsgBoxBlkFeat            'IT558mod
                                ' The edition's standard blocked-feature text is used only when
                                ' VerifyLicense left no message of its own.
                                If strValLicMsg = "" Then _
                                strValLicMsg = .Edition.GetBlockedFeatureMsg(genmBlockableFeatures.FeatureBlk_FTMgr_MaxNbrQueueItems)
                                ShowStartupMsgWithCloseBtn(strValLicMsg)                                        'IT558mod

                                ' Jumps past the whole session start. mvenmStartupStep stays at
                                ' ShowMsgBoxBlkFeat, so the caller can tell startup was blocked.
                                GoTo procExit
                            Case Else   'If feature is not a stop feature
                        End Select
                    Else    'Else if it is an Enterprise
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then _
                       mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                "License is an Enterprise License. Populate Edition Info with Enterprise Edition Info", 0)
                        .PopulateEnterpriseEditionInfo()
                    End If      'If user did NOT purchase FoxHub Full Client
                Else    'Else if validate failed
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then _
                   mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "License Failed Varification!", 0, 0, True)
                    mvenmStartupStep = genmManagerStartupStep.Startup_Step_ShowMsgBoxBlkFeat                    'IT558mod
                    If strValLicMsg = "" Then _
                    strValLicMsg = .Edition.GetBlockedFeatureMsg(genmBlockableFeatures.FeatureBlk_FTMgr_NoLicCfg)
                    ShowStartupMsgWithCloseBtn(strValLicMsg)                                                        'IT558mod

                    ' A failed verification also ends setup here, with the "no license
                    ' configuration" message as the fallback text.
                    GoTo procExit    'If the user is not licensed for FTMgr, do not start the session starter
                End If  '----- IF ValidateLic(strValLicMsg)
            End With    'With .LicActivationHelper                                                                   'IT2035
            ' The assigned-records dictionary needs the workstation's manager configuration path
            ' before it can read its table.
            mobjSession.QueueItems.AssignedRecordsDictionary.ConfigPath = .Workstation.ManagerConfigPath            'VID 48034
            mobjSession.QueueItems.AssignedRecordsDictionary.ReadAssignedRecordsFromTable()
            ' PowerUp builds skip this check. Other builds stop when the main manager feature is
            ' Red_stop, appending and showing the "no license configuration" message.
            If mobjBuildDef.BuildType <> genmFoxtrotBuildType.BuildType_RPA_PowerUp Then                        'IT1244, IT1413mod
                If CType(.LicActivationHelper.Edition.Features.ItemByFeatureID(genmFeatureID.Feature_FoxtrotManager).Value, genmFeaturePermissionType1) = genmFeaturePermissionType1.Red_stop_Permimission Then
                    .LicActivationHelper.AppendMsg("", .LicActivationHelper.Edition.GetBlockedFeatureMsg(genmBlockableFeatures.FeatureBlk_FTMgr_NoLicCfg))
                    mvenmStartupStep = genmManagerStartupStep.Startup_Step_ShowMsgBoxBlkFeat            'IT558mod
                    ShowStartupMsgWithCloseBtn(.LicActivationHelper.Edition.GetBlockedFeatureMsg(genmBlockableFeatures.FeatureBlk_FTMgr_NoLicCfg))
                    GoTo procExit
                End If  'If the user has not installed a valid licenses for the FTMngr program
            End If  'If FTMngr is not being run in PowerUp Build Type
            .Workstation.LicenseType = genmLicenseType.License_Type_Full                                'VB1344
            ' The history record is started first, so its ID can be read from SessionSettings
            ' before StartSession runs.
            .StartSessionHistoryRecord()                                                                'VB1952
            mintSessionHistoryID = .SessionSettings.SessionHistoryID                                    'IT685
            .StartSession()
            .SessionSettings.ProductName = "FoxHub"                                                     'IT997mod
            'Disable all languages whose featureIDs are not active for this edition of the FTMngr        'VB3409, VB3974, IT1995
            For Each objLanguageDef As CLanguageDef In mobjLanguage.LanguageDefs                       'VB3409, VB3974
                ' Languages not tied to a feature keep their current Enabled value. Any other
                ' language is disabled only when its feature is Activation_Not_Permitted. For
                ' example, a language whose feature is Red_Stop stays enabled.
                If objLanguageDef.LangFeatureID <> genmFeatureID.NoFeature_Undefined Then               'VB3409, VB3974
                    objLanguageDef.Enabled = (CType(.LicActivationHelper.Edition.Features _
                  .ItemByFeatureID(objLanguageDef.LangFeatureID).Value, genmFeaturePermissionType2) <> genmFeaturePermissionType2.Activation_Not_Permitted)
                End If  'If Language Def doesn't depend on a feature id that is not unlicensed from use   'VB3409, VB3974
            Next    'For each language Def in license Language Defs collection                         'VB3409, VB3974
        End With
        SetDefUser()                                                                                        'IT958
        ' The history object is created only once and shared with the running view and the history
        ' view, so both show the same data.
        If mobjDataProjectHistory Is Nothing Then                                                           'IT1817
            mobjDataProjectHistory = New CDataProjectHistory                                                'IT1817
            ucRunningView_FTMgr1.History = mobjDataProjectHistory                                           'IT3998
            ucHistoryView_FTMgr1.History = mobjDataProjectHistory                                           'IT3998
        End If  'If project history object has not been set                                                 'IT1817
        If mobjDelegatedRecords Is Nothing Then                                                             'IT1817
            mobjDelegatedRecords = New CDelegatedRecords                                                    'IT1817
        End If  'DelegatedRecords object has not been set
        ' These configuration paths must be set before ReadEmailAccount, ReadHistory and
        ' ReadDelegatedRecords below, which read from that location.
        mobjMgrConfig.ConfigPath = mobjSessionStarter.Workstation.ManagerConfigPath                         'IT2113
        mobjDataProjectHistory.ConfigPath = mobjSessionStarter.Workstation.ManagerConfigPath                'VID 47040
        mobjDelegatedRecords.ConfigPath = mobjSessionStarter.Workstation.ManagerConfigPath                  'VID 46335, VID 48629
        ' The email account is read only when both the session's email account and the manager
        ' configuration exist.
        If mobjEmailAccount IsNot Nothing Then                                                              'VID 48375
            If mobjMgrConfig IsNot Nothing Then                                                             'VID 48375
                mobjMgrConfig.ReadEmailAccount()                                                            'VID 48375
            End If  'If session Listener maanger config object is set                                       'VID 48375
        End If  'If session listener email account object is set                                            'VID 48375
        ' Each Load function returns False on failure. Failures are only traced as errors, and
        ' loading continues with the next kind of item.
        If LoadBots() = False Then                                                                          'VID 31789
            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then _
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                        "mobjSession.Bots failed to be loaded " &
                                        "with the bots from FTManager.mdb.", 0, 0, True)
        End If  'If Bots were NOT successfully loaded                                                       'VID 31789
        If LoadPorts() = False Then                                                                         'VID 31789
            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then _
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                        "mobjSession.Bots.Ports failed to be loaded " &
                                        "with the Ports from FTManager.mdb.", 0, 0, True)
        End If  'If Ports were NOT successfully loaded                                                      'VID 31789
        mobjDataProjectHistory.ReadHistory()                                                                'IT1817
        mobjDelegatedRecords.ReadDelegatedRecords()                                                         'IT1817

        ' Load jobs asynchronously
        Dim dlgLoadJobs As New loadJobsDelegate(AddressOf LoadJobsAsynch)                                   'IT2260
        ' BeginInvoke runs LoadJobsAsynch on a thread-pool thread. This method does not wait for
        ' it, so jobs may still be loading while the queue, trigger and schedule items below are
        ' read.
        dlgLoadJobs.BeginInvoke(Nothing, Nothing)                                                           'IT2260
        If LoadQueueItems() = False Then                                                                    'VID 38275
            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then _
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                        "mobjSession.MgrListener.QueueItems failed to be loaded " &
                                        "with the QueueItems from FTManager.mdb.", 0, 0, True)
        End If  'If QueueItems were NOT successfully loaded                                                 'VID 38275
        If LoadTriggerItems() = False Then                                                                  'VID 31789
            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then _
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                        "mobjSession.TriggerItems failed to be loaded " &
                                        "with the Trigger Items from FTManager.mdb.", 0, 0, True)
        End If  'If Trigger Items were NOT successfully loaded                                              'VID 31789
        If LoadScheduleItems() = False Then                                                                 'VID 31789
            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then _
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                        "mobjSession.ScheduleItems failed to be loaded " &
                                        "with the Schedule Items from FTManager.mdb.", 0, 0, True)
        End If  'If Schedule Items were NOT successfully loaded                                             'VID 31789

        ' A fresh list is created on each call, discarding any earlier contents.
        mlstQueueItemsLoading = New List(Of String)                                                         'VID 49394
        For Each objDelegRec As CDelegatedRecords.CDelegatedRecord In mobjDelegatedRecords.DelegatedRecordsList
        Next objDelegRec

        'Start Code for API web service
        mobjAPIListener = New CHubAPIListener()

' Reached both on normal completion and when the license gate jumps here. Errors are ignored from
' here on, so cleanup cannot raise.
procExit:
        On Error Resume Next
        imageResSet = Nothing
        objBuildDefs = Nothing
        Exit Sub

procError:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number : strErrDesc = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod _
             , lngErrNum, strErrDesc)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod _
                   , lngErrNum, strErrDesc)
        ' Resume Next continues after the failing statement. A fault in one step is logged, and
        ' the remaining steps of initialization still run.
        Resume Next
    End Sub
    ''' <summary>
    ''' Lays out the master panel and builds the home and main screens. It then marks startup as
    ''' done and applies two diagnostic settings.
    ''' </summary>
    Private Sub Init_Main()                                                             'IT1513, IT1244mod
        Const strPROCNAME As String = "Init_Main"

        Dim strInitMainProcError As String = String.Empty                                            'IT315mod
        On Error GoTo procError

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod, 0)
        End If

        With pnlMaster                                                                  'IT311
            ' With diagnostic tools shown, the panel starts below the diagnostic toolbar and fills
            ' the rest of the window. For example, with the toolbar bottom at 30 and a client area
            ' of 800×600, the panel is at (0,30) with size 800×570. With no diagnostics object or
            ' tools closed, it fills the whole client area.
            If mobjDiag IsNot Nothing AndAlso mobjDiag.DiagToolsMode <> genmDiagToolsMode.Close Then     'IT673mod
                .Location = New System.Drawing.Point(0, tbrDiag.Bottom)             'IT2201
                .Size = New Size(Me.ClientSize.Width, Me.ClientSize.Height - tbrDiag.Bottom)                                    'IT2201
            Else
                .Location = New System.Drawing.Point(0, 0)                                                                      'IT2201
                .Size = Me.ClientSize                                                                                           'IT2201
            End If 'If FoxHub Diag Tools are not closed
            ' Docking is turned off so the explicit location and size apply. Anchoring to all four
            ' sides then keeps the panel stretched when the window resizes.
            .Dock = DockStyle.None                                                      'IT1365mod   'IT2201
            .Anchor = ((AnchorStyles.Top Or AnchorStyles.Bottom) Or AnchorStyles.Left) Or AnchorStyles.Right 'IT2201
        End With  'With pnlMaster                                                       'IT311
        ' The toolbars are built only when the flag shows they are not yet initialized.
        If mblnToolbarInitialized = False Then                                            'VB1535
            Init_Main_Toolbars()                                                                            'Moved this sub-call here from Init_TMIS_MainScreen()sub code IT317
        End If

        Init_Main_HomeScreen()                                                          'IT317mod
        Init_Main_MainScreen()
        ' The step is set to Done after both screens are built and before the diagnostic settings
        ' are applied.
        mvenmStartupStep = genmManagerStartupStep.Startup_Step_Done                     'IT614mod
        ApplyDiagShowFutureFeaturesSetting()                                            'IT2241
        ApplyDiagTestLanguageEngineSetting()                                            'IT2520

        On Error Resume Next
        Exit Sub

procError:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number : strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod,
                   lngErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Places the dashboard panel at the top-left of its container and sets its colour and tab
    ''' behaviour, then calls TMIS_Main_Constants.
    ''' </summary>
    Private Sub Init_Main_HomeScreen()

        Const strPROCNAME As String = "Init_Main_HomeScreen"

        On Error GoTo procError

        'Begin Add Controls: panel 0, 120, 655, 541                                         'IT1224
        With pnlDashboard                                                                   'IT317, IT1224
            .BackColor = Color.Blue                                                         'IT317, IT1224
            ' TabStop False keeps the panel itself out of keyboard tab order.
            .TabStop = False                                                                'IT317, IT1224
            .Top = 0                                                                        'IT317, IT1224
            .Left = 0                                                                       'IT317, IT1224
        End With    'With pnlDashboard                                                      'IT317, IT1224
        TMIS_Main_Constants()                                                               'IT2778

        On Error Resume Next
        Exit Sub

procError:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number : strErrDesc = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod _
             , lngErrNum, strErrDesc)
        End If
        ' The error is traced when tracing is on, then always sent to MyPrintErr. Execution
        ' resumes at the next statement.
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod _
                   , lngErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region    'Init Functions

End Class
