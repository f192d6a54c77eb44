Imports System.IO
Imports FOXEnum
Imports DAO = Microsoft.Office.Interop.Access.Dao

Public Class RecordTests
    <Fact>
    Public Sub OpenData_GoToRecord_FieldTokensReadAndSetTheCurrentRecord()
        Dim objSession As New CSessionLike
        Dim strFile As String = Path.Combine(objSession.Folder, "orders.mdb")
        FOXCore.CCorePrep.CreateEmptyDatabase(strFile)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strFile)
        objDB.Execute("CREATE TABLE Orders (Customer VARCHAR(20), Amount INTEGER)")
        objDB.Execute("INSERT INTO Orders (Customer, Amount) VALUES ('Ann', 10)")
        objDB.Execute("INSERT INTO Orders (Customer, Amount) VALUES ('Bob', 20)")
        objDB.Close()
        objSession.AddVariable("Who")
        Dim objNone = objSession.Target.Target_None

        Assert.True(objNone.Execute_OpenData(objSession.NewAction("DIModeProp", genmDataSourceType.genmDataSourceQuery, "SOURCEFILEPROP", strFile, "TABLENAME", "Orders")))
        Assert.True(objNone.Execute_GoToRecord(objSession.NewAction("constExtActnProp_GoToRecordRecord", genmGoToRecRecord.Record, "constExtActnProp_GoToRecordNumber", "2")))
        Assert.True(objNone.Execute_SetVariable(objSession.NewAction("genmConstSetVariableDestination", "[%Who]", "genmConstSetVariableValue", "[!Customer]")))
        Assert.True(objNone.Execute_SetField(objSession.NewAction("emPROP_Field_Field", "[!Amount]", "emPROP_Field_Value", "25")))
        Assert.False(objSession.RunSettings.Error_Action.ErrorOccurred, objSession.RunSettings.Error_Action.ErrorDesc)
        objSession.DataEng.CloseDatabase()

        Assert.Equal("Bob", objSession.Value("Who"))
        Dim rst As DAO.Recordset = New DAO.DBEngine().OpenDatabase(strFile).OpenRecordset("SELECT Amount FROM Orders WHERE Customer = 'Bob'", DAO.RecordsetTypeEnum.dbOpenDynaset)
        Assert.Equal(25, CInt(rst.Fields("Amount").Value))
    End Sub
End Class
