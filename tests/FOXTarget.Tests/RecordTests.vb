Imports System.IO
Imports FOXEnum
Imports DAO = Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Each test below builds its own session and folder, so the database file and variables are not
''' shared between them.
''' </summary>
Public Class RecordTests
    <Fact>
    Public Sub OpenData_GoToRecord_FieldTokensReadAndSetTheCurrentRecord()
        Dim objSession = NewSession()
        Dim strFolder As String = NewFolder()
        Dim strFile As String = Path.Combine(strFolder, "orders.mdb")
        ' Builds a two-row Orders table through DAO and closes that handle before the session
        ' opens the same file, so it is not held open while the actions below work on it.
        FOXCore.CCorePrep.CreateEmptyDatabase(strFile)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strFile)
        objDB.Execute("CREATE TABLE Orders (Customer VARCHAR(20), Amount INTEGER)")
        objDB.Execute("INSERT INTO Orders (Customer, Amount) VALUES ('Ann', 10)")
        objDB.Execute("INSERT INTO Orders (Customer, Amount) VALUES ('Bob', 20)")
        objDB.Close()
        AddVariable(objSession, "Who")
        Dim objNone = objSession.Target.Target_None

        Assert.True(objNone.Execute_OpenData(NewAction("DIModeProp", genmDataSourceType.genmDataSourceQuery, "SOURCEFILEPROP", strFile, "TABLENAME", "Orders")))
        ' Record 2 in insertion order is Bob's row, so both the variable read and the field write
        ' below act on Bob, not Ann.
        Assert.True(objNone.Execute_GoToRecord(NewAction("constExtActnProp_GoToRecordRecord", genmGoToRecRecord.Record, "constExtActnProp_GoToRecordNumber", "2")))
        Assert.True(objNone.Execute_SetVariable(NewAction("genmConstSetVariableDestination", "[%Who]", "genmConstSetVariableValue", "[!Customer]")))
        Assert.True(objNone.Execute_SetField(NewAction("emPROP_Field_Field", "[!Amount]", "emPROP_Field_Value", "25")))
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        ' The session's database is closed before the checks so the verifying query reads the file
        ' through a fresh DAO engine.
        objSession.DataEng.CloseDatabase()

        Assert.Equal("Bob", Value(objSession, "Who"))
        Dim rst As DAO.Recordset = New DAO.DBEngine().OpenDatabase(strFile).OpenRecordset("SELECT Amount FROM Orders WHERE Customer = 'Bob'", DAO.RecordsetTypeEnum.dbOpenDynaset)
        Assert.Equal(25, CInt(rst.Fields("Amount").Value))
    End Sub

    <Fact>
    Public Sub OpenData_ASourceTypeThatIsNoTypeFailsTheAction()
        Dim objSession = NewSession()
        Dim strFile As String = Path.Combine(NewFolder(), "orders.mdb")
        FOXCore.CCorePrep.CreateEmptyDatabase(strFile)

        ' DIModeProp gets the table name instead of a genmDataSourceType value, and the action is
        ' expected to return False.
        Assert.False(objSession.Target.Target_None.Execute_OpenData(NewAction("DIModeProp", "Orders", "SOURCEFILEPROP", strFile, "TABLENAME", "Orders")))
    End Sub
End Class
