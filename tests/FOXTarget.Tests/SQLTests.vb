Imports FOXEnum
Imports MySql.Data.MySqlClient

''' <summary>Local MariaDB (127.0.0.1:3306, user fox/fox), as .ci/run starts it.</summary>
Public Class SQLTests
    Private Const mstrDB As String = "foxtarget_test"
    Private ReadOnly mobjSession As FOXSession.CSession = NewSession()
    Private ReadOnly mstrFolder As String = NewFolder()

    ''' <summary>
    ''' Runs before each test: drops and recreates the test database so every test sees the same
    ''' three customers, two of them in Oslo (Ann with id 1 and Cy with id 3), then registers a
    ''' credential, connection M and the City variable set to Oslo.
    ''' </summary>
    Public Sub New()
        Using objSetup As New MySqlConnection("server=127.0.0.1;port=3306;User Id=fox;Password=fox;")
            objSetup.Open()
            For Each strSQL As String In {"DROP DATABASE IF EXISTS " & mstrDB, "CREATE DATABASE " & mstrDB,
                    "CREATE TABLE " & mstrDB & ".customers (id INT, name VARCHAR(40), city VARCHAR(40))",
                    "INSERT INTO " & mstrDB & ".customers VALUES (1, 'Ann', 'Oslo'), (2, 'Bob', 'Rome'), (3, 'Cy', 'Oslo')",
                    "CREATE PROCEDURE " & mstrDB & ".customers_in(IN p_city VARCHAR(40)) SELECT name FROM customers WHERE city = p_city ORDER BY id"}
                Call New MySqlCommand(strSQL, objSetup).ExecuteNonQuery()
            Next
        End Using
        Dim objCredential As FOXCore.CCredential = mobjSession.Project.Credentials.CreateNewCredentialObject("db")
        objCredential.Username = "fox"
        objCredential.SetPassword("fox")
        mobjSession.Project.Credentials.AddCredentialByObject(objCredential)
        ' Connection M is tied to the credential by its GUID, so its login comes from the
        ' project's credentials.
        mobjSession.Project.SQLConnections.AddSQLConnection("M", "127.0.0.1", genmSQLServerType.MySQL, "3306", 0, objCredential.GUID, mstrDB, "", "30")
        AddVariable(mobjSession, "City", "Oslo")
    End Sub

    Private Function SQLAction(strSave As String, Optional strFile As String = "") As FOXProject.CAction
        ' The City token turns the query into a filter on Oslo, giving Ann then Cy by id; the
        ' lower-case m is expected to reach connection M, as both tests using this helper pass.
        Return NewAction("SQL_LETTER", "m", "SQLEXECUTEQUERY", "SELECT name FROM customers WHERE city = '[%City]' ORDER BY id",
            "SQLEXECUTENAME", "OsloCustomers", "SQLEXECUTESAVE", strSave, "SQLEXECUTEFILE", strFile, "SQLEXECUTEOVERWRITE", True, "SQLEXECUTETIMEOUT", "30")
    End Function

    <Fact>
    Public Sub ExecuteSQL_ResultsGoToAProjectList()
        Assert.True(mobjSession.Target.Target_SQL.Execute_ExecuteSQL(SQLAction("List")), mobjSession.Run.RunSettings.Error_Action.ErrorDesc)

        Dim objList = mobjSession.Project.LookupLists.LookupList("OsloCustomers")
        Dim strCy As String = ""
        ' Row 2 holds Cy because the query orders by id and Ann, with id 1, comes first.
        objList.GetLookupValueRowColumn(2, 2, strCy)
        Assert.Equal(2, objList.RowCount)
        Assert.Equal("Cy", strCy)
    End Sub

    <Fact>
    Public Sub ExecuteSQL_ResultsGoToADataFileThatBecomesTheOpenData()
        Dim strFile As String = IO.Path.Combine(mstrFolder, "result.accdb")
        ' Saving to Data writes an .accdb file and makes it the session's open data, so the data
        ' engine reads Cy from record 2.
        Assert.True(mobjSession.Target.Target_SQL.Execute_ExecuteSQL(SQLAction("Data", strFile)), mobjSession.Run.RunSettings.Error_Action.ErrorDesc)

        Assert.True(IO.File.Exists(strFile))
        Assert.Equal(2, mobjSession.DataEng.RecordCount)
        mobjSession.DataEng.MoveTo(2)
        Assert.Equal("Cy", CStr(mobjSession.DataEng.FieldVal("name")))
    End Sub

    <Fact>
    Public Sub StoredProcedure_ResultsGoToADataFileThatBecomesTheOpenData()
        Dim strFile As String = IO.Path.Combine(mstrFolder, "proc.accdb")
        ' The single parameter takes the City token, so the procedure is called with Oslo and
        ' returns Ann and Cy; record 1 is therefore Ann.
        Assert.True(mobjSession.Target.Target_SQL.Execute_StoredProcedure(NewAction("SQL_LETTER", "M", "STOREDPROCEDUREPROC", "customers_in",
            "STOREDPROCEDURENUMPARAM", 1, "STOREDPROCEDUREPARAM1", "[%City]", "STOREDPROCEDURESAVE", "Data", "STOREDPROCEDUREFILE", strFile,
            "STOREDPROCEDURENAME", "InCity", "STOREDPROCEDUREOVERWRITE", True, "STOREDPROCEDURETIMEOUT", "30")), mobjSession.Run.RunSettings.Error_Action.ErrorDesc)

        Assert.Equal(2, mobjSession.DataEng.RecordCount)
        mobjSession.DataEng.MoveTo(1)
        Assert.Equal("Ann", CStr(mobjSession.DataEng.FieldVal("name")))
    End Sub
End Class
