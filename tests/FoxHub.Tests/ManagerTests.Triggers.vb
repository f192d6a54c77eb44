Imports System.Reflection
Imports System.Windows.Forms
Imports FoxHub
Imports FOXEnum

Partial Public Class ManagerTests

    ''' <summary>
    ''' Adds a solo job (the type the trigger dialogs list) and a trigger for it through the Triggers view's add command and its dialog, whose fields
    ''' are filled so its validation passes; returns the stored trigger.
    ''' </summary>
    Private Shared Function AddTriggerThroughTheDialog(ByVal frm As frmManager, ByVal venmType As genmMgrTriggerType) As DraroRa.CTriggerItem
        Dim strFolder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "trig" & Guid.NewGuid().ToString("N"))).FullName
        Dim strName As String = "Trig " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim objProject As FOXProject.CProject = NewProject(strName)
        Dim objJobView As Object = GetMember(frm, "ucJobView_FTMgr1")
        objJobView.DoCmd_AddJob(strName, objProject.FullPath, "", Nothing, objProject, New List(Of Integer),
                                genmMgrJobType.Solo, genmDataSourceType.Unknown, "", 0)
        Dim objJob As Object = CType(GetMember(frm, "mobjSession").Jobs.Values, IEnumerable).Cast(Of Object).Single(Function(j) CStr(j.JobName) = strName)
        Dim objView As Object = GetMember(frm, "ucTriggerView_FTMgr1")
        ' The view the nav bar would show (the licence leaves it blocked).
        objView.CurrentMgrView = genmMgrView.TriggerScreen
        ' This guards against filling twice. The timer in WithModalsClosed ticks every 200 ms, and
        ' a dialog can still be listed in OpenForms on a later tick after its OK click.
        Dim blnFilled As Boolean = False
        ' DoCmd_AddTrigger shows its dialog modally, so the fill below runs from a timer tick
        ' inside that modal loop. The 1 passed here is handed on unchanged.
        WithModalsClosed(frm, Sub() objView.DoCmd_AddTrigger(venmType, 1),
                         Sub(frmSeen)
                             ' Only the first file or idle trigger dialog is filled. Any other
                             ' window that opens, such as a message box, is still closed by
                             ' WithModalsClosed, but left untouched.
                             If blnFilled OrElse Not (TypeOf frmSeen Is frmTrigger_File OrElse TypeOf frmSeen Is frmTrigger_Idle) Then Exit Sub
                             blnFilled = True
                             ' The dialog's layout engine is a non-public property read through
                             ' reflection with the shared flags. Its Control lookup by name
                             ' reaches each field of the dialog.
                             Dim objLayout As Object = frmSeen.GetType().GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
                             objLayout.Control("txtName").Text = strName
                             ' The job picker is set by tag to this job's ID. That makes the
                             ' stored trigger point at the job, which the last assertion checks.
                             objLayout.Control("txtJob").SelectItemByTag(CStr(objJob.JobID), True)
                             If venmType = genmMgrTriggerType.File_Trigger Then
                                 ' The file pattern matches the .txt files the tests below drop.
                                 ' The trigger watches this run's own folder and moves matched
                                 ' files to its "done" subfolder, which
                                 ' FileDroppedInTheFolderQueuesTheTriggersJob looks in.
                                 objLayout.Control("txtFile").Text = "*.txt"
                                 objLayout.Control("txtLookIn").Text = strFolder
                                 objLayout.Control("txtMoveTo").Text = IO.Path.Combine(strFolder, "done")
                             Else
                                 ' One second, the shortest setting.
                                 ' IdleTriggerQueuesItsJobAfterItsIdleTime asserts that the stored
                                 ' IdleTriggerTime is 1.
                                 objLayout.Control("txtIdleTime").Text = "1"
                                 objLayout.Control("cboIdleTime").SelectItemByTag(CStr(genmIdleTriggerTimeType.SECONDS), True)
                             End If
                             ' Invoking the OK handler directly runs the dialog's own validation
                             ' and save. WithModalsClosed then closes the form on the same tick.
                             frmSeen.GetType().GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                         End Sub)
        ' Triggers are read back from the config store rather than the session. This proves the
        ' trigger was written, not only held in memory.
        Dim objStored As New DraroRa.CTriggerItems
        Assert.True(GetMember(frm, "mobjMgrConfig").ReadTriggerItems(objStored))
        Dim objTrigger As DraroRa.CTriggerItem = objStored.Values.Single(Function(t) t.TriggerItemName = strName)
        ' JobIDs is keyed by job ID and holds the job's name. The entry for this job's ID must
        ' hold the name the job was given.
        Assert.Equal(CStr(objJob.JobName), objTrigger.JobIDs(CInt(objJob.JobID)))
        Return objTrigger
    End Function

    ''' <summary>Starts the session's trigger thread, as the session's start does past the licence check, and runs the call.</summary>
    Private Shared Sub WithTriggerThread(ByVal frm As frmManager, ByVal objCall As Action)
        ' The thread is started by hand on the session the form holds. StartHubBehindLicence does
        ' not start it.
        Dim objSession As Object = GetMember(frm, "mobjSession")
        objSession.TriggerItemsThread.Win32Helper = objSession.FTWin32Helper
        ' The thread gets the session's own TriggerItems collection. This is the same collection
        ' the Delete test checks and that the form's Enable and Disable act on.
        objSession.TriggerItemsThread.StartThread(objSession.Diag, objSession.TriggerItems, objSession.ServiceClient)
        Try
            objCall()
        Finally
            ' Stopped in Finally, so a failed assertion inside the call still leaves no trigger
            ' thread running into the next test.
            objSession.TriggerItemsThread.StopThread()
        End Try
    End Sub

    ''' <summary>Waits for the job of the trigger to be queued by it; returns the queue item or Nothing.</summary>
    Private Shared Function WaitForTriggerQueueItem(ByVal frm As frmManager, ByVal objTrigger As DraroRa.CTriggerItem, ByVal intSeconds As Integer) As Object
        Dim objQueue As Object = GetMember(frm, "mobjQueueItems")
        ' The loop polls until a matching queue item appears or the deadline passes. For example,
        ' 20 seconds at 50 ms per pass gives about 400 checks. The condition is tested at the
        ' bottom, so even 0 seconds gets one check.
        Dim dtmUntil As Date = Now.AddSeconds(intSeconds)
        Do
            ' DoEvents lets the form handle queued messages between checks. This lets queue items
            ' that reach the form through its message loop arrive.
            Application.DoEvents()
            For Each objItem As Object In CType(objQueue.Values, IEnumerable)
                ' Items are matched on the trigger ID they record, not on the job name. Each
                ' trigger helper call uses its own job, but the ID ties the item to the trigger
                ' that fired.
                If CInt(objItem.TriggerItemID) = objTrigger.TriggerItemID Then Return objItem
            Next
            Threading.Thread.Sleep(50)
        Loop While Now < dtmUntil
        Return Nothing
    End Function

    ''' <summary>Selects the trigger's row in the Triggers view, the view the hub shows.</summary>
    Private Shared Sub SelectTrigger(ByVal frm As frmManager, ByVal objTrigger As DraroRa.CTriggerItem)
        ' The current-view field is set directly. The licence refuses the nav-bar path to the
        ' trigger screen here, as GatedViewsShowTheBlockedFeatureMessage shows.
        SetMember(frm, "mvenmCurrentMgrView", genmMgrView.TriggersView)
        Dim objView As Object = GetMember(frm, "ucTriggerView_FTMgr1")
        Dim objGrid As Object = objView.GetType().GetProperty("ucGrid1", menmFLAGS).GetValue(objView)
        ' Grid rows are counted from 1, and each row's tag carries a trigger. Single fails the
        ' test unless the trigger is listed exactly once; that row becomes the selection the popup
        ' commands act on.
        objGrid.SetSelectedRow(Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) CInt(objGrid.GetRowTag(i).TriggerItemID) = objTrigger.TriggerItemID), False, True)
    End Sub

    ''' <summary>The popup's Disable (F9) and Enable switch the selected trigger off and on in FTManager.mdb.</summary>
    <Fact>
    Public Sub TriggerPopupDisablesAndEnablesTheStoredTrigger()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objTrigger As DraroRa.CTriggerItem = AddTriggerThroughTheDialog(frm, genmMgrTriggerType.File_Trigger)
            Try
                SelectTrigger(frm, objTrigger)
                ' Disable runs first, then Enable, each checked against a fresh read of the store.
                ' "mnuPopupTriggerItemsDisable".EndsWith("Disable") is True, so Disabled must be
                ' True after the first pass and False after the second.
                For Each strItem As String In {"mnuPopupTriggerItemsDisable", "mnuPopupTriggerItemsEnable"}
                    ' The menu handler is called the way the toolbar's click would call it: item
                    ' name, empty second argument, False.
                    CallMember(frm, "tbrMain_MenuItemClicked", strItem, "", False)
                    Dim objStored As New DraroRa.CTriggerItems
                    GetMember(frm, "mobjMgrConfig").ReadTriggerItems(objStored)
                    Assert.Equal(strItem.EndsWith("Disable"), objStored.TriggerItem(objTrigger.TriggerItemID).Disabled)
                Next
            Finally
                ' The trigger is removed in Finally, so hubs started by later tests do not load
                ' and arm it.
                RemoveStoredTrigger(frm, objTrigger)
            End Try
        End Using
    End Sub

    ''' <summary>The popup's Edit... opens the trigger's dialog; its changed folder is stored.</summary>
    <Fact>
    Public Sub TriggerPopupEditStoresTheChangedFolder()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objTrigger As DraroRa.CTriggerItem = AddTriggerThroughTheDialog(frm, genmMgrTriggerType.File_Trigger)
            Try
                SelectTrigger(frm, objTrigger)
                ' Appending "2" gives a folder that differs from the stored one. The first
                ' assertion below can only pass if the edit was saved.
                Dim strFolder As String = objTrigger.FolderToLookIn & "2"
                WithModalsClosed(frm, Sub() CallMember(frm, "tbrMain_MenuItemClicked", "mnuPopupTriggerItemsEdit", "", False),
                                 Sub(frmSeen)
                                     ' This skips other windows, and also a dialog whose
                                     ' DialogResult is already OK, so one still listed after its
                                     ' OK click is not edited again.
                                     If Not TypeOf frmSeen Is frmTrigger_File OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                     GetType(frmTrigger_File).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen).Control("txtLookIn").Text = strFolder
                                     GetType(frmTrigger_File).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                                 End Sub)
                Dim objStored As New DraroRa.CTriggerItems
                GetMember(frm, "mobjMgrConfig").ReadTriggerItems(objStored)
                Assert.Equal(strFolder, objStored.TriggerItem(objTrigger.TriggerItemID).FolderToLookIn)
                ' The unchanged name shows that the edit rewrote this record's folder and kept its
                ' other fields.
                Assert.Equal(objTrigger.TriggerItemName, objStored.TriggerItem(objTrigger.TriggerItemID).TriggerItemName)
            Finally
                RemoveStoredTrigger(frm, objTrigger)
            End Try
        End Using
    End Sub

    ''' <summary>The popup's Delete, confirmed, removes the trigger from the view and FTManager.mdb.</summary>
    <Fact>
    Public Sub TriggerPopupDeleteRemovesTheStoredTrigger()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objTrigger As DraroRa.CTriggerItem = AddTriggerThroughTheDialog(frm, genmMgrTriggerType.File_Trigger)
            SelectTrigger(frm, objTrigger)
            WithModalsClosed(frm, Sub() CallMember(frm, "tbrMain_MenuItemClicked", "mnuPopupTriggerItemsDelete", "", False),
                             Sub(frmSeen)
                                 ' The confirmation's Yes button is found by its DialogResult or
                                 ' by its caption with the accelerator removed ("&Yes" becomes
                                 ' "Yes"). Windows without such a button are just closed by
                                 ' WithModalsClosed.
                                 Dim btnYes As Button = FindAll(Of Button)(frmSeen).FirstOrDefault(Function(b) b.DialogResult = DialogResult.Yes OrElse b.Text.Replace("&", "") = "Yes")
                                 If btnYes IsNot Nothing Then btnYes.PerformClick()
                             End Sub)
            Dim objStored As New DraroRa.CTriggerItems
            GetMember(frm, "mobjMgrConfig").ReadTriggerItems(objStored)
            ' No cleanup runs here, since the test itself deletes the trigger. It must be gone
            ' both from the store and from the session's collection.
            Assert.Null(objStored.TriggerItem(objTrigger.TriggerItemID))
            Assert.Null(GetMember(frm, "mobjSession").TriggerItems.TriggerItem(objTrigger.TriggerItemID))
        End Using
    End Sub

    Private Shared Function FindAll(Of T As Control)(ByVal ctlParent As Control) As IEnumerable(Of T)
        ' This is a recursive, depth-first search. Each control yields itself if it is a T, then
        ' everything below it. Unlike Find, it returns every match, and it does so lazily, as the
        ' caller enumerates.
        Return ctlParent.Controls.Cast(Of Control).SelectMany(Function(c) If(TypeOf c Is T, {DirectCast(c, T)}, Enumerable.Empty(Of T)).Concat(FindAll(Of T)(c)))
    End Function

    ''' <summary>A file dropped in the folder of a file trigger that the hub loaded from FTManager.mdb is moved on and the trigger's job is queued.</summary>
    <Fact>
    Public Sub FileDroppedInTheFolderQueuesTheTriggersJob()
        ' Declared outside the first Using, so the trigger outlives the hub that created it.
        Dim objTrigger As DraroRa.CTriggerItem
        Using frm As frmManager = StartHubBehindLicence()
            objTrigger = AddTriggerThroughTheDialog(frm, genmMgrTriggerType.File_Trigger)
        End Using
        ' The second hub knows the trigger only through LoadTriggerItems in StartHubBehindLicence.
        ' This shows that a trigger read back from FTManager.mdb still fires.
        Using frm As frmManager = StartHubBehindLicence()
            Try
                WithTriggerThread(frm, Sub()
                                           ' "orders.txt" matches the *.txt pattern the helper
                                           ' stored for this trigger.
                                           IO.File.WriteAllText(IO.Path.Combine(objTrigger.FolderToLookIn, "orders.txt"), "1")
                                           Dim objQueued As Object = WaitForTriggerQueueItem(frm, objTrigger, 20)
                                           Assert.NotNull(objQueued)
                                           Assert.Equal(genmMgrSourceType.Trigger, CType(objQueued.SourceType, genmMgrSourceType))
                                       End Sub)
                ' This is checked after WithTriggerThread has stopped the thread. The dropped file
                ' must then sit in the trigger's move-to folder.
                Assert.True(IO.File.Exists(IO.Path.Combine(objTrigger.FolderToMoveTo, "orders.txt")))
            Finally
                RemoveStoredTrigger(frm, objTrigger)
            End Try
        End Using
    End Sub

    ''' <summary>An idle trigger with the dialog's shortest idle time queues its job once the machine has been idle that long.</summary>
    <Fact>
    Public Sub IdleTriggerQueuesItsJobAfterItsIdleTime()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objTrigger As DraroRa.CTriggerItem = AddTriggerThroughTheDialog(frm, genmMgrTriggerType.Idle_Trigger)
            Try
                ' The 1 comes from the helper's txtIdleTime entry, stored in the seconds unit.
                Assert.Equal(1, objTrigger.IdleTriggerTime)
                WithTriggerThread(frm, Sub() Assert.NotNull(WaitForTriggerQueueItem(frm, objTrigger, 20)))
            Finally
                RemoveStoredTrigger(frm, objTrigger)
            End Try
        End Using
    End Sub

    ''' <summary>Disabling a trigger stops only its own thread: the other trigger still fires, and the disabled one fires again once enabled.</summary>
    <Fact>
    Public Sub DisablingATriggerLeavesTheOthersRunning()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objFirst As DraroRa.CTriggerItem = AddTriggerThroughTheDialog(frm, genmMgrTriggerType.File_Trigger)
            Dim objSecond As DraroRa.CTriggerItem = AddTriggerThroughTheDialog(frm, genmMgrTriggerType.File_Trigger)
            Try
                WithTriggerThread(frm, Sub()
                                           Dim dtmUntil As Date = Now.AddSeconds(10)
                                           ' Waits up to ten seconds for TriggerItemsThread to
                                           ' report a count of 2, one per trigger added above. On
                                           ' timeout the loop just falls through, and the
                                           ' assertions below decide.
                                           Do Until CInt(GetMember(frm, "mobjSession").TriggerItemsThread.Count) = 2 OrElse Now > dtmUntil
                                               Threading.Thread.Sleep(50)
                                           Loop
                                           SelectTrigger(frm, objSecond)
                                           ' Only the second trigger is disabled, so a file in the
                                           ' first trigger's folder must still queue its job.
                                           CallMember(frm, "tbrMain_MenuItemClicked", "mnuPopupTriggerItemsDisable", "", False)
                                           IO.File.WriteAllText(IO.Path.Combine(objFirst.FolderToLookIn, "a.txt"), "1")
                                           Assert.NotNull(WaitForTriggerQueueItem(frm, objFirst, 20))
                                           CallMember(frm, "tbrMain_MenuItemClicked", "mnuPopupTriggerItemsEnable", "", False)
                                           ' b.txt is written only after Enable. The second
                                           ' trigger's job being queued then shows the trigger is
                                           ' armed again.
                                           IO.File.WriteAllText(IO.Path.Combine(objSecond.FolderToLookIn, "b.txt"), "1")
                                           Assert.NotNull(WaitForTriggerQueueItem(frm, objSecond, 20))
                                       End Sub)
            Finally
                ' Both triggers are removed in Finally, whether or not the assertions passed.
                RemoveStoredTrigger(frm, objFirst)
                RemoveStoredTrigger(frm, objSecond)
            End Try
        End Using
    End Sub

    ''' <summary>Leaves FTManager.mdb without the test's trigger, so no later hub arms it.</summary>
    Private Shared Sub RemoveStoredTrigger(ByVal frm As frmManager, ByVal objTrigger As DraroRa.CTriggerItem)
        GetMember(frm, "mobjMgrConfig").RemoveTrigger(objTrigger)
    End Sub

End Class
