Imports System.IO
Imports FOXCore
Imports FOXEnum
Imports Microsoft.Office.Interop.Access.Dao

Public Class HistoryTests

    ''' <summary>
    ''' Each call makes a new, uniquely named folder under the temp path. Because of that, no two
    ''' tests share a log database, and files left over from earlier runs cannot collide with this
    ''' one.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "foxcore-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    ''' <summary>
    ''' Opens the Access file through DAO and copies every row of strSQL into one object array per
    ''' row, in field order. It then closes the recordset and the database so the file is free for
    ''' the next step of the test. A query that matches nothing gives an empty list.
    ''' </summary>
    Private Shared Function Rows(ByVal strFile As String, ByVal strSQL As String) As List(Of Object())
        Dim lstRows As New List(Of Object())
        Dim objDB As Database = New DBEngine().OpenDatabase(strFile)
        Dim rst As Recordset = objDB.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
        Do While Not rst.EOF
            ' VB array bounds are upper indices, so Count - 1 gives exactly one slot for each
            ' field.
            Dim aryRow(rst.Fields.Count - 1) As Object
            For intField As Integer = 0 To rst.Fields.Count - 1
                aryRow(intField) = rst.Fields(intField).Value
            Next
            lstRows.Add(aryRow)
            rst.MoveNext()
        Loop
        rst.Close()
        objDB.Close()
        Return lstRows
    End Function

    <Fact>
    Public Sub HistoryLoggerWritesSessionAndEventHistory()
        Dim strLog As String = Path.Combine(NewFolder(), "FTSystem.mdb")
        ' PrepCoreFile builds the log database from the named SQL script. The other tests call it
        ' the same way but do not check its result.
        Assert.True(CCorePrep.PrepCoreFile(strLog, "FTSystem.sql"))
        Dim objLogger As New CHistoryLogger
        ' The returned session ID must be positive. It is later matched against both the
        ' SessionHistory row and the History row, which ties the logged event to this session.
        Dim intSession As Integer = objLogger.StartSessionHistoryRecord(strLog, "Foxtrot", "1.2.3", "0", genmLicenseType.GENM_LICENSETYPE_FOXTROT, "Alice")
        Assert.True(intSession > 0)
        ' Only parts of the event are checked: the description must contain the database name, and
        ' EventDetail1 must start with the two extra strings joined by a space.
        objLogger.LogHistory(genmHistoryEventID.eCloseDatabase, "orders.mdb", "", "", "first", "second")
        ' Stopping the session is expected to fill SessionEndTime, which is checked below as not
        ' null.
        objLogger.StopSessionHistoryRecord()

        Dim lstSession = Rows(strLog, "SELECT SessionHistoryID, Application, AppUsername, SessionEndTime FROM SessionHistory")
        Assert.Single(lstSession)
        Assert.Equal(intSession, CInt(lstSession(0)(0)))
        ' The user name is passed in mixed case but is expected back in lowercase.
        Assert.Equal("alice", CStr(lstSession(0)(2)))
        Assert.False(IsDBNull(lstSession(0)(3)))
        Dim lstHistory = Rows(strLog, "SELECT SessionHistoryID, EventID, EventDescription, EventDetail1 FROM History")
        Assert.Single(lstHistory)
        Assert.Equal(intSession, CInt(lstHistory(0)(0)))
        Assert.Equal(CInt(genmHistoryEventID.eCloseDatabase), CInt(lstHistory(0)(1)))
        Assert.Contains("orders.mdb", CStr(lstHistory(0)(2)))
        Assert.StartsWith("first second", CStr(lstHistory(0)(3)))
    End Sub

    <Fact>
    Public Sub PurgeHistoryKeepsOnlyTheCurrentSession()
        Dim strLog As String = Path.Combine(NewFolder(), "FTSystem.mdb")
        CCorePrep.PrepCoreFile(strLog, "FTSystem.sql")
        ' Two loggers on one file give two sessions. The first is never stopped before the purge.
        Dim objOld As New CHistoryLogger
        objOld.StartSessionHistoryRecord(strLog, "Foxtrot", "1", "0", genmLicenseType.GENM_LICENSETYPE_FOXTROT)
        objOld.LogHistory(genmHistoryEventID.eCloseDatabase)
        Dim objCurrent As New CHistoryLogger
        Dim intCurrent As Integer = objCurrent.StartSessionHistoryRecord(strLog, "Foxtrot", "1", "0", genmLicenseType.GENM_LICENSETYPE_FOXTROT)
        objCurrent.LogHistory(genmHistoryEventID.eCloseDatabase)

        ' With these arguments the purge is expected to leave only the session of the logger it is
        ' called on, along with that session's events.
        Assert.True(objCurrent.PurgeHistory(0, False, True))

        Dim lstSessions = Rows(strLog, "SELECT SessionHistoryID FROM SessionHistory")
        Assert.Single(lstSessions)
        Assert.Equal(intCurrent, CInt(lstSessions(0)(0)))
        Dim lstEvents = Rows(strLog, "SELECT SessionHistoryID, EventID FROM History ORDER BY HistoryID")
        ' Two events remain: the close event of the current session, and a purge event that
        ' PurgeHistory logs itself. The purge event comes last by HistoryID.
        Assert.Equal(2, lstEvents.Count)
        Assert.True(lstEvents.TrueForAll(Function(aryRow) CInt(aryRow(0)) = intCurrent))
        Assert.Equal(CInt(genmHistoryEventID.hevtEnterpriseHistoryPurged), CInt(lstEvents(1)(1)))
    End Sub

    <Fact>
    Public Sub PurgeHistoryByAgeKeepsRecentEvents()
        Dim strLog As String = Path.Combine(NewFolder(), "FTSystem.mdb")
        CCorePrep.PrepCoreFile(strLog, "FTSystem.sql")
        Dim objOld As New CHistoryLogger
        objOld.StartSessionHistoryRecord(strLog, "Foxtrot", "1", "0", genmLicenseType.GENM_LICENSETYPE_FOXTROT)
        objOld.LogHistory(genmHistoryEventID.eCloseDatabase)
        ' The legacy arguments write a second event, stamped 40 days in the past, under the old
        ' session's ID. The old session therefore has one event older than the 30-day cutoff and
        ' one newer.
        objOld.LogHistory(genmHistoryEventID.eCloseDatabase, blnLegacyItem:=True, strLegacyTimestamp:=Now.AddDays(-40).ToString(), intLegacySessionHistoryID:=objOld.SessionHistoryID)
        Dim objCurrent As New CHistoryLogger
        objCurrent.StartSessionHistoryRecord(strLog, "Foxtrot", "1", "0", genmLicenseType.GENM_LICENSETYPE_FOXTROT)

        ' With an age of 30, exactly one History row is expected afterwards while both session
        ' rows survive. Purging by age removes events but not sessions.
        Assert.True(objCurrent.PurgeHistory(30, False, False))

        Assert.Single(Rows(strLog, "SELECT HistoryID FROM History"))
        Assert.Equal(2, Rows(strLog, "SELECT SessionHistoryID FROM SessionHistory").Count)
    End Sub
End Class
