Imports System.IO
Imports System.Reflection
Imports Mono.Data.Sqlite
Imports DraroRa
Imports FOXDiag
Imports FOXEnum

''' <summary>
''' The hub's configuration store, FTManager.mdb in ConfigPath: bots and their ports, jobs, queue
''' items, schedule items, triggers and the alert e-mail account. Rows are read and written through
''' DAO table recordsets, so no value is put into SQL text. Setting ConfigPath makes the database
''' from the schema the part ships (Schemas\FTManager.sql) when it does not exist yet.
''' </summary>
Partial Public Class CMgrConfig

    ''' <summary>
    ''' DatabasePath joins this name to ConfigPath, and PrepManagerFile creates the file at that
    ''' place.
    ''' </summary>
    Private Const mstrMANAGER_FILE As String = "FTManager.mdb"

    ''' <summary>
    ''' Handed to each bot and queue item that is read, and used by WithDatabase for error traces
    ''' when tracing is on. It may be Nothing.
    ''' </summary>
    Private mobjDiag As CDiag
    ''' <summary>
    ''' Empty until set. While it is empty, OpenManagerDatabase returns Nothing, so every
    ''' WithDatabase call returns False.
    ''' </summary>
    Private mstrConfigPath As String = ""
    ''' <summary>
    ''' The collection that ReadBotsFromConfig fills. It must be set first, or that method returns
    ''' False.
    ''' </summary>
    Private mobjBots As CBots
    ''' <summary>
    ''' Must be set before ReadEmailAccount or WriteEmailAccount; both return False while it is
    ''' Nothing.
    ''' </summary>
    Private mobjEmailAccount As FOXHubAlerts.CEmailAlert

