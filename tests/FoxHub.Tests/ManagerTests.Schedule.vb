Imports System.Windows.Forms
Imports FoxHub
Imports FOXEnum

Partial Public Class ManagerTests

    ''' <summary>
    ''' Schedules a new job for tomorrow, shows the Schedule view on that day as the current view
    ''' (the licence leaves it blocked) and selects the schedule's row; returns the schedule.
    ''' </summary>
    Private Shared Function SelectNewSchedule(ByVal frm As frmManager) As DraroRa.CScheduleItem
        ' The schedule's grid row is found further down by this job's name, which the new schedule
        ' takes as its own.
        Dim objJob As Object = ScheduleNewJob(frm)
        Dim objView As Object = GetMember(frm, "ucScheduleView_FTMgr1")
        ' The hub's current-view field and the view's own property are set separately, so
        ' RefreshView runs with the view already in its Schedule screen.
        SetMember(frm, "mvenmCurrentMgrView", genmMgrView.ScheduleView)
        objView.CurrentMgrView = genmMgrView.ScheduleScreen
        ' Tomorrow is selected before RefreshView so that the grid is filled with that day's
        ' items, where the new schedule lies.
        objView.GetType().GetProperty("ccCalendar1", menmFLAGS).GetValue(objView).SelectDate(Now.Date.AddDays(1))
        objView.RefreshView()
        Dim objGrid As Object = objView.GetType().GetProperty("grdScheduledItems", menmFLAGS).GetValue(objView)
        ' Grid rows are 1-based, so RowCount 3 checks rows 1, 2 and 3; rows with no tag are
        ' skipped, and Single fails the test if no row or more than one row carries the job's
        ' name.
        Dim intRow As Integer = Enumerable.Range(1, CInt(objGrid.RowCount)).Single(Function(i) objGrid.GetRowTag(i) IsNot Nothing AndAlso CStr(objGrid.GetRowTag(i).ScheduleItemName) = CStr(objJob.JobName))
        objGrid.SetSelectedRow(intRow, False, True)
        ' The row's tag is the schedule item itself, so the tests read its ID, Active and JobIDs
        ' from the grid's own object.
        Return objGrid.GetRowTag(intRow)
    End Function

    Private Shared Sub ClickSchedulePopup(ByVal frm As frmManager, ByVal strKey As String)
        ' The popup item is clicked by its key through the hub's toolbar handler, and Pump follows
        ' so the click's work is done before the test goes on.
        CallMember(frm, "tbrMain_MenuItemClicked", strKey, "", False)
        Pump()
    End Sub

    Private Shared Function StoredSchedule(ByVal frm As frmManager, ByVal intScheduleID As Integer) As DraroRa.CScheduleItem
        ' A fresh collection is read from the hub's config store rather than the session's list,
        ' so the asserts check what was stored in FTManager.mdb.
        Dim objStored As New DraroRa.CScheduleItems
        Assert.True(GetMember(frm, "mobjMgrConfig").ReadScheduleItems(objStored))
        Return objStored.Schedule(intScheduleID)
    End Function

    ''' <summary>The popup's Enable item, unticked on an active schedule, disables it in FTManager.mdb.</summary>
    <Fact>
    Public Sub SchedulePopupDisableIsStored()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As DraroRa.CScheduleItem = SelectNewSchedule(frm)
            ' objItem.Active is passed to the menu so that Enable starts ticked on the new, active
            ' schedule; clicking it then unticks it.
            CallMember(frm, "ucScheduleView_FTMgr1_ShowContextMenu", Point.Empty, genmMgrView.Schedules, objItem.Active, 1)
            ClickSchedulePopup(frm, "mnuPopupScheduleItemsEnable")
            ' Both the stored copy and the session's list are checked, since either one alone
            ' could hold the change.
            Assert.False(StoredSchedule(frm, objItem.ScheduleID).Active)
            Assert.False(GetMember(frm, "mobjSession").ScheduleItems.Schedule(objItem.ScheduleID).Active)
        End Using
    End Sub

    ''' <summary>Edit opens the schedule's dialog on it; its changed start date is stored.</summary>
    <Fact>
    Public Sub SchedulePopupEditIsStored()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As DraroRa.CScheduleItem = SelectNewSchedule(frm)
            Dim strShown As String = Nothing
            WithModalsClosed(frm, Sub() ClickSchedulePopup(frm, "mnuPopupScheduleItemsEdit"),
                             Sub(frmSeen)
                                 ' Each modal reaches this handler; other forms, and a dialog
                                 ' already closed with OK, are left alone, so OK is clicked only
                                 ' once.
                                 If Not TypeOf frmSeen Is frmScheduleItemJob OrElse frmSeen.DialogResult = DialogResult.OK Then Exit Sub
                                 Dim objLayout As Object = GetType(frmScheduleItemJob).GetProperty("mobjFormLayoutEngine", menmFLAGS).GetValue(frmSeen)
                                 strShown = objLayout.Control("txtStartDate").Text
                                 objLayout.Control("txtStartDate").Text = Now.AddDays(2).ToShortDateString()
                                 GetType(frmScheduleItemJob).GetMethod("HandleOKClick", menmFLAGS).Invoke(frmSeen, Nothing)
                             End Sub)
            ' The dialog opened on the selected schedule, whose start date is tomorrow, as
            ' SelectNewSchedule chose.
            Assert.Equal(Now.AddDays(1).ToShortDateString(), strShown)
            Dim objStored As DraroRa.CScheduleItem = StoredSchedule(frm, objItem.ScheduleID)
            Assert.Equal(Now.Date.AddDays(2), objStored.StartDateTime.Date)
            ' Editing the date must leave the schedule's jobs as they were.
            Assert.Equal(objItem.JobIDs, objStored.JobIDs)
            Assert.Equal(Now.Date.AddDays(2), GetMember(frm, "mobjSession").ScheduleItems.Schedule(objItem.ScheduleID).StartDateTime.Date)
        End Using
    End Sub

    ''' <summary>Delete, answered Yes, removes the schedule from FTManager.mdb and from the scheduler's list.</summary>
    <Fact>
    Public Sub SchedulePopupDeleteRemovesIt()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As DraroRa.CScheduleItem = SelectNewSchedule(frm)
            ' Any modal that shows, the delete's question included, is answered Yes.
            WithModalsClosed(frm, Sub() ClickSchedulePopup(frm, "mnuPopupScheduleItemsDelete"), Sub(frmSeen) frmSeen.DialogResult = DialogResult.Yes)
            Assert.Null(StoredSchedule(frm, objItem.ScheduleID))
            Assert.Null(GetMember(frm, "mobjSession").ScheduleItems.Schedule(objItem.ScheduleID))
        End Using
    End Sub

    ''' <summary>Details lists the schedule's job by its ID and name.</summary>
    <Fact>
    Public Sub SchedulePopupDetailsListTheJob()
        Using frm As frmManager = StartHubBehindLicence()
            Dim objItem As DraroRa.CScheduleItem = SelectNewSchedule(frm)
            ' The schedule took its job's name; another name for the schedule tells the two apart.
            Dim strJob As String = objItem.ScheduleItemName
            objItem.ScheduleItemName = "Other " & strJob
            Dim lstTexts As New List(Of String)
            WithModalsClosed(frm, Sub() ClickSchedulePopup(frm, "mnuPopupScheduleItemsDetails"),
                             Sub(frmSeen)
                                 If Not TypeOf frmSeen Is frmDiag_Details_FTMgr Then Exit Sub
                                 Dim objDetails As Object = GetType(frmDiag_Details_FTMgr).GetProperty("grdMain", menmFLAGS).GetValue(frmSeen)
                                 ' Rows are read from 1 up to RowCount, taking column 2's text on
                                 ' each.
                                 lstTexts.AddRange(Enumerable.Range(1, CInt(objDetails.RowCount)).Select(Function(i) CStr(objDetails.GetCellText(i, 2))))
                             End Sub)
            ' For a job ID of 7 and the job name "Job abc", the line looked for is "Job ID [7]
            ' Name 'Job abc'".
            Assert.Contains("Job ID [" & objItem.JobIDs(1) & "] Name '" & strJob & "'", lstTexts)
        End Using
    End Sub

End Class
