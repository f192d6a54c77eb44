' Resets manager state and shows parts of the interface. One helper works out the next numbered
' output file name. Another moves stuck bot run states to Done, and a third recenters and
' maximizes the window. The rest wake bot threads, toggle blackouts, log in the default user,
' store diagnostic preferences, and build the about box, account, email and login panels. Most
' routines share one error pattern: an error jumps to a handler that reports it through
' MyPrintErr, sometimes traces it, and then Resume Next continues at the statement after the one
' that failed. The two account sub-panels are placed relative to mobjAccountPanel, so that panel
' has to be shown first.
Option Explicit On
Option Strict Off

Imports FOXConstants.modConstants
Imports FOXCore
Imports FOXCore.modCore
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXEnum.modEnum
Imports FOXWin32.modWin32
Imports FOXSession.modSession
Imports DraroRa
Imports DraroRa.modTechRPABot
Imports FOXCollection
Imports FOXControls
Imports FOXThemes
Imports FOXHubAlerts.modHubAlerts


Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

#Region "sub and functions"

#Region "Private"

#Region "Try To Replace Again"

    ''' <summary>
    ''' Turns a full path into the next numbered variant of its file name and returns it through the
    ''' ByRef argument. The name is scanned from the end for a suffix after the last "_". A numeric
    ''' suffix is incremented; otherwise "_1" is appended. For example Report_3 becomes Report_4,
    ''' Report_final becomes Report_final_1 and Report becomes Report_1, each keeping the extension
    ''' and folder returned by GetPathElements.
    ''' </summary>
    Private Function RenameOutPutFile(ByRef strFullFileName As String) As Boolean
        On Error GoTo Err_Placeholder
        Dim intCount As Integer = 0
        Dim strOriginalFilePath As String = String.Empty
        Dim strTargetFileName As String = String.Empty
        Dim strOriginalFileNameWithOutExtension As String = String.Empty
        Dim strRenameOutPutFileName As String = String.Empty
        Dim strFileSuffix As String = String.Empty
        Dim strFileNameWithoutSuffix As String = String.Empty
        Dim strOriginalFileExtension As String = String.Empty
        ' Becomes True at the last underscore. The next loop pass then cuts off the base name and
        ' leaves the loop.
        Dim blnSuffixExists As Boolean = False
        If mobjDiag Is Nothing Then
        ElseIf mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod,
                0, genmTraceLineColor.genmTraceLineColor_Excluded)
        End If

        '-- Set default return value
        RenameOutPutFile = False

        ' Without the session or its Win32 helper nothing is split or rebuilt, so the ByRef path
        ' stays unchanged and the function returns False.
        If mobjSession Is Nothing Then
        ElseIf mobjSession.FTWin32Helper Is Nothing Then
        Else

            ' Works on a copy, so the caller's path is replaced only once the new name has been
            ' fully built.
            strTargetFileName = strFullFileName

            '-- Get the target name of the workbook to be saved to
            mobjSession.FTWin32Helper.GetPathElements(strTargetFileName, strOriginalFilePath, strOriginalFileNameWithOutExtension, strOriginalFileExtension)

            '== Check for a "_", "n" suffix at the end of the original (source) file name
            If strOriginalFileNameWithOutExtension.Contains("_") Then
                '-- There is a suffix with "_" on the original file 
                Dim intFileNameCount As Integer = 0
                ' Walks the characters from right to left, prepending each one to strFileSuffix
                ' until the last underscore is reached.
                For intCount = strOriginalFileNameWithOutExtension.Count - 1 To 0 Step -1
                    ' Counts every character visited, including the underscore. At the first
                    ' character left of it, intFileNameCount - 1 is the suffix length plus one,
                    ' which is the number of characters to cut off.
                    intFileNameCount = intFileNameCount + 1
                    If blnSuffixExists = False Then
                        If strOriginalFileNameWithOutExtension(intCount) <> "_" Then
                            strFileSuffix = strOriginalFileNameWithOutExtension(intCount) & strFileSuffix
                        Else
                            blnSuffixExists = True
                        End If
                    Else
                        ' Trace for "Report_3" (length 8): index 7 adds "3" (count 1), index 6 is
                        ' "_" (count 2), and index 5 (count 3) keeps 8 - 2 = 6 characters, leaving
                        ' "Report". When the underscore is the first character, the loop ends
                        ' before this branch and the base stays empty, so "_5" becomes "_6".
                        strFileNameWithoutSuffix = strOriginalFileNameWithOutExtension.Substring(0, strOriginalFileNameWithOutExtension.Length - (intFileNameCount - 1))
                        Exit For
                    End If
                Next intCount

                ' A non-numeric or empty suffix keeps the whole name and appends "_1". For example
                ' "final" gives Report_final_1, and a trailing "Report_" has an empty suffix and
                ' gives "Report__1".
                If IsNumeric(strFileSuffix) Then
                    ' The numeric suffix is parsed, increased by one and rejoined with the base,
                    ' so Report_9 becomes Report_10.
                    intCount = CInt(strFileSuffix)
                    intCount = intCount + 1
                    strFileSuffix = CStr(intCount)
                    strRenameOutPutFileName = strFileNameWithoutSuffix & "_" & strFileSuffix & strOriginalFileExtension
                Else
                    strRenameOutPutFileName = strOriginalFileNameWithOutExtension & "_1" & strOriginalFileExtension
                End If
            Else
                'add "_1" suffix to the original file name 
                strRenameOutPutFileName = strOriginalFileNameWithOutExtension & "_1" & strOriginalFileExtension
            End If

            ' Joins the new file name to the original folder and writes it back into the ByRef
            ' parameter.
            strFullFileName = mobjSession.FTWin32Helper.FinishPath(strOriginalFilePath, strRenameOutPutFileName)

            '-- Set the function return value as successful
            RenameOutPutFile = True

        End If

        ' == Exit handler
Exit_Placeholder:
        ' Normal completion falls through here and continues to the exit trace. Errors are ignored
        ' from this point so cleanup cannot divert back to the handler.
        On Error Resume Next
        GoTo Exit_Success

        ' == Exit sub - success
Exit_Success:
        ' Without a diagnostics object no exit trace is written.
        If mobjDiag Is Nothing Then Exit Function
        If mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod,
                0, genmTraceLineColor.genmTraceLineColor_Excluded)
        End If
        Exit Function

        ' == Error handler
Err_Placeholder:
        ' Err is copied into locals before other routines are called, because those calls can
        ' reset the Err object.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag Is Nothing Then
        ElseIf mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                lngErrNumber, strErrDescription,
                0, genmTraceLineColor.genmTraceLineColor_Error)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
            lngErrNumber, strErrDescription)
        ' Resume Next returns to the statement after the failing one, so the remaining steps still
        ' run once the error has been reported.
        Resume Next

    End Function

#End Region 'Try To Replace Again

    ''' <summary>
    ''' Resets the bot run state so that the bot won't end up stuck in bot record removal
    ''' </summary>
    ''' <param name="objBot">The bot to reset the runstate for</param>
    ''' <returns>True on success, false on failure</returns>
    Private Function ResetBotRunState(ByRef objBot As CBot) As Boolean
        ' The return value starts as False and becomes True only after the Select below has run.
        On Error GoTo Err_Placeholder
        '-- Set return value as false
        ResetBotRunState = False
        ' A missing bot returns False without touching any state.
        If objBot Is Nothing Then GoTo Exit_Placeholder
        '-- Write trace if tracing is on
        If mobjDiag Is Nothing Then
        ElseIf mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod,
                0, genmTraceLineColor.genmTraceLineColor_Excluded)
            ' The before and after trace lines let the state change be compared in the trace log.
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                "Bef resetting the Bot runstate, the ORIGNAL bot runstate is -> " & objBot.BotRunState.ToString)
        End If

        ' Only two states change. MonitoredWakeup_Requeueing always becomes Done. WaitCancelled
        ' becomes Done only when its detail is Done or WaitCancelled. WaitCancelled with an error
        ' detail such as UnhandledError, and every other run state, stays as it is.
        Select Case objBot.BotRunState
            '-- all of these states should be reset to (genmBotRunState.genmBotRunState_Done)
            '-- in case the bot is waiting for removal because of a bot delete button click
            '-- and waiting for removal there there might not be another chance again
            Case genmBotRunState.genmBotRunState_MonitoredWakeup_Requeueing
                objBot.BotRunState = genmBotRunState.genmBotRunState_Done
            Case genmBotRunState.genmBotRunState_WaitCancelled
                ' The detail decides whether a cancelled wait may be marked Done.
                Select Case objBot.BotRunState_Detail
                    '-- bot error states
                    Case genmBotRunState_Detail.genmBotRunState_Detail_Cancelled
                    ' These error-detail cases have no body, so they leave the Select with the
                    ' state unchanged.
                    Case genmBotRunState_Detail.genmBotRunState_Detail_UnexpectedlyClosed
                    Case genmBotRunState_Detail.genmBotRunState_Detail_UnhandledError
                    Case genmBotRunState_Detail.genmBotRunState_Detail_ProjectLoadBotProjectTempCopyFailure
                    Case genmBotRunState_Detail.genmBotRunState_Detail_ProjectLoadSharedFileMapCreationFailure
                    '-- If need to reset bot that has already hit an error, then set the state back to done.
                    Case genmBotRunState_Detail.genmBotRunState_Detail_Done
                        objBot.BotRunState = genmBotRunState.genmBotRunState_Done
                    Case genmBotRunState_Detail.genmBotRunState_Detail_WaitCancelled
                        objBot.BotRunState = genmBotRunState.genmBotRunState_Done
                End Select
            ' These states are listed with no body, so they keep their current value.
            Case genmBotRunState.genmBotRunState_NotRunning
            Case genmBotRunState.genmBotRunState_Waiting_To_Holding
            Case genmBotRunState.genmBotRunState_Holding
            Case genmBotRunState.genmBotRunState_Running
            Case genmBotRunState.genmBotRunState_WaitingForDemonThread
            Case genmBotRunState.genmBotRunState_Waiting
            Case genmBotRunState.genmBotRunState_Done
            Case genmBotRunState.genmBotRunState_Cancelled
            Case genmBotRunState.genmBotRunState_UnexpectedlyClosed
            Case genmBotRunState.genmBotRunState_UnhandledError
        End Select

        '-- debug print runstate after it has been reset to done
        If mobjDiag Is Nothing Then
        ElseIf mobjDiag.IsTraceOn = True Then
            ' Logs the state after the Select, whether or not it was changed.
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                "Aft resetting the Bot runstate, the NEW bot runstate is -> " & objBot.BotRunState.ToString)
        End If

        '-- Set the return value as success
        ResetBotRunState = True

        '-- Exit handler