#Region "Properties"
    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            mobjDiag = value
        End Set
    End Property

    ''' <summary>
    ''' Folder that holds FTManager.mdb.
    ''' </summary>
    Public Property ConfigPath As String
        Get
            Return mstrConfigPath
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string, so the other members can compare against ""
            ' without a null check.
            mstrConfigPath = If(value, "")
            ' A non-empty path creates the database file if it is missing. PrepManagerFile prints
            ' any failure, and the property keeps the new path either way.
            If mstrConfigPath <> "" Then PrepManagerFile(DatabasePath)
        End Set
    End Property

    Public ReadOnly Property DatabasePath As String
        Get
            ' Backslashes become the platform's separator so that a Windows-style path also works
            ' where the separator is "/". There "cfg\hub" gives "cfg/hub/FTManager.mdb"; on
            ' Windows the path is unchanged.
            Return Path.Combine(mstrConfigPath.Replace("\"c, Path.DirectorySeparatorChar), mstrMANAGER_FILE)
        End Get
    End Property

    ''' <summary>
    ''' The session's bots, which ReadBotsFromConfig fills.
    ''' </summary>
    Public Property Bots As CBots
        Get
            Return mobjBots
        End Get
        Set(value As CBots)
            mobjBots = value
        End Set
    End Property

    ''' <summary>
    ''' The session's alert e-mail account, which ReadEmailAccount fills and WriteEmailAccount saves.
    ''' </summary>
    Public Property EmailAccount As FOXHubAlerts.CEmailAlert
        Get
            Return mobjEmailAccount
        End Get
        Set(value As FOXHubAlerts.CEmailAlert)
            mobjEmailAccount = value
        End Set
    End Property
#End Region

#Region "Database helpers"
    ''' <summary>
    ''' Creates FTManager.mdb at strDatabaseFile from the shipped schema unless the file exists.
    ''' </summary>
    Public Shared Function PrepManagerFile(ByVal strDatabaseFile As String) As Boolean
        ' Applies the same separator mapping as DatabasePath, since this Shared method can be
        ' called with a path built elsewhere.
        Dim strPath As String = strDatabaseFile.Replace("\"c, Path.DirectorySeparatorChar)
        Try
            ' An existing file returns True here without being opened, so the schema script runs
            ' only for a new database.
            If File.Exists(strPath) Then Return True
            ' Creates the whole parent folder chain, and does nothing if it exists already.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(strPath)))
            ' The schema is read from the assembly's embedded resource, not from disk. When the
            ' resource is absent the stream is Nothing, the StreamReader constructor throws, and
            ' the Catch returns False.
            Using objStream As Stream = GetType(CMgrConfig).Assembly.GetManifestResourceStream("FOXSession.FTManager.sql"),
                  objReader As New StreamReader(objStream),
                  objConnection As New SqliteConnection("Data Source=" & strPath & ";Version=3")
                objConnection.Open()
                Using objCommand As SqliteCommand = objConnection.CreateCommand()
                    ' The whole script is one command text, so all its statements run in order in
                    ' one call.
                    objCommand.CommandText = objReader.ReadToEnd()
                    objCommand.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            ' strDatabaseFile is appended to the printed message so the failing path is visible.
            modDiag.MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, ex.Message & " (" & strDatabaseFile & ")")
            Return False
        End Try
    End Function

    Private Function OpenManagerDatabase() As DAO.Database
        ' An unset ConfigPath yields Nothing, which WithDatabase treats as failure without logging
        ' anything.
        If mstrConfigPath = "" Then Return Nothing
        Return New FOXCore.CGeneric_AccessDatabase().OpenAccessDatabase(DatabasePath, False, False, "", True)
    End Function

    Private Shared Function FindRow(ByVal rsTable As DAO.Recordset, ByVal strField As String, ByVal objValue As Object) As Boolean
        ' An empty recordset has both BOF and EOF set. Returning here keeps MoveFirst from being
        ' called on it, which DAO rejects.
        If rsTable.BOF AndAlso rsTable.EOF Then Return False
        ' Every call restarts from the first record, so a caller can call it repeatedly on one
        ' recordset, as DeleteRows does.
        rsTable.MoveFirst()
        Do Until rsTable.EOF
            ' Values are compared as strings, so an Integer key 7 matches a stored 7 or "7", and
            ' null fields never match. On True the recordset stays on the matching record, ready
            ' for Edit or Delete.
            If Not IsDBNull(rsTable.Fields(strField).Value) AndAlso CStr(rsTable.Fields(strField).Value) = CStr(objValue) Then Return True
            rsTable.MoveNext()
        Loop
        Return False
    End Function

    Private Shared Function FieldVal(ByVal rsTable As DAO.Recordset, ByVal strField As String, ByVal objDefault As Object) As Object
        Dim objValue As Object = rsTable.Fields(strField).Value
        ' Both DBNull and Nothing give objDefault, so callers can cast the result without checking
        ' for null.
        If IsDBNull(objValue) OrElse objValue Is Nothing Then Return objDefault
        Return objValue
    End Function

    ''' <summary>
    ''' Deletes every row of strTable whose strField holds objValue.
    ''' </summary>
    Private Shared Sub DeleteRows(ByVal dbManager As DAO.Database, ByVal strTable As String, ByVal strField As String, ByVal objValue As Object)
        Dim rsTable As DAO.Recordset = dbManager.OpenRecordset(strTable, DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' Each pass rescans from the top and deletes the first match, so n matching rows take n +
        ' 1 scans. When nothing matches, the loop body never runs.
        Do While FindRow(rsTable, strField, objValue)
            rsTable.Delete()
        Loop
        rsTable.Close()
    End Sub

    ''' <summary>
    ''' Replaces the link rows (strTable: strKeyField = objKey) with one row per ID of lstIDs.
    ''' </summary>
    Private Shared Sub WriteLinks(ByVal dbManager As DAO.Database, ByVal strTable As String, ByVal strKeyField As String, ByVal objKey As Object,
                                  ByVal strIDField As String, ByVal lstIDs As IEnumerable(Of Integer))
        ' Existing links are deleted first, so the result equals lstIDs exactly: job 4 with BotIDs
        ' {2, 5} ends with rows (4, 2) and (4, 5) whatever was there before. A Nothing list only
        ' deletes, and a repeated ID gives a repeated row.
        DeleteRows(dbManager, strTable, strKeyField, objKey)
        If lstIDs Is Nothing Then Exit Sub
        Dim rsTable As DAO.Recordset = dbManager.OpenRecordset(strTable, DAO.RecordsetTypeEnum.dbOpenDynaset)
        For Each intID As Integer In lstIDs
            rsTable.AddNew()
            rsTable.Fields(strKeyField).Value = objKey
            rsTable.Fields(strIDField).Value = intID
            rsTable.Update()
        Next
        rsTable.Close()
    End Sub

    Private Shared Function ReadLinks(ByVal dbManager As DAO.Database, ByVal strTable As String, ByVal strKeyField As String, ByVal objKey As Object,
                                      ByVal strIDField As String) As List(Of Integer)
        Dim lstIDs As New List(Of Integer)
        Dim rsTable As DAO.Recordset = dbManager.OpenRecordset(strTable, DAO.RecordsetTypeEnum.dbOpenDynaset)
        Do Until rsTable.EOF
            ' The key is compared as text, as in FindRow, so an Integer key matches a numeric
            ' field. A null ID field reads as 0, and IDs are returned in recordset order.
            If CStr(FieldVal(rsTable, strKeyField, "")) = CStr(objKey) Then lstIDs.Add(CInt(FieldVal(rsTable, strIDField, 0)))
            rsTable.MoveNext()
        Loop
        rsTable.Close()
        Return lstIDs
    End Function

    ''' <summary>
    ''' Writes one job-name link row per entry of dicJobIDs (job ID to name).
    ''' </summary>
    Private Shared Sub WriteJobNames(ByVal dbManager As DAO.Database, ByVal strTable As String, ByVal strKeyField As String, ByVal intKey As Integer,
                                     ByVal dicJobIDs As IDictionary(Of Integer, String))
        ' Old rows for this key are cleared first, so the stored set matches dicJobIDs. Dictionary
        ' keys are unique, so no job ID appears twice.
        DeleteRows(dbManager, strTable, strKeyField, intKey)
        If dicJobIDs Is Nothing Then Exit Sub
        Dim rsTable As DAO.Recordset = dbManager.OpenRecordset(strTable, DAO.RecordsetTypeEnum.dbOpenDynaset)
        For Each objEntry As KeyValuePair(Of Integer, String) In dicJobIDs
            rsTable.AddNew()
            rsTable.Fields(strKeyField).Value = intKey
            rsTable.Fields("JobID").Value = objEntry.Key
            rsTable.Fields("JobName").Value = objEntry.Value
            rsTable.Update()
        Next
        rsTable.Close()
    End Sub

    Private Shared Sub ReadJobNames(ByVal dbManager As DAO.Database, ByVal strTable As String, ByVal strKeyField As String, ByVal intKey As Integer,
                                    ByVal dicJobIDs As IDictionary(Of Integer, String))
        Dim rsTable As DAO.Recordset = dbManager.OpenRecordset(strTable, DAO.RecordsetTypeEnum.dbOpenDynaset)
        Do Until rsTable.EOF
            ' Rows go in through the indexer. A repeated JobID for this key therefore keeps the
            ' last name read, and entries already in dicJobIDs are overwritten rather than
            ' duplicated. dicJobIDs must not be Nothing.
            If CInt(FieldVal(rsTable, strKeyField, 0)) = intKey Then dicJobIDs(CInt(FieldVal(rsTable, "JobID", 0))) = CStr(FieldVal(rsTable, "JobName", ""))
            rsTable.MoveNext()
        Loop
        rsTable.Close()
    End Sub

    ''' <summary>
    ''' Adds a row to strTable, lets objFill write its fields and returns the new row's ID.
    ''' </summary>
    Private Shared Function AddRow(ByVal dbManager As DAO.Database, ByVal strTable As String, ByVal strIDField As String,
                                   ByVal objFill As Action(Of DAO.Recordset)) As Integer
        Dim rsTable As DAO.Recordset = dbManager.OpenRecordset(strTable, DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' objFill runs between AddNew and Update. strIDField is not written here; its value is
        ' read back from the database after Update.
        rsTable.AddNew()
        objFill(rsTable)
        rsTable.Update()
        ' After Update, the dynaset moves to its last record, and that record's ID field is
        ' returned as the new row's ID.
        rsTable.MoveLast()
        AddRow = CInt(rsTable.Fields(strIDField).Value)
        rsTable.Close()
    End Function

    ''' <summary>
    ''' Edits the row of strTable whose strIDField is intID with objFill; False when there is none.
    ''' </summary>
    Private Shared Function EditRow(ByVal dbManager As DAO.Database, ByVal strTable As String, ByVal strIDField As String, ByVal intID As Integer,
                                    ByVal objFill As Action(Of DAO.Recordset)) As Boolean
        Dim rsTable As DAO.Recordset = dbManager.OpenRecordset(strTable, DAO.RecordsetTypeEnum.dbOpenDynaset)
        ' Only the first matching row is edited. When none matches, objFill is never called and
        ' the table is unchanged.
        EditRow = FindRow(rsTable, strIDField, intID)
        If EditRow Then
            rsTable.Edit()
            objFill(rsTable)
            rsTable.Update()
        End If
        rsTable.Close()
    End Function

    ''' <summary>
    ''' Runs objWork on the open manager database; False when it cannot be opened or objWork fails.
    ''' </summary>
    Private Function WithDatabase(ByVal objMethod As MethodBase, ByVal objWork As Func(Of DAO.Database, Boolean)) As Boolean
        ' Declared outside the Try so that Finally can close whatever was opened.
        Dim dbManager As DAO.Database = Nothing
        Try
            dbManager = OpenManagerDatabase()
            If dbManager Is Nothing Then Return False
            ' objWork's own result is passed on, so a work lambda can report failure by returning
            ' False (EditRow finding no row, for example) as well as by throwing.
            Return objWork(dbManager)
        Catch ex As Exception
            ' objMethod is the public caller's method, so the trace and the print name the
            ' operation that failed rather than this helper.
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(objMethod, Err.Number, ex.Message)
            modDiag.MyPrintErr(objMethod, Err.Number, ex.Message)
            Return False
        Finally
            ' Runs on success, on False and on exception, so each call opens and closes its own
            ' database.
            If dbManager IsNot Nothing Then dbManager.Close()
        End Try
    End Function
#End Region



#Region "Queue items"
    ''' <summary>
    ''' Stores the queue item, created at datCreate, and returns its new ID in intQueueItemID.
    ''' </summary>
    Public Function SaveQueueItemToQueueItemsTableAndGetQueueItemID(ByVal objQueueItem As CQueueItem, ByVal blnRunAfterTask As Boolean,
                                                                    ByRef intQueueItemID As Integer, ByVal datCreate As Date) As Boolean
        ' A local because a lambda cannot use the ByRef intQueueItemID. It stays 0 when the insert
        ' fails.
        Dim intID As Integer = 0
        SaveQueueItemToQueueItemsTableAndGetQueueItemID = WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                intID = AddRow(db, "tblQueueItems", "QueueItemID",
                    Sub(rs)
                        rs.Fields("Nickname").Value = If(objQueueItem.Nickname, "")
                        ' JobID is stored as text, and Nothing becomes an empty string.
                        rs.Fields("JobID").Value = If(objQueueItem.JobID, "")
                        rs.Fields("JobType").Value = CInt(objQueueItem.JobType)
                        rs.Fields("ProjectPath").Value = If(objQueueItem.ProjectPath, "")
                        rs.Fields("DataPath").Value = If(objQueueItem.FullDataPath, "")
                        rs.Fields("RunAfterTask").Value = blnRunAfterTask
                        rs.Fields("SourceType").Value = CInt(objQueueItem.SourceType)
                        rs.Fields("TriggerItemID").Value = objQueueItem.TriggerItemID
                        rs.Fields("ScheduleItemID").Value = objQueueItem.ScheduleItemID
                        rs.Fields("TriggerFilepath").Value = If(objQueueItem.TriggerFilepath, "")
                        ' The creation date is stored as text via ToString, so its format follows
                        ' the current culture. QueryExistingQueueItem hands it back as that text.
                        rs.Fields("CreateDate").Value = datCreate.ToString
                        rs.Fields("RunState").Value = CInt(objQueueItem.QueueItemRunState)
                    End Sub)
                Return True
            End Function)
        intQueueItemID = intID
    End Function

    ''' <summary>
    ''' Replaces the item's bot links with its BotIDs, in the same way as for jobs, and links no
    ''' bots when BotIDs is Nothing.
    ''' </summary>
    Public Function UpdateQueueItemBots(ByVal objQueueItem As CQueueItem) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                WriteLinks(db, "tblQueueItemBots", "QueueItemID", objQueueItem.QueueItemID, "BotID", objQueueItem.BotIDs)
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' Stores the item's run state, completion date and error details; strDateStartPauseIdle, when
    ''' given, as its start date.
    ''' </summary>
    Public Function UpdateQueueItemRunState(ByVal objQueueItem As CQueueItem, ByVal strDateStartPauseIdle As String) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db) EditRow(db, "tblQueueItems", "QueueItemID", objQueueItem.QueueItemID,
                Sub(rs)
                    rs.Fields("RunState").Value = CInt(objQueueItem.QueueItemRunState)
                    ' An empty or Nothing strDateStartPauseIdle leaves the stored StartDate as it
                    ' was.
                    If Not String.IsNullOrEmpty(strDateStartPauseIdle) Then rs.Fields("StartDate").Value = strDateStartPauseIdle
                    ' A Nothing CompletedDate is stored as an empty string.
                    rs.Fields("CompletedDate").Value = If(objQueueItem.CompletedDate, "")
                End Sub))
    End Function

    ''' <summary>
    ''' Writes strDeleteDate as given, and returns False when no row has this ID.
    ''' </summary>
    Public Function SaveQueueItemDeleteDate(ByVal intQueueItemID As Integer, ByVal strDeleteDate As String) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db) EditRow(db, "tblQueueItems", "QueueItemID", intQueueItemID, Sub(rs) rs.Fields("DeleteDate").Value = strDeleteDate))
    End Function

    Public Function RemoveQueueItem(ByVal objQueueItem As CQueueItem) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                DeleteRows(db, "tblQueueItems", "QueueItemID", objQueueItem.QueueItemID)
                DeleteRows(db, "tblQueueItemBots", "QueueItemID", objQueueItem.QueueItemID)
                ' Also removes the item's rows in tblAssignedRecords, which are keyed by the same
                ' QueueItemID.
                DeleteRows(db, "tblAssignedRecords", "QueueItemID", objQueueItem.QueueItemID)
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' False means either that no such row exists or that the database failed; the caller cannot
    ''' tell the two apart.
    ''' </summary>
    Public Function QueueItemIDExists(ByVal intQueueItemID As Integer) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsItems As DAO.Recordset = db.OpenRecordset("tblQueueItems", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Dim blnFound As Boolean = FindRow(rsItems, "QueueItemID", intQueueItemID)
                rsItems.Close()
                Return blnFound
            End Function)
    End Function

    ''' <summary>
    ''' Reads a stored item's start date, creation date, run state, source type and error details.
    ''' </summary>
    Public Function QueryExistingQueueItem(ByVal intQueueItemID As Integer, ByRef strStartDate As String, ByRef strCreateDate As String,
                                           ByRef venmRunState As genmMgrQueueItemRunState, ByRef blnRetValue As Boolean,
                                           ByRef venmSourceType As genmMgrSourceType, ByRef strErrorCode As String, ByRef strErrorText As String) As Boolean
        ' The row's values are gathered into this array inside the lambda, because ByRef
        ' parameters cannot be used there, and are copied to them afterwards.
        Dim objRow As Object() = Nothing
        QueryExistingQueueItem = WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsItems As DAO.Recordset = db.OpenRecordset("tblQueueItems", DAO.RecordsetTypeEnum.dbOpenDynaset)
                If FindRow(rsItems, "QueueItemID", intQueueItemID) Then
                    objRow = {FieldVal(rsItems, "StartDate", ""), FieldVal(rsItems, "CreateDate", ""), FieldVal(rsItems, "RunState", 0), FieldVal(rsItems, "RetValue", False),
                              FieldVal(rsItems, "SourceType", 0), FieldVal(rsItems, "ErrorCode", ""), FieldVal(rsItems, "ErrorText", "")}
                End If
                rsItems.Close()
                Return objRow IsNot Nothing
            End Function)
        ' When the item is not found or the database fails, the ByRef arguments keep the caller's
        ' values and the result is False.
        If objRow Is Nothing Then Exit Function
        strStartDate = CStr(objRow(0))
        strCreateDate = CStr(objRow(1))
        ' The stored integers are turned into the enum types by implicit conversion.
        venmRunState = CInt(objRow(2))
        blnRetValue = CBool(objRow(3))
        venmSourceType = CInt(objRow(4))
        strErrorCode = CStr(objRow(5))
        strErrorText = CStr(objRow(6))
    End Function

    ''' <summary>
    ''' Adds each stored queue item, with its bots, to objQueueItems under its ID.
    ''' </summary>
    Public Function ReadQueueItems(ByVal objQueueItems As CQueueItems, ByVal objBots As CBots) As Boolean
        ' Returns False without opening the database when objQueueItems is Nothing.
        If objQueueItems Is Nothing Then Return False
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsItems As DAO.Recordset = db.OpenRecordset("tblQueueItems", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsItems.EOF
                    Dim intQueueItemID As Integer = CInt(rsItems.Fields("QueueItemID").Value)
                    ' Bot IDs come from one full scan of tblQueueItemBots per item, and objBots is
                    ' passed through to each new item.
                    Dim objQueueItem As New CQueueItem(CStr(FieldVal(rsItems, "Nickname", "")), Nothing, Nothing,
                                                       ReadLinks(db, "tblQueueItemBots", "QueueItemID", intQueueItemID, "BotID"), objBots)
                    With objQueueItem
                        .Diag = mobjDiag
                        .QueueItemID = intQueueItemID
                        .JobID = CStr(FieldVal(rsItems, "JobID", ""))
                        .JobType = CInt(FieldVal(rsItems, "JobType", 0))
                        .ProjectPath = CStr(FieldVal(rsItems, "ProjectPath", ""))
                        .FullDataPath = CStr(FieldVal(rsItems, "DataPath", ""))
                        .RunAfterTask = CBool(FieldVal(rsItems, "RunAfterTask", False))
                        .SourceType = CInt(FieldVal(rsItems, "SourceType", 0))
                        .TriggerItemID = CInt(FieldVal(rsItems, "TriggerItemID", 0))
                        .ScheduleItemID = CInt(FieldVal(rsItems, "ScheduleItemID", 0))
                        .TriggerFilepath = CStr(FieldVal(rsItems, "TriggerFilepath", ""))
                        .QueueItemRunState = CInt(FieldVal(rsItems, "RunState", 0))
                    End With
                    ' The key is the ID as text, the same form used for jobs.
                    objQueueItems.Add(objQueueItem.QueueItemID.ToString, objQueueItem)
                    rsItems.MoveNext()
                Loop
                rsItems.Close()
                Return True
            End Function)
    End Function
