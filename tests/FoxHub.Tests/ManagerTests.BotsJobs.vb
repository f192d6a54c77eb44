Imports System.Windows.Forms
Imports FoxHub
Imports FOXEnum

Partial Public Class ManagerTests

    ''' <summary>Adds a bot in the Bots view, shows the view and selects the bot's row; returns the bot.</summary>
    Private Shared Function SelectNewBot(ByVal frm As frmManager, Optional ByVal strUser As String = "", Optional ByVal venmUser As genmWindowsUser = genmWindowsUser.NONE, Optional ByVal intPort As Integer = 0) As Object
        Dim strBot As String = "FOXBOT-" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper()
        Dim objBotView As Object = GetMember(frm, "ucBotView_FTMgr1")
        objBotView.DoCmd_AddBot(strBot, "", strUser, venmUser, intPort)
        CallMember(frm, "HandleMainNavBar_Click", genmMgrView.BotScreen)
        Pump()
        Dim objGrid As Object = objBotView.GetType().GetProperty("UcGrid1", menmFLAGS).GetValue(objBotView)
        objGrid.SetSelectedRow(Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) CStr(objGrid.GetRowTag(i).BotComputerName) = strBot), False, True)
        Return CType(GetMember(frm, "mobjSession").Bots.Values, IEnumerable).Cast(Of Object).Single(Function(b) CStr(b.BotComputerName) = strBot)
    End Function

    ''' <summary>Removes the hub's bots that fnOld picks from its session and from FTManager.mdb.</summary>
    Private Shared Sub RemoveBots(ByVal frm As frmManager, ByVal fnOld As Func(Of Object, Boolean))
        Dim objBots As Object = GetMember(frm, "mobjSession").Bots
        For Each objOld As Object In CType(objBots.Values, IEnumerable).Cast(Of Object).Where(fnOld).ToList()
            GetMember(frm, "mobjMgrConfig").RemoveBot(objOld)
            objBots.RemoveByKey(CInt(objOld.BotID))
        Next
    End Sub

    ''' <summary>A popup menu item of the hub's current view, as the toolbar raises it.</summary>
    Private Shared Sub ClickPopup(ByVal frm As frmManager, ByVal strKey As String)
        CallMember(frm, "tbrMain_MenuItemClicked", strKey, "", False)
        Pump()
    End Sub

    ''' <summary>Answers Yes to the message boxes a call asks.</summary>
    Private Shared Sub AnswerYes(ByVal frmSeen As Form)
        If frmSeen.DialogResult = DialogResult.None Then frmSeen.DialogResult = DialogResult.Yes
    End Sub

    ''' <summary>The text of a message box (Mono's MessageBox form keeps it in msgbox_text).</summary>
    Private Shared Function MessageText(ByVal frmSeen As Form) As String
        Return CStr(frmSeen.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(frmSeen))
    End Function

    ''' <summary>
    ''' Runs the call while a timer of its own closes the message boxes that it shows and keeps their
    ''' texts; unlike WithModalsClosed's timer, it also ticks while that timer's tick runs the call.
    ''' </summary>
    Private Shared Function MessagesShownBy(ByVal objCall As Action) As List(Of String)
        Dim lstMessages As New List(Of String)
        Using tmrClose As New Timer With {.Interval = 200}
            AddHandler tmrClose.Tick, Sub()
                                          For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                              If MessageText(frmOpen) Is Nothing Then Continue For
                                              lstMessages.Add(MessageText(frmOpen))
                                              frmOpen.Close()
                                          Next
                                      End Sub
            tmrClose.Start()
            objCall()
        End Using
        Return lstMessages
    End Function

    Private Shared Function StoredBots(ByVal frm As frmManager) As IEnumerable(Of DraroRa.CBot)
        Dim objStore As New FOXSession.CMgrConfig With {.Bots = New DraroRa.CBots}
        objStore.ConfigPath = GetMember(frm, "mobjMgrConfig").ConfigPath
        Assert.True(objStore.ReadBotsFromConfig())
        Return objStore.Bots.Values
    End Function

    ''' <summary>Edit in the Bots view's popup: the notes given in frmBot are kept in FTManager.mdb.</summary>
    <Fact>
    Public Sub BotsViewEditIsStored()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objBot As Object = SelectNewBot(frm)
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupBotsEdit"),
                             Sub(frmSeen)
                                 If Not TypeOf frmSeen Is frmBot OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                 GetType(frmBot).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen).NotesText = "edited notes"
                                 GetType(frmBot).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                             End Sub)
            Assert.Equal("edited notes", StoredBots(frm).Single(Function(b) b.BotID = CInt(objBot.BotID)).Notes)
        End Using
    End Sub

    ''' <summary>Edit in the Bots view's popup on a bot with its own user: the port given in frmBot is the one the view's ports keep.</summary>
    <Fact>
    Public Sub BotsViewEditKeepsTheBotsNewPort()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objBot As Object = SelectNewBot(frm, "botuser", genmWindowsUser.SPECIFY_USER, 5001)
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupBotsEdit"),
                             Sub(frmSeen)
                                 If Not TypeOf frmSeen Is frmBot OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                 GetType(frmBot).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen).Control("cboPort").Text = "5002"
                                 GetType(frmBot).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                             End Sub)
            Assert.Equal(5002, CInt(GetMember(frm, "ucBotView_FTMgr1").Ports(CStr(objBot.BotComputerName))(CInt(objBot.BotID))))
        End Using
    End Sub

    ''' <summary>Add in the Bots view refuses, with a warning, a bot of the computer and Exact user that a stored bot already has.</summary>
    <Fact>
    Public Sub BotsViewAddRefusesTheSameExactBotTwice()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strBot As String = "FOXBOT-" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper()
            Dim objBotView As Object = GetMember(frm, "ucBotView_FTMgr1")
            objBotView.DoCmd_AddBot(strBot, "", "alice", genmWindowsUser.menmWindowsUser_Exact, 12700)
            Dim lstMessages As New List(Of String)
            Dim blnFilled As Boolean = False
            WithModalsClosed(frm, Sub() objBotView.DoCmd_AddBotPrompt(),
                             Sub(frmSeen)
                                 If blnFilled OrElse Not TypeOf frmSeen Is frmBot Then Exit Sub
                                 blnFilled = True
                                 Dim objLayout As Object = GetType(frmBot).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
                                 objLayout.Control("txtBot").Text = strBot
                                 objLayout.Control("cboWindowsUser").SelectItemByTag(genmWindowsUser.menmWindowsUser_Exact, True)
                                 objLayout.Control("txtUerName").Text = "alice"
                                 lstMessages.AddRange(MessagesShownBy(Sub() GetType(frmBot).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)))
                             End Sub)
            Assert.Contains("Bot """ & strBot & """ is already added to start under an 'Exact' session for the user name alice.", lstMessages)
            Assert.Equal(1, StoredBots(frm).Count(Function(b) b.BotComputerName = strBot))
        End Using
    End Sub

    ''' <summary>Delete in the Bots view's popup, confirmed: the bot leaves the session and FTManager.mdb.</summary>
    <Fact>
    Public Sub BotsViewDeleteRemovesTheBot()
        Using frm As frmManager = StartHubBehindLicence()
            Dim intBotID As Integer = SelectNewBot(frm).BotID
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupBotsDelete"), AddressOf AnswerYes)
            Assert.False(CBool(GetMember(frm, "mobjSession").Bots.ContainsKey(intBotID)))
            Assert.DoesNotContain(intBotID, StoredBots(frm).Select(Function(b) b.BotID))
        End Using
    End Sub

    ''' <summary>
    ''' The Bots view's user check asks this machine's service about the user of each Exact bot: one whose
    ''' user the machine lacks shows Offline; one with root, and an Active bot (no user, as its dialog adds
    ''' it), show the state the service gives them.
    ''' </summary>
    <Fact>
    Public Sub BotsViewShowsOfflineTheExactBotWhoseUserTheMachineLacks()
        Using frm As frmManager = StartHubBehindLicence(), objService As New DraroRa.CServiceListener
            objService.Initialize()
            Dim strMadeUp As String = "nosuch" & Guid.NewGuid().ToString("N").Substring(0, 6)
            RemoveBots(frm, Function(b) CStr(b.BotComputerName) = "127.0.0.1")
            Dim objBotView As Object = GetMember(frm, "ucBotView_FTMgr1")
            objBotView.DoCmd_AddBot("127.0.0.1", "", "", genmWindowsUser.menmWindowsUser_Active, 0)
            For Each strUser As String In {"root", strMadeUp}
                objBotView.DoCmd_AddBot("127.0.0.1", "", strUser, genmWindowsUser.menmWindowsUser_Exact, 0)
            Next
            CallMember(frm, "HandleMainNavBar_Click", genmMgrView.BotScreen)
            Dim objGrid As Object = objBotView.GetType().GetProperty("UcGrid1", menmFLAGS).GetValue(objBotView)
            Dim fnStatus As Func(Of String, genmWindowsUser, String) =
                Function(strUser, venmUser) Enumerable.Range(1, CInt(objGrid.RowCount)).Where(Function(i) objGrid.GetRowTag(i).BotComputerName = "127.0.0.1" AndAlso objGrid.GetRowTag(i).WindowsUsername = strUser AndAlso objGrid.GetRowTag(i).WindowsUser = venmUser).Select(Function(i) CStr(objGrid.Cell(i, objGrid.ColumnNoByColumnKey("COLUMN_STATUS")).Text)).Single()
            Assert.True(WaitUntil(Function() fnStatus(strMadeUp, genmWindowsUser.menmWindowsUser_Exact) = "Offline", 10))
            Assert.Equal("Online", fnStatus("root", genmWindowsUser.menmWindowsUser_Exact))
            Assert.Equal("Online", fnStatus("", genmWindowsUser.menmWindowsUser_Active))
        End Using
    End Sub

    ''' <summary>
    ''' Find in the Bots view's popup: frmScan's scan finds this machine's service (started here as the
    ''' service does), its completion fills the list, and the found bot checked and taken with OK is stored.
    ''' </summary>
    <Fact>
    Public Sub BotsViewScanFindsAndAddsThisMachine()
        Using frm As frmManager = StartHubBehindLicence(), objService As New DraroRa.CServiceListener
            objService.Initialize()
            ' Only a stored bot of this machine added as the scan adds it would make the add a duplicate.
            RemoveBots(frm, Function(b) String.Equals(CStr(b.BotComputerName), Environment.MachineName, StringComparison.OrdinalIgnoreCase) AndAlso b.WindowsUser = genmWindowsUser.CORP_Service)
            CallMember(frm, "HandleMainNavBar_Click", genmMgrView.BotScreen)
            Pump()
            Dim strCompleted As String = Nothing
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupBotsFind"),
                             Sub(frmSeen)
                                 If Not TypeOf frmSeen Is frmScan OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                 Dim dtmUntil As Date = Now.AddSeconds(15)
                                 Do Until frmSeen.Text <> "Scanning..." AndAlso frmSeen.Text <> "Scan" OrElse Now > dtmUntil
                                     Application.DoEvents()
                                 Loop
                                 strCompleted = frmSeen.Text
                                 Dim objGrid As Object = GetType(frmScan).GetProperty("grdBots", menmFLAGS).GetValue(frmSeen)
                                 objGrid.RowChecked(Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) CStr(objGrid.GetCellText(i, 1)) = Environment.MachineName) - 1) = True
                                 GetType(frmScan).GetMethod("HandleButtonBarOK_Clicked", menmFLAGS).Invoke(frmSeen, Nothing)
                             End Sub)
            Dim objAdded As DraroRa.CBot = StoredBots(frm).SingleOrDefault(Function(b) b.BotComputerName = Environment.MachineName AndAlso b.WindowsUser = genmWindowsUser.CORP_Service)
            If objAdded IsNot Nothing Then GetMember(frm, "mobjMgrConfig").RemoveBot(objAdded)
            Assert.Equal("Scan completed", strCompleted)
            Assert.NotNull(objAdded)
        End Using
    End Sub

    ''' <summary>Shows the Jobs view and selects the job's row.</summary>
    Private Shared Sub SelectJob(ByVal frm As frmManager, ByVal strJob As String)
        CallMember(frm, "HandleMainNavBar_Click", genmMgrView.JobScreen)
        Pump()
        Dim objJobView As Object = GetMember(frm, "ucJobView_FTMgr1")
        Dim objGrid As Object = objJobView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objJobView)
        objGrid.SetSelectedRow(Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) CStr(objGrid.GetRowTag(i).JobName) = strJob), False, True)
    End Sub

    ''' <summary>Edit in the Jobs view's popup: a solo job's notes given in frmSoloJob are kept in FTManager.mdb.</summary>
    <Fact>
    Public Sub JobsViewEditIsStored()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "Edit " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim objProject As FOXProject.CProject = NewProject(strJob)
            GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, objProject.FullPath, "", Nothing, objProject, New List(Of Integer), genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
            SelectJob(frm, strJob)
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupJobsEdit"),
                             Sub(frmSeen)
                                 If Not TypeOf frmSeen Is frmSoloJob OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                 GetType(frmSoloJob).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen).NotesText = "edited notes"
                                 GetType(frmSoloJob).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                             End Sub)
            Dim objStored As New DraroRa.CJobs
            Assert.True(GetMember(frm, "mobjMgrConfig").ReadJobs(objStored))
            Assert.Equal("edited notes", objStored.Values.Single(Function(j) j.JobName = strJob).Notes)
        End Using
    End Sub

    ''' <summary>Delete in the Jobs view's popup, confirmed: the job and the schedule that runs it leave the session and FTManager.mdb.</summary>
    <Fact>
    Public Sub JobsViewDeleteRemovesItsSchedules()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = CStr(ScheduleNewJob(frm).JobName)
            SelectJob(frm, strJob)
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupJobsDelete"), AddressOf AnswerYes)
            Dim objJobs As New DraroRa.CJobs
            Assert.True(GetMember(frm, "mobjMgrConfig").ReadJobs(objJobs))
            Assert.DoesNotContain(strJob, objJobs.Values.Select(Function(j) j.JobName))
            Dim objSchedules As New DraroRa.CScheduleItems
            Assert.True(GetMember(frm, "mobjMgrConfig").ReadScheduleItems(objSchedules))
            Assert.DoesNotContain(strJob, objSchedules.Values.Select(Function(s) s.ScheduleItemName))
            Assert.DoesNotContain(strJob, CType(GetMember(frm, "mobjSession").ScheduleItems, DraroRa.CScheduleItems).Values.Select(Function(s) s.ScheduleItemName))
        End Using
    End Sub

    ''' <summary>Delete in the Jobs view's popup, answered No: the job stays in the session with its botflow.</summary>
    <Fact>
    Public Sub JobsViewDeleteAnsweredNoKeepsTheJob()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "Keep " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim objProject As FOXProject.CProject = NewProject(strJob)
            GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, objProject.FullPath, "", Nothing, objProject, New List(Of Integer), genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
            SelectJob(frm, strJob)
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupJobsDelete"), Sub(frmSeen) If frmSeen.DialogResult = DialogResult.None Then frmSeen.DialogResult = DialogResult.No)
            Dim objJob As Object = CType(GetMember(frm, "mobjSession").Jobs.Values, IEnumerable).Cast(Of Object).Single(Function(j) CStr(j.JobName) = strJob)
            Assert.Same(objProject, objJob.Project)
        End Using
    End Sub

    ''' <summary>Run in the Jobs view's popup on a job whose botflow file is gone: the hub warns with the job's name and queues nothing.</summary>
    <Fact>
    Public Sub RunningAJobWithoutItsProjectWarns()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "Missing " & Guid.NewGuid().ToString("N").Substring(0, 6)
            GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, IO.Path.Combine(IO.Path.GetTempPath(), strJob & ".rpa"), "", Nothing, Nothing, New List(Of Integer), genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
            SelectJob(frm, strJob)
            Dim strWarning As String = Nothing
            WithModalsClosed(frm, Sub()
                                      ClickPopup(frm, "mnuPopupJobsRun")
                                      Dim dtmUntil As Date = Now.AddSeconds(10)
                                      Do Until strWarning IsNot Nothing OrElse Now > dtmUntil
                                          Application.DoEvents()
                                      Loop
                                  End Sub,
                             Sub(frmSeen)
                                 strWarning = MessageText(frmSeen)
                             End Sub)
            Assert.Contains(strJob, strWarning)
            Assert.DoesNotContain(strJob, CType(GetMember(frm, "mobjQueueItems").Values, IEnumerable).Cast(Of Object).Select(Function(q) CStr(q.Nickname)))
        End Using
    End Sub

    ''' <summary>A job the hub read from FTManager.mdb (no botflow open) runs from the Jobs view: it is queued with the botflow opened from its file.</summary>
    <Fact>
    Public Sub StoredJobRunsFromTheJobsView()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "Stored " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim objProject As FOXProject.CProject = NewProject(strJob)
            GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, objProject.FullPath, "", Nothing, objProject, New List(Of Integer), genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
            CallMember(frm, "LoadJobsAsynch")
            SelectJob(frm, strJob)
            Dim objQueue As Object = GetMember(frm, "mobjQueueItems")
            WithModalsClosed(frm, Sub()
                                      ClickPopup(frm, "mnuPopupJobsRun")
                                      Dim dtmUntil As Date = Now.AddSeconds(10)
                                      Do Until CType(objQueue.Values, IEnumerable).Cast(Of Object).Any(Function(q) CStr(q.Nickname) = strJob) OrElse Now > dtmUntil
                                          Application.DoEvents()
                                      Loop
                                  End Sub, Sub(frmSeen) Assert.Null(MessageText(frmSeen)))
            Dim objQueued As Object = CType(objQueue.Values, IEnumerable).Cast(Of Object).Single(Function(q) CStr(q.Nickname) = strJob)
            Assert.Equal(objProject.FullPath, CStr(objQueued.Project.FullPath))
        End Using
    End Sub

    Private Shared Function StoredHistory(ByVal frm As frmManager) As List(Of String)
        Dim objStored As New CDataProjectHistory With {.ConfigPath = CType(GetMember(frm, "mobjDataProjectHistory"), CDataProjectHistory).ConfigPath}
        objStored.ReadHistory()
        Return objStored.HistoryList.Select(Function(e) e.Name).ToList()
    End Function

    ''' <summary>
    ''' History view: Delete in its popup removes the selected run from FTManager.mdb and keeps the
    ''' others; its Clear button, confirmed twice, removes them all.
    ''' </summary>
    <Fact>
    Public Sub HistoryViewDeletesAndClears()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objBefore As New CDataProjectHistory With {.ConfigPath = CType(GetMember(frm, "mobjDataProjectHistory"), CDataProjectHistory).ConfigPath}
            objBefore.ReadHistory()
            Dim strKept As String = "Kept " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim strDeleted As String = "Deleted " & Guid.NewGuid().ToString("N").Substring(0, 6)
            For Each strJob As String In {strKept, strDeleted}
                CallMember(frm, "CreateCancelledHistoryEntry", New DraroRa.CJob(strJob, 1, Nothing, Nothing, New List(Of Integer)), genmMgrSourceType.Manually, Nothing)
            Next
            ' The view the nav bar would show and enable (the licence leaves it blocked).
            SetMember(frm, "mvenmCurrentMgrView", genmMgrView.HistoryView)
            Dim objView As Object = GetMember(frm, "ucHistoryView_FTMgr1")
            objView.Enabled = True
            objView.UpdateHistoryView()
            Dim objGrid As Object = objView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objView)
            objGrid.SetSelectedRow(Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) CStr(objGrid.GetRowTag(i).Name) = strDeleted), False, True)
            WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupHistoryDelete"), AddressOf AnswerYes)
            Assert.DoesNotContain(strDeleted, StoredHistory(frm))
            Assert.Contains(strKept, StoredHistory(frm))
            WithModalsClosed(frm, Sub() objView.GetType().GetMethod("HandleClearButton_Clicked", menmFLAGS).Invoke(objView, Nothing), AddressOf AnswerYes)
            Assert.Empty(StoredHistory(frm))
            ' The runs stored before the test are stored again.
            For Each objEntry As CDataProjectHistory.CDataProjectHistoricalEntry In objBefore.HistoryList.ToList() : objBefore.AddHistoryEntry(objEntry) : Next
            Assert.Equal(0, CInt(objGrid.RowCount))
        End Using
    End Sub

    ''' <summary>The History view blacked out and then restored, as the hub does around a modal step: its grid follows.</summary>
    <Fact>
    Public Sub HistoryViewGridLeavesTheBlackout()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objView As Object = GetMember(frm, "ucHistoryView_FTMgr1")
            Dim objGrid As Object = objView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objView)
            Using bmp As New Drawing.Bitmap(300, 200), g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                For Each blnBlackedOut As Boolean In {True, False}
                    objView.Blackedout = blnBlackedOut
                    objView.GetType().GetMethod("OnPaint", menmFLAGS).Invoke(objView, {New PaintEventArgs(g, New Drawing.Rectangle(0, 0, 300, 200))})
                    Assert.Equal(blnBlackedOut, CBool(objGrid.BlackedOut))
                Next
            End Using
        End Using
    End Sub

    ''' <summary>Save in a details window (here a bot's) writes its property/value list to the file chosen in the save dialog.</summary>
    <Fact>
    Public Sub DetailsWindowSavesItsList()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strBot As String = CStr(SelectNewBot(frm).BotComputerName)
            GetMember(frm, "ucBotView_FTMgr1").DoCmd_ShowBotDetails()
            Pump()
            Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "details" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".txt")
            Using frmDetails As frmDiag_Details_FTMgr = Application.OpenForms.OfType(Of frmDiag_Details_FTMgr).Single(), tmrSave As New Timer With {.Interval = 200}
                ' Mono's save dialog: the file name typed in its empty combo, then its Save button.
                AddHandler tmrSave.Tick, Sub()
                                             For Each frmSave As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Text = "Save Details").ToList()
                                                 Dim stkControls As New Stack(Of Control)(frmSave.Controls.Cast(Of Control))
                                                 Do While stkControls.Count > 0
                                                     Dim ctl As Control = stkControls.Pop()
                                                     If TypeOf ctl Is ComboBox AndAlso ctl.Text = "" Then ctl.Text = strFile
                                                     For Each ctlChild As Control In ctl.Controls : stkControls.Push(ctlChild) : Next
                                                 Loop
                                                 frmSave.Controls.OfType(Of Button).Single(Function(b) b.Text = "Save").PerformClick()
                                             Next
                                         End Sub
                tmrSave.Start()
                GetType(frmDiag_Details_FTMgr).GetMethod("tbrMain_MenuItemClicked", menmFLAGS).Invoke(frmDetails, {"mnuDetailsSave", "", False})
            End Using
            Assert.Matches("\[Computer Name *\]\[" & strBot & " *\]", IO.File.ReadAllText(strFile))
        End Using
    End Sub

    ''' <summary>
    ''' Pause and then Resume in the Bots view's popup, confirmed, on a bot that a queue item holds:
    ''' the bot is still held by that item when Resume looks for the item's bot thread to wake.
    ''' </summary>
    <Fact>
    Public Sub BotsViewPauseAndResumeKeepTheBotsQueueItem()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As Object = RunNewJob(frm, "Held " & Guid.NewGuid().ToString("N").Substring(0, 6))
            Dim objBot As Object = SelectNewBot(frm)
            ' As the item's bot thread does when it takes the bot and runs it.
            objBot.OwnerQueueItem = objItem
            objBot.BotRunState = genmBotRunState.Running
            For Each strKey As String In {"mnuPopupBotsPause", "mnuPopupBotsResume"}
                WithModalsClosed(frm, Sub() ClickPopup(frm, strKey), AddressOf AnswerYes)
                Assert.Same(objItem, objBot.OwnerQueueItem)
            Next
        End Using
    End Sub

    ''' <summary>The Credentials view asked to highlight a credential by its ID (its place in the session's credentials) selects that credential's row.</summary>
    <Fact>
    Public Sub CredentialsViewHighlightsTheCredentialByID()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objCredentials As Object = GetMember(frm, "mobjSession").Credentials
            For i As Integer = 1 To 2
                objCredentials.AddCredentialByObject(objCredentials.CreateNewCredentialObject("Highlight " & Guid.NewGuid().ToString("N")))
            Next
            CallMember(frm, "HandleMainNavBar_Click", genmMgrView.CredentialScreen)
            Pump()
            Dim objView As Object = GetMember(frm, "ucCredentialView_FTMgr1")
            objView.RefreshView(False, False, 0, True, CInt(objCredentials.Count))
            Dim objGrid As Object = objView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objView)
            Assert.Equal(1, CInt(objGrid.SelectedRows.Count))
            Assert.Same(objCredentials.Item(CInt(objCredentials.Count)), objGrid.GetRowTag(objGrid.SelectedRows(0)))
        End Using
    End Sub

    ''' <summary>Run in a Jobs items view whose diagnostics have the new queue item threads turned off: the selected job is queued.</summary>
    <Fact>
    Public Sub ItemsViewRunQueuesTheJobWithoutNewQueueItemThreads()
        Using frm As frmManager = StartHubBehindLicence(), objView As New ucItemsView_FTMgr
            Dim strJob As String = "Items " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim objProject As FOXProject.CProject = NewProject(strJob)
            GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, objProject.FullPath, "", Nothing, objProject, New List(Of Integer), genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
            Dim objDiag As FOXDiag.CDiag = CType(GetMember(frm, "mobjDiag"), FOXDiag.CDiag)
            frm.Controls.Add(objView)
            objView.Session = GetMember(frm, "mobjSession")
            objView.MgrConfig = GetMember(frm, "mobjMgrConfig")
            objView.QueueItems = GetMember(frm, "mobjQueueItems")
            objView.Bots = GetMember(frm, "mobjSession").Bots
            objView.Diag = objDiag
            objView.SwitchView(genmViewCenterViewFTMgr.GRID_JOBS, True)
            Dim objGrid As Object = objView.Grid
            objGrid.SetSelectedRow(Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) CStr(objGrid.GetRowTag(i).JobName) = strJob), False, True)
            objDiag.UseNewQueueItemThreads = False
            Try
                objView.DoCmd_RunJob()
            Finally
                objDiag.UseNewQueueItemThreads = True
            End Try
            Pump()
            Assert.Contains(strJob, CType(GetMember(frm, "mobjQueueItems").Values, IEnumerable).Cast(Of Object).Select(Function(q) CStr(q.Nickname)))
        End Using
    End Sub

End Class
