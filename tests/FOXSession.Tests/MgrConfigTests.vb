Imports System.IO
Imports DraroRa
Imports FOXEnum
Imports FOXSession

Public Class MgrConfigTests

    ''' <summary>
    ''' Each call makes a config with its own folder under the temp path, so tests do not share a
    ''' database.
    ''' </summary>
    Private Shared Function NewConfig() As CMgrConfig
        ' The config gets a new, empty CBots, which is passed to the queue item and the reader
        ' below.
        Dim objConfig As New CMgrConfig With {.Bots = New CBots}
        objConfig.ConfigPath = Path.Combine(Path.GetTempPath(), "foxsession-" & Guid.NewGuid.ToString("N"))
        Return objConfig
    End Function

    <Fact>
    Public Sub QueueItemIsStoredReadUpdatedAndRemoved()
        Dim objConfig As CMgrConfig = NewConfig()
        ' Setting ConfigPath is enough for the database file to exist; no other call comes before
        ' this check.
        Assert.True(File.Exists(objConfig.DatabasePath))
        ' The item is built with bot IDs 3 and 5 and the config's Bots; the read-back below must
        ' return the same IDs.
        Dim objItem As New CQueueItem("Nightly", Nothing, Nothing, New List(Of Integer) From {3, 5}, objConfig.Bots) With {
            .JobID = "7", .JobType = genmMgrJobType.DataJob, .ProjectPath = "/bots/a.fox", .FullDataPath = "/data/a.mdb!T", .SourceType = genmMgrSourceType.API}
        Dim intID As Integer
        ' intID is a ByRef output that receives the new row's ID.
        Assert.True(objConfig.SaveQueueItemToQueueItemsTableAndGetQueueItemID(objItem, True, intID, #2026-03-01 08:00#))
        Assert.True(intID > 0)
        ' The ID is stored on the item before the updates, because the later calls work from the
        ' item, not from a separate ID.
        objItem.QueueItemID = intID
        Assert.True(objConfig.UpdateQueueItemBots(objItem))
        objItem.QueueItemRunState = genmMgrQueueItemRunState.Paused
        ' The time string given here comes back as the start value from QueryExistingQueueItem.
        Assert.True(objConfig.UpdateQueueItemRunState(objItem, "2026-03-01 09:00"))

        Dim strStart As String = "", strCreate As String = "", strCode As String = "", strText As String = ""
        Dim venmState As genmMgrQueueItemRunState, blnRet As Boolean, venmSource As genmMgrSourceType
        ' All the other arguments are ByRef outputs that are filled from the stored row.
        Assert.True(objConfig.QueryExistingQueueItem(intID, strStart, strCreate, venmState, blnRet, venmSource, strCode, strText))
        Assert.Equal("2026-03-01 09:00", strStart)
        Assert.Equal(genmMgrQueueItemRunState.Paused, venmState)
        Assert.Equal(genmMgrSourceType.API, venmSource)

        Dim objItems As New CQueueItems
        Assert.True(objConfig.ReadQueueItems(objItems, objConfig.Bots))
        ' ReadQueueItems keys its items by the ID as a string.
        Dim objRead As CQueueItem = objItems.Item(intID.ToString)
        Assert.Equal("Nightly", objRead.Nickname)
        Assert.Equal("/data/a.mdb!T", objRead.FullDataPath)
        Assert.True(objRead.RunAfterTask)
        Assert.Equal({3, 5}, objRead.BotIDs)

        Assert.True(objConfig.RemoveQueueItem(objItem))
        ' After removal the ID is unknown to QueueItemIDExists, and the query returns False.
        Assert.False(objConfig.QueueItemIDExists(intID))
        Assert.False(objConfig.QueryExistingQueueItem(intID, strStart, strCreate, venmState, blnRet, venmSource, strCode, strText))
    End Sub

    <Fact>
    Public Sub TriggerIsStoredOnceEditedDisabledAndRemoved()
        Dim objConfig As CMgrConfig = NewConfig()
        Dim objTrigger As New CTriggerItem With {.TriggerItemName = "Inbox", .TriggerType = genmMgrTriggerType.File_Trigger, .FolderToLookIn = "/in"}
        objTrigger.FilesToLookFor.Add("*.TXT")
        objTrigger.JobIDs.Add(7, "Nightly")
        Dim intID As Integer, blnExists As Boolean
        ' The first save of this name inserts a row and reports that it did not already exist.
        Assert.True(objConfig.SaveFileTriggerAndGetTriggerID(objTrigger, intID, blnExists))
        Assert.False(blnExists)
        objTrigger.TriggerItemID = intID
        Dim intSecondID As Integer
        ' An idle trigger named " inbox" with a leading space is reported as existing with the
        ' same ID. The name match ignores case and surrounding spaces and applies across trigger
        ' types.
        Assert.True(objConfig.SaveIdleTriggerAndGetTriggerID(New CTriggerItem With {.TriggerItemName = " inbox"}, intSecondID, blnExists))
        Assert.True(blnExists)
        Assert.Equal(intID, intSecondID)

        objTrigger.FolderToMoveTo = "/done"
        Assert.True(objConfig.SaveEditedFileTriggerValues(objTrigger))
        ' True here is read back as Disabled = True.
        Assert.True(objConfig.SetTriggerStatus(objTrigger, True))
        Dim objTriggers As New CTriggerItems
        Assert.True(objConfig.ReadTriggerItems(objTriggers))
        Dim objRead As CTriggerItem = objTriggers.TriggerItem(intID)
        ' There is only one trigger, so the second save did not add a row.
        Assert.Equal(1, objTriggers.Count)
        Assert.Equal("/done", objRead.FolderToMoveTo)
        Assert.True(objRead.Disabled)
        Assert.Equal({"*.TXT"}, objRead.FilesToLookFor)
        ' JobIDs maps a job ID to its name: 7 maps to Nightly.
        Assert.Equal("Nightly", objRead.JobIDs(7))

        Assert.True(objConfig.RemoveTrigger(objTrigger))
        ' A new collection, so the count comes only from what this read returns.
        objTriggers = New CTriggerItems
        Assert.True(objConfig.ReadTriggerItems(objTriggers))
        Assert.Equal(0, objTriggers.Count)
    End Sub

    <Fact>
    Public Sub AlertAccountIsWrittenAndReadBack()
        Dim objConfig As CMgrConfig = NewConfig()
        ' These values are all written by WriteEmailAccount and checked after a separate read.
        objConfig.EmailAccount = New FOXHubAlerts.CEmailAlert With {.Letter = "A", .Email = "hub@example.org", .SMTPServer = "127.0.0.1", .SMTPPort = "2525",
                                                                    .Purpose = genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND, .SendAlerts = True, .AlertsTo = "ops@example.org"}
        Assert.True(objConfig.WriteEmailAccount())
        Dim objRead As New FOXHubAlerts.CEmailAlert
        ' A second config on the same ConfigPath reads into objRead, so the values must come from
        ' storage and not from objConfig's memory.
        Dim objOther As New CMgrConfig With {.EmailAccount = objRead, .ConfigPath = objConfig.ConfigPath}
        Assert.True(objOther.ReadEmailAccount())
        Assert.Equal("hub@example.org", objRead.Email)
        Assert.Equal("2525", objRead.SMTPPort)
        Assert.Equal(genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND, objRead.Purpose)
        Assert.True(objRead.SendAlerts)
        Assert.Equal("ops@example.org", objRead.AlertsTo)
    End Sub

    <Fact>
    Public Sub BotIsStoredOnceWithItsPortReadIntoTheBotsAndRemoved()
        Dim objConfig As CMgrConfig = NewConfig()
        Dim intID As Integer, blnExists As Boolean, intAgain As Integer
        ' The first save of PC1 inserts a row; intID receives its ID.
        Assert.True(objConfig.SaveBotToBotsTableAndGetBotID("PC1", genmWindowsUser.SPECIFY_USER, "ann", intID, blnExists))
        Assert.False(blnExists)
        ' "pc1" in lower case is found as the same bot, so machine names match without regard to
        ' case.
        Assert.True(objConfig.SaveBotToBotsTableAndGetBotID("pc1", genmWindowsUser.SPECIFY_USER, "ann", intAgain, blnExists))
        Assert.True(blnExists)
        Assert.Equal(intID, intAgain)
        ' Notes and port are set on a CBot with the stored ID; the updates write them to that row.
        Dim objBot As New CBot("PC1", intID) With {.Notes = "front desk", .PortNumber = 8101}
        Assert.True(objConfig.UpdateBotNotes(objBot))
        Assert.True(objConfig.AddBotPort(objBot))

        ' ReadBotsFromConfig fills objConfig.Bots, which is then looked up by bot ID.
        Assert.True(objConfig.ReadBotsFromConfig())
        Assert.Equal("front desk", objConfig.Bots.Bot(intID).Notes)
        Assert.Equal("ann", objConfig.Bots.Bot(intID).WindowsUsername)
        Dim objPorts As New Dictionary(Of String, Dictionary(Of Integer, Integer))
        ' Ports are keyed by machine name and then by bot ID; here PC1 and then intID give 8101.
        Assert.True(objConfig.ReadMachinePorts(objPorts))
        Assert.Equal(8101, objPorts("PC1")(intID))

        Assert.True(objConfig.DeleteBotPort(objBot))
        Assert.True(objConfig.RemoveBot(objBot))
        objPorts.Clear()
        Assert.True(objConfig.ReadMachinePorts(objPorts))
        ' With the bot's port deleted and the bot removed, no machine has any ports left.
        Assert.Empty(objPorts)
        Assert.True(objConfig.SaveBotToBotsTableAndGetBotID("PC1", genmWindowsUser.SPECIFY_USER, "ann", intAgain, blnExists))
        ' After removal, saving PC1 again inserts a new row instead of finding the old one.
        Assert.False(blnExists)
    End Sub

    <Fact>
    Public Sub JobAndScheduleAreStoredEditedAndRemoved()
        Dim objConfig As CMgrConfig = NewConfig()
        Dim intJobID As Integer, blnExists As Boolean
        Assert.True(objConfig.SaveJobToJobsTableAndGetJobID("Invoices", genmMgrJobType.DataJob, "/b/inv.fox", "/d/inv.mdb!T", intJobID, blnExists))
        Assert.False(blnExists)
        ' The edit replaces the project path, the bot IDs and the startup task; the read-back
        ' below checks all three.
        Dim objJob As New CJob("Invoices", intJobID, Nothing, Nothing, New List(Of Integer) From {2, 4}) With {
            .JobType = genmMgrJobType.DataJob, .FullProjectPath = "/b/inv2.fox", .FullDatabasePath = "/d/inv.mdb!T", .Notes = "monthly", .StartupTaskID = 3}
        Assert.True(objConfig.SaveEditedJobValues(objJob))
        Dim objJobs As New CJobs
        Assert.True(objConfig.ReadJobs(objJobs))
        ' ReadJobs keys its jobs by the ID as a string.
        Dim objRead As CJob = objJobs.Job(intJobID.ToString)
        Assert.Equal("/b/inv2.fox", objRead.FullProjectPath)
        Assert.Equal({2, 4}, objRead.BotIDs)
        Assert.Equal(3, objRead.StartupTaskID)
        ' "invoices " with a trailing space matches the saved job, so job names are also matched
        ' without regard to case or surrounding spaces.
        Assert.True(objConfig.SaveJobToJobsTableAndGetJobID("invoices ", genmMgrJobType.DataJob, "", "", intJobID, blnExists))
        Assert.True(blnExists)

        ' NumberOfRuns is set as text.
        Dim objSchedule As New CScheduleItem With {.ScheduleItemName = "Nightly", .Monday = True, .StartDateTime = #2026-01-05 22:00#, .NumberOfRuns = "3"}
        objSchedule.JobIDs.Add(intJobID, "Invoices")
        Assert.True(objConfig.SaveScheduleItemToScheduleItemsTable(objSchedule))
        objSchedule.Notes = "weekdays"
        Assert.True(objConfig.UpdateScheduleItem(objSchedule))
        Dim objSchedules As New CScheduleItems
        Assert.True(objConfig.ReadScheduleItems(objSchedules))
        ' The lookup uses objSchedule.ScheduleID after the save and update, so that ID is what the
        ' read keys on.
        With objSchedules.Schedule(objSchedule.ScheduleID)
            Assert.Equal("weekdays", .Notes)
            Assert.Equal(#2026-01-05 22:00#, .StartDateTime)
            Assert.Equal("Invoices", .JobIDs(intJobID))
        End With

        ' The schedule is removed before the job it names.
        Assert.True(objConfig.RemoveScheduleItem(objSchedule))
        Assert.True(objConfig.RemoveJob(objJob))
        objJobs = New CJobs
        objSchedules = New CScheduleItems
        ' AndAlso: ReadScheduleItems only runs if ReadJobs succeeded.
        Assert.True(objConfig.ReadJobs(objJobs) AndAlso objConfig.ReadScheduleItems(objSchedules))
        Assert.Equal(0, objJobs.Count)
        Assert.Equal(0, objSchedules.Count)
    End Sub

    <Fact>
    Public Sub HubSeesABotsServiceStatusBeforeItsQueueRuns()
        Dim objHub As New CMgrSession(New FOXDiag.CDiag)
        ' The bot is on this machine and has ID 1, the ID passed to UpdateBotServiceStatus next.
        objHub.Bots.AddBot(New CBot(Environment.MachineName, 1))
        objHub.ServiceClient.UpdateBotServiceStatus(1)
        ' After the status update the bot reads as Offline.
        Assert.Equal(genmBotRunState.Offline, objHub.Bots(1).BotRunState)
    End Sub
End Class