#End Region


#Region "Triggers"
    ''' <summary>
    ''' Shared by insert and edit. FilesToLookFor is joined with "|", so {"*.csv", "in.txt"} becomes
    ''' "*.csv|in.txt" and Nothing becomes "".
    ''' </summary>
    Private Shared Sub WriteTrigger(ByVal rs As DAO.Recordset, ByVal objTrigger As CTriggerItem)
        With objTrigger
            rs.Fields("TriggerItemName").Value = If(.TriggerItemName, "")
            rs.Fields("TriggerType").Value = CInt(.TriggerType)
            rs.Fields("Disabled").Value = .Disabled
            rs.Fields("Notes").Value = If(.Notes, "")
            rs.Fields("CreateTimeDate").Value = .CreateTimeDate
            rs.Fields("FolderToLookIn").Value = If(.FolderToLookIn, "")
            rs.Fields("FolderToMoveTo").Value = If(.FolderToMoveTo, "")
            rs.Fields("FilesToLookFor").Value = If(.FilesToLookFor Is Nothing, "", String.Join("|", .FilesToLookFor))
            rs.Fields("IdleTriggerTime").Value = .IdleTriggerTime
            rs.Fields("IdleTriggerTimeType").Value = CInt(.IdleTriggerTimeType)
        End With
    End Sub

    ''' <summary>
    ''' Stores a new trigger with its jobs unless one of that name is stored already
    ''' (blnTriggerExists); intTriggerID is the new or the stored trigger's ID.
    ''' </summary>
    Private Function SaveTriggerAndGetTriggerID(ByVal objMethod As MethodBase, ByVal objTrigger As CTriggerItem, ByRef intTriggerID As Integer, ByRef blnTriggerExists As Boolean) As Boolean
        Dim intID As Integer = 0
        Dim blnExists As Boolean = False
        SaveTriggerAndGetTriggerID = WithDatabase(objMethod,
            Function(db)
                Dim rsTriggers As DAO.Recordset = db.OpenRecordset("tblTriggers", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsTriggers.EOF
                    ' Names match when trimmed and compared ignoring case. On a match, the stored
                    ' trigger and its job links are left unchanged. A Nothing name makes Trim
                    ' throw, which WithDatabase turns into False.
                    If String.Equals(CStr(FieldVal(rsTriggers, "TriggerItemName", "")).Trim, objTrigger.TriggerItemName.Trim, StringComparison.OrdinalIgnoreCase) Then
                        intID = CInt(rsTriggers.Fields("TriggerItemID").Value)
                        blnExists = True
                        Exit Do
                    End If
                    rsTriggers.MoveNext()
                Loop
                rsTriggers.Close()
                If Not blnExists Then
                    intID = AddRow(db, "tblTriggers", "TriggerItemID", Sub(rs) WriteTrigger(rs, objTrigger))
                    ' Job links are written only for a new trigger, keyed by the ID that AddRow
                    ' just returned.
                    WriteJobNames(db, "tblTriggerJobs", "TriggerItemID", intID, objTrigger.JobIDs)
                End If
                Return True
            End Function)
        intTriggerID = intID
        blnTriggerExists = blnExists
    End Function

    ''' <summary>
    ''' The file and idle variants share one implementation and differ only in the method reported
    ''' on error.
    ''' </summary>
    Public Function SaveFileTriggerAndGetTriggerID(ByVal objTrigger As CTriggerItem, ByRef intTriggerID As Integer, ByRef blnTriggerExists As Boolean) As Boolean
        Return SaveTriggerAndGetTriggerID(MethodBase.GetCurrentMethod, objTrigger, intTriggerID, blnTriggerExists)
    End Function

    ''' <summary>
    ''' Identical to SaveFileTriggerAndGetTriggerID apart from the method named in error logs.
    ''' </summary>
    Public Function SaveIdleTriggerAndGetTriggerID(ByVal objTrigger As CTriggerItem, ByRef intTriggerID As Integer, ByRef blnTriggerExists As Boolean) As Boolean
        Return SaveTriggerAndGetTriggerID(MethodBase.GetCurrentMethod, objTrigger, intTriggerID, blnTriggerExists)
    End Function

    Private Function SaveEditedTrigger(ByVal objMethod As MethodBase, ByVal objTrigger As CTriggerItem) As Boolean
        Return WithDatabase(objMethod,
            Function(db)
                ' A missing row gives False before the job links are rewritten.
                If Not EditRow(db, "tblTriggers", "TriggerItemID", objTrigger.TriggerItemID, Sub(rs) WriteTrigger(rs, objTrigger)) Then Return False
                WriteJobNames(db, "tblTriggerJobs", "TriggerItemID", objTrigger.TriggerItemID, objTrigger.JobIDs)
                Return True
            End Function)
    End Function

    Public Function SaveEditedFileTriggerValues(ByVal objTrigger As CTriggerItem) As Boolean
        Return SaveEditedTrigger(MethodBase.GetCurrentMethod, objTrigger)
    End Function

    Public Function SaveEditedIdleTriggerValues(ByVal objTrigger As CTriggerItem) As Boolean
        Return SaveEditedTrigger(MethodBase.GetCurrentMethod, objTrigger)
    End Function

    ''' <summary>
    ''' Stores blnDisabled as the trigger's Disabled flag.
    ''' </summary>
    Public Function SetTriggerStatus(ByVal objTrigger As CTriggerItem, ByVal blnDisabled As Boolean) As Boolean
        ' Only the Disabled column changes. It returns False when no row has the trigger's ID.
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db) EditRow(db, "tblTriggers", "TriggerItemID", objTrigger.TriggerItemID, Sub(rs) rs.Fields("Disabled").Value = blnDisabled))
    End Function

    Public Function RemoveTrigger(ByVal objTrigger As CTriggerItem) As Boolean
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                DeleteRows(db, "tblTriggers", "TriggerItemID", objTrigger.TriggerItemID)
                ' Both the trigger row and its job links are removed, and True is returned even
                ' when none matched.
                DeleteRows(db, "tblTriggerJobs", "TriggerItemID", objTrigger.TriggerItemID)
                Return True
            End Function)
    End Function

    Public Function ReadTriggerItems(ByVal objTriggerItems As CTriggerItems) As Boolean
        If objTriggerItems Is Nothing Then Return False
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsTriggers As DAO.Recordset = db.OpenRecordset("tblTriggers", DAO.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsTriggers.EOF
                    Dim objTrigger As New CTriggerItem
                    With objTrigger
                        .TriggerItemID = CInt(rsTriggers.Fields("TriggerItemID").Value)
                        .TriggerItemName = CStr(FieldVal(rsTriggers, "TriggerItemName", ""))
                        .TriggerType = CInt(FieldVal(rsTriggers, "TriggerType", 0))
                        .Disabled = CBool(FieldVal(rsTriggers, "Disabled", False))
                        .Notes = CStr(FieldVal(rsTriggers, "Notes", ""))
                        ' A null creation time reads back as the current time at reading, not as a
                        ' fixed value.
                        .CreateTimeDate = CDate(FieldVal(rsTriggers, "CreateTimeDate", Date.Now))
                        .FolderToLookIn = CStr(FieldVal(rsTriggers, "FolderToLookIn", ""))
                        .FolderToMoveTo = CStr(FieldVal(rsTriggers, "FolderToMoveTo", ""))
                        ' Splitting on "|" with empty entries dropped reverses WriteTrigger's
                        ' join. "" gives an empty list, and "*.csv||in.txt" gives two entries. A
                        ' pattern that itself contains "|" comes back as two entries.
                        .FilesToLookFor = CStr(FieldVal(rsTriggers, "FilesToLookFor", "")).Split({"|"c}, StringSplitOptions.RemoveEmptyEntries).ToList
                        .IdleTriggerTime = CInt(FieldVal(rsTriggers, "IdleTriggerTime", 0))
                        .IdleTriggerTimeType = CInt(FieldVal(rsTriggers, "IdleTriggerTimeType", 0))
                    End With
                    ReadJobNames(db, "tblTriggerJobs", "TriggerItemID", objTrigger.TriggerItemID, objTrigger.JobIDs)
                    ' Added through AddTrigger rather than under an explicit key.
                    objTriggerItems.AddTrigger(objTrigger)
                    rsTriggers.MoveNext()
                Loop
                rsTriggers.Close()
                Return True
            End Function)
    End Function
