Imports System.Reflection
Imports System.Windows.Forms
Imports FoxHub
Imports FoxHubAPI
Imports FOXControls
Imports FOXEnum
Imports DAO = Microsoft.Office.Interop.Access.Dao

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The hub as its start leaves it: the licence check refuses here, so every test begins behind it,
''' setting what the start would have set the way the start sets it.
''' </summary>
Public Class ManagerTests
    Implements IDisposable

    ''' <summary>
    ''' Every reflective lookup here uses these flags, so public and non-public instance members are
    ''' found but shared members are not.
    ''' </summary>
    Private Const menmFLAGS As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Private Shared Function Find(Of T As Control)(ByVal ctlParent As Control) As T
        ' Each child is tested before its own subtree is searched. The first match in that
        ' depth-first order is returned, and Nothing if there is none.
        For Each ctlChild As Control In ctlParent.Controls
            If TypeOf ctlChild Is T Then Return DirectCast(ctlChild, T)
            Dim objInner As T = Find(Of T)(ctlChild)
            If objInner IsNot Nothing Then Return objInner
        Next
        Return Nothing
    End Function

    ''' <summary>A private member of the form: WithEvents fields are properties, the others fields.</summary>
    Private Shared Function GetMember(ByVal frm As frmManager, ByVal strName As String) As Object
        ' The property is tried first, then the field. A name that is neither makes GetField
        ' return Nothing, and the call then throws NullReferenceException. The result is Object,
        ' so callers reach its members late-bound.
        Dim objProperty As PropertyInfo = GetType(frmManager).GetProperty(strName, menmFLAGS)
        If objProperty IsNot Nothing Then Return objProperty.GetValue(frm)
        Return GetType(frmManager).GetField(strName, menmFLAGS).GetValue(frm)
    End Function

    Private Shared Sub SetMember(ByVal frm As frmManager, ByVal strName As String, ByVal objValue As Object)
        Dim objProperty As PropertyInfo = GetType(frmManager).GetProperty(strName, menmFLAGS)
        ' The property is tried before the field, as in GetMember. Setting a WithEvents member
        ' through its property is what connects its Handles clauses.
        If objProperty IsNot Nothing Then objProperty.SetValue(frm, objValue) Else GetType(frmManager).GetField(strName, menmFLAGS).SetValue(frm, objValue)
    End Sub

    Private Shared Function CallMember(ByVal frm As frmManager, ByVal strName As String, ParamArray aryArgs As Object()) As Object
        ' The method is looked up by name only, so the arguments must match its one signature in
        ' count and type. An overloaded name would make GetMethod throw AmbiguousMatchException.
        Return GetType(frmManager).GetMethod(strName, menmFLAGS).Invoke(frm, aryArgs)
    End Function

    Private Shared Sub Pump()
        ' This is a fixed twenty passes of DoEvents, not a wait on a condition. Messages queued
        ' during those passes run, and anything posted later does not.
        For i As Integer = 1 To 20
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>Starts the hub as My.Application does and lets its start run up to the licence check.</summary>
    Private Function StartHub() As frmManager
        Dim frm As New frmManager
        ' Show raises the form's Load, which begins the start. Pump lets it run until the licence
        ' refusal stops it.
        frm.Show()
        Pump()
        ' The session is recorded so Dispose can stop it after the test.
        mlstSessions.Add(GetMember(frm, "mobjSession"))
        Return frm
    End Function

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test and disposes it afterwards. This
    ''' list therefore holds only the sessions of the current test.
    ''' </summary>
    Private ReadOnly mlstSessions As New List(Of Object)

    ''' <summary>The sessions the hubs started stop listening and running, as when the hub exits.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each objSession As Object In mlstSessions
            ' Entries can be Nothing when the form had no session, so those are skipped.
            If objSession IsNot Nothing Then objSession.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Does what the start does after its licence check: the session started, the hub's data read
    ''' from FTManager.mdb, a signed-in user and the main screen built.
    ''' </summary>
    Private Function StartHubBehindLicence() As frmManager
        Dim frm As frmManager = StartHub()
        Dim objStarter As Object = GetMember(frm, "mobjSessionStarter")
        ' Every store set below points at this one workstation path, so each test reads and writes
        ' the same FTManager.mdb.
        Dim strPath As String = objStarter.Workstation.ManagerConfigPath
        objStarter.StartSessionHistoryRecord()
        objStarter.StartSession()
        CallMember(frm, "SetDefUser")
        ' One history object is shared by the form field and both views. The single ReadHistory
        ' call further down fills all three.
        Dim objHistory As New CDataProjectHistory With {.ConfigPath = strPath}
        SetMember(frm, "mobjDataProjectHistory", objHistory)
        GetMember(frm, "ucRunningView_FTMgr1").History = objHistory
        GetMember(frm, "ucHistoryView_FTMgr1").History = objHistory
        SetMember(frm, "mobjDelegatedRecords", New CDelegatedRecords With {.ConfigPath = strPath})
        ' ConfigPath is set before ReadEmailAccount and before the Load calls that follow.
        GetMember(frm, "mobjMgrConfig").ConfigPath = strPath
        GetMember(frm, "mobjMgrConfig").ReadEmailAccount()
        ' Load order: bots, ports, jobs, queue items, triggers, schedule items. Queue items come
        ' after bots and jobs, and ReadQueueItems in these tests is handed the session's Bots.
        For Each strLoad As String In {"LoadBots", "LoadPorts", "LoadJobsAsynch", "LoadQueueItems", "LoadTriggerItems", "LoadScheduleItems"}
            CallMember(frm, strLoad)
        Next
        objHistory.ReadHistory()
        ' "tester" is the signed-in user. LoginWithAnUnreadableUserKeepsTheHubLocked checks that
        ' this name survives a failed login.
        GetMember(frm, "mobjSession").CurrentUser = New FOXCore.CUser With {.UserName = "tester"}
        CallMember(frm, "DoStartupStep_FinalStep")
        ' Pump lets the main screen built by the final step handle its pending messages before the
        ' test starts.
        Pump()
        Return frm
    End Function

    ''' <summary>The start stops at the licence's message, and its window logs nothing on the way (no unset object, no unknown view).</summary>
    <Fact>
    Public Sub StartStopsAtTheLicenceRefusal()
        Dim swLog As New IO.StringWriter
        Dim objListener As New TextWriterTraceListener(swLog)
        ' The listener catches trace output only while StartHub runs. It is removed right after,
        ' so later tracing in the test does not reach the log.
        Trace.Listeners.Add(objListener)
        Using frm As frmManager = StartHub()
            Trace.Listeners.Remove(objListener)
            ' The licence message can be nested at any depth, so Find searches the whole form.
            Dim objMsg As ucStartupMsg_MsgWithClose = Find(Of ucStartupMsg_MsgWithClose)(frm)
            Assert.NotNull(objMsg)
            Assert.Contains("Invalid Licensing Library", objMsg.Message)
            Assert.True(objMsg.Visible)
            ' The log must not contain "{frmManager}".
            Assert.DoesNotContain("{frmManager}", swLog.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub APIListenerAnswersTheHubStatus()
        Using frm As frmManager = StartHub()
            ' The new listener is put into the form's member, so the form answers the request.
            SetMember(frm, "mobjAPIListener", New CHubAPIListener)
            Try
                Using objClient As New FoxHubAPIClient
                    ' The hub answers on the listener's thread and brings its window up through
                    ' Invoke, so the request goes from a worker while this thread pumps messages.
                    Dim objRequest As Task(Of Object) = Task.Run(Function() objClient.SendRequest(Environment.MachineName, genmFoxHubAPITransactionEventType.CheckHubManagerStatus, New Object() {"1.0.0.0"}))
                    ' There is no timeout. This loop waits only as long as the request task is
                    ' running, and pumps messages so the Invoke the hub makes can complete.
                    Do Until objRequest.IsCompleted
                        Application.DoEvents()
                    Loop
                    ' The reply is an Object array whose element 1 is read as a Boolean. For a
                    ' running hub it must be True.
                    Assert.True(CBool(CType(objRequest.Result, Object())(1)))
                End Using
            Finally
                ' The listener is disposed in Finally, even when the request or assertion failed.
                CType(GetMember(frm, "mobjAPIListener"), CHubAPIListener).Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NavBarSwitchesTheViewsTheLicenceLeaves()
        Using frm As frmManager = StartHubBehindLicence()
            ' These five views are not gated by the licence. After each click and Pump, the
            ' current-view field must hold exactly the value clicked.
            For Each venmView As genmMgrView In {genmMgrView.BotScreen, genmMgrView.JobScreen, genmMgrView.CredentialScreen, genmMgrView.TrackingScreen, genmMgrView.RunningScreen}
                CallMember(frm, "HandleMainNavBar_Click", venmView)
                Pump()
                Assert.Equal(venmView, CType(GetMember(frm, "mvenmCurrentMgrView"), genmMgrView))
            Next
        End Using
    End Sub

    ''' <summary>The alert account's test against the local mail servers: an SMTP send and an IMAP sign-in with its folders.</summary>
    <Fact>
    Public Sub AlertAccountTestSendsAndSignsIn()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objSession As Object = GetMember(frm, "mobjSession")
            Using frmTest As New frmHubEmailAccountTest
                frmTest.Session = objSession
                ' The password is encrypted with the session's own encryption, because the test
                ' form receives the account as it would be stored. Both servers are local: SMTP on
                ' port 25, IMAP on port 143.
                frmTest.EmailAccountToTest = New FOXHubAlerts.CEmailAlert With {
                    .Email = "foxmail@localhost", .Password = objSession.Core.Encryption.Encrypt("FoxMail-Pass1"),
                    .Purpose = genmEmailAccountPurpose.SendAndReceive, .SMTPServer = "127.0.0.1", .SMTPPort = "25",
                    .IMAPServer = "127.0.0.1", .IMAPPort = "143", .AlertsTo = "foxmail@localhost"}
                ' The form is never shown, so its Load handler is invoked directly, with the form
                ' itself as the sender.
                GetType(frmHubEmailAccountTest).GetMethod("frmEmailAccountTest_Load", menmFLAGS).Invoke(frmTest, {frmTest, EventArgs.Empty})
                For Each strTest As String In {"RunSendTest", "RunReceiveTest"}
                    ' Invoke copies a ByRef argument's final value back into the array. aryArgs(0)
                    ' therefore carries any message the test method wrote, and that message is
                    ' added to the failure text.
                    Dim aryArgs As Object() = {""}
                    Assert.True(CBool(GetType(frmHubEmailAccountTest).GetMethod(strTest, menmFLAGS).Invoke(frmTest, aryArgs)), strTest & ": " & CStr(aryArgs(0)))
                Next
            End Using
        End Using
    End Sub

    ''' <summary>Runs a call that opens modal windows; each window that opens is handed to objSeen, then closed.</summary>
    Private Shared Sub WithModalsClosed(ByVal frm As frmManager, ByVal objCall As Action, ByVal objSeen As Action(Of Form))
        ' This is a WinForms timer, so it ticks on the UI thread only while messages are pumped.
        ' Here that means inside the modal loops objCall starts.
        Using tmrClose As New Timer With {.Interval = 200}
            AddHandler tmrClose.Tick, Sub()
                                          ' ToList takes a snapshot, because closing forms changes
                                          ' OpenForms during the loop. A form that stays open is
                                          ' handed to objSeen again on the next tick, so callers
                                          ' guard against repeats.
                                          For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                              If frmOpen IsNot frm Then
                                                  objSeen(frmOpen)
                                                  frmOpen.Close()
                                              End If
                                          Next
                                      End Sub
            tmrClose.Start()
            ' When objCall returns, Using disposes the timer, so no tick fires after the call.
            objCall()
        End Using
    End Sub

    ''' <summary>Schedule, Triggers and History are licence features: refused here, each shows the licence's message and the view stays.</summary>
    <Fact>
    Public Sub GatedViewsShowTheBlockedFeatureMessage()
        Using frm As frmManager = StartHubBehindLicence()
            ' One window is expected per click. Three clicks must produce exactly three windows,
            ' and a second tick catching the same message would push the count past 3.
            Dim intMessages As Integer = 0
            For Each venmView As genmMgrView In {genmMgrView.ScheduleScreen, genmMgrView.TriggerScreen, genmMgrView.HistoryScreen}
                WithModalsClosed(frm, Sub()
                                          CallMember(frm, "HandleMainNavBar_Click", venmView)
                                          Pump()
                                      End Sub, Sub(frmSeen) intMessages += 1)
                ' RunningView is where StartHubBehindLicence leaves the hub. A refused click must
                ' not change it.
                Assert.Equal(genmMgrView.RunningView, CType(GetMember(frm, "mvenmCurrentMgrView"), genmMgrView))
            Next
            Assert.Equal(3, intMessages)
        End Using
    End Sub

    ''' <summary>About shows the hub's version.</summary>
    <Fact>
    Public Sub AboutShowsTheHubsVersion()
        Using frm As frmManager = StartHubBehindLicence()
            ' strVersion stays Nothing if the About window never appears, and StartsWith then
            ' fails the test.
            Dim strVersion As String = Nothing
            WithModalsClosed(frm, Sub() CallMember(frm, "ShowAboutBox"),
                             Sub(frmSeen) If TypeOf frmSeen Is frmAbout Then strVersion = CType(GetType(frmAbout).GetProperty("lblVersion", menmFLAGS).GetValue(frmSeen), Label).Text)
            Assert.StartsWith("Version ", strVersion)
        End Using
    End Sub

    ''' <summary>The wait window's Cancel, the only button on its bar, closes it with Cancel.</summary>
    <Fact>
    Public Sub PleaseWaitCancelClosesTheWindow()
        Using frm As frmManager = StartHub()
            Using frmWait As New frmPleaseWait
                frmWait.Session = CType(GetMember(frm, "mobjSession"), FOXSession.CMgrSession)
                frmWait.Show()
                Dim objLayout As CFormLayoutEngine = CType(GetType(frmPleaseWait).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmWait), CFormLayoutEngine)
                ' Button-bar items are keyed by the Cancel member's integer value written as a
                ' string. The enum converts to its number first, then to text.
                objLayout.BottomButtonBar.ButtonBarItem(CStr(CInt(CFormLayoutEngine.menmButtonBarButton.Cancel))).Button.PerformClick()
                Pump()
                Assert.Equal(DialogResult.Cancel, frmWait.DialogResult)
                Assert.False(frmWait.Visible)
            End Using
        End Using
    End Sub

    ''' <summary>A bot added in the Bots view is listed and stored in FTManager.mdb.</summary>
    <Fact>
    Public Sub BotsViewAddsABotToTheStore()
        Using frm As frmManager = StartHubBehindLicence()
            ' The name is upper-cased, so the stored bot name matches exactly: "FOXBOT-" followed
            ' by six hex characters.
            Dim strBot As String = "FOXBOT-" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper()
            Dim objBotView As Object = GetMember(frm, "ucBotView_FTMgr1")
            objBotView.DoCmd_AddBot(strBot, "test bot", "", genmWindowsUser.NONE, 0)
            Pump()
            Dim objBots As Object = GetMember(frm, "mobjSession").Bots
            Assert.Contains(strBot, CType(objBots.Values, IEnumerable).Cast(Of Object).Select(Function(b) CStr(b.BotComputerName)))
            ' A separate config object with its own empty CBots reads the same path. It proves the
            ' bot reached FTManager.mdb, not only the session's collection.
            Dim objStore As New FOXSession.CMgrConfig With {.Bots = New DraroRa.CBots}
            objStore.ConfigPath = GetMember(frm, "mobjMgrConfig").ConfigPath
            Assert.True(objStore.ReadBotsFromConfig())
            Assert.Contains(strBot, objStore.Bots.Values.Select(Function(b) b.BotComputerName))
        End Using
    End Sub

    ''' <summary>A job added in the Jobs view is listed and stored in FTManager.mdb.</summary>
    <Fact>
    Public Sub JobsViewAddsAJobToTheStore()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "Job " & Guid.NewGuid().ToString("N").Substring(0, 6)
            ' Unlike the project helpers, this passes no project (Nothing) and a path that is
            ' never written. The test checks only that the job is listed and stored.
            GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, "/tmp/" & strJob & ".rpa", "", Nothing, Nothing, New List(Of Integer), genmMgrJobType.Solo, genmDataSourceType.Unknown, "notes", 0)
            Pump()
            Dim objJobs As Object = GetMember(frm, "mobjSession").Jobs
            Assert.Contains(strJob, CType(objJobs.Values, IEnumerable).Cast(Of Object).Select(Function(j) CStr(j.JobName)))
            Dim objStored As New DraroRa.CJobs
            Assert.True(GetMember(frm, "mobjMgrConfig").ReadJobs(objStored))
            Assert.Contains(strJob, objStored.Values.Select(Function(j) j.JobName))
        End Using
    End Sub

    ''' <summary>The Credentials view lists the session's credentials.</summary>
    <Fact>
    Public Sub CredentialsViewListsTheSessionsCredentials()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objCredentials As Object = GetMember(frm, "mobjSession").Credentials
            ' Adding one credential means the grid cannot pass with zero rows, which the last
            ' assertion also rules out.
            objCredentials.AddCredentialByObject(objCredentials.CreateNewCredentialObject("Hub mailbox " & Guid.NewGuid().ToString("N")))
            CallMember(frm, "HandleMainNavBar_Click", genmMgrView.CredentialScreen)
            Pump()
            Dim objView As Object = GetMember(frm, "ucCredentialView_FTMgr1")
            Dim objGrid As Object = objView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objView)
            ' The grid's row count must equal the number of credentials the session enumerates.
            Assert.Equal(CType(objCredentials, IEnumerable).Cast(Of Object).Count(), CInt(objGrid.RowCount))
            Assert.True(CInt(objGrid.RowCount) > 0)
        End Using
    End Sub

    ''' <summary>A job the hub cancels is written to the history in FTManager.mdb and read back from there.</summary>
    <Fact>
    Public Sub CancelledJobIsWrittenToTheHistory()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "Cancelled " & Guid.NewGuid().ToString("N").Substring(0, 6)
            ' The cancelled entry is made for a new CJob named after this run, with Manually as
            ' the source.
            CallMember(frm, "CreateCancelledHistoryEntry", New DraroRa.CJob(strJob, 1, Nothing, Nothing, New List(Of Integer)), genmMgrSourceType.Manually, Nothing)
            ' A fresh history object on the same path reads from FTManager.mdb rather than reusing
            ' the form's copy in memory.
            Dim objStored As New CDataProjectHistory With {.ConfigPath = CType(GetMember(frm, "mobjDataProjectHistory"), CDataProjectHistory).ConfigPath}
            objStored.ReadHistory()
            Dim objEntry As CDataProjectHistory.CDataProjectHistoricalEntry = objStored.HistoryList.Single(Function(e) e.Name = strJob)
            Assert.Equal(genmMgrQueueItemRunState.genmMgrQueueItemRunState_Cancelled, objEntry.RunState)
        End Using
    End Sub

    ''' <summary>Lock hub in the account panel locks the hub behind the login panel.</summary>
    <Fact>
    Public Sub AccountPanelLocksTheHub()
        Using frm As frmManager = StartHubBehindLicence()
            CallMember(frm, "ShowAccountPanel")
            Pump()
            ' The account panel must be on screen before the lock is asked for.
            Assert.NotNull(Find(Of ucAccountPanel)(frm))
            CallMember(frm, "mobjAccountPanel_lockHubClicked")
            Pump()
            Assert.True(CBool(GetMember(frm, "mblnHubLocked")))
            ' After locking, the account panel is gone, and the login panel is shown with its
            ' LockHub flag set.
            Assert.Null(Find(Of ucAccountPanel)(frm))
            Dim objLogin As ucStartupMsg_Login = Find(Of ucStartupMsg_Login)(frm)
            Assert.NotNull(objLogin)
            Assert.True(objLogin.LockHub)
        End Using
    End Sub

    ''' <summary>Ctrl+Shift+Alt+D shows the diagnostics toolbar and hides it again.</summary>
    <Fact>
    Public Sub HotkeyTogglesTheDiagnosticsToolbar()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objDiag As Object = GetMember(frm, "mobjDiag")
            ' The same hotkey is sent twice. The first press must give CoreOnly and the second
            ' Off, so each press moves the mode on once.
            For Each venmExpected As genmDiagToolsMode In {genmDiagToolsMode.DiagToolsMode_CoreOnly, genmDiagToolsMode.DiagToolsMode_Off}
                ' ProcessCmdKey must return True, which tells WinForms the key was handled. An
                ' empty Message is passed along with the key combination.
                Assert.True(CBool(CallMember(frm, "ProcessCmdKey", New Message(), Keys.D Or Keys.Shift Or Keys.Control Or Keys.Alt)))
                Pump()
                Assert.Equal(venmExpected, CType(objDiag.DiagToolsMode, genmDiagToolsMode))
                ' The diagnostics toolbar is visible exactly when the mode is not Off.
                Assert.Equal(venmExpected <> genmDiagToolsMode.DiagToolsMode_Off, CType(GetMember(frm, "tbrDiag"), Control).Visible)
            Next
        End Using
    End Sub

    ''' <summary>A bot's details window lists its computer name.</summary>
    <Fact>
    Public Sub BotDetailsListTheBotsComputer()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strBot As String = "FOXBOT-" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper()
            Dim objBotView As Object = GetMember(frm, "ucBotView_FTMgr1")
            objBotView.DoCmd_AddBot(strBot, "", "", genmWindowsUser.NONE, 0)
            CallMember(frm, "HandleMainNavBar_Click", genmMgrView.BotScreen)
            Pump()
            ' This view's grid property is spelled "UcGrid1". GetProperty matches names
            ' case-sensitively with these flags, so the exact spelling matters.
            Dim objGrid As Object = objBotView.GetType().GetProperty("UcGrid1", menmFLAGS).GetValue(objBotView)
            Dim intRow As Integer = Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) CStr(objGrid.GetRowTag(i).BotComputerName) = strBot)
            objGrid.SetSelectedRow(intRow, False, True)
            objBotView.DoCmd_ShowBotDetails()
            Pump()
            ' Single requires exactly one details window to be open. Using disposes it after the
            ' check.
            Using frmDetails As frmDiag_Details_FTMgr = Application.OpenForms.OfType(Of frmDiag_Details_FTMgr).Single()
                Dim objDetails As Object = GetType(frmDiag_Details_FTMgr).GetProperty("grdMain", menmFLAGS).GetValue(frmDetails)
                ' Column 2 of the details grid is searched on every row for the bot's name.
                Assert.Contains(strBot, Enumerable.Range(1, CInt(objDetails.RowCount)).Select(Function(i) CStr(objDetails.GetCellText(i, 2))))
            End Using
        End Using
    End Sub

    ''' <summary>Adds a job with a saved project, selects it in the Jobs view and runs it; returns the queue item it made.</summary>
    Private Shared Function NewProject(ByVal strJob As String) As FOXProject.CProject
        ' The project is saved as the job's name plus .rpa in the temp path, with one normal task
        ' named "Main". SaveProject must report success.
        Dim objProject As New FOXProject.CProject With {.FullPath = IO.Path.Combine(IO.Path.GetTempPath(), strJob & ".rpa")}
        objProject.AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        Assert.True(objProject.SaveProject())
        Return objProject
    End Function

    Private Shared Function RunNewJob(ByVal frm As frmManager, ByVal strJob As String) As Object
        Dim objProject As FOXProject.CProject = NewProject(strJob)
        Dim objJobView As Object = GetMember(frm, "ucJobView_FTMgr1")
        objJobView.DoCmd_AddJob(strJob, objProject.FullPath, "", Nothing, objProject, New List(Of Integer), genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
        CallMember(frm, "HandleMainNavBar_Click", genmMgrView.JobScreen)
        Pump()
        Dim objGrid As Object = objJobView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objJobView)
        ' The new job's row is found by its tag's JobName and selected, so DoCmd_RunJob acts on
        ' it.
        objGrid.SetSelectedRow(Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) CStr(objGrid.GetRowTag(i).JobName) = strJob), False, True)
        objJobView.DoCmd_RunJob()
        Dim objQueue As Object = GetMember(frm, "mobjQueueItems")
        Dim dtmUntil As Date = Now.AddSeconds(20)
        ' The loop spins on DoEvents for up to twenty seconds until a queue item carries the job's
        ' name as its Nickname. On timeout it returns Nothing.
        Do
            Application.DoEvents()
            For Each objItem As Object In CType(objQueue.Values, IEnumerable)
                If CStr(objItem.Nickname) = strJob Then Return objItem
            Next
        Loop While Now < dtmUntil
        Return Nothing
    End Function

    ''' <summary>Running a job from the Jobs view queues it: the queue item is listed and stored in FTManager.mdb.</summary>
    <Fact>
    Public Sub RunningAJobQueuesIt()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "Run " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Assert.NotNull(RunNewJob(frm, strJob))
            Dim objStored As New DraroRa.CQueueItems
            ' The queue items are read back from FTManager.mdb with the session's Bots passed in
            ' alongside.
            Assert.True(GetMember(frm, "mobjMgrConfig").ReadQueueItems(objStored, GetMember(frm, "mobjSession").Bots))
            Assert.Contains(strJob, objStored.Values.Select(Function(q) q.Nickname))
        End Using
    End Sub

    ''' <summary>Double-clicking a queue item in the Running view shows that item's bots in the Bots view.</summary>
    <Fact>
    Public Sub QueueItemRowOpensItsBots()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objQueueItem As Object = RunNewJob(frm, "Bots of " & Guid.NewGuid().ToString("N").Substring(0, 6))
            Dim objRunningView As Object = ShowRunningView(frm)
            ' The Running view's double-click handler is invoked with the row holding this queue
            ' item, as a double-click would call it.
            objRunningView.GetType().GetMethod("HandleRowDoubleClicked", menmFLAGS).Invoke(objRunningView, {RowOf(objRunningView, objQueueItem)})
            Pump()
            Assert.Equal(genmMgrView.BotScreen, CType(GetMember(frm, "mvenmCurrentMgrView"), genmMgrView))
            ' The Bots view must now be filtered to the queue item that was double-clicked.
            Assert.Equal(CInt(objQueueItem.QueueItemID), CInt(GetMember(frm, "ucBotView_FTMgr1").QueueItemID))
        End Using
    End Sub

    ''' <summary>A bot asking the hub for its ID by computer name gets the ID of that bot.</summary>
    <Fact>
    Public Sub HubListenerGivesABotItsID()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strBot As String = "FOXBOT-" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper()
            GetMember(frm, "ucBotView_FTMgr1").DoCmd_AddBot(strBot, "", "", genmWindowsUser.NONE, 0)
            ' The added bot is found in the session by its computer name, and its BotID is what
            ' the reply must carry.
            Dim objBot As Object = CType(GetMember(frm, "mobjSession").Bots.Values, IEnumerable).Cast(Of Object).Single(Function(b) CStr(b.BotComputerName) = strBot)
            ' The session starts this listener when its StartSession succeeds; under the
            ' refusing licence it returns False, so the test starts it.
            Dim objListener As Object = GetMember(frm, "mobjHubListener")
            ' Initialize starts listening for the request sent below.
            objListener.Initialize()
            Try
                Dim objReply As Object = Nothing
                ' The bot's name is sent in lower case although it was stored in upper case, so
                ' the hub must match names regardless of case. objReply is captured by the lambda,
                ' and the reply written ByRef lands in this same variable.
                Dim objRequest As Task(Of Boolean) = Task.Run(Function() New DraroRa.CHubClient().SendMsgToHub(Environment.MachineName, genmHubTransactionEventType.ServerRequest_GetBotRefIDByComputerName, objReply, New Object() {"1.0.0.0", strBot.ToLower()}))
                Do Until objRequest.IsCompleted
                    Application.DoEvents()
                Loop
                Assert.True(objRequest.Result)
                ' Element 1 of the reply array is the bot's ID.
                Assert.Equal(CInt(objBot.BotID), CInt(CType(objReply, Object())(1)))
            Finally
                ' The listener is disposed in Finally, so no later test finds it still listening.
                objListener.Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>A bot asking to start with an ID the hub does not know is answered, with False.</summary>
    <Fact>
    Public Sub HubListenerRefusesTheStartOfAnUnknownBot()
        Using frm As frmManager = StartHubBehindLicence()
            ' The second parameter is an ID no bot in this hub has.
            Dim e As New DraroRa.HubEventArgs With {.TransactionType = genmHubTransactionEventType.ClientRequest_StartClient, .Parameters = New Object() {"1.0.0.0", 987654321}}
            ' The event handler is called directly, with no sender. It writes its answer into the
            ' event arguments' Response.
            CallMember(frm, "mobjHubListener_BotEvent", Nothing, e)
            Assert.NotNull(e.Response)
            Assert.False(CBool(CType(e.Response, Object())(1)))
        End Using
    End Sub

    ''' <summary>A login whose user record cannot be read (no such profile) leaves the locked hub locked and its user signed in.</summary>
    <Fact>
    Public Sub LoginWithAnUnreadableUserKeepsTheHubLocked()
        Using frm As frmManager = StartHubBehindLicence()
            CallMember(frm, "DoCmd_LockHub")
            Pump()
            ' A login is attempted for a user name and ID with no profile behind them.
            CallMember(frm, "mobjStartupMsg_Login_UserLogon", True, "nobody", 987654321)
            Pump()
            Assert.True(CBool(GetMember(frm, "mblnHubLocked")))
            ' The current user is still the "tester" that StartHubBehindLicence signed in.
            Assert.Equal("tester", CStr(GetMember(frm, "mobjSession").CurrentUser.UserName))
        End Using
    End Sub

    ''' <summary>The Triggers view, once switched to, is shown with the main panel it sits in.</summary>
    <Fact>
    Public Sub TriggersViewIsShownWhenSwitchedTo()
        Using frm As frmManager = StartHubBehindLicence()
            ' The view field is set first, then the Triggers switch runs, bypassing the
            ' licence-gated nav bar.
            SetMember(frm, "mvenmCurrentMgrView", genmMgrView.TriggersView)
            CallMember(frm, "SwitchView_Trigger")
            Pump()
            Assert.True(CType(GetMember(frm, "pnlMain"), Control).Visible)
            Assert.True(CType(GetMember(frm, "ucTriggerView_FTMgr1"), Control).Visible)
        End Using
    End Sub

    ''' <summary>A user of the hub's users database (FTConfiguration.mdb, where the session's security looks) with that password; returns the name.</summary>
    Private Shared Function AddHubUser(ByVal frm As frmManager, ByVal strPassword As String) As String
        ' Backslashes in the user config path are turned into forward slashes before the file name
        ' is added, so "a\b" becomes "a/b/FTConfiguration.mdb".
        Dim strConfig As String = IO.Path.Combine(CStr(GetMember(frm, "mobjSessionStarter").Workstation.UserCfgPath).Replace("\"c, "/"c), "FTConfiguration.mdb")
        ' The session's security is pointed at the same file this helper writes, so the login
        ' reads the user added here.
        GetMember(frm, "mobjSession").Core.AppSecurity.DatabasePath = strConfig
        Dim strUser As String = "hubuser" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strConfig)
        ' This opens a table-type recordset on Users.
        Dim rst As DAO.Recordset = objDB.OpenRecordset("Users", DAO.RecordsetTypeEnum.dbOpenTable)
        Using objEncryption As New FOXEncryption.CAESEncryption
            rst.AddNew() : rst.Fields("Username").Value = strUser : rst.Fields("ProfileType").Value = 1
            ' The encrypted password comes first in AccessCode, followed by the pipe-separated
            ' remainder as written. Update commits the one new row.
            rst.Fields("AccessCode").Value = objEncryption.Encrypt(strPassword) & "|2|{U}|{D}|0|0|0|0|0" : rst.Update()
        End Using
        rst.Close() : objDB.Close()
        Return strUser
    End Function

    ''' <summary>An application logs in to a locked hub through the API: a wrong password is refused, the user's own unlocks it.</summary>
    <Fact>
    Public Sub APILoginUnlocksTheLockedHub()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strUser As String = AddHubUser(frm, "s3cret")
            CallMember(frm, "DoCmd_LockHub")
            Pump()
            SetMember(frm, "mobjAPIListener", New CHubAPIListener)
            Try
                Using objClient As New FoxHubAPIClient
                    ' The wrong password is tried first, while the hub is still locked, so the
                    ' refusal is tested before the unlock. For "wrong", the reply is False and the
                    ' hub stays locked. For "s3cret", the reply is True and the hub is unlocked.
                    For Each strPassword As String In {"wrong", "s3cret"}
                        Dim objRequest As Task(Of Object) = Task.Run(Function() objClient.SendRequest(Environment.MachineName, genmFoxHubAPITransactionEventType.LoginUser, New Object() {"1.0.0.0", strUser, strPassword, ""}))
                        Do Until objRequest.IsCompleted
                            Application.DoEvents()
                        Loop
                        Assert.Equal(strPassword = "s3cret", CBool(CType(objRequest.Result, Object())(1)))
                        Assert.Equal(strPassword <> "s3cret", CBool(GetMember(frm, "mblnHubLocked")))
                    Next
                End Using
            Finally
                CType(GetMember(frm, "mobjAPIListener"), CHubAPIListener).Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' An application queues a data job through the API: the hub converts its CSV file by the
    ''' template, whose fields it takes from the file's header row, into an engine database and
    ''' queues the job on it.
    ''' </summary>
    <Fact>
    Public Sub APIQueuesADataJobOnItsConvertedFile()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "Data" & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim objProject As New FOXProject.CProject With {.FullPath = IO.Path.Combine(IO.Path.GetTempPath(), strJob & ".rpa")}
            objProject.AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
            Assert.True(objProject.SaveProject())
            ' The template sits next to the project with the .fdt extension. The CSV file is
            ' placed the same way with .csv.
            Dim strTemplate As String = IO.Path.ChangeExtension(objProject.FullPath, ".fdt")
            Dim objTemplate As New FOXCore.CImportTemplate With {.InputDatabaseType = genmDataSourceType.dstCSV, .Delimiter = ",", .FieldNamesProvided = True,
                .InputFile = IO.Path.ChangeExtension(objProject.FullPath, ".csv"), .LanguageEngine = New FOXLanguage.CLanguage, .SessionSettings = New FOXCore.CSessionSettings}
            ' A header row and two data rows are written. Because FieldNamesProvided is True, the
            ' header supplies the field names: Customer and Amount.
            IO.File.WriteAllText(objTemplate.InputFile, "Customer,Amount" & vbCrLf & "Ann,10" & vbCrLf & "Bobby,200" & vbCrLf)
            objTemplate.WriteTemplate(strTemplate)
            SetMember(frm, "mobjAPIListener", New CHubAPIListener)
            Try
                Using objClient As New FoxHubAPIClient
                    ' The request carries the job name, the project path, an empty list, the CSV
                    ' file, the template and False.
                    Dim objRequest As Task(Of Object) = Task.Run(Function() objClient.SendRequest(Environment.MachineName, genmFoxHubAPITransactionEventType.AddNewBotProjectAndQueueAJob,
                        New Object() {"1.0.0.0", strJob, objProject.FullPath, New List(Of Integer), objTemplate.InputFile, strTemplate, False}))
                    Do Until objRequest.IsCompleted
                        Application.DoEvents()
                    Loop
                End Using
            Finally
                CType(GetMember(frm, "mobjAPIListener"), CHubAPIListener).Dispose()
            End Try
            Dim objItem As Object = CType(GetMember(frm, "mobjQueueItems").Values, IEnumerable).Cast(Of Object).Single(Function(q) CStr(q.Nickname) = strJob)
            ' Two records are expected, Ann and Bobby, since the header row becomes field names
            ' rather than a record.
            Assert.Equal(2, CInt(objItem.DataEng.RecordCount))
            Assert.True(CBool(objItem.DataEng.FieldExists("Customer")))
        End Using
    End Sub

    ''' <summary>Adds a job in the Jobs view and schedules it for tomorrow through the Schedule view's dialog; returns the job.</summary>
    Private Shared Function ScheduleNewJob(ByVal frm As frmManager) As Object
        Dim strJob As String = "Sched " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim objProject As FOXProject.CProject = NewProject(strJob)
        GetMember(frm, "ucJobView_FTMgr1").DoCmd_AddJob(strJob, objProject.FullPath, "", Nothing, objProject, New List(Of Integer), genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
        Dim objJob As Object = CType(GetMember(frm, "mobjSession").Jobs.Values, IEnumerable).Cast(Of Object).Single(Function(j) CStr(j.JobName) = strJob)
        WithModalsClosed(frm, Sub() GetMember(frm, "ucScheduleView_FTMgr1").DoCmd_AddScheduleItem(),
                         Sub(frmSeen)
                             ' This skips other windows, and also a dialog already closed with OK,
                             ' so the form is filled only once.
                             If Not TypeOf frmSeen Is frmScheduleItemJob OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                             Dim objLayout As Object = GetType(frmScheduleItemJob).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
                             ' The start date is tomorrow in the short date format the text box
                             ' parses. SchedulerQueuesTheJobAtItsTime later moves it to two
                             ' seconds from now.
                             objLayout.Control("txtStartDate").Text = Now.AddDays(1).ToShortDateString()
                             ' The job is picked by its ID as the tag.
                             objLayout.Control("cboJobsToAdd").SelectItemByTag(CStr(objJob.JobID), True)
                             GetType(frmScheduleItemJob).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                         End Sub)
        Return objJob
    End Function

    ''' <summary>A job scheduled in the Schedule view's dialog is listed and stored in FTManager.mdb.</summary>
    <Fact>
    Public Sub ScheduleViewStoresAScheduledJob()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objJob As Object = ScheduleNewJob(frm)
            Dim objStored As New DraroRa.CScheduleItems
            Assert.True(GetMember(frm, "mobjMgrConfig").ReadScheduleItems(objStored))
            ' The schedule item is stored under its job's name, and Single requires exactly one
            ' such item.
            Dim objItem As DraroRa.CScheduleItem = objStored.Values.Single(Function(s) s.ScheduleItemName = CStr(objJob.JobName))
            Assert.Equal(Now.Date.AddDays(1), objItem.StartDateTime.Date)
            ' The session's collection must hold the item under the ScheduleID that was stored.
            Assert.NotNull(GetMember(frm, "mobjSession").ScheduleItems.Schedule(objItem.ScheduleID))
        End Using
    End Sub

    ''' <summary>The scheduler starts a scheduled job at its time: the job is queued from the schedule.</summary>
    <Fact>
    Public Sub SchedulerQueuesTheJobAtItsTime()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objJob As Object = ScheduleNewJob(frm)
            ' This is the session's own collection, so the start time changed below is the one the
            ' scheduler reads.
            Dim objItems As DraroRa.CScheduleItems = GetMember(frm, "mobjSession").ScheduleItems
            Dim objItem As DraroRa.CScheduleItem = objItems.Values.Single(Function(s) s.ScheduleItemName = CStr(objJob.JobName))
            ' Tomorrow's start brought to two seconds from now, so the test need not wait a day.
            objItem.StartDateTime = Now.AddSeconds(2)
            Dim objQueue As Object = GetMember(frm, "mobjQueueItems")
            Dim dtmUntil As Date = Now.AddSeconds(15)
            ' The loop waits up to fifteen seconds, pumping messages, until a queue item carries
            ' the job's name.
            Do Until Now > dtmUntil OrElse CType(objQueue.Values, IEnumerable).Cast(Of Object).Any(Function(q) CStr(q.Nickname) = CStr(objJob.JobName))
                Application.DoEvents()
            Loop
            ' Single throws if the job was never queued, or was queued more than once.
            Dim objQueued As Object = CType(objQueue.Values, IEnumerable).Cast(Of Object).Single(Function(q) CStr(q.Nickname) = CStr(objJob.JobName))
            Assert.Equal(genmMgrSourceType.Schedule, CType(objQueued.SourceType, genmMgrSourceType))
        End Using
    End Sub

End Class