Exit_Placeholder:
        On Error Resume Next
        GoTo Exit_Success

        '-- Exit sub - success
Exit_Success:
        If mobjDiag Is Nothing Then Exit Function
        If mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod,
                0, genmTraceLineColor.genmTraceLineColor_Excluded)
        End If
        Exit Function

        '-- Error handler
Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag Is Nothing Then
        ElseIf mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                lngErrNumber, strErrDescription,
                0, genmTraceLineColor.genmTraceLineColor_Error)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
            lngErrNumber, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Resets the appearance and location of the Fox Hub window after a screen DPI change or at startup
    ''' </summary>
    ''' <param name="blnForceReset">Resets the appearance and location of the window even if a screen DPI change hasn't occurred.</param>
    Private Sub ResetWindow(Optional ByVal blnForceReset As Boolean = False)
        ' The parameter does not change the steps taken: every call resizes, centers and maximizes
        ' the window.
        On Error GoTo Err_Placeholder

        '-- Reset window size and location
        Size = New Size(CInt(My.Computer.Screen.WorkingArea.Width * 0.9), CInt(My.Computer.Screen.WorkingArea.Height * 0.9))
        ' Centers a window that is 90 percent of the working area in each dimension. For a
        ' 1920x1040 working area at the origin, the size is 1728x936 and the location is (96, 52).
        ' The form is then maximized if needed, and the resize handler is called directly with
        ' Nothing arguments to lay out the controls again.
        Location = New Point(My.Computer.Screen.WorkingArea.Left + CInt((My.Computer.Screen.WorkingArea.Width - Width) / 2), My.Computer.Screen.WorkingArea.Top + CInt((My.Computer.Screen.WorkingArea.Height - Height) / 2))

        '-- Ensure form is maximized
        If WindowState <> FormWindowState.Maximized Then WindowState = FormWindowState.Maximized

        '-- Update window
        frmManager_Resize(Nothing, Nothing)

        '-- Exit Sub - Cleanup for sub
