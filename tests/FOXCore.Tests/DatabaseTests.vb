Imports System.IO
Imports FOXCore
Imports FOXEnum
Imports DAO = Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Drives CEngine_Database against Access, CSV and dBASE files built through DAO in a temporary
''' folder. Each test opens a source with GetDatabase and checks Error_Action.ErrorDesc for failure,
''' because errors are reported there and not thrown. It then moves between records, reads and
''' writes fields, marks records and closes. Where the write-back matters, the test reopens the file
''' with DAO and compares a flattened dump of the rows.
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' The engine is given the run state, and it writes its errors into these run settings.
    ''' </summary>
    Private ReadOnly mobjRunSettings As New CRunSettings With {.RunState = genmRunState.rsRun}
    Private ReadOnly mobjEngine As New CEngine_Database With {.RunSettings = mobjRunSettings, .SessionSettings = New CSessionSettings}
    Private ReadOnly mstrFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "foxcore-" & Guid.NewGuid.ToString("N"))).FullName

    ''' <summary>
    ''' The arguments alternate customer and amount. Passing none creates an empty Orders table.
    ''' </summary>
    Private Function NewAccessFile(ByVal ParamArray aobjRows() As Object) As String
        Dim strFile As String = Path.Combine(mstrFolder, "orders.mdb")
        CCorePrep.CreateEmptyDatabase(strFile)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strFile)
        objDB.Execute("CREATE TABLE Orders (Customer VARCHAR(20), Amount INTEGER)")
        Dim rst As DAO.Recordset = objDB.OpenRecordset("Orders", DAO.RecordsetTypeEnum.dbOpenDynaset)
        For i As Integer = 0 To aobjRows.Length - 1 Step 2
            rst.AddNew() : rst.Fields("Customer").Value = aobjRows(i) : rst.Fields("Amount").Value = aobjRows(i + 1) : rst.Update()
        Next
        rst.Close()
        objDB.Close()
        Return strFile
    End Function

    ''' <summary>
    ''' Flattens the result into "field|field/field|field", trimming each value and turning Null
    ''' into empty through the &amp; "" concatenation. It closes the database it is handed.
    ''' </summary>
    Private Shared Function Rows(ByVal objDB As DAO.Database, ByVal strSQL As String) As String
        Dim rst As DAO.Recordset = objDB.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
        Dim lstRows As New List(Of String)
        Do While Not rst.EOF
            lstRows.Add(String.Join("|", rst.Fields.Cast(Of DAO.Field).Select(Function(objField) Trim(CStr(objField.Value & "")))))
            rst.MoveNext()
        Loop
        objDB.Close()
        Return String.Join("/", lstRows)
    End Function

    <Fact>
    Public Sub OpensAnAccessTableAddsItsColumnsAndMarksRecords()
        Dim strFile As String = NewAccessFile("Ann", 10, "Bob", 20, "Cy", 30)
        mobjEngine.MgrDatabase = True
        ' The "file!table" form names the table inside the Access file.
        mobjEngine.GetDatabase(strFile & "!Orders", genmDataSourceType.ACCDB, True)
        Assert.Equal("", mobjRunSettings.Error_Action.ErrorDesc)
        ' Three rows are read. The cursor starts on the first, so MoveNext lands on Bob. MoveTo
        ' counts from 1.
        Assert.Equal(3, mobjEngine.RecordCount)
        mobjEngine.MoveNext()
        Assert.Equal("Bob", mobjEngine.FieldVal("Customer"))
        Assert.True(mobjEngine.MoveTo(3))
        ' LOGTEXT and RPA_RESULT are not in the table as created. The dump below shows the engine
        ' added them along with ADDED and RECORDNMBR.
        Assert.True(mobjEngine.SetFieldVal("LOGTEXT", "done"))
        Assert.True(mobjEngine.SetFieldVal("RPA_RESULT", "7"))
        ' Marks records 2 and 3, so Bob and Cy get "A" in ADDED.
        mobjEngine.MarkRecords(2, 3)
        Assert.Equal(2, mobjEngine.MarkedRecords())
        ' Filter takes a whole SQL statement. Amount < 25 keeps Ann and Bob, giving 2.
        mobjEngine.Filter = "SELECT * FROM [Orders] WHERE Amount < 25"
        Assert.Equal(2, mobjEngine.FilteredRecordCount)
        mobjEngine.CloseDatabase()

        ' RECORDNMBR numbers the rows 1 to 3 in their original order. Ann has no mark, and only Cy
        ' carries the LOGTEXT and RPA_RESULT written while the cursor was on record 3.
        Assert.Equal("Ann|10||||1/Bob|20||A||2/Cy|30|done|A|7|3", Rows(New DAO.DBEngine().OpenDatabase(strFile), "SELECT Customer, Amount, LOGTEXT, ADDED, RPA_RESULT, RECORDNMBR FROM Orders ORDER BY Amount"))
    End Sub

    <Fact>
    Public Sub OpensACsvFileAndWritesItBack()
        Dim strFile As String = Path.Combine(mstrFolder, "orders.csv")
        File.WriteAllText(strFile, "Customer,Amount" & vbCrLf & "Ann,10" & vbCrLf & "Bob,20" & vbCrLf)
        ' The first CSV line supplies the field names, leaving two data records.
        mobjEngine.GetDatabase(strFile, genmDataSourceType.dstText, True)
        Assert.Equal("", mobjRunSettings.Error_Action.ErrorDesc)
        Assert.Equal(2, mobjEngine.RecordCount)
        Assert.True(mobjEngine.MoveTo(2))
        Assert.True(mobjEngine.SetFieldVal("LOGTEXT", "done"))
        mobjEngine.MarkRecords(2)
        mobjEngine.CloseDatabase()

        ' After closing, the folder holds only the CSV, so the engine leaves no other file next to
        ' it.
        Assert.Equal({strFile}, Directory.GetFiles(mstrFolder))
        ' DAO's Text driver opens the folder and reads the file as table "orders". The
        ' written-back file has the LOGTEXT, ADDED and RECORDNMBR columns, with Bob marked.
        Assert.Equal("Ann|10|||1/Bob|20|done|A|2", Rows(New DAO.DBEngine().OpenDatabase(mstrFolder, False, False, "Text;"), "SELECT * FROM orders"))
    End Sub

    <Fact>
    Public Sub OpensADbfJob()
        ' The dBASE III driver opened on the folder creates the table as cust.dbf, the file
        ' GetDatabase then opens.
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(mstrFolder, False, False, "dBASE III;")
        objDB.Execute("CREATE TABLE cust (Name VARCHAR(10))")
        objDB.Execute("INSERT INTO cust (Name) VALUES ('Ann')")
        objDB.Close()
        mobjEngine.GetDatabase(Path.Combine(mstrFolder, "cust.dbf"), genmDataSourceType.enmDST_DBF, True)
        Assert.Equal("", mobjRunSettings.Error_Action.ErrorDesc)
        Assert.True(mobjEngine.IsOpen)
        ' The engine gives the DBF rows a RECORDNMBR from 1. The value is trimmed before
        ' comparing.
        Assert.Equal("1", Trim(mobjEngine.FieldVal("RECORDNMBR")))
        mobjEngine.CloseDatabase()
    End Sub

    <Fact>
    Public Sub SetFieldValKeepsTheTimeOfADate()
        Dim strFile As String = Path.Combine(mstrFolder, "visits.mdb")
        CCorePrep.CreateEmptyDatabase(strFile)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strFile)
        objDB.Execute("CREATE TABLE Visits (Customer VARCHAR(20), Seen DATETIME)")
        objDB.Execute("INSERT INTO Visits (Customer) VALUES ('Ann')")
        objDB.Close()
        mobjEngine.GetDatabase(strFile & "!Visits", genmDataSourceType.ACCDB, True)
        ' The time of day must survive the write, not only the date.
        Assert.True(mobjEngine.SetFieldVal("Seen", "2024-01-05 14:30:00"))
        Assert.Equal(New Date(2024, 1, 5, 14, 30, 0), CDate(mobjEngine.FieldVal("Seen")))
        mobjEngine.CloseDatabase()
    End Sub

    <Fact>
    Public Sub GetSheetNamesLeavesOutTempTables()
        Dim strFile As String = NewAccessFile("Ann", 10)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strFile)
        objDB.Execute("CREATE TABLE TEMP1 (Customer VARCHAR(20))")
        objDB.Close()
        ' TEMP1 is left out, so the result names only Orders. The connection string comes from
        ' ConTypeToConStr for the older Access type.
        Assert.Equal("Orders", mobjEngine.GetSheetNames(strFile, mobjEngine.ConTypeToConStr(genmDataSourceType.OLD_Access, False)))
    End Sub

    <Fact>
    Public Sub AnEmptyTableIsReportedAndNotOpened()
        ' The Orders table exists but has no rows. GetDatabase reports that and leaves the engine
        ' closed.
        mobjEngine.GetDatabase(NewAccessFile() & "!Orders", genmDataSourceType.ACCDB, True)
        Assert.Equal("There are no records to import.", mobjRunSettings.Error_Action.ErrorDesc)
        Assert.False(mobjEngine.IsOpen)
    End Sub
End Class
