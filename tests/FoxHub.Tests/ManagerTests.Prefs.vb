Imports System.Reflection
Imports System.Windows.Forms
Imports FoxHub
Imports FOXControls
Imports FOXEnum
Imports DAO = Microsoft.Office.Interop.Access.Dao

Partial Public Class ManagerTests

    ''' <summary>Adds a user with this password to FTConfiguration.mdb; returns the user's name.</summary>
    Private Shared Function AddUser(ByVal frm As frmManager, ByVal strPassword As String) As String
        Dim objSession As Object = GetMember(frm, "mobjSession")
        ' The workstation's user config path, with backslashes turned to forward slashes, is
        ' joined with FTConfiguration.mdb. AppSecurity is pointed at the same file, so later
        ' username lookups read the row added here.
        Dim strConfig As String = IO.Path.Combine(CStr(GetMember(frm, "mobjSessionStarter").Workstation.UserCfgPath).Replace("\"c, "/"c), "FTConfiguration.mdb")
        objSession.Core.AppSecurity.DatabasePath = strConfig
        ' A random six-character suffix keeps each test's user apart from users left by earlier
        ' runs.
        Dim strUser As String = "hubuser" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strConfig)
        ' A dbOpenTable recordset on Users lets AddNew and Update append the row straight to the
        ' table.
        Dim rst As DAO.Recordset = objDB.OpenRecordset("Users", DAO.RecordsetTypeEnum.dbOpenTable)
        Using objEncryption As New FOXEncryption.CAESEncryption
            rst.AddNew() : rst.Fields("Username").Value = strUser : rst.Fields("ProfileType").Value = 1
            ' AccessCode holds the encrypted password followed by a fixed pipe-separated suffix,
            ' written as it stands.
            rst.Fields("AccessCode").Value = objEncryption.Encrypt(strPassword) & "|2|{U}|{D}|0|0|0|0|0" : rst.Update()
        End Using
        ' Recordset and database are closed, so the file is released before the hub reads it.
        rst.Close() : objDB.Close()
        Return strUser
    End Function

    ''' <summary>Adds a user and signs the hub in as that user, as the login does.</summary>
    Private Shared Function SignInNewUser(ByVal frm As frmManager, ByVal strPassword As String) As FOXCore.CUser
        Dim objSecurity As Object = GetMember(frm, "mobjSession").Core.AppSecurity
        Dim strUser As String = AddUser(frm, strPassword)
        Dim objUsers As Object = GetMember(frm, "mobjUsers")
        ' The ProfileID is looked up by username in the database AddUser wrote. ReadUser must
        ' return True, and it loads that profile as mobjUsers.CurrentUser.
        Assert.True(CBool(objUsers.ReadUser(CInt(objSecurity.GetProfileIDFromUsername(objSecurity.DatabasePath, strUser)))))
        ' The session gets the same user object, as after a real login, so what the hub later
        ' saves goes to this user.
        GetMember(frm, "mobjSession").CurrentUser = objUsers.CurrentUser
        Return objUsers.CurrentUser
    End Function

    ''' <summary>The user's prefs as FTConfiguration.mdb holds them.</summary>
    Private Shared Function StoredPrefs(ByVal objUser As FOXCore.CUser) As FOXCore.CUser
        ' A fresh CUser on the same config file and ProfileID reads the prefs from the database,
        ' not the values held in the hub's user object.
        Dim objStored As New FOXCore.CUser With {.FTConfigFile_FullPath = objUser.FTConfigFile_FullPath, .ProfileID = objUser.ProfileID}
        objStored.FTOPrefs.ReadAllPrefs()
        Return objStored
    End Function

    ''' <summary>Preferences' Running page: auto-archive and its time are saved to the user's prefs in FTConfiguration.mdb.</summary>
    <Fact>
    Public Sub PreferencesSaveTheAutoArchiveTime()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objUser As FOXCore.CUser = SignInNewUser(frm, "pw")
            ' The preferences dialog is opened through the account panel's handler, as its menu
            ' would open it.
            WithModalsClosed(frm, Sub() CallMember(frm, "mobjAccountPanel_showManagerPrefs"),
                             Sub(frmSeen)
                                 ' Other forms are skipped, and so is the preferences form once it
                                 ' has answered OK, so the fields are filled and OK pressed only
                                 ' once.
                                 If Not TypeOf frmSeen Is frmManagerPreferences OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                 Dim objLayout As Object = GetType(frmManagerPreferences).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
                                 objLayout.Control("chkAutoArch").Checked = True
                                 objLayout.Control("txtValue").Text = "3"
                                 ' Hours is picked by its enum value as an Integer tag.
                                 objLayout.Control("cboTime").SelectItemByTag(CInt(genmMgrTimeUnit.defMgrTimeUnit_Hours), True)
                                 ' btnOK_Click is invoked with a Nothing sender, which the test
                                 ' relies on the handler ignoring.
                                 GetType(frmManagerPreferences).GetMethod("btnOK_Click", menmFLAGS).Invoke(frmSeen, {Nothing, EventArgs.Empty})
                             End Sub)
            Dim objStored As FOXCore.CUser = StoredPrefs(objUser)
            ' Read back as the hub reads them (GetDeleteQueueItemTimeSpan): a Boolean, a number, a time unit.
            Assert.Equal(True, objStored.FTOPrefVal(genmFTO.defPref_FH_RUNNING_AUTOARCH))
            ' The timer is compared as the string "3", as typed into txtValue.
            Assert.Equal("3", CStr(objStored.FTOPrefVal(genmFTO.defPref_FH_RUNNING_AUTOARCHTIMER)))
            Assert.Equal(genmMgrTimeUnit.defMgrTimeUnit_Hours, DirectCast(objStored.FTOPrefVal(genmFTO.defPref_FH_RUNNING_AUTOARCHTIMERUNIT), genmMgrTimeUnit))
        End Using
    End Sub

    ''' <summary>Preferences set up through ControlCore alone have no session user to write to: OK does not answer OK.</summary>
    <Fact>
    Public Sub PreferencesNotSavedDoNotAnswerOK()
        Using frm As frmManager = StartHubBehindLicence()
            ' The form is built directly and never shown. Only ControlCore is set, so there is no
            ' session user for OK to write to.
            Using frmPrefs As New frmManagerPreferences
                frmPrefs.ControlCore = GetMember(frm, "mobjSession")
                GetType(frmManagerPreferences).GetMethod("btnOK_Click", menmFLAGS).Invoke(frmPrefs, {Nothing, EventArgs.Empty})
                ' Only OK is ruled out; any other result passes.
                Assert.NotEqual(DialogResult.OK, frmPrefs.DialogResult)
            End Using
        End Using
    End Sub

    ''' <summary>Change password in the account panel stores the new password in FTConfiguration.mdb.</summary>
    <Fact>
    Public Sub AccountPanelChangesThePassword()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objUser As FOXCore.CUser = SignInNewUser(frm, "old-pw")
            ' The account panel is shown and pumped before its ChangePassword handler is raised.
            CallMember(frm, "ShowAccountPanel")
            Pump()
            ' The two prompts (new password, confirmation) each get the new password and OK.
            WithModalsClosed(frm, Sub() CallMember(frm, "mobjAccountPanel_ChangePassword"),
                             Sub(frmSeen)
                                 ' Every modal seen gets "new-pw" in its text box and is accepted
                                 ' through its AcceptButton, which covers both prompts.
                                 Find(Of TextBox)(frmSeen).Text = "new-pw"
                                 frmSeen.AcceptButton.PerformClick()
                             End Sub)
            Dim objUsers As Object = GetMember(frm, "mobjUsers")
            ' ReadUser reloads the profile from the database, so Password shows what was stored,
            ' not what was typed.
            Assert.True(CBool(objUsers.ReadUser(objUser.ProfileID)))
            Assert.Equal("new-pw", CStr(objUsers.CurrentUser.Password))
        End Using
    End Sub

    ''' <summary>Sign out in the account panel shows the login; the next user signing in gets the hub back, on the Running view.</summary>
    <Fact>
    Public Sub SignOutShowsTheLoginForTheNextUser()
        Using frm As frmManager = StartHubBehindLicence()
            ' The first user is signed in only so that there is someone to sign out.
            SignInNewUser(frm, "pw1")
            ' The Jobs view is chosen first, so the final RunningView check shows that sign-in
            ' switches the view rather than keeping the previous one.
            CallMember(frm, "HandleMainNavBar_Click", genmMgrView.JobScreen)
            CallMember(frm, "ShowAccountPanel")
            Pump()
            CallMember(frm, "mobjAccountPanel_SignOutClicked")
            Pump()
            Dim objLogin As ucStartupMsg_Login = Find(Of ucStartupMsg_Login)(frm)
            Assert.NotNull(objLogin)
            ' The login is shown to sign in, not to lock the hub.
            Assert.False(objLogin.LockHub)
            ' The next user is added after sign-out, to the same FTConfiguration.mdb.
            Dim strNext As String = AddUser(frm, "pw2")
            ' The login's text boxes and OK button are non-public fields read by reflection. OK is
            ' pressed through IButtonControl, as a user's click would.
            CType(GetType(ucStartupMsg_Login).GetField("txtUserName", menmFLAGS).GetValue(objLogin), Control).Text = strNext
            CType(GetType(ucStartupMsg_Login).GetField("txtPassword", menmFLAGS).GetValue(objLogin), Control).Text = "pw2"
            CType(GetType(ucStartupMsg_Login).GetField("btnOk", menmFLAGS).GetValue(objLogin), IButtonControl).PerformClick()
            Pump()
            ' Success means the login is gone, the session user is the new one, the Running view
            ' is current and the splash panel is hidden.
            Assert.Null(Find(Of ucStartupMsg_Login)(frm))
            Assert.Equal(strNext, CStr(GetMember(frm, "mobjSession").CurrentUser.UserName))
            Assert.Equal(genmMgrView.RunningView, CType(GetMember(frm, "mvenmCurrentMgrView"), genmMgrView))
            Assert.False(CType(GetMember(frm, "pnlSplash"), Control).Visible)
        End Using
    End Sub

    ''' <summary>Shows the account panel's sub-panel of this menu and clicks its item.</summary>
    Private Shared Sub ClickAccountSubPanelItem(ByVal frm As frmManager, ByVal venmMenu As genmAccountPanelMenuType, ByVal strItem As String)
        CallMember(frm, "ShowAccountPanel")
        Pump()
        ' Hovering the menu brings up its sub-panel. The pump after each step lets the handlers'
        ' UI work finish before the next step.
        CallMember(frm, "mobjAccountPanel_MenuHovered", venmMenu)
        Pump()
        ' Only the theme menu maps to the theme panel; any other menu type gets the language
        ' panel.
        Dim objSubPanel As Control = GetMember(frm, If(venmMenu = genmAccountPanelMenuType.eTheme, "mobjThemePanel", "mobjLanguagePanel"))
        ' Items are named "item" plus their text, such as "itemDark". Control.OnClick is
        ' protected, so it is invoked by reflection to raise Click. An unknown item gives Nothing,
        ' and the invoke then throws, failing the test.
        GetType(Control).GetMethod("OnClick", menmFLAGS).Invoke(objSubPanel.Controls("item" & strItem), {EventArgs.Empty})
        Pump()
    End Sub

    ''' <summary>The theme chosen in the account panel recolours the hub and is kept in the user's prefs in FTConfiguration.mdb.</summary>
    <Fact>
    Public Sub AccountPanelSwitchesTheTheme()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objUser As FOXCore.CUser = SignInNewUser(frm, "pw")
            ClickAccountSubPanelItem(frm, genmAccountPanelMenuType.eTheme, "Dark")
            Dim objTheme As FOXThemes.CTheme = GetMember(frm, "mobjTheme")
            ' Both the theme flag and the master panel's colour are checked, so the hub is seen to
            ' be recoloured, not only switched.
            Assert.True(objTheme.IsThemeDark)
            Assert.Equal(objTheme.TextboxBackcolor_Enabled, CType(GetMember(frm, "pnlMaster"), Control).BackColor)
            Dim objStored As FOXCore.CUser = StoredPrefs(objUser)
            ' Both sides are converted to Integer so the enum and the stored pref compare as
            ' numbers.
            Assert.Equal(CInt(genmAppThemes.Dark), CInt(objStored.FTOPrefVal(genmFTO.SelectedTheme)))
        End Using
    End Sub

    ''' <summary>The language chosen in the account panel becomes the hub's language and the user's preference.</summary>
    <Fact>
    Public Sub AccountPanelSwitchesTheLanguage()
        Using frm As frmManager = StartHubBehindLicence()
            SignInNewUser(frm, "pw")
            ClickAccountSubPanelItem(frm, genmAccountPanelMenuType.eLanguage, "English (Canada)")
            Dim objSession As Object = GetMember(frm, "mobjSession")
            ' Both the language engine and the session user's in-memory pref are checked. Neither
            ' is re-read from the database.
            Assert.Equal(genmLanguage.English_Canada, CType(objSession.LanguageEngine.CurrentLanguage, genmLanguage))
            Assert.Equal(CInt(genmLanguage.English_Canada), CInt(objSession.CurrentUser.FTOPrefVal(genmFTO.LanguageEnum)))
        End Using
    End Sub

    ''' <summary>Clicks the button of a message box that gives this answer.</summary>
    Private Shared Sub Answer(ByVal frmMsg As Form, ByVal venmAnswer As DialogResult)
        ' Mnemonic ampersands are removed before comparing with the enum name, so "&Yes" matches
        ' DialogResult.Yes. First throws if no button matches, which fails the test.
        frmMsg.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = venmAnswer.ToString()).PerformClick()
    End Sub

    ''' <summary>
    ''' Exit in the tray menu, once confirmed, closes the hub: the user's prefs are saved and the exit is
    ''' logged in the history (4002 the user's, 5003 the hub's).
    ''' </summary>
    <Fact>
    Public Sub TrayExitSavesThePrefsAndLogsTheExit()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objUser As FOXCore.CUser = SignInNewUser(frm, "pw")
            ' The pref is set only in memory. Finding "True" stored afterwards shows that the exit
            ' saved the prefs.
            objUser.FTOPref(genmFTO.QueueDetails).SetValue(True)
            ' The logger is taken before the exit because the form is disposed by then.
            Dim objLogger As FOXCore.CHistoryLogger = GetMember(frm, "mobjSessionStarter").HistoryLogger
            ' Every modal that shows, starting with the exit confirmation, is answered Yes.
            WithModalsClosed(frm, Sub() CallMember(frm, "tbrMain_MenuItemClicked", "mnuPopupSysTrayExit", "", False), Sub(frmSeen) Answer(frmSeen, DialogResult.Yes))
            Assert.True(frm.IsDisposed)
            Dim objStored As FOXCore.CUser = StoredPrefs(objUser)
            Assert.Equal("True", CStr(objStored.FTOPrefVal(genmFTO.QueueDetails)))
            Dim lstEvents As New List(Of Integer)
            Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(objLogger.HistoryLogPath)
            Dim rst As DAO.Recordset = objDB.OpenRecordset("History", DAO.RecordsetTypeEnum.dbOpenTable)
            ' The whole History table is scanned, and only event IDs of this session are kept, so
            ' rows from earlier runs in the same log do not count.
            Do Until rst.EOF
                If CInt(rst.Fields("SessionHistoryID").Value) = objLogger.SessionHistoryID Then lstEvents.Add(CInt(rst.Fields("EventID").Value))
                rst.MoveNext()
            Loop
            rst.Close() : objDB.Close()
            Assert.Contains(4002, lstEvents)
            Assert.Contains(5003, lstEvents)
        End Using
    End Sub

    ''' <summary>Clicks an item of the diagnostics toolbar's menus.</summary>
    Private Shared Sub ClickDiagMenu(ByVal frm As frmManager, ByVal strKey As String)
        ' The key is passed with an empty string and False, as the tray exit test passes its key,
        ' and the pump lets the menu's work finish.
        CallMember(frm, "tbrDiag_MenuItemClicked", strKey, "", False)
        Pump()
    End Sub

    ''' <summary>The diagnostics toolbar's log: Start, then Stop shows the log viewer with the lines traced meanwhile.</summary>
    <Fact>
    Public Sub DiagToolbarLogShowsTheTrace()
        Using frm As frmManager = StartHubBehindLicence()
            ' The same START key is clicked twice. The first click turns the trace on, and the
            ' second, under WithModalsClosed, stops it and shows the log viewer, as the final
            ' IsTraceOn check confirms.
            CallMember(frm, "tbrDiag_ItemClicked", ValleMex.ccToolbar.genmToolbarItemType.mtbrTypeButton, "START", Rectangle.Empty)
            ' Adding a bot gives a traced call named DoCmd_AddBot. Its name is FOXBOT- plus six
            ' upper-case hex characters, so it is unique per run.
            GetMember(frm, "ucBotView_FTMgr1").DoCmd_AddBot("FOXBOT-" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper(), "", "", genmWindowsUser.NONE, 0)
            Dim lstProcedures As New List(Of String)
            WithModalsClosed(frm, Sub() CallMember(frm, "tbrDiag_ItemClicked", ValleMex.ccToolbar.genmToolbarItemType.mtbrTypeButton, "START", Rectangle.Empty),
                             Sub(frmSeen)
                                 ' The viewer's single ListView holds procedure names in its fifth
                                 ' column (SubItems index 4). Single fails unless the viewer has
                                 ' exactly one ListView.
                                 If TypeOf frmSeen Is FOXDiag.frmDiag_LogViewer Then lstProcedures.AddRange(frmSeen.Controls.OfType(Of ListView).Single().Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(4).Text))
                             End Sub)
            Assert.Contains("DoCmd_AddBot", lstProcedures)
            Assert.False(CBool(GetMember(frm, "mobjDiag").IsTraceOn))
        End Using
    End Sub

    ''' <summary>Email settings (the nav bar's email item): the alert settings given in the dialog become the hub's alert account, stored in FTManager.mdb.</summary>
    <Fact>
    Public Sub EmailSettingsStoreTheAlertAccount()
        Using frm As frmManager = StartHubBehindLicence()
            ' A unique recipient tells this save apart from anything stored by earlier runs.
            Dim strTo As String = "ops" & Guid.NewGuid().ToString("N").Substring(0, 6) & "@localhost"
            WithModalsClosed(frm, Sub() CallMember(frm, "HandleMainNavBar_Click", genmMgrView.Email_Settings),
                             Sub(frmSeen)
                                 ' Other forms are skipped, and so is the dialog once it has
                                 ' answered OK, so it is filled and confirmed once.
                                 If Not TypeOf frmSeen Is frmHubEmailAccount OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                 Dim objLayout As Object = GetType(frmHubEmailAccount).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
                                 objLayout.Control("txtEmail").Text = "hub@localhost"
                                 objLayout.Control("cboPurpose").SelectItemByTag(genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND, True)
                                 objLayout.Control("txtSMTPServer").Text = "127.0.0.1"
                                 objLayout.Control("txtSMTPPort").Text = "25"
                                 ' The SSL combo's item is picked by the string tag "No", not by
                                 ' an enum.
                                 objLayout.Control("cboSMTPSSL").SelectItemByTag("No", True)
                                 objLayout.Control("chkAlerts").Checked = True
                                 objLayout.Control("txtAlerts_To").Text = strTo
                                 GetType(frmHubEmailAccount).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                             End Sub)
            ' The hub's in-memory account is checked first. The stored copy is checked below.
            Assert.Equal(strTo, CStr(GetMember(frm, "mobjEmailAccount").AlertsTo))
            ' A fresh CMgrConfig, with an empty CEmailAlert on the hub's ConfigPath, makes
            ' ReadEmailAccount read the account back from the file.
            Dim objStored As New FOXSession.CMgrConfig With {.EmailAccount = New FOXHubAlerts.CEmailAlert, .ConfigPath = GetMember(frm, "mobjMgrConfig").ConfigPath}
            Assert.True(objStored.ReadEmailAccount())
            Assert.True(objStored.EmailAccount.SendAlerts)
            Assert.Equal(strTo, objStored.EmailAccount.AlertsTo)
        End Using
    End Sub

    ''' <summary>Email settings refuse an SMTP server of spaces only, which the save would store empty.</summary>
    <Fact>
    Public Sub EmailSettingsRefuseABlankSMTPServer()
        Using frm As frmManager = StartHubBehindLicence()
            Dim lstMessages As New List(Of String)
            ' blnFilled makes the fields be filled and OK pressed only on the first
            ' frmHubEmailAccount the callback sees.
            Dim blnFilled As Boolean = False
            WithModalsClosed(frm, Sub() CallMember(frm, "HandleMainNavBar_Click", genmMgrView.Email_Settings),
                             Sub(frmSeen)
                                 If blnFilled OrElse Not TypeOf frmSeen Is frmHubEmailAccount Then Exit Sub
                                 blnFilled = True
                                 Dim objLayout As Object = GetType(frmHubEmailAccount).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
                                 objLayout.Control("txtEmail").Text = "hub@localhost"
                                 objLayout.Control("cboPurpose").SelectItemByTag(genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND, True)
                                 ' Three spaces rather than an empty string, so the check has to
                                 ' trim to refuse it.
                                 objLayout.Control("txtSMTPServer").Text = "   "
                                 objLayout.Control("txtSMTPPort").Text = "25"
                                 objLayout.Control("cboSMTPSSL").SelectItemByTag("No", True)
                                 ' MessagesShownBy gathers the texts of the messages raised while
                                 ' OK runs, and one of them must ask for the server.
                                 lstMessages.AddRange(MessagesShownBy(Sub() GetType(frmHubEmailAccount).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)))
                             End Sub)
            Assert.Contains("Please enter the SMTP server.", lstMessages)
        End Using
    End Sub

    ''' <summary>Diag View 1: its log shows the hub's trace lines live.</summary>
    <Fact>
    Public Sub DiagView1ShowsTheLiveTrace()
        Using frm As frmManager = StartHubBehindLicence()
            ClickDiagMenu(frm, "mnuToolsDiagView1")
            ' The menu opens a non-modal window, found among the open forms. Single requires
            ' exactly one such window.
            Dim frmDiag As frmFoxBot_Diag = Application.OpenForms.OfType(Of frmFoxBot_Diag).Single()
            ' btnLog_Click turns on the live log before the bot is added, so the traced call
            ' reaches it.
            GetType(frmFoxBot_Diag).GetMethod("btnLog_Click", menmFLAGS).Invoke(frmDiag, {Nothing, EventArgs.Empty})
            GetMember(frm, "ucBotView_FTMgr1").DoCmd_AddBot("FOXBOT-" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper(), "", "", genmWindowsUser.NONE, 0)
            Dim txtLive As Control = GetType(frmFoxBot_Diag).GetProperty("txtRunningBotDetails", menmFLAGS).GetValue(frmDiag)
            ' The live text is polled for up to five seconds while messages are pumped. A timeout
            ' ends the loop, and the assertion after it then fails.
            Dim dtmUntil As Date = Now.AddSeconds(5)
            Do Until txtLive.Text.Contains("(DoCmd_AddBot)") OrElse Now > dtmUntil
                Application.DoEvents()
            Loop
            Assert.Contains("(DoCmd_AddBot)", txtLive.Text)
        End Using
    End Sub

    ''' <summary>Diag View 2 lists the hub's queue items (the Running view keeps the same window).</summary>
    <Fact>
    Public Sub DiagView2ListsTheQueueItems()
        Using frm As frmManager = StartHubBehindLicence()
            ' RunNewJob gives a queue item whose Nickname is looked for in the second column
            ' (SubItems index 1) of the viewer's single ListView.
            Dim objQueueItem As Object = RunNewJob(frm, "Diag " & Guid.NewGuid().ToString("N").Substring(0, 6))
            ClickDiagMenu(frm, "mnuToolsDiagView2")
            Dim frmViewer As FOXControls.frmDiag_FoxBotViewer = Application.OpenForms.OfType(Of FOXControls.frmDiag_FoxBotViewer).Single()
            ' Assert.Same checks that the Running view holds the very window the menu opened.
            Assert.Same(frmViewer, GetMember(frm, "ucRunningView_FTMgr1").DiagForm)
            Assert.Contains(CStr(objQueueItem.Nickname), frmViewer.Controls.OfType(Of ListView).Single().Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
        End Using
    End Sub

    ''' <summary>Clear Experience Level in the diagnostics tools stores the user's level as Inactive in FTConfiguration.mdb.</summary>
    <Fact>
    Public Sub DiagToolsClearTheExperienceLevel()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objUser As FOXCore.CUser = SignInNewUser(frm, "pw")
            ClickDiagMenu(frm, "mnuToolsClearExperienceLevel")
            Dim objStored As FOXCore.CUser = StoredPrefs(objUser)
            ' The level is read back from the database and compared as an Integer.
            Assert.Equal(CInt(genmExperienceLevel.Inactive), CInt(objStored.FTOPrefVal(genmFTO.ExperienceLevel)))
        End Using
    End Sub

    ''' <summary>Five clicks on About's version switch the diagnostic tools on: the diagnostics toolbar shows.</summary>
    <Fact>
    Public Sub AboutVersionClicksShowTheDiagnosticsToolbar()
        Using frm As frmManager = StartHubBehindLicence()
            WithModalsClosed(frm, Sub() CallMember(frm, "tbrMain_MenuItemClicked", "mnuHelpAbout", "", False),
                             Sub(frmSeen)
                                 ' lblVersion_Click is invoked five times while About is shown.
                                 ' The DiagToolsMode and toolbar checks below show the effect.
                                 For i As Integer = 1 To 5
                                     GetType(frmAbout).GetMethod("lblVersion_Click", menmFLAGS).Invoke(frmSeen, {Nothing, EventArgs.Empty})
                                 Next
                             End Sub)
            Assert.Equal(genmDiagToolsMode.DevMode, CType(GetMember(frm, "mobjDiag").DiagToolsMode, genmDiagToolsMode))
            Assert.True(CType(GetMember(frm, "tbrDiag"), Control).Visible)
        End Using
    End Sub

End Class
