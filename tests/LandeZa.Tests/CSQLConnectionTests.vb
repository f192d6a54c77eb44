Imports FOXCore
Imports LandeZa
Imports MySql.Data.MySqlClient

' The first column of a filled list is the row number; the query's columns follow.

Public Class CSQLConnectionTests

    Private Const mstrDB As String = "landeza_test"
    ''' <summary>
    ''' Each test instance gets its own collection, filled by the constructor below.
    ''' </summary>
    Private ReadOnly mobjConnections As New CSQLConnections

    Public Sub New()
        ' This setup connection names no database, so it can drop and create databases.
        Using objSetup As New MySqlConnection("server=127.0.0.1;port=3306;User Id=fox;Password=fox;")
            objSetup.Open()
            ' landeza_late is dropped but not created again, so the reconnect test starts with it
            ' missing. landeza_other holds a procedure with the same name but other parameters,
            ' and the tests expect the listing to show only the one in the connected database.
            For Each strSQL As String In {"DROP DATABASE IF EXISTS " & mstrDB, "DROP DATABASE IF EXISTS landeza_other", "DROP DATABASE IF EXISTS landeza_late", "CREATE DATABASE " & mstrDB, "CREATE DATABASE landeza_other",
                    "CREATE TABLE " & mstrDB & ".customers (id INT, name VARCHAR(40), city VARCHAR(40))",
                    "INSERT INTO " & mstrDB & ".customers VALUES (1, 'Ann', 'Oslo'), (2, 'Bob', 'Rome'), (3, 'Cy', 'Oslo')",
                    "CREATE PROCEDURE " & mstrDB & ".customers_in(IN p_city VARCHAR(40), IN p_min INT) SELECT name FROM customers WHERE city = p_city AND id >= p_min ORDER BY id",
                    "CREATE PROCEDURE landeza_other.customers_in(IN p_other INT) SELECT 1"}
                ' The Call keyword is needed because a Visual Basic statement cannot begin with
                ' New.
                Call New MySqlCommand(strSQL, objSetup).ExecuteNonQuery()
            Next
        End Using
        Dim objCredentials As New CCredentials
        Dim objCredential As CCredential = objCredentials.CreateNewCredentialObject("db")
        objCredential.Username = "fox"
        objCredential.SetPassword("fox")
        objCredentials.AddCredentialByObject(objCredential)
        mobjConnections.Credentials = objCredentials
        mobjConnections.DLLChecker = New CDLLChecker
        ' "M" and "K" pass the MySQL server type and are used through the ExecuteMySql methods,
        ' while "S" and "L" pass 0 and go through the plain ExecuteQuery and
        ' ExecuteStoredProcedure path. "L" and "K" point at landeza_late, which does not exist
        ' yet.
        mobjConnections.AddSQLConnection("M", "127.0.0.1", FOXEnum.genmSQLServerType.MySQL, "3306", 0, objCredential.GUID, mstrDB, "", "30")
        mobjConnections.AddSQLConnection("S", "127.0.0.1", 0, "3306", 0, objCredential.GUID, mstrDB, "", "30")
        mobjConnections.AddSQLConnection("L", "127.0.0.1", 0, "3306", 0, objCredential.GUID, "landeza_late", "", "30")
        mobjConnections.AddSQLConnection("K", "127.0.0.1", FOXEnum.genmSQLServerType.MySQL, "3306", 0, objCredential.GUID, "landeza_late", "", "30")
    End Sub

    ''' <summary>
    ''' Column 1 of a filled list holds the row number, so query column n is read at column n + 1.
    ''' For example, the name of the second row is Cell(list, 2, 2).
    ''' </summary>
    Private Shared Function Cell(ByVal objList As CLookupList, ByVal intRow As Integer, ByVal intColumn As Integer) As String
        Dim strValue As String = Nothing
        objList.GetLookupValueRowColumn(intRow, intColumn, strValue)
        Return strValue
    End Function

    ''' <summary>Local MariaDB (127.0.0.1:3306, user fox/fox), as .ci/run starts it.</summary>
    <Fact>
    Public Sub MySqlQueryFillsTheList()
        Dim objList As New CLookupList, strErr As String = ""
        Dim objConnection As CSQLConnection = mobjConnections.SQLConnection("M")
        Assert.True(objConnection.ConnectToServer())
        ' ORDER BY id fixes the row order, so row 2 is Bob, and column 3 (city) of row 3 is Oslo
        ' for Cy.
        Assert.True(objConnection.ExecuteMySqlQuery("SELECT name, city FROM customers ORDER BY id", objList, "Q", strErr, 30), strErr)
        Assert.Equal("Bob", Cell(objList, 2, 2))
        Assert.Equal("Oslo", Cell(objList, 3, 3))
    End Sub

    <Fact>
    Public Sub MySqlProcedureTakesItsOwnParameters()
        Dim objList As New CLookupList, strErr As String = "", lstParams As New List(Of String), intCount As Integer
        Dim objConnection As CSQLConnection = mobjConnections.SQLConnection("M")
        Dim lstProcs As New List(Of String)
        Assert.True(objConnection.QueryMySqlStoredProcedures(lstProcs))
        ' Only the procedure in landeza_test is listed, not the same-named one in landeza_other.
        Assert.Equal({"customers_in"}, lstProcs)
        Assert.True(objConnection.QueryMySqlStoredProcedureParameters("customers_in", intCount, lstParams))
        Assert.Equal({"p_city", "p_min"}, lstParams)
        ' The values are matched to p_city and p_min in order. Oslo with id >= 2 leaves only Cy
        ' (id 3), so Cy is in row 1, with the name at column 2.
        Assert.True(objConnection.ExecuteMySqlStoredProcedure("customers_in", objList, New List(Of String) From {"Oslo", "2"}, strErr, 30, "List", "L"), strErr)
        Assert.Equal("Cy", Cell(objList, 1, 2))
    End Sub

    <Fact>
    Public Sub SqlServerPathQueriesAndRunsProcedures()
        Dim objList As New CLookupList, strErr As String = "", lstParams As New List(Of String), intCount As Integer
        Dim objConnection As CSQLConnection = mobjConnections.SQLConnection("S")
        ' The ids are 1 and 2, so with TOP 2 ordered by id, Bob is the second row.
        Assert.True(objConnection.ExecuteQuery("SELECT TOP 2 [name] FROM [customers] ORDER BY id", objList, "Q", strErr, 30), strErr)
        Assert.Equal("Bob", Cell(objList, 2, 2))
        Dim lstProcs As New List(Of String)
        Assert.True(objConnection.QueryStoredProcedures(lstProcs))
        Assert.Equal({"customers_in"}, lstProcs)
        Assert.True(objConnection.QueryStoredProcedureParameters("customers_in", intCount, lstParams))
        Assert.Equal({"p_city", "p_min"}, lstParams)
        objList = New CLookupList
        ' A fresh list is used, so rows from the query above do not carry over. Rome with id >= 1
        ' matches only Bob.
        Assert.True(objConnection.ExecuteStoredProcedure("customers_in", objList, New List(Of String) From {"Rome", "1"}, strErr, 30, "List", "L"), strErr)
        Assert.Equal("Bob", Cell(objList, 1, 2))
        ' One value for a procedure with two parameters must fail before it runs, and the error
        ' text must begin with this prefix.
        Assert.False(objConnection.ExecuteStoredProcedure("customers_in", objList, New List(Of String) From {"Rome"}, strErr, 30, "List", "L"))
        Assert.StartsWith("Parameters do not match up", strErr)
    End Sub

    ''' <summary>A first connect that fails (its database is not there yet) leaves a closed connection; the next query connects again.</summary>
    <Fact>
    Public Sub QueryConnectsAgainOnceItsDatabaseIsThere()
        Dim objList As New CLookupList, strErr As String = ""
        ' Both paths fail while landeza_late is missing.
        Assert.False(mobjConnections.SQLConnection("L").ExecuteQuery("SELECT 1", objList, "Q", strErr, 30))
        Assert.False(mobjConnections.SQLConnection("K").ExecuteMySqlQuery("SELECT 1", objList, "Q", strErr, 30))
        Using objSetup As New MySqlConnection("server=127.0.0.1;port=3306;User Id=fox;Password=fox;")
            objSetup.Open()
            Call New MySqlCommand("CREATE DATABASE landeza_late", objSetup).ExecuteNonQuery()
        End Using
        ' The same connection objects must now succeed, which shows that a failed first connect
        ' does not stop the next query from connecting.
        Assert.True(mobjConnections.SQLConnection("L").ExecuteQuery("SELECT 1", objList, "Q", strErr, 30), strErr)
        Assert.True(mobjConnections.SQLConnection("K").ExecuteMySqlQuery("SELECT 1", objList, "Q", strErr, 30), strErr)
    End Sub

    <Fact>
    Public Sub NewLetterIsAnnouncedToTheActions()
        Dim strMoved As String = ""
        AddHandler mobjConnections.UpdateSQLConnectionLetterInAllActionsEvent, Sub(strOld, strNew) strMoved = strOld & ">" & strNew
        ' "S" is already taken by another connection, so this update must not announce a letter
        ' change.
        mobjConnections.UpdateSQLConnection("M", "S", "127.0.0.1", 0, "3306", 0, "", mstrDB, "", "30")
        Assert.Equal("", strMoved)
        ' "N" is free, so the move is announced as old>new, the connection is found under "N", and
        ' "M" returns Nothing.
        mobjConnections.UpdateSQLConnection("M", "N", "127.0.0.1", FOXEnum.genmSQLServerType.MySQL, "3306", 0, "", mstrDB, "", "30")
        Assert.Equal("M>N", strMoved)
        Assert.Equal("N", mobjConnections.SQLConnection("N").Letter)
        Assert.Null(mobjConnections.SQLConnection("M"))
    End Sub

End Class
