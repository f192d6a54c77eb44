Imports System.Reflection
Imports System.Windows.Forms
Imports FOXControls
Imports FOXEnum
Imports DAO = Microsoft.Office.Interop.Access.Dao

''' <summary>
''' The hub with real bots: Foxtrot's main window behind its licence check, as its start leaves it
''' when the service starts it for this machine's hub (/HUB, /PORT), its session answering through
''' its bot listener; the service's listener in this process.
''' </summary>
Partial Public Class ManagerTests

    Private Shared Function BotMember(ByVal frm As Foxtrot.frmMain, ByVal strName As String, Optional ByVal objValue As Object = Nothing) As Object
        Dim objProperty As PropertyInfo = GetType(Foxtrot.frmMain).GetProperty(strName, menmFLAGS)
        Dim objField As FieldInfo = GetType(Foxtrot.frmMain).GetField(strName, menmFLAGS)
        If objValue Is Nothing Then Return If(objProperty IsNot Nothing, objProperty.GetValue(frm), objField.GetValue(frm))
        If objProperty IsNot Nothing Then objProperty.SetValue(frm, objValue) Else objField.SetValue(frm, objValue)
        Return Nothing
    End Function

    ''' <summary>The start's steps after the licence check for a bot of this machine's hub on intPort: its session, then the main window, which starts the bot listener.</summary>
    Private Shared Function StartRealBot(ByVal intPort As Integer) As Foxtrot.frmMain
        Dim frm As New Foxtrot.frmMain
        BotMember(frm, "mobjDiag", New FOXDiag.CDiag(False))
        BotMember(frm, "mobjTheme", New FOXThemes.CTheme)
        BotMember(frm, "mobjBuildDef", New FOXCore.CBuildDef)
        BotMember(frm, "mobjBotRunState", New DraroRa.CBotRunState With {.BotRunState = genmBotRunState.Starting, .BotRunState_Detail = genmBotRunState_Detail.None})
        BotMember(frm, "mblnBotMode", True)
        BotMember(frm, "mintBotPort", intPort)
        BotMember(frm, "mstrHubMachineName", Environment.MachineName)
        Dim hwnd As IntPtr = frm.Handle
        For Each strStep As String In {"CreateSession", "mobjSessionStarter_SessionInit"}
            GetType(Foxtrot.frmMain).GetMethod(strStep, menmFLAGS).Invoke(frm, Nothing)
        Next
        BotMember(frm, "mobjSession").CurrentUser = New FOXCore.CUser With {.UserName = "bot"}
        GetType(Foxtrot.frmMain).GetMethod("AfterLogin", menmFLAGS).Invoke(frm, Nothing)
        Return frm
    End Function

    Private Shared Function BotListener(ByVal frm As Foxtrot.frmMain) As DraroRa.CBotListener
        Return BotMember(frm, "mobjBotListener")
    End Function

    ''' <summary>Counts the records the bot is sent.</summary>
    Private Shared Function CountRecords(ByVal frm As Foxtrot.frmMain) As Func(Of Integer)
        Dim intRecords As Integer = 0
        AddHandler BotListener(frm).BotReceivedMsgEvent, Sub(s, e) If e.Type = genmBotTransactionEventType.ProcessRecord Then Threading.Interlocked.Increment(intRecords)
        Return Function() intRecords
    End Function

    ''' <summary>
    ''' Runs a test on the hub behind its licence with its queue thread started (as the session's
    ''' start does once the licence passes), the service's listener, and a real bot for each port,
    ''' each added in the Bots view; the bots' IDs are handed on.
    ''' </summary>
    Private Sub WithRealBots(ByVal objTest As Action(Of frmManager, Foxtrot.frmMain(), List(Of Integer)), ParamArray aryPorts As Integer())
        Dim aryBots As Foxtrot.frmMain() = aryPorts.Select(Function(p) StartRealBot(p)).ToArray()
        Using frm As frmManager = StartHubBehindLicence(), objService As New DraroRa.CServiceListener
            Dim objSession As Object = GetMember(frm, "mobjSession")
            Try
                objService.Initialize()
                objSession.QueueItemsThread.StartThread(objSession.Diag, objSession.QueueItems, objSession.Bots, objSession.ServiceClient)
                ' This machine answers to its name and to localhost: one bot under each, on its own port.
                Dim aryNames As String() = {Environment.MachineName, "localhost"}
                RemoveBots(frm, Function(b) aryNames.Contains(CStr(b.BotComputerName), StringComparer.OrdinalIgnoreCase))
                Dim lstBotIDs As New List(Of Integer)
                For i As Integer = 0 To aryPorts.Length - 1
                    GetMember(frm, "ucBotView_FTMgr1").DoCmd_AddBot(aryNames(i), "", "", genmWindowsUser.NONE, aryPorts(i))
                    lstBotIDs.Add(CType(objSession.Bots.Values, IEnumerable).Cast(Of Object).Single(Function(b) CStr(b.BotComputerName) = aryNames(i)).BotID)
                Next
                objTest(frm, aryBots, lstBotIDs)
            Finally
                objSession.QueueItemsThread.StopThread()
                For Each frmBot As Foxtrot.frmMain In aryBots
                    BotListener(frmBot).Dispose()
                    frmBot.Dispose()
                Next
            End Try
        End Using
    End Sub
