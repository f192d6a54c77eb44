' Waits for FOXSession to compile CSession, CRun, CMgrSession (and DraroRa's CJob/CScheduleItem for the hub
' store): the #If lines go then. Checked against a temporary full build of the part.
#If SESSION_BUILDS Then
Imports System.IO
Imports DraroRa
Imports FOXEnum
Imports FOXSession

Public Class HubStoreTests

    Private Shared Function HubSession() As CMgrSession
        Dim objSession As New CMgrSession(New FOXDiag.CDiag)
        objSession.MgrConfig.ConfigPath = Path.Combine(Path.GetTempPath(), "foxhub-" & Guid.NewGuid.ToString("N"))
        Return objSession
    End Function

    <Fact>
    Public Sub JobAndScheduleAreStoredEditedAndRemoved()
        Using objSession As CMgrSession = HubSession()
            Dim objConfig As CMgrConfig = objSession.MgrConfig
            Dim intJobID As Integer, blnExists As Boolean
            Assert.True(objConfig.SaveJobToJobsTableAndGetJobID("Invoices", genmMgrJobType.DataJob, "/b/inv.fox", "/d/inv.mdb!T", intJobID, blnExists))
            Assert.False(blnExists)
            Dim objJob As New CJob("Invoices", intJobID, Nothing, Nothing, New List(Of Integer) From {2, 4}) With {
                .JobType = genmMgrJobType.DataJob, .FullProjectPath = "/b/inv2.fox", .FullDatabasePath = "/d/inv.mdb!T", .Notes = "monthly", .StartupTaskID = 3}
            Assert.True(objConfig.SaveEditedJobValues(objJob))
            Dim objJobs As New CJobs
            Assert.True(objConfig.ReadJobs(objJobs))
            Dim objRead As CJob = objJobs(intJobID.ToString)
            Assert.Equal("/b/inv2.fox", objRead.FullProjectPath)
            Assert.Equal({2, 4}, objRead.BotIDs)
            Assert.Equal(3, objRead.StartupTaskID)
            Assert.True(objConfig.SaveJobToJobsTableAndGetJobID("invoices ", genmMgrJobType.DataJob, "", "", intJobID, blnExists))
            Assert.True(blnExists)

            Dim objSchedule As New CScheduleItem With {.ScheduleItemName = "Nightly", .Monday = True, .StartDateTime = #2026-01-05 22:00#, .NumberOfRuns = "3"}
            objSchedule.JobIDs.Add(intJobID, "Invoices")
            Assert.True(objConfig.SaveScheduleItemToScheduleItemsTable(objSchedule))
            objSchedule.Notes = "weekdays"
            Assert.True(objConfig.UpdateScheduleItem(objSchedule))
            Assert.True(objConfig.ReadScheduleItems(objSession.ScheduleItems))
            With objSession.ScheduleItems(objSchedule.ScheduleID)
                Assert.Equal("weekdays", .Notes)
                Assert.Equal(#2026-01-05 22:00#, .StartDateTime)
                Assert.Equal("Invoices", .JobIDs(intJobID))
            End With

            Assert.True(objConfig.RemoveScheduleItem(objSchedule))
            Assert.True(objConfig.RemoveJob(objJob))
            objJobs = New CJobs
            Dim objSchedules As New CScheduleItems
            Assert.True(objConfig.ReadJobs(objJobs) AndAlso objConfig.ReadScheduleItems(objSchedules))
            Assert.Empty(objJobs)
            Assert.Empty(objSchedules)
        End Using
    End Sub
End Class
#End If
