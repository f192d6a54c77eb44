Imports System.Threading
Imports System.Windows.Forms
Imports FoxHubAPI
Imports FOXEnum

Partial Public Class ManagerTests

    ''' <summary>Sends an API request from a worker while this thread pumps messages (the hub answers through Invoke); returns the reply.</summary>
    Private Shared Function SendAPIRequest(ByVal venmType As genmFoxHubAPITransactionEventType, ByVal aryParams As Object()) As Object()
        Using objClient As New FoxHubAPIClient
            Dim objRequest As Task(Of Object) = Task.Run(Function() objClient.SendRequest(Environment.MachineName, venmType, aryParams))
            Do Until objRequest.IsCompleted
                Application.DoEvents()
            Loop
            Return CType(objRequest.Result, Object())
        End Using
    End Function

    ''' <summary>What the start does behind the licence for the queue: its assigned records read from FTManager.mdb's folder.</summary>
    Private Shared Function QueueBehindLicence(ByVal frm As frmManager) As DraroRa.CQueueItems
        Dim objQueue As DraroRa.CQueueItems = GetMember(frm, "mobjQueueItems")
        objQueue.AssignedRecordsDictionary.ConfigPath = GetMember(frm, "mobjMgrConfig").ConfigPath
        objQueue.AssignedRecordsDictionary.ReadAssignedRecordsFromTable()
        Return objQueue
    End Function

    ''' <summary>A job queued through the API is stored in FTManager.mdb; the reply's ID is the stored item's, and CheckQueueItemStatus finds it by that ID.</summary>
    <Fact>
    Public Sub APIQueuedJobIsStoredUnderTheRepliedID()
        Using frm As frmManager = StartHubBehindLicence()
            QueueBehindLicence(frm)
            Dim strJob As String = "API " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim objProject As FOXProject.CProject = NewProject(strJob)
            SetMember(frm, "mobjAPIListener", New CHubAPIListener)
            Try
                Dim intID As Integer = CInt(SendAPIRequest(genmFoxHubAPITransactionEventType.AddNewJobToQueue, New Object() {"1.0.0.0", strJob, objProject.FullPath, New List(Of Integer)})(1))
                Assert.True(intID > 0)
                Dim objStored As New DraroRa.CQueueItems
                Assert.True(GetMember(frm, "mobjMgrConfig").ReadQueueItems(objStored, GetMember(frm, "mobjSession").Bots))
                Assert.Equal(strJob, objStored.QueueItem(CStr(intID)).Nickname)
                Assert.True(CBool(SendAPIRequest(genmFoxHubAPITransactionEventType.CheckQueueItemStatus, New Object() {"1.0.0.0", intID})(1)))
            Finally
                CType(GetMember(frm, "mobjAPIListener"), CHubAPIListener).Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>Asking the status of a job queued through the API leaves it as it was: a job waiting for its delete date keeps it and is not run again.</summary>
    <Fact>
    Public Sub APIStatusCheckLeavesTheQueuedJobAsItWas()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objQueue As DraroRa.CQueueItems = QueueBehindLicence(frm)
            Dim strJob As String = "API " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim objProject As FOXProject.CProject = NewProject(strJob)
            SetMember(frm, "mobjAPIListener", New CHubAPIListener)
            Try
                Dim intID As Integer = CInt(SendAPIRequest(genmFoxHubAPITransactionEventType.AddNewJobToQueue, New Object() {"1.0.0.0", strJob, objProject.FullPath, New List(Of Integer)})(1))
                objQueue.QueueItem(CStr(intID)).DeletQueueItemAfterTimeSpan = True
                Assert.True(CBool(SendAPIRequest(genmFoxHubAPITransactionEventType.CheckQueueItemStatus, New Object() {"1.0.0.0", intID})(1)))
                Assert.True(objQueue.QueueItem(CStr(intID)).DeletQueueItemAfterTimeSpan)
            Finally
                CType(GetMember(frm, "mobjAPIListener"), CHubAPIListener).Dispose()
            End Try
        End Using
    End Sub

    ''' <summary>A project file holding only its mark, none of a project's contents: OpenProject throws on it.</summary>
    Private Shared Function NewDamagedProject(ByVal strJob As String) As String
        Dim strPath As String = IO.Path.Combine(IO.Path.GetTempPath(), strJob & ".rpa")
        Using objStream As New IO.FileStream(strPath, IO.FileMode.Create)
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(objStream, New Dictionary(Of String, Object) From {{"FOXProject", 1}})
        End Using
        Return strPath
    End Function

    ''' <summary>Sends the request to the hub's API; returns the reply's queue item ID, having checked that an item of strJob is queued exactly when that ID is not 0.</summary>
    Private Shared Function QueueThroughAPI(ByVal frm As frmManager, ByVal strJob As String, ByVal venmType As genmFoxHubAPITransactionEventType, ByVal aryParams As Object()) As Integer
        SetMember(frm, "mobjAPIListener", New CHubAPIListener)
        Try
            Dim intID As Integer = CInt(SendAPIRequest(venmType, aryParams)(1))
            Assert.Equal(intID <> 0, CType(GetMember(frm, "mobjQueueItems").Values, IEnumerable).Cast(Of Object).Any(Function(q) CStr(q.Nickname) = strJob))
            Return intID
        Finally
            CType(GetMember(frm, "mobjAPIListener"), CHubAPIListener).Dispose()
        End Try
    End Function

    ''' <summary>A job sent through the API on a project that throws as it opens is refused: the reply's ID is 0 and nothing is queued.</summary>
    <Fact>
    Public Sub APIRefusesAJobWhoseProjectThrowsOnOpening()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "API " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Assert.Equal(0, QueueThroughAPI(frm, strJob, genmFoxHubAPITransactionEventType.AddNewJobToQueue, New Object() {"1.0.0.0", strJob, NewDamagedProject(strJob), New List(Of Integer)}))
        End Using
    End Sub

    ''' <summary>A data job sent through the API on a project that throws as it opens is refused, though its CSV file converts: the reply's ID is 0 and nothing is queued.</summary>
    <Fact>
    Public Sub APIRefusesADataJobWhoseProjectThrowsOnOpening()
        Using frm As frmManager = StartHubBehindLicence()
            Dim strJob As String = "Data" & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim strProject As String = NewDamagedProject(strJob)
            Dim objTemplate As New FOXCore.CImportTemplate With {.InputDatabaseType = genmDataSourceType.dstCSV, .Delimiter = ",", .FieldNamesProvided = True,
                .InputFile = IO.Path.ChangeExtension(strProject, ".csv"), .LanguageEngine = New FOXLanguage.CLanguage, .SessionSettings = New FOXCore.CSessionSettings}
            IO.File.WriteAllText(objTemplate.InputFile, "Customer,Amount" & vbCrLf & "Ann,10" & vbCrLf)
            objTemplate.WriteTemplate(IO.Path.ChangeExtension(strProject, ".fdt"))
            Assert.Equal(0, QueueThroughAPI(frm, strJob, genmFoxHubAPITransactionEventType.AddNewBotProjectAndQueueAJob,
                New Object() {"1.0.0.0", strJob, strProject, New List(Of Integer), objTemplate.InputFile, IO.Path.ChangeExtension(strProject, ".fdt"), False}))
        End Using
    End Sub

    ''' <summary>The records a queue item hands to its bots are stored: the start's re-read finds those still out, not those returned.</summary>
    <Fact>
    Public Sub AssignedRecordsSurviveARead()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objQueue As DraroRa.CQueueItems = QueueBehindLicence(frm)
            Dim intQueueItemID As Integer = New Random().Next(100000, Integer.MaxValue)
            Dim objRecords As New DraroRa.CAssignedRecords With {.ConfigPath = objQueue.AssignedRecordsDictionary.ConfigPath}
            objRecords.AssignRecordToBot(intQueueItemID, 7, 1)
            objRecords.AssignRecordToBot(intQueueItemID, 8, 2)
            Try
                objRecords.RemoveAssignedRecord(intQueueItemID, 8)
                QueueBehindLicence(frm)
                Dim objRead As DraroRa.CAssignedRecords = objQueue.AssignedRecordsDictionary.AssignedRecords(intQueueItemID)
                Assert.Equal({7}, objRead.GetAssignedRecordIndexesAsList())
                Assert.Equal(7, objRead.AssignedRecordByBotID(1).AssignedRecordNumber)
            Finally
                objRecords.RemoveAssignedRecord(intQueueItemID, 7)
            End Try
        End Using
    End Sub

    ''' <summary>The ID of the bot "localhost" (no service runs there), added in the Bots view.</summary>
    Private Shared Function LocalhostBotID(ByVal frm As frmManager) As Integer
        GetMember(frm, "ucBotView_FTMgr1").DoCmd_AddBot("localhost", "", "", genmWindowsUser.NONE, 0)
        Return CType(GetMember(frm, "mobjSession").Bots.Values, IEnumerable).Cast(Of Object).First(Function(b) CStr(b.BotComputerName) = "localhost").BotID
    End Function

    ''' <summary>RunNewJob, its queue item given the bot "localhost"; returns the queue item.</summary>
    Private Shared Function RunNewJobOnABot(ByVal frm As frmManager, ByVal strJob As String) As DraroRa.CQueueItem
        Dim objItem As DraroRa.CQueueItem = RunNewJob(frm, strJob)
        objItem.BotIDs.Add(LocalhostBotID(frm))
        Return objItem
    End Function

    ''' <summary>Two jobs run from the Jobs view, listed in the Running view with its grid; returns the view.</summary>
    Private Shared Function RunningViewWith(ByVal frm As frmManager, ByRef objFirst As Object, ByRef objSecond As Object) As Object
        objFirst = RunNewJob(frm, "First " & Guid.NewGuid().ToString("N").Substring(0, 6))
        objSecond = RunNewJob(frm, "Second " & Guid.NewGuid().ToString("N").Substring(0, 6))
        Return ShowRunningView(frm)
    End Function

    ''' <summary>The Running view as the nav bar shows it, refreshed.</summary>
    Private Shared Function ShowRunningView(ByVal frm As frmManager) As Object
        CallMember(frm, "HandleMainNavBar_Click", genmMgrView.RunningScreen)
        Pump()
        Dim objView As Object = GetMember(frm, "ucRunningView_FTMgr1")
        objView.RefreshView(False)
        Return objView
    End Function

    Private Shared Function RowOf(ByVal objView As Object, ByVal objItem As Object) As Integer
        Dim objGrid As Object = objView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objView)
        Return Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) objGrid.GetRowTag(i) Is objItem)
    End Function

    Private Shared Sub SelectRow(ByVal objView As Object, ByVal objItem As Object)
        Dim objGrid As Object = objView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objView)
        objGrid.SetSelectedRow(RowOf(objView, objItem), False, True)
    End Sub

    ''' <summary>The Running view's move buttons put the selected item above or below its neighbour.</summary>
    <Fact>
    Public Sub RunningViewMovesTheSelectedItemUpAndDown()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objFirst As Object = Nothing, objSecond As Object = Nothing
            Dim objView As Object = RunningViewWith(frm, objFirst, objSecond)
            Dim objQueue As DraroRa.CQueueItems = GetMember(frm, "mobjQueueItems")
            Dim intFirst As Integer = CInt(objFirst.QueueItemID), intSecond As Integer = CInt(objSecond.QueueItemID)
            Dim fnOrder As Func(Of Integer) = Function() objQueue.Values.FindIndex(Function(q) q.QueueItemID = intSecond) - objQueue.Values.FindIndex(Function(q) q.QueueItemID = intFirst)
            Assert.True(fnOrder() > 0)
            SelectRow(objView, objQueue.QueueItem(CStr(intSecond)))
            objView.GetType().GetMethod("HandleMoveSelectedQueueItemUp", menmFLAGS).Invoke(objView, Nothing)
            Assert.True(fnOrder() < 0)
            SelectRow(objView, objQueue.QueueItem(CStr(intSecond)))
            objView.GetType().GetMethod("HandleMoveSelectedQueueItemDown", menmFLAGS).Invoke(objView, Nothing)
            Assert.True(fnOrder() > 0)
        End Using
    End Sub

    ''' <summary>A queue item ready to run shows the Ok status button, as the other waiting states do.</summary>
    <Fact>
    Public Sub RunningViewShowsAReadyItemAsOk()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As DraroRa.CQueueItem = RunNewJob(frm, "Ready " & Guid.NewGuid().ToString("N").Substring(0, 6))
            objItem.QueueItemRunState = genmMgrQueueItemRunState.Ready
            Dim objView As Object = ShowRunningView(frm)
            Dim objGrid As Object = objView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objView)
            Dim objCell As Object = objGrid.Cell(RowOf(objView, objItem), objGrid.ColumnNoByColumnKey("COLUMN_RUNVIEW_STATUS"))
            Assert.Equal(ValleMex.CGridCell.menmInfoButtonType.Ok, CType(objCell.InfoButtonType, ValleMex.CGridCell.menmInfoButtonType))
        End Using
    End Sub

    ''' <summary>A queue item stopped and then deleted through the Running view's popup is gone from the queue and from FTManager.mdb.</summary>
    <Fact>
    Public Sub RunningViewStopsAndDeletesAQueueItem()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objSecond As Object = RunNewJobOnABot(frm, "Stop " & Guid.NewGuid().ToString("N").Substring(0, 6))
            Dim objView As Object = ShowRunningView(frm)
            Dim intID As Integer = CInt(objSecond.QueueItemID)
            ' The queue thread the session starts behind the licence check.
            Dim objSession As Object = GetMember(frm, "mobjSession")
            objSession.QueueItemsThread.StartThread(objSession.Diag, objSession.QueueItems, objSession.Bots, objSession.ServiceClient)
            Try
                SelectRow(objView, objSecond)
                objView.DoCmd_StopSelectedQueueItem(Nothing, True)
                Dim dtmUntil As Date = Now.AddSeconds(10)
                Do Until CType(objSecond.QueueItemRunState, genmMgrQueueItemRunState) = genmMgrQueueItemRunState.Stopped OrElse Now > dtmUntil
                    Application.DoEvents()
                Loop
            Finally
                objSession.QueueItemsThread.StopThread()
            End Try
            Assert.Equal(genmMgrQueueItemRunState.Stopped, CType(objSecond.QueueItemRunState, genmMgrQueueItemRunState))
            SelectRow(objView, objSecond)
            CallMember(frm, "tbrMain_MenuItemClicked", GetType(frmManager).GetField("mstrPOPUPMENU_QUEUE_DELETE", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), "", False)
            Assert.False(CType(GetMember(frm, "mobjQueueItems"), DraroRa.CQueueItems).Contains(CStr(intID)))
            Assert.False(GetMember(frm, "mobjMgrConfig").QueueItemIDExists(intID))
        End Using
    End Sub

    ''' <summary>
    ''' A solo job its bot finished is written to the history as completed and, with the user's
    ''' auto-archive on, gets its delete date in FTManager.mdb.
    ''' </summary>
    <Fact>
    Public Sub CompletedJobGoesToTheHistoryWithItsDeleteDate()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objUser As FOXCore.CUser = GetMember(frm, "mobjSession").CurrentUser
            objUser.FTOPref(genmFTO.defPref_FH_RUNNING_AUTOARCH).SetValue(True)
            objUser.FTOPref(genmFTO.defPref_FH_RUNNING_AUTOARCHTIMER).SetValue("1")
            objUser.FTOPref(genmFTO.defPref_FH_RUNNING_AUTOARCHTIMERUNIT).SetValue(CInt(genmMgrTimeUnit.genmMgrTimeUnit_Days))
            Dim objItem As DraroRa.CQueueItem = RunNewJobOnABot(frm, "Done " & Guid.NewGuid().ToString("N").Substring(0, 6))
            ' What the bot thread does when the bot reports the solo run finished.
            objItem.QueueItemRunState = genmMgrQueueItemRunState.Success
            CType(GetMember(frm, "mobjQueueItems"), DraroRa.CQueueItems).RaiseEvent_QueueItemCompletedRecord(objItem)
            Pump()
            Dim objStored As New CDataProjectHistory With {.ConfigPath = CType(GetMember(frm, "mobjDataProjectHistory"), CDataProjectHistory).ConfigPath}
            objStored.ReadHistory()
            Assert.Equal(genmMgrQueueItemRunState.Completed, objStored.HistoryList.Single(Function(e) e.Name = objItem.Nickname).RunState)
            Dim objDB As Microsoft.Office.Interop.Access.Dao.Database = New Microsoft.Office.Interop.Access.Dao.DBEngine().OpenDatabase(GetMember(frm, "mobjMgrConfig").DatabasePath)
            Dim rst As Microsoft.Office.Interop.Access.Dao.Recordset = objDB.OpenRecordset("tblQueueItems", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
            Do Until CInt(rst.Fields("QueueItemID").Value) = objItem.QueueItemID
                rst.MoveNext()
            Loop
            Assert.Equal(Now.Date.AddDays(1), CDate(rst.Fields("DeleteDate").Value).Date)
            rst.Close() : objDB.Close()
        End Using
    End Sub

    ''' <summary>
    ''' A completed job under the user's auto-archive at the queue's next refresh: an interval that
    ''' is no d:h:m:s field (75 minutes) gives no delete time, so the job stays; Immediate removes
    ''' it, whatever number its disabled box still holds.
    ''' </summary>
    <Theory>
    <InlineData("75", genmMgrTimeUnit.genmMgrTimeUnit_Minutes, True)>
    <InlineData("3", genmMgrTimeUnit.defMgrTimeUnit_Immediate, False)>
    <InlineData("", genmMgrTimeUnit.defMgrTimeUnit_Immediate, False)>
    Public Sub CompletedJobIsArchivedByItsInterval(ByVal strInterval As String, ByVal venmUnit As genmMgrTimeUnit, ByVal blnKept As Boolean)
        Using frm As frmManager = StartHubBehindLicence()
            Dim objUser As FOXCore.CUser = GetMember(frm, "mobjSession").CurrentUser
            objUser.FTOPref(genmFTO.defPref_FH_RUNNING_AUTOARCH).SetValue(True)
            objUser.FTOPref(genmFTO.defPref_FH_RUNNING_AUTOARCHTIMER).SetValue(strInterval)
            objUser.FTOPref(genmFTO.defPref_FH_RUNNING_AUTOARCHTIMERUNIT).SetValue(CInt(venmUnit))
            Dim objItem As DraroRa.CQueueItem = RunNewJobOnABot(frm, "Arch " & Guid.NewGuid().ToString("N").Substring(0, 6))
            objItem.QueueItemRunState = genmMgrQueueItemRunState.Success
            Dim objQueue As DraroRa.CQueueItems = GetMember(frm, "mobjQueueItems")
            objQueue.RaiseEvent_QueueItemCompletedRecord(objItem)
            Pump()
            objQueue.RefreshQueueItems()
            Assert.Equal(blnKept, objQueue.Contains(CStr(objItem.QueueItemID)))
        End Using
    End Sub

    ''' <summary>Pause in the Running view holds the selected item; its status button then resumes it.</summary>
    <Fact>
    Public Sub RunningViewPausesAndResumesAQueueItem()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As DraroRa.CQueueItem = RunNewJobOnABot(frm, "Pause " & Guid.NewGuid().ToString("N").Substring(0, 6))
            Dim objView As Object = ShowRunningView(frm)
            Dim objSession As Object = GetMember(frm, "mobjSession")
            objSession.QueueItemsThread.StartThread(objSession.Diag, objSession.QueueItems, objSession.Bots, objSession.ServiceClient)
            Try
                SelectRow(objView, objItem)
                objView.DoCmd_PauseSelectedQueueItem(Nothing, True)
                Dim dtmUntil As Date = Now.AddSeconds(10)
                Do Until objItem.QueueItemRunState = genmMgrQueueItemRunState.Paused OrElse Now > dtmUntil
                    Application.DoEvents()
                Loop
                Thread.Sleep(500)
                Pump()
                Assert.Equal(genmMgrQueueItemRunState.Paused, objItem.QueueItemRunState)
                Dim lstStates As New List(Of genmMgrQueueItemRunState)
                AddHandler objItem.QueueItemRunStateChanged, Sub() lstStates.Add(objItem.QueueItemRunState)
                objView.GetType().GetMethod("ucGrid1_InfoButtonClicked", menmFLAGS).Invoke(objView, {Nothing, EventArgs.Empty, RowOf(objView, objItem), 1})
                Assert.Contains(genmMgrQueueItemRunState.QueueItemRunState_Resume, lstStates.ToArray())
            Finally
                objSession.QueueItemsThread.StopThread()
            End Try
        End Using
    End Sub

    ''' <summary>Pause and Stop in the Running view: their workers read the list under its lock, which the UI thread adds to it under, so nothing is sent while an add holds it.</summary>
    <Fact>
    Public Sub RunningViewWorkersWaitForTheAddsLock()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objPause As DraroRa.CQueueItem = RunNewJobOnABot(frm, "Pause " & Guid.NewGuid().ToString("N").Substring(0, 6))
            Dim objStop As DraroRa.CQueueItem = RunNewJob(frm, "Stop " & Guid.NewGuid().ToString("N").Substring(0, 6))
            objStop.BotIDs.Add(objPause.BotIDs(0))
            Dim objView As Object = ShowRunningView(frm)
            Dim objSession As Object = GetMember(frm, "mobjSession")
            objSession.QueueItemsThread.StartThread(objSession.Diag, objSession.QueueItems, objSession.Bots, objSession.ServiceClient)
            Try
                For Each objCase In {Tuple.Create(objPause, "mlstQueueItemToPause", genmMgrQueueItemRunState.Paused), Tuple.Create(objStop, "mlstQueueItemToStop", genmMgrQueueItemRunState.Stopped)}
                    ' The list the click adds to is made ahead, so its lock can be held before the click.
                    Dim objLock As New List(Of Integer)
                    objView.GetType().GetField(objCase.Item2, menmFLAGS).SetValue(objView, objLock)
                    SelectRow(objView, objCase.Item1)
                    Monitor.Enter(objLock)
                    Try
                        If objCase.Item1 Is objPause Then objView.DoCmd_PauseSelectedQueueItem(Nothing, True) Else objView.DoCmd_StopSelectedQueueItem(Nothing, True)
                        Thread.Sleep(500)
                        Assert.NotEqual(objCase.Item3, objCase.Item1.QueueItemRunState)
                    Finally
                        Monitor.Exit(objLock)
                    End Try
                    Dim dtmUntil As Date = Now.AddSeconds(10)
                    Do Until objCase.Item1.QueueItemRunState = objCase.Item3 OrElse Now > dtmUntil
                        Application.DoEvents()
                    Loop
                    Assert.Equal(objCase.Item3, objCase.Item1.QueueItemRunState)
                Next
            Finally
                objSession.QueueItemsThread.StopThread()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Pause and Stop on the Bots view's queue item panel, for an item whose start failed (so its
    ''' state and the panel's refresh stay as they were): each worker has the panel's own thread
    ''' give its button the paused or stopped look.
    ''' </summary>
    <Fact>
    Public Sub QueueItemPanelWorkersSetTheButtonOnItsThread()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As DraroRa.CQueueItem = RunNewJobOnABot(frm, "Panel " & Guid.NewGuid().ToString("N").Substring(0, 6))
            Dim objRunningView As Object = ShowRunningView(frm)
            objRunningView.GetType().GetMethod("HandleRowDoubleClicked", menmFLAGS).Invoke(objRunningView, {RowOf(objRunningView, objItem)})
            objItem.QueueItemRunState = genmMgrQueueItemRunState.MgrQueueItemRunStateStartFailed
            Pump()
            Dim objBotView As Object = GetMember(frm, "ucBotView_FTMgr1")
            Dim objPanel As Object = objBotView.GetType().GetProperty("ucQueueItemView1", menmFLAGS).GetValue(objBotView)
            Dim objButton As Control = objPanel.GetType().GetProperty("ccInfoButton1", menmFLAGS).GetValue(objPanel)
            Dim lstOffThread As New List(Of Boolean)
            AddHandler objButton.TextChanged, Sub() lstOffThread.Add(objButton.InvokeRequired)
            Dim objSession As Object = GetMember(frm, "mobjSession")
            objSession.QueueItemsThread.StartThread(objSession.Diag, objSession.QueueItems, objSession.Bots, objSession.ServiceClient)
            Try
                For Each objCase In {Tuple.Create("DoCmd_PauseQueueItem", "mobjPauseQueueItemsThread", "GRID_INFOBUTTON_PAUSED"), Tuple.Create("DoCmd_StopQueueItem", "mobjStopQueueItemsThread", "GRID_INFOBUTTON_STOPPED")}
                    CallByName(objPanel, objCase.Item1, CallType.Method)
                    Dim objWorker As Thread = objPanel.GetType().GetField(objCase.Item2, menmFLAGS).GetValue(objPanel)
                    Do While objWorker.IsAlive
                        Application.DoEvents()
                    Loop
                    Assert.Equal(CStr(objSession.LanguageEngine.Lang(objCase.Item3, genmLanguage.English)), objButton.Text)
                Next
                Assert.DoesNotContain(True, lstOffThread)
            Finally
                objSession.QueueItemsThread.StopThread()
            End Try
        End Using
    End Sub

    ''' <summary>An application requeues its stopped queue item through the API: the item runs again.</summary>
    <Fact>
    Public Sub APIRequeuesAStoppedItem()
        Using frm As frmManager = StartHubBehindLicence()
            QueueBehindLicence(frm)
            Dim strJob As String = "Requeue " & Guid.NewGuid().ToString("N").Substring(0, 6)
            Dim objProject As FOXProject.CProject = NewProject(strJob)
            Dim objSession As Object = GetMember(frm, "mobjSession")
            objSession.QueueItemsThread.StartThread(objSession.Diag, objSession.QueueItems, objSession.Bots, objSession.ServiceClient)
            SetMember(frm, "mobjAPIListener", New CHubAPIListener)
            Try
                Dim intID As Integer = CInt(SendAPIRequest(genmFoxHubAPITransactionEventType.AddNewJobToQueue, New Object() {"1.0.0.0", strJob, objProject.FullPath, New List(Of Integer) From {LocalhostBotID(frm)}})(1))
                Dim objItem As DraroRa.CQueueItem = CType(GetMember(frm, "mobjQueueItems"), DraroRa.CQueueItems).QueueItem(CStr(intID))
                objSession.QueueItemsThread.StopQueueItem(intID)
                Assert.Equal(genmMgrQueueItemRunState.Stopped, objItem.QueueItemRunState)
                Dim lstStates As New List(Of genmMgrQueueItemRunState)
                AddHandler objItem.QueueItemRunStateChanged, Sub() lstStates.Add(objItem.QueueItemRunState)
                Assert.True(CBool(SendAPIRequest(genmFoxHubAPITransactionEventType.RequeueQueueItem, New Object() {"1.0.0.0", intID})(1)))
                ' It waits to run, so its thread takes it up again, where a start once left it Loaded.
                Assert.Contains(genmMgrQueueItemRunState.WaitingToRun, lstStates.ToArray())
            Finally
                CType(GetMember(frm, "mobjAPIListener"), CHubAPIListener).Dispose()
                objSession.QueueItemsThread.StopThread()
            End Try
        End Using
    End Sub

    ''' <summary>Details in the Running view's popup opens the selected item's workspace.</summary>
    <Fact>
    Public Sub RunningViewPopupDetailsOpensTheItemsWorkspace()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As DraroRa.CQueueItem = RunNewJobOnABot(frm, "Details " & Guid.NewGuid().ToString("N").Substring(0, 6))
            Dim objView As Object = ShowRunningView(frm)
            SelectRow(objView, objItem)
            CallMember(frm, "tbrMain_MenuItemClicked", GetType(frmManager).GetField("mstrPOPUPMENU_QUEUE_DETAILS", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), "", False)
            Pump()
            Assert.Equal(genmMgrView.Queue_Item_Workspace, CType(GetMember(frm, "mvenmCurrentMgrView"), genmMgrView))
            Dim objWorkspace As Object = GetMember(frm, "ucQueueItemView_FTMgr1")
            Assert.Same(objItem, objWorkspace.QueueItem)
            Assert.True(CBool(objWorkspace.Visible))
        End Using
    End Sub

    ''' <summary>Add bot in a queue item's workspace gives the item the bot picked in its dialog.</summary>
    <Fact>
    Public Sub WorkspaceAddsABotToTheQueueItem()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As DraroRa.CQueueItem = RunNewJobOnABot(frm, "AddBot " & Guid.NewGuid().ToString("N").Substring(0, 6))
            GetMember(frm, "ucBotView_FTMgr1").DoCmd_AddBot("127.0.0.1", "", "", genmWindowsUser.NONE, 0)
            Dim intBotID As Integer = CType(GetMember(frm, "mobjSession").Bots.Values, IEnumerable).Cast(Of Object).First(Function(b) CStr(b.BotComputerName) = "127.0.0.1").BotID
            CallMember(frm, "SwitchView", genmMgrView.Queue_Item_Workspace, objItem)
            WithModalsClosed(frm, Sub() CallMember(frm, "ucQueueItemView1_QueueItemAddBot", objItem, Nothing),
                             Sub(frmSeen)
                                 If Not TypeOf frmSeen Is frmAddBot OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                 Dim objLayout As Object = GetType(frmAddBot).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
                                 objLayout.Control("cboAddBot").SelectItemByTag(intBotID, True)
                                 GetType(frmAddBot).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                             End Sub)
            Assert.Contains(intBotID, objItem.BotIDs)
        End Using
    End Sub

End Class
