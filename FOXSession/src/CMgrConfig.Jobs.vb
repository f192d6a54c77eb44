Imports System.Reflection
Imports DraroRa
Imports FOXEnum

Partial Public Class CMgrConfig

#Region "Jobs"
    ''' <summary>
    ''' Stores a new job unless one of that name is stored already (blnJobExists); intJobID is the
    ''' new or the stored job's ID.
    ''' </summary>
    Public Function SaveJobToJobsTableAndGetJobID(ByVal strJobName As String, ByVal venmJobType As genmMgrJobType, ByVal strProjectPath As String,
                                                  ByVal strDatabasePath As String, ByRef intJobID As Integer, ByRef blnJobExists As Boolean) As Boolean
        ' Locals hold the outcome because a lambda cannot use the ByRef parameters. They are 0 and
        ' False if the database work fails, and are copied out after WithDatabase returns.
        Dim intID As Integer = 0
        Dim blnExists As Boolean = False
        SaveJobToJobsTableAndGetJobID = WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsJobs As DAO.Recordset = db.OpenRecordset("tblJobs", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsJobs.EOF
                    ' Job names are kept unique only by this check, which trims and ignores case,
                    ' so "Nightly " and "nightly" are the same job. The first match wins and the
                    ' stored job is left as it is, type and paths included. A Nothing strJobName
                    ' makes Trim throw inside the work, which WithDatabase logs and turns into
                    ' False.
                    If String.Equals(CStr(FieldVal(rsJobs, "JobName", "")).Trim, strJobName.Trim, StringComparison.OrdinalIgnoreCase) Then
                        intID = CInt(rsJobs.Fields("JobID").Value)
                        blnExists = True
                        Exit Do
                    End If
                    rsJobs.MoveNext()
                Loop
                rsJobs.Close()
                If Not blnExists Then
                    ' The name is stored trimmed and Nothing paths become empty strings. AddRow
                    ' returns the JobID the database assigns.
                    intID = AddRow(db, "tblJobs", "JobID",
                        Sub(rs)
                            rs.Fields("JobName").Value = strJobName.Trim
                            rs.Fields("JobType").Value = CInt(venmJobType)
                            rs.Fields("ProjectPath").Value = If(strProjectPath, "")
                            rs.Fields("DatabasePath").Value = If(strDatabasePath, "")
                        End Sub)
                End If
                Return True
            End Function)
        intJobID = intID
        blnJobExists = blnExists
    End Function

    ''' <summary>
    ''' Returns False without opening the database when objJobs is Nothing.
    ''' </summary>
    Public Function ReadJobs(ByVal objJobs As CJobs) As Boolean
        If objJobs Is Nothing Then Return False
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsJobs As DAO.Recordset = db.OpenRecordset("tblJobs", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsJobs.EOF
                    Dim intJobID As Integer = CInt(rsJobs.Fields("JobID").Value)
                    ' Each job's bot IDs come from a separate full scan of tblJobBots, so reading
                    ' J jobs scans that table J times.
                    Dim objJob As New CJob(CStr(FieldVal(rsJobs, "JobName", "")), intJobID, Nothing, Nothing, ReadLinks(db, "tblJobBots", "JobID", intJobID, "BotID"))
                    objJob.JobType = CInt(FieldVal(rsJobs, "JobType", 0))
                    objJob.FullProjectPath = CStr(FieldVal(rsJobs, "ProjectPath", ""))
                    objJob.FullDatabasePath = CStr(FieldVal(rsJobs, "DatabasePath", ""))
                    objJob.Notes = CStr(FieldVal(rsJobs, "Notes", ""))
                    objJob.StartupTaskID = CInt(FieldVal(rsJobs, "StartupTaskID", 0))
                    ' Jobs are keyed by their ID as text; JobID 12 goes under "12".
                    objJobs.Add(intJobID.ToString, objJob)
                    rsJobs.MoveNext()
                Loop
                rsJobs.Close()
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' Writes StartupTaskID along with Notes, and returns False when no row has this JobID.
    ''' </summary>
    Public Function UpdateJobNotes(ByVal objJob As CJob) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db) EditRow(db, "tblJobs", "JobID", objJob.JobID,
                Sub(rs)
                    rs.Fields("Notes").Value = If(objJob.Notes, "")
                    rs.Fields("StartupTaskID").Value = objJob.StartupTaskID
                End Sub))
    End Function

    ''' <summary>
    ''' Replaces all of the job's rows in tblJobBots with one row per ID in BotIDs. A Nothing list
    ''' leaves the job with no bot links.
    ''' </summary>
    Public Function UpdateJobBots(ByVal objJob As CJob) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                WriteLinks(db, "tblJobBots", "JobID", objJob.JobID, "BotID", objJob.BotIDs)
                Return True
            End Function)
    End Function

    Public Function SaveEditedJobValues(ByVal objJob As CJob) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                ' When the job row is missing, False is returned before tblJobBots is touched, so
                ' no link rows are written for a job that does not exist. The name is stored as
                ' given and is not compared with other jobs' names.
                If Not EditRow(db, "tblJobs", "JobID", objJob.JobID,
                    Sub(rs)
                        rs.Fields("JobName").Value = objJob.JobName
                        rs.Fields("JobType").Value = CInt(objJob.JobType)
                        rs.Fields("ProjectPath").Value = If(objJob.FullProjectPath, "")
                        rs.Fields("DatabasePath").Value = If(objJob.FullDatabasePath, "")
                        rs.Fields("Notes").Value = If(objJob.Notes, "")
                        rs.Fields("StartupTaskID").Value = objJob.StartupTaskID
                    End Sub) Then Return False
                ' Bot links are rewritten in full after the row edit, on the same open database.
                WriteLinks(db, "tblJobBots", "JobID", objJob.JobID, "BotID", objJob.BotIDs)
                Return True
            End Function)
    End Function

    Public Function RemoveJob(ByVal objJob As CJob) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                ' Deletes the job row and every bot link of it, and returns True even when no row
                ' matched.
                DeleteRows(db, "tblJobs", "JobID", objJob.JobID)
                DeleteRows(db, "tblJobBots", "JobID", objJob.JobID)
                Return True
            End Function)
    End Function