#End Region

#Region "E-mail account"
    ''' <summary>
    ''' Fills EmailAccount from the stored account; True also when none is stored.
    ''' </summary>
    Public Function ReadEmailAccount() As Boolean
        If mobjEmailAccount Is Nothing Then Return False
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsAccount As DAO.Recordset = db.OpenRecordset("tblEmailAccount", DAO.RecordsetTypeEnum.dbOpenDynaset)
                ' Only the first row is read. With no row, the account keeps its current values
                ' and True is still returned.
                If Not rsAccount.EOF Then
                    With mobjEmailAccount
                        .Letter = CStr(FieldVal(rsAccount, "Letter", ""))
                        .Email = CStr(FieldVal(rsAccount, "Email", ""))
                        .Password = CStr(FieldVal(rsAccount, "Password", ""))
                        .Purpose = CInt(FieldVal(rsAccount, "Purpose", 0))
                        .DisplayName = CStr(FieldVal(rsAccount, "DisplayName", ""))
                        .SMTPServer = CStr(FieldVal(rsAccount, "SMTPServer", ""))
                        .SMTPPort = CStr(FieldVal(rsAccount, "SMTPPort", ""))
                        .SMTPSSL = CBool(FieldVal(rsAccount, "SMTPSSL", False))
                        .IMAPServer = CStr(FieldVal(rsAccount, "IMAPServer", ""))
                        .IMAPPort = CStr(FieldVal(rsAccount, "IMAPPort", ""))
                        .IMAPSSL = CBool(FieldVal(rsAccount, "IMAPSSL", False))
                        .Note = CStr(FieldVal(rsAccount, "Note", ""))
                        .RequireAuth = CBool(FieldVal(rsAccount, "RequireAuth", False))
                        .SendAlerts = CBool(FieldVal(rsAccount, "SendAlerts", False))
                        .AlertsCC = CStr(FieldVal(rsAccount, "AlertsCC", ""))
                        .AlertsTo = CStr(FieldVal(rsAccount, "AlertsTo", ""))
                    End With
                End If
                rsAccount.Close()
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' Stores EmailAccount as the one account.
    ''' </summary>
    Public Function WriteEmailAccount() As Boolean
        If mobjEmailAccount Is Nothing Then Return False
        Return WithDatabase(MethodBase.GetCurrentMethod,
            Function(db)
                Dim rsAccount As DAO.Recordset = db.OpenRecordset("tblEmailAccount", DAO.RecordsetTypeEnum.dbOpenDynaset)
                ' Edits the first row when one exists and otherwise adds one, so writes made
                ' through here keep a single account row.
                If rsAccount.EOF Then rsAccount.AddNew() Else rsAccount.Edit()
                With mobjEmailAccount
                    rsAccount.Fields("Letter").Value = .Letter
                    rsAccount.Fields("Email").Value = If(.Email, "")
                    rsAccount.Fields("Password").Value = If(.Password, "")
                    rsAccount.Fields("Purpose").Value = CInt(.Purpose)
                    rsAccount.Fields("DisplayName").Value = .DisplayName
                    rsAccount.Fields("SMTPServer").Value = .SMTPServer
                    rsAccount.Fields("SMTPPort").Value = .SMTPPort
                    rsAccount.Fields("SMTPSSL").Value = .SMTPSSL
                    rsAccount.Fields("IMAPServer").Value = .IMAPServer
                    rsAccount.Fields("IMAPPort").Value = .IMAPPort
                    rsAccount.Fields("IMAPSSL").Value = .IMAPSSL
                    rsAccount.Fields("Note").Value = .Note
                    rsAccount.Fields("RequireAuth").Value = .RequireAuth
                    rsAccount.Fields("SendAlerts").Value = .SendAlerts
                    rsAccount.Fields("AlertsCC").Value = .AlertsCC
                    rsAccount.Fields("AlertsTo").Value = .AlertsTo
                End With
                rsAccount.Update()
                rsAccount.Close()
                Return True
            End Function)
    End Function
#End Region

End Class
