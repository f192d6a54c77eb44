Imports System.IO
Imports FOXCore
Imports FOXEnum
Imports DAO = Microsoft.Office.Interop.Access.Dao

Public Class ImportTests

    ''' <summary>
    ''' Writes strContent to a uniquely named temp file with the given extension. It returns a
    ''' template set to run, with fresh session settings and a fresh language engine, reading that
    ''' file and treating its first line as field names. Each test sets the rest, such as the
    ''' delimiter or the XML table.
    ''' </summary>
    Private Shared Function NewTemplate(ByVal venmType As genmDataSourceType, ByVal strContent As String, ByVal strExt As String) As CImportTemplate
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "foxcore-" & Guid.NewGuid.ToString("N") & strExt)
        File.WriteAllText(strFile, strContent)
        Dim objTemplate As New CImportTemplate
        With objTemplate
            .RunSettings = New CRunSettings With {.RunState = genmRunState.rsRun}
            .SessionSettings = New CSessionSettings
            .LanguageEngine = New FOXLanguage.CLanguage
            .InputDatabaseType = venmType
            .InputFile = strFile
            .FieldNamesProvided = True
        End With
        Return objTemplate
    End Function

    ''' <summary>
    ''' Flattens a DataTable so it can be compared on one line: cells are joined by "|" within a row
    ''' and rows by "/". For example, rows Ann,10 and Bobby,200 become "Ann|10/Bobby|200".
    ''' </summary>
    Private Shared Function Cells(ByVal objTable As System.Data.DataTable) As String
        Return String.Join("/", objTable.Rows.Cast(Of System.Data.DataRow).Select(Function(objRow) String.Join("|", objRow.ItemArray)))
    End Function

    <Fact>
    Public Sub ImportsACsvFile()
        Dim objTemplate As CImportTemplate = NewTemplate(genmDataSourceType.dstCSV, "Customer,Amount" & vbCrLf & "Ann,10" & vbCrLf & "Bobby,200" & vbCrLf, ".csv")
        objTemplate.Delimiter = ","
        ' GetData reads the file and builds one parsing definition per column. With the header
        ' taken as names, the two columns Customer and Amount give two definitions.
        objTemplate.GetData()
        Assert.Equal(2, objTemplate.ParsingDefinitions.Count)
        Assert.Equal(8, objTemplate.LineWidth)
        ' ParseData fills RecordSet from OutData. The expected cells hold only the two data rows,
        ' so the header line is not among them.
        Assert.True(objTemplate.ParseData(objTemplate.OutData))
        Assert.Equal("Ann|10/Bobby|200", Cells(objTemplate.RecordSet))
    End Sub

    <Fact>
    Public Sub ConvertsACsvFileIntoAnAccessTable()
        Dim objTemplate As CImportTemplate = NewTemplate(genmDataSourceType.dstCSV, "Customer,Amount" & vbCrLf & "Ann,10" & vbCrLf & "Bobby,200" & vbCrLf, ".csv")
        objTemplate.Delimiter = ","
        objTemplate.GetData()
        ' Creation definitions are built from the first raw row and shape the Access table that
        ' Convert creates. The SELECT below relies on the resulting column names Customer and
        ' Amount.
        objTemplate.GenerateCreationDefinitions(objTemplate.RawData(0))
        ' The output file sits next to the input with an .accdb extension. Its file name, passed
        ' through LegalizeTableName, is the table name queried below.
        objTemplate.DatabaseOutfile = Path.ChangeExtension(objTemplate.InputFile, ".accdb")
        objTemplate.OutputDatabaseType = genmOutputDatabaseType.odtAccess
        Dim objImport As New CDataImport

        Assert.Equal(genmConvertErrorCode.Success, objImport.Convert(objTemplate, False))
        ' Converting again to the same existing file, with False, is expected to return
        ' OverwriteDeclined instead of replacing it. The rows read below are therefore those of
        ' the first conversion.
        Assert.Equal(genmConvertErrorCode.OverwriteDeclined, objImport.Convert(objTemplate, False))

        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(objTemplate.DatabaseOutfile)
        ' The table name is derived exactly as the test expects Convert to have named it: the
        ' output file's base name, legalized.
        Dim rst As DAO.Recordset = objDB.OpenRecordset("SELECT Customer, Amount FROM " & objImport.LegalizeTableName(Path.GetFileNameWithoutExtension(objTemplate.DatabaseOutfile)), DAO.RecordsetTypeEnum.dbOpenDynaset)
        Dim lstRows As New List(Of String)
        Do While Not rst.EOF
            lstRows.Add(CStr(rst.Fields(0).Value) & "|" & CStr(rst.Fields(1).Value))
            rst.MoveNext()
        Loop
        objDB.Close()
        Assert.Equal({"Ann|10", "Bobby|200"}, lstRows.ToArray())
    End Sub

    <Fact>
    Public Sub ReopensAConvertedFileWhoseNameHasSpaces()
        Dim objTemplate As CImportTemplate = NewTemplate(genmDataSourceType.dstCSV, "Customer,Amount" & vbCrLf & "Ann,10" & vbCrLf, ".csv")
        objTemplate.Delimiter = ","
        objTemplate.GetData()
        objTemplate.GenerateCreationDefinitions(objTemplate.RawData(0))
        ' Spaces in the output file name check that GetEngineDatabase can still reopen the
        ' converted database afterwards.
        objTemplate.DatabaseOutfile = Path.Combine(Path.GetTempPath(), "fox core " & Guid.NewGuid.ToString("N") & ".accdb")
        objTemplate.OutputDatabaseType = genmOutputDatabaseType.odtAccess
        Assert.Equal(genmConvertErrorCode.Success, New CDataImport().Convert(objTemplate, False))
        Assert.NotNull(objTemplate.GetEngineDatabase())
    End Sub

    <Fact>
    Public Sub ImportsAFixedWidthFile()
        ' SDF input has no delimiter; its columns are found from the layout. Here the second
        ' column begins at offset 6, where "City" starts in the header.
        Dim objTemplate As CImportTemplate = NewTemplate(genmDataSourceType.dstSDF, "Name  City    " & vbCrLf & "Ann   Paris   " & vbCrLf & "Bob   Rome    " & vbCrLf, ".txt")
        objTemplate.GetData()
        Assert.Equal({0, 6}, objTemplate.ParsingDefinitions.Select(Function(objDef) objDef.Start).ToArray())
        Assert.True(objTemplate.ParseData(objTemplate.OutData))
        ' The padding after each value is expected to be trimmed, so "Paris   " comes back as
        ' "Paris".
        Assert.Equal("Ann|Paris/Bob|Rome", Cells(objTemplate.RecordSet))
    End Sub

    <Fact>
    Public Sub ReadingAFixedWidthFileAgainKeepsItsColumns()
        ' The last column has no padding, and the data lines run past the header's end: "75001" is
        ' longer than "Zip".
        Dim objTemplate As CImportTemplate = NewTemplate(genmDataSourceType.dstSDF, "Name  City  Zip" & vbCrLf & "Ann   Paris 75001" & vbCrLf & "Bob   Rome  00100" & vbCrLf, ".txt")
        objTemplate.GetData()
        ' A second GetData on the same template must not add or shift column definitions. All
        ' three columns are still expected to parse correctly.
        objTemplate.GetData()
        Assert.True(objTemplate.ParseData(objTemplate.OutData))
        Assert.Equal("Ann|Paris|75001/Bob|Rome|00100", Cells(objTemplate.RecordSet))
    End Sub

    <Fact>
    Public Sub ImportsAnXmlTable()
        Dim objTemplate As CImportTemplate = NewTemplate(genmDataSourceType.dstXML, "<Orders><Order><Customer>Ann</Customer><Amount>10</Amount></Order>" &
                                                         "<Order><Customer>Bob</Customer><Amount>20</Amount></Order></Orders>", ".xml")
        ' With FieldNamesProvided off and XMLTable naming the repeating element, each child
        ' element of that element becomes a column, in document order.
        objTemplate.FieldNamesProvided = False
        objTemplate.XMLTable = "Order"
        objTemplate.GetData()
        Assert.Equal({"Customer", "Amount"}, objTemplate.RecordSet.Columns.Cast(Of System.Data.DataColumn).Select(Function(objCol) objCol.ColumnName).ToArray())
        Assert.Equal("Ann|10/Bob|20", Cells(objTemplate.RecordSet))
    End Sub

    <Fact>
    Public Sub ListsMySqlDatabasesAndTables()
        ' This test needs a reachable MySQL server with the account in this connection string.
        Const strConnect As String = "Server=127.0.0.1;Port=3306;User Id=fox;Password=fox;"
        ' An eight-character random suffix keeps the database name unique for each run.
        Dim strDB As String = "foxcore_" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Using objSetup As New MySql.Data.MySqlClient.MySqlConnection(strConnect)
            objSetup.Open()
            ' One table and one view are created so that the listing shows both kinds.
            For Each strSQL As String In {"CREATE DATABASE " & strDB, "CREATE TABLE " & strDB & ".orders (id INT)", "CREATE VIEW " & strDB & ".big AS SELECT id FROM " & strDB & ".orders"}
                Call New MySql.Data.MySqlClient.MySqlCommand(strSQL, objSetup).ExecuteNonQuery()
            Next
        End Using
        ' The Finally block drops the test database even when an assertion fails.
        Try
            Dim objServices As New CDataImportDBServices(New CDLLChecker)
            Using objConnection As New MySql.Data.MySqlClient.MySqlConnection(strConnect)
                ' Get_ListOfMySqlDBs receives a connection that has not been opened, while the
                ' table listing below receives an opened one.
                Assert.Contains(strDB, objServices.Get_ListOfMySqlDBs(objConnection))
            End Using
            Using objConnection As New MySql.Data.MySqlClient.MySqlConnection(strConnect)
                objConnection.Open()
                ' Each name carries a type prefix, "~V~" for a view and "~T~" for a table. The
                ' view is expected first.
                Assert.Equal({"~V~big", "~T~orders"}, objServices.Get_ListOfMySqlTableNames(objConnection, "127.0.0.1", strDB))
            End Using
        Finally
            Using objSetup As New MySql.Data.MySqlClient.MySqlConnection(strConnect)
                objSetup.Open()
                Call New MySql.Data.MySqlClient.MySqlCommand("DROP DATABASE " & strDB, objSetup).ExecuteNonQuery()
            End Using
        End Try
    End Sub
    <Fact>
    Public Sub ListingTablesOverAClosedConnectionEnds()
        Dim objServices As New CDataImportDBServices(New CDLLChecker)
        ' The listing runs on another task, so a hang shows up as a timed-out Wait instead of
        ' blocking the test run. With a connection that was never opened, the call must finish
        ' within ten seconds and return Nothing.
        Dim objTask As Threading.Tasks.Task(Of String()) = Threading.Tasks.Task.Run(Function() objServices.Get_ListOfTableNames(New ADODB.Connection, "127.0.0.1", "sales"))
        Assert.True(objTask.Wait(10000))
        Assert.Null(objTask.Result)
    End Sub

    <Fact>
    Public Sub ATemplateReadAndSavedAgainKeepsItsOutput()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "foxcore-" & Guid.NewGuid.ToString("N") & ".foxdata")
        ' The output path is given both as the file and as its token before the first save.
        Dim strOutput As String = Path.Combine(Path.GetTempPath(), "orders.accdb")
        Dim objSaved As New CImportTemplate With {.InputDatabaseType = genmDataSourceType.dstCSV, .OutputDatabaseType = genmOutputDatabaseType.odtAccess,
            .DatabaseOutfile = strOutput, .DatabaseOutfileToken = strOutput}
        objSaved.WriteTemplate(strFile)
        Dim objRead As New CImportTemplate With {.InputDatabaseType = genmDataSourceType.dstCSV}
        Assert.True(objRead.ReadTemplate(strFile))
        ' The template is written, read, written again and read again. This checks that a template
        ' loaded by ReadTemplate saves with the same DatabaseOutfile, not an altered or empty one.
        objRead.WriteTemplate(strFile)
        Dim objReadAgain As New CImportTemplate With {.InputDatabaseType = genmDataSourceType.dstCSV}
        Assert.True(objReadAgain.ReadTemplate(strFile))
        Assert.Equal(strOutput, objReadAgain.DatabaseOutfile)
    End Sub
End Class