#End Region

#Region "Schedule items"
    ''' <summary>
    ''' Shared by insert and edit, so both store the same columns. Enums go in as Integer and the
    ''' five counts as text via CStr. ReadScheduleItems assigns those counts back exactly as read.
    ''' </summary>
    Private Shared Sub WriteScheduleItem(ByVal rs As DAO.Recordset, ByVal objItem As CScheduleItem)
        With objItem
            rs.Fields("ScheduleItemName").Value = If(.ScheduleItemName, "")
            rs.Fields("ScheduleType").Value = CInt(.ScheduleType)
            rs.Fields("ScheduleItemType").Value = CInt(.ScheduleItemType)
            rs.Fields("ScheduledTriggerType").Value = CInt(.ScheduledTriggerType)
            rs.Fields("RecurrenceRule").Value = CInt(.RecurrenceRule)
            rs.Fields("EndType").Value = CInt(.EndType)
            rs.Fields("StartDateTime").Value = .StartDateTime
            rs.Fields("EndDateTime").Value = .EndDateTime
            rs.Fields("Sunday").Value = .Sunday
            rs.Fields("Monday").Value = .Monday
            rs.Fields("Tuesday").Value = .Tuesday
            rs.Fields("Wednesday").Value = .Wednesday
            rs.Fields("Thursday").Value = .Thursday
            rs.Fields("Friday").Value = .Friday
            rs.Fields("Saturday").Value = .Saturday
            rs.Fields("NumberOfMinutes").Value = CStr(.NumberOfMinutes)
            rs.Fields("NumberOfHours").Value = CStr(.NumberOfHours)
            rs.Fields("NumberOfDays").Value = CStr(.NumberOfDays)
            rs.Fields("NumberOfWeeks").Value = CStr(.NumberOfWeeks)
            rs.Fields("NumberOfRuns").Value = CStr(.NumberOfRuns)
            rs.Fields("Notes").Value = If(.Notes, "")
            rs.Fields("Active").Value = .Active
        End With
    End Sub

    ''' <summary>
    ''' Stores a new schedule item with its jobs and sets its ScheduleID.
    ''' </summary>
    Public Function SaveScheduleItemToScheduleItemsTable(ByVal objScheduleItem As CScheduleItem) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                ' ScheduleID is set on the object right after the insert and before the job links
                ' are written, because those link rows are keyed by it. Callers also see the new
                ' ID on objScheduleItem.
                objScheduleItem.ScheduleID = AddRow(db, "tblScheduleItems", "ScheduleID", Sub(rs) WriteScheduleItem(rs, objScheduleItem))
                ' WriteJobNames first deletes any rows already keyed by this ScheduleID, then adds
                ' one row per job ID and name in JobIDs.
                WriteJobNames(db, "tblScheduleItemJobs", "ScheduleID", objScheduleItem.ScheduleID, objScheduleItem.JobIDs)
                Return True
            End Function)
    End Function

    Public Function UpdateScheduleItem(ByVal objScheduleItem As CScheduleItem) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                ' A missing row yields False before the job links are rewritten.
                If Not EditRow(db, "tblScheduleItems", "ScheduleID", objScheduleItem.ScheduleID, Sub(rs) WriteScheduleItem(rs, objScheduleItem)) Then Return False
                WriteJobNames(db, "tblScheduleItemJobs", "ScheduleID", objScheduleItem.ScheduleID, objScheduleItem.JobIDs)
                Return True
            End Function)
    End Function

    Public Function RemoveScheduleItem(ByVal objScheduleItem As CScheduleItem) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                ' Removes both the item row and its job link rows, and returns True even when
                ' nothing matched.
                DeleteRows(db, "tblScheduleItems", "ScheduleID", objScheduleItem.ScheduleID)
                DeleteRows(db, "tblScheduleItemJobs", "ScheduleID", objScheduleItem.ScheduleID)
                Return True
            End Function)
    End Function

    Public Function ReadScheduleItems(ByVal objScheduleItems As CScheduleItems) As Boolean
        ' Returns False without opening the database when objScheduleItems is Nothing.
        If objScheduleItems Is Nothing Then Return False
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsItems As DAO.Recordset = db.OpenRecordset("tblScheduleItems", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsItems.EOF
                    Dim objItem As New CScheduleItem
                    With objItem
                        .ScheduleID = CInt(rsItems.Fields("ScheduleID").Value)
                        .ScheduleItemName = CStr(FieldVal(rsItems, "ScheduleItemName", ""))
                        .ScheduleType = CInt(FieldVal(rsItems, "ScheduleType", 0))
                        .ScheduleItemType = CInt(FieldVal(rsItems, "ScheduleItemType", 0))
                        .ScheduledTriggerType = CInt(FieldVal(rsItems, "ScheduledTriggerType", 0))
                        .RecurrenceRule = CInt(FieldVal(rsItems, "RecurrenceRule", 0))
                        .EndType = CInt(FieldVal(rsItems, "EndType", 0))
                        ' Null dates read back as Date.MinValue, and null weekday flags as False.
                        .StartDateTime = CDate(FieldVal(rsItems, "StartDateTime", Date.MinValue))
                        .EndDateTime = CDate(FieldVal(rsItems, "EndDateTime", Date.MinValue))
                        .Sunday = CBool(FieldVal(rsItems, "Sunday", False))
                        .Monday = CBool(FieldVal(rsItems, "Monday", False))
                        .Tuesday = CBool(FieldVal(rsItems, "Tuesday", False))
                        .Wednesday = CBool(FieldVal(rsItems, "Wednesday", False))
                        .Thursday = CBool(FieldVal(rsItems, "Thursday", False))
                        .Friday = CBool(FieldVal(rsItems, "Friday", False))
                        .Saturday = CBool(FieldVal(rsItems, "Saturday", False))
                        ' The counts are stored as text and are assigned as read; a null count
                        ' becomes an empty string.
                        .NumberOfMinutes = FieldVal(rsItems, "NumberOfMinutes", "")
                        .NumberOfHours = FieldVal(rsItems, "NumberOfHours", "")
                        .NumberOfDays = FieldVal(rsItems, "NumberOfDays", "")
                        .NumberOfWeeks = FieldVal(rsItems, "NumberOfWeeks", "")
                        .NumberOfRuns = FieldVal(rsItems, "NumberOfRuns", "")
                        .Notes = CStr(FieldVal(rsItems, "Notes", ""))
                        ' A null Active reads as True, unlike the weekday flags, which default to
                        ' False.
                        .Active = CBool(FieldVal(rsItems, "Active", True))
                    End With
                    ' Job ID and name pairs go into the item's own JobIDs dictionary, through one
                    ' full scan of tblScheduleItemJobs per item.
                    ReadJobNames(db, "tblScheduleItemJobs", "ScheduleID", objItem.ScheduleID, objItem.JobIDs)
                    ' Items are keyed here by their Integer ScheduleID, whereas jobs and queue
                    ' items are keyed by their ID as text.
                    objScheduleItems.Add(objItem.ScheduleID, objItem)
                    rsItems.MoveNext()
                Loop
                rsItems.Close()
                Return True
            End Function)
    End Function
#End Region

End Class