Exit_Placeholder:
        On Error Resume Next
        GoTo Exit_Success

        '-- Exit Sub - failure
Err_Placeholder:
        ' Errors here are only reported, with no trace lines, and execution resumes after the
        ' failing statement.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
            lngErrNumber, strErrDescription)
        Resume Next

        '-- Exit Sub - success
Exit_Success:
        Exit Sub

    End Sub


    ''' <summary>
    ''' Resume a bot from the manager
    ''' </summary>
    ''' <param name="intBotID">BotID</param>
    ''' <remarks>This function wakes up a specific BotThread</remarks>
    Private Sub ResumeRunningBot(ByVal intBotID As Integer)
        ' Looks up the bot by ID and then its owning queue item. It then searches the session's
        ' queue item threads for those serving that queue item and wakes each bot thread bound to
        ' this bot.
        Dim objBot As CBot = Nothing 'CBot object of the resuming bot
        Dim objQueueItem As CQueueItem = Nothing 'QueueItem of the resuming bot
        Dim objQueueItemThread As CQueueItemThread = Nothing
        Dim objQueueItemBotThread As CQueueItemBotThread = Nothing

        On Error GoTo Err_Placeholder

        '-- Find the specific BotThread and call the wake up function
        objBot = mobjBots.Bot(intBotID)
        objQueueItem = objBot.OwnerQueueItem
        ' Matching is by ID rather than object identity, and there is no early exit, so every
        ' matching bot thread in every matching queue item thread is woken.
        For Each objQueueItemThread In mobjSession.QueueItemsThread
            If objQueueItemThread.QueueItem.QueueItemID = objQueueItem.QueueItemID Then
                For Each objQueueItemBotThread In objQueueItemThread.QueueItemBotThreads
                    If objQueueItemBotThread.Bot.BotID = objBot.BotID Then objQueueItemBotThread.WakeBotThread()
                Next objQueueItemBotThread
            End If
        Next objQueueItemThread

        ' With Resume Next active, releasing the locals never diverts to the handler.
        On Error Resume Next
        '-- Release the object and its members
        objBot = Nothing
        objQueueItem = Nothing
        objQueueItemThread = Nothing
        objQueueItemBotThread = Nothing

        Exit Sub '-- Exit Sub - success

' An error inside the loops is reported, and execution then continues with the next statement
' inside them.
Err_Placeholder:
        '-- Error handler
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
            lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Shows or hides the blackout on the toolbars and views
    ''' </summary>
    Private Sub SetBlackout(ByVal blnShowBlackout As Boolean,
                           ByVal blnIncludeProjectBar As Boolean)
        On Error GoTo Err_Placeholder

        '-- Show blackouts
        tbrDiag.BlackedOut = blnShowBlackout
        ' Both toolbars and all six views receive the same flag, so they are blacked out or
        ' restored together.
        tbrMain.BlackedOut = blnShowBlackout
        ucRunningView_FTMgr1.BlackedOut = blnShowBlackout
        ucJobView_FTMgr1.Blackedout = blnShowBlackout
        ucBotView_FTMgr1.Blackedout = blnShowBlackout
        ucHistoryView_FTMgr1.Blackedout = blnShowBlackout
        ucTriggerView_FTMgr1.BlackedOut = blnShowBlackout
        ucQueueItemView_FTMgr1.BlackedOut = blnShowBlackout

        On Error Resume Next
        Exit Sub 'success


Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
            lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Logs in the default user
    ''' </summary>
    Private Sub SetDefUser()
        On Error GoTo Err_Placeholder
        Dim strDefUsername As String = String.Empty
        Dim intDefProfileID As Integer = 0
        Dim strUserDBPath As String = String.Empty
        If mobjDiag Is Nothing Then
        ElseIf mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod,
                0, genmTraceLineColor.genmTraceLineColor_Excluded)
        End If

        ' A new CUsers replaces any previous instance. It receives its globals, security object
        ' and database access before any user is read.
        mobjUsers = New CUsers
        mobjUsers.Globals = mobjSessionStarter.Globals

        With mobjUsers
            .AppSecurity = mobjSession.Core.AppSecurity
            .Generic_AccessDatabase = mobjSession.Core.Generic_AccessDatabase
        End With
        mobjUsers.UserCfgPath = mobjSessionStarter.Workstation.UserCfgPath

        strDefUsername = "default user"
        ' The profile database is FTConfiguration.mdb in the workstation's user configuration
        ' folder. The fixed name "default user" is looked up there to get its profile ID.
        strUserDBPath = mobjSessionStarter.FTWin32Helper.FinishPath(mobjSessionStarter.Workstation.UserCfgPath, "FTConfiguration.mdb")
        intDefProfileID = mobjSession.Core.AppSecurity.GetProfileIDFromUsername(strUserDBPath, strDefUsername)

        ' Loads the profile found above. The session record and then the session history record
        ' are updated, the history under the same fixed user name.
        mobjUsers.ReadUser(intDefProfileID)

        mobjSessionStarter.UpdateSessionRecord(False, True)

        mobjSessionStarter.HistoryLogger.UpdateSessionHistoryRecord(strDefUsername, True)

        On Error Resume Next
        If mobjDiag Is Nothing Then Exit Sub
        If mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod,
                0, genmTraceLineColor.genmTraceLineColor_Excluded)
        End If
        Exit Sub 'success

Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag Is Nothing Then
        ElseIf mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                lngErrNumber, strErrDescription,
                0, genmTraceLineColor.genmTraceLineColor_Error)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Sets whether future features will be shown in controls and the Diag menus
    ''' </summary>
    Private Sub SetDiagShowFutureFeaturesSetting(ByVal blnShowFutureFeatures As Boolean)
        On Error GoTo Err_Placeholder

        ' Stores the preference on the current user first, then applies it, so the apply routine
        ' reads the new value.
        mobjSession.CurrentUser.FTOPref(genmFTO.genmFTO_1528_ShowFutureFeatures).SetValue(blnShowFutureFeatures, True)

        ApplyDiagShowFutureFeaturesSetting()

        On Error Resume Next
        Exit Sub '-- Exit handler - success

Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' The engine and numbered test language modes are kept exclusive. Turning this one on clears
    ''' the numbered preference if it is set, while turning it off leaves the other untouched. The
    ''' chosen value is then stored and applied.
    ''' </summary>
    Private Sub SetDiagTestLanguageEngineSetting(ByVal blnTestLanguage As Boolean)
        On Error GoTo Err_Placeholder
        If blnTestLanguage = True Then
            If mobjSession.CurrentUser.FTOPrefVal(genmFTO.genmFTO_1534_TestLanguageNumbered) Then
                mobjSession.CurrentUser.FTOPref(genmFTO.genmFTO_1534_TestLanguageNumbered).SetValue(False, True)
            End If
        End If
        mobjSession.CurrentUser.FTOPref(genmFTO.genmFTO_1532_TestLanguageEngine).SetValue(blnTestLanguage, True)
        ApplyDiagTestLanguageEngineSetting()
        On Error Resume Next
        Exit Sub '-- success
Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Mirror of the engine setting: switching numbered mode on clears the engine preference first.
    ''' Both modes share one apply routine, called after either preference changes.
    ''' </summary>
    Private Sub SetDiagTestLanguageNumberedSetting(ByVal blnTestLanguage As Boolean)
        On Error GoTo Err_Placeholder
        If blnTestLanguage = True Then
            If mobjSession.CurrentUser.FTOPrefVal(genmFTO.genmFTO_1532_TestLanguageEngine) Then
                mobjSession.CurrentUser.FTOPref(genmFTO.genmFTO_1532_TestLanguageEngine).SetValue(False, True)
            End If
        End If
        mobjSession.CurrentUser.FTOPref(genmFTO.genmFTO_1534_TestLanguageNumbered).SetValue(blnTestLanguage, True)

        ApplyDiagTestLanguageEngineSetting()

        On Error Resume Next
        Exit Sub 'success

Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub SetupAppAPIClient(ByVal strAppComputerName As String)
        On Error GoTo Err_Placeholder
        ' Each call builds a new API client for the given computer name and replaces the one held
        ' in mobjAPIClient.
        mobjAPIClient = New FoxHubAPI.CAppAPIClient(strAppComputerName)

        On Error Resume Next
        Exit Sub 'success

Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

#Region "miscellaneous new Fox Hub Ribbon menu item click handler subs"

    ''' <summary>
    ''' Shows the about dialog modally with the edition name, a version string and the session
    ''' history ID.
    ''' </summary>
    Private Sub ShowAboutBox()
        Dim frmAbout As frmAbout = Nothing
        On Error GoTo Err_Placeholder
        frmAbout = New frmAbout

        With frmAbout 'settings for the frmAbout
            .FoxtrotLogo = My.Resources.Resources.CYTEMEX_FOXHUB_LOGO
            .Icon = My.Resources.Resources.CytemexFoxHub
            .FoxBot = False
            .EditionName = mobjLicenseActivationHelper.EditionInfo.EditionName 'Fox Hub Team Edition
            ' A prerelease build type puts "Prerelease Version " before the application version,
            ' and any other build type puts "Version ".
            If mvenmBUILD_TYPE = genmFoxtrotBuildType.genmFoxtrotBuildType_Prerelease Then
                .Version = "Prerelease Version " & mobjSession.FTWin32Helper.GetApplicationVersion
            Else
                .Version = "Version " & mobjSession.FTWin32Helper.GetApplicationVersion
            End If
            .ControlCore = mobjSession
            .SessionID = mintSessionHistoryID
            ' Copies the manager's TopMost setting so the dialog matches it.
            .TopMost = TopMost
            .ShowDialog()
        End With

        On Error Resume Next
        ' Runs after the modal dialog returns: the form is closed and the reference dropped.
        If frmAbout IsNot Nothing Then
            frmAbout.Close()
            frmAbout = Nothing
        End If

        Exit Sub '-- success

Err_Placeholder: 'Error
        Dim lngErrNumber As Integer
        Dim strErrDescription As String
        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    Private Sub ShowAccountPanel()
        ' The Static flag keeps its value between calls and blocks re-entry while a panel is being
        ' built. It is cleared again at the end of a normal run.
        Static blnShowingUsersMenu As Boolean = False
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo Err_Placeholder

        '-- Don't do anything if the account panel is already displayed
        If blnShowingUsersMenu = True Then Exit Sub
        blnShowingUsersMenu = True

        ' An existing account panel is hidden before a new one is created, so only one is on
        ' screen.
        If mobjAccountPanel Is Nothing = False Then HideAccountPanel()

        mobjAccountPanel = New ucAccountPanel
        With mobjAccountPanel
            .ControlCore = mobjSession
            .SessionStarter = mobjSessionStarter
            .AppSecurity = mobjSession.Core.AppSecurity
            .CurrentUser = mobjUsers.CurrentUser

            pnlMaster.Controls.Add(mobjAccountPanel)
            ' Lines up the panel's right edge with the main toolbar's right edge, directly below
            ' it. With tbrMain.Right at 1600 and a panel 300 wide, X is 1300.
            .Location = New Point(tbrMain.Right - .Width,
                                  tbrMain.Bottom)

            .BringToFront()
            .Focus()
            .Refresh()
        End With
        blnShowingUsersMenu = False

        On Error Resume Next
        Exit Sub 'success

Err_Placeholder:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        If mobjDiag Is Nothing Then
        ElseIf mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                lngErrNumber, strErrDescription,
                0, genmTraceLineColor.genmTraceLineColor_Error)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub ShowDiagTools(ByVal venmDiagToolsMode As genmDiagToolsMode)
        On Error GoTo Err_Placeholder

        ' Choosing None first stops any running trace. The chosen mode is then stored on mobjDiag
        ' in every case.
        If venmDiagToolsMode = genmDiagToolsMode.genmDiagToolsMode_None Then
            '-- hide the diag menu and the trace tool
            '-- if trace is running, stop trace
            If mobjDiag.IsTraceOn = True Then mobjDiag.StopTrace(True, True)
        End If
        '-- toggle state of Diag tools menu and submenus
        mobjDiag.DiagToolsMode = venmDiagToolsMode

Exit_Success:
        On Error Resume Next
        Exit Sub '-- success

Err_Placeholder:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod,
            Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub ShowEmailSetting()
        Dim FrmEmailAcc As frmHubEmailAccount = New frmHubEmailAccount()

        On Error GoTo Err_Placeholder
        'assign properties
        With FrmEmailAcc
            .Session = mobjSession
            ' An empty Letter on the current email account opens the dialog in create mode; any
            ' other value opens it in edit mode.
            If mobjEmailAccount.Letter = "" Then
                .FormMode = genmFormMode.genmFormMode_Create
            Else
                .FormMode = genmFormMode.genmFormMode_Edit
            End If
            .EmailAccount = mobjEmailAccount
            .ShowDialog(Me)
            ' Only an OK result copies the edited account back into mobjEmailAccount and, when a
            ' manager configuration exists, writes it out. Any other result leaves both unchanged.
            If .DialogResult = DialogResult.OK Then
                mobjEmailAccount.CopyFromEmailAccountObject(.EmailAccount, False)
                If mobjMgrConfig IsNot Nothing Then mobjMgrConfig.WriteEmailAccount()
            End If
        End With

        On Error Resume Next
        ' The dialog is disposed after use, whatever the user chose.
        FrmEmailAcc.Dispose()
        Exit Sub 'success

Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag Is Nothing Then
        ElseIf mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                lngErrNumber, strErrDescription,
                0, genmTraceLineColor.genmTraceLineColor_Error)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub ShowExperienceLevelPanel()
        ' Has its own Static guard, separate from the account and language panels, so each panel
        ' only blocks re-entry into itself.
        Static blnShowingExperienceLevelMenu As Boolean = False
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo Err_Placeholder


        '-- Don't do anything if the experience level panel is already displayed
        If blnShowingExperienceLevelMenu = True Then Exit Sub
        blnShowingExperienceLevelMenu = True

        ' Any previous experience level panel is hidden before a new one is created.
        If mobjExperienceLevelPanel Is Nothing = False Then HideExperienceLevelPanel()

        mobjExperienceLevelPanel = New ucAccountSubPanel
        With mobjExperienceLevelPanel
            .SessionStarter = mobjSessionStarter
            .ControlCore = mobjSession
            .CurrentUser = mobjSession.CurrentUser
            .MenuType = genmAccountPanelMenuType.genmAccountPanelMenuType_ExperienceLevel

            pnlMaster.Controls.Add(mobjExperienceLevelPanel)
            ' Placed one pixel left of the account panel, with its top level with that panel's
            ' experience level row. mobjAccountPanel must already exist here.
            .Location = New Point(mobjAccountPanel.Left - .Width - 1,
                                  mobjAccountPanel.Top + mobjAccountPanel.ExperienceLevelTop)

            .BringToFront()
            .Focus()
            .Refresh()
        End With
        blnShowingExperienceLevelMenu = False

        On Error Resume Next
        Exit Sub 'success

Err_Placeholder:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub


    Private Sub ShowSelectExperienceLevelForm()
        On Error GoTo Err_Placeholder

        'Launches the Select Experience Level form as a control in the activation that slides up from the foxtrot logo
        SlideLogoUp()

        ' A new control is created on each call. Clearing pnlActivationMessages first removes any
        ' previous startup message, so this one fills the panel alone.
        mobjStartupMsg_SelectExperienceLevel = New ucStartupMsg_SelectExperienceLevel

        With mobjStartupMsg_SelectExperienceLevel
            .Diag = mobjDiag
            .MainImageList = ilMain
            .FoxHub = True
            .Theme = mobjTheme
            .SetBounds(0, 0, pnlActivationMessages.Width, pnlActivationMessages.Height)
            ' Sized to the full panel and anchored on all four sides, so it resizes with
            ' pnlActivationMessages.
            .Anchor = AnchorStyles.Top + AnchorStyles.Left + AnchorStyles.Bottom + AnchorStyles.Right
        End With

        With pnlActivationMessages.Controls
            .Clear()
            .Add(mobjStartupMsg_SelectExperienceLevel)
        End With
        On Error Resume Next
        Exit Sub 'success

Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub ShowLanguagePanel()
        ' Same pattern as the experience level panel, with its own Static guard, the language menu
        ' type and alignment to the account panel's language row.
        Static blnShowingLanguageMenu As Boolean = False
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo Err_Placeholder


        '-- Don't do anything if the language panel is already displayed
        If blnShowingLanguageMenu = True Then Exit Sub
        blnShowingLanguageMenu = True

        If mobjLanguagePanel Is Nothing = False Then HideLanguagePanel()

        mobjLanguagePanel = New ucAccountSubPanel
        With mobjLanguagePanel
            .SessionStarter = mobjSessionStarter
            .ControlCore = mobjSession
            .CurrentUser = mobjSession.CurrentUser
            .MenuType = genmAccountPanelMenuType.genmAccountPanelMenuType_Language

            pnlMaster.Controls.Add(mobjLanguagePanel)
            ' One pixel left of the account panel, with its top level with that panel's language
            ' row; mobjAccountPanel must already exist.
            .Location = New Point(mobjAccountPanel.Left - .Width - 1,
                                  mobjAccountPanel.Top + mobjAccountPanel.LanguageTop)

            .BringToFront()
            .Focus()
            .Refresh()
        End With
        blnShowingLanguageMenu = False

        On Error Resume Next
        Exit Sub 'success

Err_Placeholder:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub


    Private Function ShowLoginForm(ByVal strUserDatabasePath As String,
                                   Optional ByVal blnUseLDAPAuth As Boolean = False,
                                   Optional ByRef intProfileID As Integer = Nothing,
                                   Optional ByRef strUsername As String = "",
                                   Optional ByVal blnRequireAdminPrivileges As Boolean = False) As Boolean
        ' Returns True once the login control has been added to the panel. It does not wait for a
        ' login to finish.
        ShowLoginForm = False 'default
        On Error GoTo Err_Placeholder

        ' The logo is moved up only when it is not already at the top.
        If mvenmCurrentFoxtrotLogoPosition <> menmFoxtrotLogoPosition.Top Then
            SlideLogoUp()
        End If

        '-- Use existing instance of the login form instead of creating a new one
        If mobjStartupMsg_Login Is Nothing Then
            ' The login control is created once and reused, so each call overwrites its settings
            ' below.
            mobjStartupMsg_Login = New FOXControls.ucStartupMsg_Login
        End If

        With mobjStartupMsg_Login
            .FoxHub = True
            .AppSecurity = mobjSession.Core.AppSecurity
            .HistoryLogger = mobjSessionStarter.HistoryLogger
            .MainImageList = ilMain
            .Theme = mobjTheme
            .Diag = mobjDiag
            .UserDatabasePath = strUserDatabasePath
            .UseLDAPAuthentication = blnUseLDAPAuth
            .RequireAdminPrivileges = blnRequireAdminPrivileges
            ' The locked user name is filled only when a session with a current user exists;
            ' otherwise it keeps any value from an earlier call.
            If mobjSession IsNot Nothing Then
                If mobjSession.CurrentUser IsNot Nothing Then
                    .LockedUserName = mobjSession.CurrentUser.UserName
                End If
            End If
            ' The hub lock and logout flags are copied from the form's fields on every call.
            .LockHub = mblnHubLocked
            .LogOutStart = mblnLoggedOut
            .LogOutComplete = mblnLoggedOutComplete
            .SetBounds(0, 0, pnlActivationMessages.Width, pnlActivationMessages.Height)
            .Anchor = AnchorStyles.Top + AnchorStyles.Left + AnchorStyles.Bottom + AnchorStyles.Right
        End With

        ' Earlier content is cleared before the reused control is shown and added, so the panel
        ' holds only the login control.
        pnlActivationMessages.Controls.Clear()
        lblStartupStatus.Visible = True
        mobjStartupMsg_Login.Show()
        pnlActivationMessages.Controls.Add(mobjStartupMsg_Login)
        mobjStartupMsg_Login.Focus()

        '-- Set the function return value as successful
        ShowLoginForm = True

        On Error Resume Next
        Exit Function 'success

Err_Placeholder:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Function


#End Region 'miscellaneous new Fox Hub Ribbon menu item click handler subs

#End Region 'Private


#End Region 'sub and functions

End Class