End Class

Partial Public Class ManagerTests

    ''' <summary>Runs this thread's messages (the bots and the hub answer on it) until fnDone; False when the time is up first.</summary>
    Private Shared Function WaitUntil(ByVal fnDone As Func(Of Boolean), Optional ByVal intSeconds As Integer = 30) As Boolean
        Dim dtmUntil As Date = Now.AddSeconds(intSeconds)
        Do Until fnDone()
            If Now > dtmUntil Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>The job's last entry in the history stored in FTManager.mdb.</summary>
    Private Shared Function StoredHistory(ByVal frm As frmManager, ByVal strJob As String) As CDataProjectHistory.CDataProjectHistoricalEntry
        Dim objStored As New CDataProjectHistory With {.ConfigPath = CType(GetMember(frm, "mobjDataProjectHistory"), CDataProjectHistory).ConfigPath}
        objStored.ReadHistory()
        Return objStored.HistoryList.LastOrDefault(Function(e) e.Name = strJob)
    End Function

    ''' <summary>Runs the job selected in the Jobs view, answering the questions it asks with venmAnswer, until a new queue item of it completes; returns that item.</summary>
    Private Shared Function RunUntilCompleted(ByVal frm As frmManager, ByVal strJob As String, Optional ByVal venmAnswer As DialogResult = DialogResult.Yes) As DraroRa.CQueueItem
        Dim objQueue As DraroRa.CQueueItems = GetMember(frm, "mobjQueueItems")
        Dim lstBefore As List(Of DraroRa.CQueueItem) = objQueue.Values.ToList()
        Dim objItem As DraroRa.CQueueItem = Nothing
        SelectJob(frm, strJob)
        WithModalsClosed(frm, Sub()
                                  GetMember(frm, "ucJobView_FTMgr1").DoCmd_RunJob()
                                  WaitUntil(Function()
                                                objItem = objQueue.Values.FirstOrDefault(Function(q) q.Nickname = strJob AndAlso Not lstBefore.Contains(q))
                                                Return objItem IsNot Nothing AndAlso objItem.QueueItemRunState = genmMgrQueueItemRunState.Completed
                                            End Function)
                              End Sub, Sub(frmSeen) frmSeen.DialogResult = venmAnswer)
        Assert.NotNull(objItem)
        Assert.Equal(genmMgrQueueItemRunState.Completed, objItem.QueueItemRunState)
        Return objItem
    End Function

    ''' <summary>Two solo jobs run from the Jobs view: each runs on the real bot, completes and is stored in the history as completed.</summary>
    <Fact>
    Public Sub SoloJobsRunOnTheRealBotAndReachTheHistory()
        WithRealBots(Sub(frm, aryBots, lstBotIDs)
                         Dim intRuns As Integer = 0
                         AddHandler BotListener(aryBots(0)).BotReceivedMsgEvent, Sub(s, e) If e.Type = genmBotTransactionEventType.RunSoloJob Then intRuns += 1
                         For Each strJob As String In {"Solo " & Guid.NewGuid().ToString("N").Substring(0, 6), "Solo " & Guid.NewGuid().ToString("N").Substring(0, 6)}
                             Dim objProject As FOXProject.CProject = NewProject(strJob)
                             GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, objProject.FullPath, "", Nothing, objProject, New List(Of Integer)(lstBotIDs), genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
                             RunUntilCompleted(frm, strJob)
                             Assert.True(WaitUntil(Function() StoredHistory(frm, strJob) IsNot Nothing, 5), strJob)
                             Assert.Equal(genmMgrQueueItemRunState.Completed, StoredHistory(frm, strJob).RunState)
                         Next
                         Assert.Equal(2, intRuns)
                     End Sub, 12655)
    End Sub

    ''' <summary>
    ''' Add in the Jobs view's popup, data job: frmDataJob on a 40-record Access table with the bots
    ''' checked; the job's records are counted on each bot they reach.
    ''' </summary>
    Private Shared Function AddDataJobThroughItsDialog(ByVal frm As frmManager, ByVal lstBotIDs As List(Of Integer)) As String
        Dim strJob As String = "Data " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), strJob.Replace(" ", "") & ".mdb")
        FOXCore.CCorePrep.CreateEmptyDatabase(strFile)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strFile)
        objDB.Execute("CREATE TABLE Orders (Customer VARCHAR(20))")
        For i As Integer = 1 To 40
            objDB.Execute("INSERT INTO Orders (Customer) VALUES ('C" & i & "')")
        Next
        objDB.Close()
        Dim strProject As String = NewProject(strJob).FullPath
        CallMember(frm, "HandleMainNavBar_Click", genmMgrView.JobScreen)
        Pump()
        Dim blnFilled As Boolean = False
        WithModalsClosed(frm, Sub() ClickPopup(frm, "mnuPopupJobsAdd"),
                         Sub(frmSeen)
                             If TypeOf frmSeen Is frmJobType Then
                                 If frmSeen.DialogResult = DialogResult.None Then GetType(frmJobType).GetMethod("lblDataJob_Click", menmFLAGS).Invoke(frmSeen, {frmSeen, EventArgs.Empty})
                             ElseIf TypeOf frmSeen Is frmDataJob AndAlso Not blnFilled Then
                                 blnFilled = True
                                 Dim objGrid As Object = GetType(frmDataJob).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen).Control("grdBots").Grid
                                 For intRow As Integer = 0 To CInt(objGrid.RowCount) - 1
                                     objGrid.RowChecked(intRow) = lstBotIDs.Contains(CInt(objGrid.GetRowTag(intRow + 1)))
                                 Next
                                 Assert.Equal("", If(FillDataJobAndOK(frm, frmSeen, strJob, strProject, strFile & "!Orders"), ""))
                             End If
                         End Sub)
        Return strJob
    End Function

    ''' <summary>A data job added through its dialog runs on its own database: its 40 records are split between two real bots and it completes.</summary>
    <Fact>
    Public Sub DataJobFromItsDialogSplitsItsRecordsBetweenTwoRealBots()
        WithRealBots(Sub(frm, aryBots, lstBotIDs)
                         Dim aryCounts As Func(Of Integer)() = aryBots.Select(Function(b) CountRecords(b)).ToArray()
                         Dim objItem As DraroRa.CQueueItem = RunUntilCompleted(frm, AddDataJobThroughItsDialog(frm, lstBotIDs))
                         Assert.Equal(40, objItem.CompletedRecords)
                         Assert.Equal(40, aryCounts.Sum(Function(c) c()))
                         Assert.All(aryCounts, Sub(c) Assert.True(c() > 0))
                     End Sub, 12655, 12656)
    End Sub

    ''' <summary>A finished data job run again, No answered to unmarking its records: its records stay marked, none is sent, and it completes.</summary>
    <Fact>
    Public Sub FinishedDataJobRunAgainWithoutUnmarkingCompletesAtOnce()
        WithRealBots(Sub(frm, aryBots, lstBotIDs)
                         Dim strJob As String = AddDataJobThroughItsDialog(frm, lstBotIDs)
                         RunUntilCompleted(frm, strJob)
                         Dim fnCount As Func(Of Integer) = CountRecords(aryBots(0))
                         Dim objAgain As DraroRa.CQueueItem = RunUntilCompleted(frm, strJob, DialogResult.No)
                         Assert.Equal(0, fnCount())
                         Assert.Equal(40, objAgain.CompletedRecordsOnStartUp)
                     End Sub, 12655)
    End Sub
End Class

Partial Public Class ManagerTests

    ''' <summary>A new alert account saved from its dialog (whose Letter is a new GUID) is stored in FTManager.mdb and read back from it as a restarted hub reads it.</summary>
    <Fact>
    Public Sub NewAlertAccountFromItsDialogSurvivesARestart()
        Using frm As frmManager = StartHubBehindLicence()
            GetMember(frm, "mobjEmailAccount").Letter = ""
            Dim strEmail As String = "alerts" & Guid.NewGuid().ToString("N").Substring(0, 6) & "@localhost"
            WithModalsClosed(frm, Sub() CallMember(frm, "ShowEmailSetting"),
                             Sub(frmSeen)
                                 If Not TypeOf frmSeen Is frmHubEmailAccount OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                 Dim objLayout As Object = GetType(frmHubEmailAccount).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
                                 objLayout.Control("txtEmail").Text = strEmail
                                 objLayout.Control("cboPurpose").SelectItemByTag(CStr(genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND), True)
                                 objLayout.Control("txtSMTPServer").Text = "127.0.0.1"
                                 objLayout.Control("txtSMTPPort").Text = "25"
                                 GetType(frmHubEmailAccount).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                             End Sub)
            Dim objRestarted As New FOXSession.CMgrConfig With {.EmailAccount = New FOXHubAlerts.CEmailAlert}
            objRestarted.ConfigPath = GetMember(frm, "mobjMgrConfig").ConfigPath
            Assert.True(objRestarted.ReadEmailAccount())
            Assert.Equal(strEmail, objRestarted.EmailAccount.Email)
            Assert.Equal(CStr(GetMember(frm, "mobjEmailAccount").Letter), objRestarted.EmailAccount.Letter)
            Assert.Equal(36, objRestarted.EmailAccount.Letter.Length)
        End Using
    End Sub

    ''' <summary>Signs in through the login on the hub's splash panel, as its OK button does.</summary>
    Private Shared Sub LogInWith(ByVal frm As frmManager, ByVal strUser As String, ByVal strPassword As String)
        Dim objLogin As ucStartupMsg_Login = Find(Of ucStartupMsg_Login)(CType(GetMember(frm, "pnlSplash"), Control))
        GetType(ucStartupMsg_Login).GetField("txtUserName", menmFLAGS).GetValue(objLogin).Text = strUser
        GetType(ucStartupMsg_Login).GetField("txtPassword", menmFLAGS).GetValue(objLogin).Text = strPassword
        GetType(ucStartupMsg_Login).GetMethod("Logon", menmFLAGS).Invoke(objLogin, Nothing)
        Pump()
    End Sub

    ''' <summary>Lock hub: only the login shows; a wrong password gives its message and the login again; the user's own unlocks the main screen.</summary>
    <Fact>
    Public Sub LockedHubShowsOnlyTheLoginUntilTheRightPassword()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strUser As String = AddHubUser(frm, "s3cret")
            CallMember(frm, "ShowAccountPanel")
            Pump()
            CallMember(frm, "mobjAccountPanel_lockHubClicked")
            Pump()
            Dim objMaster As Control = GetMember(frm, "pnlMaster")
            Assert.False(objMaster.Visible)
            Assert.True(CType(GetMember(frm, "pnlSplash"), Control).Visible)

            Dim lstShown As New List(Of String)
            AddHandler CType(GetMember(frm, "pnlActivationMessages"), Control).ControlAdded, Sub(s, e) If TypeOf e.Control Is Label Then lstShown.Add(e.Control.Text)
            LogInWith(frm, strUser, "wrong")
            Assert.Contains("Login Failed.", lstShown)
            Assert.True(CBool(GetMember(frm, "mblnHubLocked")))
            Assert.False(objMaster.Visible)
            Assert.NotNull(Find(Of ucStartupMsg_Login)(CType(GetMember(frm, "pnlSplash"), Control)))

            LogInWith(frm, strUser, "s3cret")
            Assert.False(CBool(GetMember(frm, "mblnHubLocked")))
            Assert.True(objMaster.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' The Running view's menu on the real bot: Pause, then Run, on a running item resumes it, and it
    ''' completes and reaches the history; Stop, then Run, on the completed item completes it again.
    ''' </summary>
    <Fact>
    Public Sub RunningViewMenuResumesAPausedItemAndRunsAStoppedOneAgain()
        WithRealBots(Sub(frm, aryBots, lstBotIDs)
                         Dim strJob As String = "Rerun " & Guid.NewGuid().ToString("N").Substring(0, 6)
                         Dim objProject As FOXProject.CProject = NewProject(strJob)
                         Dim objDelay As New FOXProject.CAction With {.ActionType = genmAction.Delay}
                         objDelay.ExtProp.SetValue("WAITUNIT", "0")
                         objDelay.ExtProp.SetValue("WAITSECONDS", "3")
                         objProject.Task("Main", Nothing).AddAction(objDelay, 1, False)
                         Assert.True(objProject.SaveProject())
                         GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, objProject.FullPath, "", Nothing, objProject, New List(Of Integer)(lstBotIDs), genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
                         Dim objQueue As DraroRa.CQueueItems = GetMember(frm, "mobjQueueItems")
                         Dim objItem As DraroRa.CQueueItem = Nothing
                         SelectJob(frm, strJob)
                         Dim objView As Object = Nothing
                         ' Pause is clicked while the bot runs the botflow (the bot answers on this thread, within its run).
                         Using tmrPause As New Timer With {.Interval = 20}
                             AddHandler tmrPause.Tick, Sub()
                                                           objItem = objQueue.Values.FirstOrDefault(Function(q) q.Nickname = strJob)
                                                           If objItem Is Nothing OrElse BotMember(aryBots(0), "mobjSession").Run.RunState <> genmRunState.Running Then Exit Sub
                                                           tmrPause.Stop()
                                                           objView = ShowRunningView(frm)
                                                           SelectRow(objView, objItem)
                                                           ClickPopup(frm, "mnuPopupQueuePause")
                                                       End Sub
                             tmrPause.Start()
                             WithModalsClosed(frm, Sub()
                                                       GetMember(frm, "ucJobView_FTMgr1").DoCmd_RunJob()
                                                       Assert.True(WaitUntil(Function() objItem IsNot Nothing AndAlso objItem.QueueItemRunState = genmMgrQueueItemRunState.Paused))
                                                   End Sub, AddressOf AnswerYes)
                         End Using
                         For Each strKey As String In {"mnuPopupQueueRun", "mnuPopupQueueStop", "mnuPopupQueueRun"}
                             SelectRow(objView, objItem)
                             WithModalsClosed(frm, Sub() ClickPopup(frm, strKey), AddressOf AnswerYes)
                             Dim venmState As genmMgrQueueItemRunState = If(strKey.EndsWith("Stop"), genmMgrQueueItemRunState.Stopped, genmMgrQueueItemRunState.Completed)
                             Assert.True(WaitUntil(Function() objItem.QueueItemRunState = venmState), strKey)
                             If venmState = genmMgrQueueItemRunState.Completed Then Assert.True(WaitUntil(Function() StoredHistory(frm, strJob) IsNot Nothing, 5))
                         Next
                     End Sub, 12655)
    End Sub
End Class
