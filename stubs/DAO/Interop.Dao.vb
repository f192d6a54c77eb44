' Stand-in for DAO (Microsoft.Office.Interop.Access.Dao), written from its callers in this suite.
' Each database file is an SQLite file at the path the code gives (Mono.Data.Sqlite); a dBASE or Text
' ISAM folder is read into memory and each table written back to its own .dbf or text file.
' The files also write these types as DAO.X: a project that does so imports
' "DAO = Microsoft.Office.Interop.Access.Dao" (a namespace DAO would clash with the files' own alias).
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Microsoft.Office.Interop.Access.Dao

  ''' <summary>
  ''' Imitates the DAO object model: DBEngine and Workspace open a Database, and TableDefs, Fields
  ''' and Recordset read and change its tables through the Database's one SQLite connection and its
  ''' helpers. A Recordset reads every row of its source into memory when it opens and on Requery.
  ''' Along with each row it keeps the SQLite rowid, so Edit and AddNew work on a buffer that Update
  ''' writes back by rowid and then re-reads, and Delete also removes rows by rowid. When the
  ''' Database is an ISAM folder, Execute, table definition changes, Fields.Append, Update and
  ''' Delete each call SaveIsam or DropIsamFile on the table they touch.
  ''' </summary>
  Public Enum RecordsetTypeEnum
    dbOpenTable = 1
    dbOpenDynaset = 2
    dbOpenSnapshot = 4
    dbOpenForwardOnly = 8
    dbOpenDynamic = 16
  End Enum

  Public Enum WorkspaceTypeEnum
    dbUseODBC = 1
    dbUseJet = 2
  End Enum

  Public Enum LockTypeEnum
    dbPessimistic = 2
    dbOptimistic = 3
  End Enum

  Public Enum DriverPromptEnum
    dbDriverCompleteRequired = 3
  End Enum

  Public Enum UpdateCriteriaEnum
    dbUpdateRegular = 1
  End Enum

  Public Enum FieldAttributeEnum
    dbFixedField = 1
    dbVariableField = 2
    dbAutoIncrField = 16
    dbUpdatableField = 32
  End Enum

  Public Enum TableDefAttributeEnum
    dbAttachExclusive = 65536
    dbAttachedTable = 1073741824
  End Enum

  Public Enum DataTypeEnum
    dbBoolean = 1
    dbByte = 2
    dbInteger = 3
    dbLong = 4
    dbCurrency = 5
    dbSingle = 6
    dbDouble = 7
    dbDate = 8
    dbBinary = 9
    dbText = 10
    dbLongBinary = 11
    dbMemo = 12
    dbGUID = 15
    dbBigInt = 16
    dbVarBinary = 17
    dbChar = 18
    dbNumeric = 19
    dbDecimal = 20
    dbFloat = 21
    dbTime = 22
    dbTimeStamp = 23
  End Enum

  Public Class DBEngine
    ''' <summary>
    ''' UserName, Password and UseType are ignored and only the name is kept, so no user check is
    ''' made and dbUseODBC gives the same kind of workspace; DAO uses all of them.
    ''' </summary>
    Public Function CreateWorkspace(ByVal Name As String, ByVal UserName As String, ByVal Password As String, Optional ByVal UseType As Object = Nothing) As Workspace
      Dim objWorkspace As New Workspace
      objWorkspace.mstrName = Name
      Return objWorkspace
    End Function

    Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
      ' Each call makes a new Workspace, where DAO opens the database in the engine's default
      ' workspace.
      Return CreateWorkspace("#Default Workspace#", "admin", "").OpenDatabase(Name, Options, [ReadOnly], Connect)
    End Function
  End Class

  Public Class Workspace
    Friend mstrName As String = ""

    Public ReadOnly Property Name As String
      Get
        Return mstrName
      End Get
    End Property

    ''' <summary>
    ''' Options and ReadOnly are ignored, so the database is never opened exclusive or read-only,
    ''' unlike DAO, which honours both.
    ''' </summary>
    Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
      Dim objDatabase As New Database
      objDatabase.Open(Name, ArgText(Connect))
      Return objDatabase
    End Function

    ''' <summary>
    ''' Empty here. DAO's Workspace.Close also closes the databases open in that workspace.
    ''' </summary>
    Public Sub Close()
    End Sub

    Friend Shared Function ArgText(ByVal objArg As Object) As String
      If objArg Is Nothing OrElse TypeOf objArg Is System.Reflection.Missing OrElse IsDBNull(objArg) Then Return ""
      Return CStr(objArg)
    End Function

    Friend Shared Function ArgInt(ByVal objArg As Object) As Integer
      If objArg Is Nothing OrElse TypeOf objArg Is System.Reflection.Missing OrElse IsDBNull(objArg) Then Return 0
      Return CInt(objArg)
    End Function
  End Class

  ''' <summary>One column as the recordsets and table definitions see it.</summary>
  Friend Class CColumn
    Public Name As String
    Public Decl As String = ""
    Public Type As Short
    Public Size As Integer
    Public Auto As Boolean
  End Class

  Public Class Database
    Friend mobjConnection As SqliteConnection
    Friend mstrName As String = ""
    Friend mstrConnect As String = ""
    Friend mstrIsam As String = ""                  ' "", "DBF" or "TEXT"
    Friend mstrFolder As String = ""
    Friend mdicFiles As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Friend mdicDbfFields As New Dictionary(Of String, List(Of CDbfField))(StringComparer.OrdinalIgnoreCase)
    Private mintRecordsAffected As Integer

    Shared Sub New()
      SqliteFunction.RegisterFunction(GetType(CValFunction))
      SqliteFunction.RegisterFunction(GetType(CFormatFunction))
    End Sub

    Friend Sub Open(ByVal strName As String, ByVal strConnect As String)
      mstrName = strName
      mstrConnect = strConnect
      Dim strPath As String = strName
      Dim strKind As String = ""
      If strConnect.StartsWith("ODBC;", StringComparison.OrdinalIgnoreCase) Then
        Dim objMatch As Match = Regex.Match(strConnect, "(?:^|;)\s*DBQ=([^;]*)", RegexOptions.IgnoreCase)
        If objMatch.Success Then strPath = objMatch.Groups(1).Value
      ElseIf strConnect.IndexOf(";"c) > 0 AndAlso strConnect.Substring(0, strConnect.IndexOf(";"c)).IndexOf("="c) < 0 Then
        strKind = strConnect.Substring(0, strConnect.IndexOf(";"c)).Trim().ToUpperInvariant()
      End If
      strPath = FixPath(strPath)
      If strKind.StartsWith("DBASE") OrElse strKind.StartsWith("FOXPRO") Then
        mstrIsam = "DBF"
      ElseIf strKind = "TEXT" Then
        mstrIsam = "TEXT"
      ElseIf strKind <> "" AndAlso strKind <> "MS ACCESS" Then
        Err.Raise(3170, "DAO.Workspace", "Could not find installable ISAM.")
      End If

      If mstrIsam = "" Then
        If Not File.Exists(strPath) Then Err.Raise(3024, "DAO.Workspace", "Could not find file '" & strName & "'.")
        mobjConnection = New SqliteConnection("Data Source=" & strPath & ";Version=3;FailIfMissing=True")
        mobjConnection.Open()
        Try
          Scalar("PRAGMA busy_timeout=5000")
          Scalar("SELECT count(*) FROM sqlite_master")
        Catch ex As Exception
          mobjConnection.Close()
          Err.Raise(3343, "DAO.Workspace", "Unrecognized database format '" & strName & "'.")
        End Try
      Else
        If Directory.Exists(strPath) Then
          mstrFolder = strPath
        ElseIf File.Exists(strPath) Then
          mstrFolder = Path.GetDirectoryName(Path.GetFullPath(strPath))
        Else
          Err.Raise(3044, "DAO.Workspace", "'" & strName & "' isn't a valid path.")
        End If
        mobjConnection = New SqliteConnection("Data Source=:memory:;Version=3")
        mobjConnection.Open()
        For Each strFile As String In Directory.GetFiles(mstrFolder)
          Dim strExt As String = Path.GetExtension(strFile).ToLowerInvariant()
          Dim strTable As String = Path.GetFileNameWithoutExtension(strFile)
          If mdicFiles.ContainsKey(strTable) Then Continue For
          If mstrIsam = "DBF" AndAlso strExt = ".dbf" Then
            CIsam.LoadDbf(Me, strTable, strFile)
          ElseIf mstrIsam = "TEXT" AndAlso (strExt = ".csv" OrElse strExt = ".txt" OrElse strExt = ".tab" OrElse strExt = ".asc") Then
            CIsam.LoadText(Me, strTable, strFile)
          Else
            Continue For
          End If
          mdicFiles(strTable) = strFile
        Next
      End If
    End Sub

    Friend Shared Function FixPath(ByVal strPath As String) As String
      If Path.DirectorySeparatorChar = "/"c Then strPath = strPath.Replace("\"c, "/"c)
      Return strPath
    End Function

    Public ReadOnly Property Name As String
      Get
        Return mstrName
      End Get
    End Property

    Public ReadOnly Property Connect As String
      Get
        Return mstrConnect
      End Get
    End Property

    Public ReadOnly Property RecordsAffected As Integer
      Get
        Return mintRecordsAffected
      End Get
    End Property

    Public ReadOnly Property TableDefs As TableDefs
      Get
        Dim objTableDefs As New TableDefs
        objTableDefs.mobjDatabase = Me
        Return objTableDefs
      End Get
    End Property

    ''' <summary>
    ''' SourceTableName and Connect are ignored. A TableDef with dbAttachedTable is therefore
    ''' created as a local table on Append, where DAO makes a linked table.
    ''' </summary>
    Public Function CreateTableDef(Optional ByVal Name As Object = Nothing, Optional ByVal Attributes As Object = Nothing, Optional ByVal SourceTableName As Object = Nothing, Optional ByVal Connect As Object = Nothing) As TableDef
      Dim objTableDef As New TableDef
      objTableDef.mstrName = Workspace.ArgText(Name)
      objTableDef.Attributes = Workspace.ArgInt(Attributes)
      Return objTableDef
    End Function

    ''' <summary>
    ''' Options and LockEdit are ignored. DAO uses them for flags such as dbReadOnly or dbAppendOnly
    ''' and for the lock type.
    ''' </summary>
    Public Function OpenRecordset(ByVal Name As String, Optional ByVal Type As Object = Nothing, Optional ByVal Options As Object = Nothing, Optional ByVal LockEdit As Object = Nothing) As Recordset
      Dim objRecordset As New Recordset
      objRecordset.Open(Me, Name, CShort(Workspace.ArgInt(Type)))
      Return objRecordset
    End Function

    ''' <summary>
    ''' Options such as dbFailOnError are ignored here, and every SQLite failure is raised through
    ''' RaiseSqlError.
    ''' </summary>
    Public Sub Execute(ByVal Query As String, Optional ByVal Options As Object = Nothing)
      Dim strSQL As String = Translate(Query)
      Using objCommand As New SqliteCommand(strSQL, mobjConnection)
        Try
          mintRecordsAffected = objCommand.ExecuteNonQuery()
        Catch ex As SqliteException
          RaiseSqlError(ex, Query)
        End Try
      End Using
      ' Every matching statement against a text folder is carried out and written back, including
      ' UPDATE and DELETE, which Jet's Text ISAM refuses.
      If mstrIsam <> "" Then
        Dim objMatch As Match = Regex.Match(strSQL, "^\s*(INSERT\s+INTO|UPDATE|DELETE\s+FROM|ALTER\s+TABLE|CREATE\s+TABLE|DROP\s+TABLE)\s+(\[[^\]]+\]|\w+)", RegexOptions.IgnoreCase)
        If objMatch.Success Then
          Dim strTable As String = objMatch.Groups(2).Value.Trim("["c, "]"c)
          If objMatch.Groups(1).Value.ToUpperInvariant().StartsWith("DROP") Then
            DropIsamFile(strTable)
          Else
            SaveIsam(strTable)
          End If
        End If
      End If
    End Sub

    Public Sub Close()
      If mobjConnection IsNot Nothing Then mobjConnection.Close()
      mobjConnection = Nothing
    End Sub

    ' ---- helpers used by the other classes ----

    Friend Function Scalar(ByVal strSQL As String, ParamArray objValues() As Object) As Object
      Using objCommand As New SqliteCommand(strSQL, mobjConnection)
        For intIndex As Integer = 0 To objValues.Length - 1
          objCommand.Parameters.AddWithValue("@p" & intIndex, objValues(intIndex))
        Next
        Return objCommand.ExecuteScalar()
      End Using
    End Function

    Friend Function NonQuery(ByVal strSQL As String, ParamArray objValues() As Object) As Integer
      Using objCommand As New SqliteCommand(strSQL, mobjConnection)
        For intIndex As Integer = 0 To objValues.Length - 1
          objCommand.Parameters.AddWithValue("@p" & intIndex, objValues(intIndex))
        Next
        Try
          Return objCommand.ExecuteNonQuery()
        Catch ex As SqliteException
          RaiseSqlError(ex, strSQL)
        End Try
      End Using
      Return 0
    End Function

    Friend Shared Sub RaiseSqlError(ByVal ex As Exception, ByVal strSQL As String)
      Dim strMsg As String = ex.Message
      If strMsg.IndexOf("no such table", StringComparison.OrdinalIgnoreCase) >= 0 Then
        Err.Raise(3078, "DAO.Database", "The database engine cannot find the input table or query. (" & strMsg & ")")
      ElseIf strMsg.IndexOf("no such column", StringComparison.OrdinalIgnoreCase) >= 0 Then
        Err.Raise(3061, "DAO.Database", "Too few parameters. (" & strMsg & ")")
      ElseIf strMsg.IndexOf("already exists", StringComparison.OrdinalIgnoreCase) >= 0 OrElse strMsg.IndexOf("duplicate column", StringComparison.OrdinalIgnoreCase) >= 0 Then
        Err.Raise(3010, "DAO.Database", strMsg)
      ElseIf strMsg.IndexOf("locked", StringComparison.OrdinalIgnoreCase) >= 0 OrElse strMsg.IndexOf("busy", StringComparison.OrdinalIgnoreCase) >= 0 Then
        Err.Raise(3218, "DAO.Database", "Could not update; currently locked. (" & strMsg & ")")
      End If
      ' Any SQLite message not matched above becomes 3075, where Jet reports many distinct error
      ' codes.
      Err.Raise(3075, "DAO.Database", "Syntax error in query expression '" & strSQL & "'. (" & strMsg & ")")
    End Sub

    ''' <summary>Resolves a table name (ISAM tables may be written "name#ext" or "name.ext"); Nothing if there is none.</summary>
    Friend Function FindTable(ByVal strName As String) As String
      Dim strKey As String = strName.Trim().Trim("["c, "]"c)
      For Each strTable As String In TableNames()
        If String.Equals(strTable, strKey, StringComparison.OrdinalIgnoreCase) Then Return strTable
      Next
      If mstrIsam <> "" Then
        Dim intAt As Integer = strKey.LastIndexOfAny(New Char() {"#"c, "."c})
        If intAt > 0 Then Return FindTable(strKey.Substring(0, intAt))
      End If
      Return Nothing
    End Function

    Friend Function NextAutoNumber(ByVal strTable As String, ByVal strColumn As String) As Integer
      Dim lngNext As Long = Convert.ToInt64(Scalar("SELECT COALESCE(MAX([" & strColumn & "]), 0) FROM [" & strTable & "]"))
      If Convert.ToInt64(Scalar("SELECT count(*) FROM sqlite_master WHERE name = 'sqlite_sequence'")) > 0 Then
        lngNext = Math.Max(lngNext, Convert.ToInt64(If(Scalar("SELECT seq FROM sqlite_sequence WHERE name = @p0", strTable), 0L)))
      End If
      Return CInt(lngNext + 1)
    End Function

    Friend Function TableNames() As List(Of String)
      Dim lstNames As New List(Of String)
      Using objCommand As New SqliteCommand("SELECT name FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite_%' ORDER BY name", mobjConnection)
        Using objReader As SqliteDataReader = objCommand.ExecuteReader()
          While objReader.Read()
            lstNames.Add(objReader.GetString(0))
          End While
        End Using
      End Using
      Return lstNames
    End Function

    Friend Function Columns(ByVal strTable As String) As List(Of CColumn)
      Dim lstColumns As New List(Of CColumn)
      Dim intKeys As Integer = 0
      Using objCommand As New SqliteCommand("PRAGMA table_info([" & strTable & "])", mobjConnection)
        Using objReader As SqliteDataReader = objCommand.ExecuteReader()
          While objReader.Read()
            Dim objColumn As CColumn = MakeColumn(CStr(objReader("name")), CStr(If(IsDBNull(objReader("type")), "", objReader("type"))))
            If CLng(objReader("pk")) > 0 Then
              intKeys += 1
              If objColumn.Decl.ToUpperInvariant() = "INTEGER" Then objColumn.Auto = True
            End If
            lstColumns.Add(objColumn)
          End While
        End Using
      End Using
      If intKeys > 1 Then
        For Each objColumn As CColumn In lstColumns
          If objColumn.Decl.ToUpperInvariant() = "INTEGER" Then objColumn.Auto = False
        Next
      End If
      Return lstColumns
    End Function

    Friend Shared Function MakeColumn(ByVal strName As String, ByVal strDecl As String) As CColumn
      Dim objColumn As New CColumn With {.Name = strName, .Decl = strDecl}
      Dim strBase As String = strDecl.ToUpperInvariant()
      Dim intSize As Integer = 0
      Dim objMatch As Match = Regex.Match(strBase, "^\s*([A-Z_ ]*?)\s*\(\s*(\d+)")
      If objMatch.Success Then
        intSize = CInt(objMatch.Groups(2).Value)
        strBase = objMatch.Groups(1).Value
      End If
      If strBase.Contains("AUTOINCREMENT") OrElse strBase.Contains("COUNTER") Then objColumn.Auto = True
      strBase = Regex.Replace(strBase, "\s+(PRIMARY|NOT|UNIQUE|AUTOINCREMENT|DEFAULT).*$", "").Trim()
      Select Case strBase
        Case "BIT", "BOOLEAN", "BOOL", "YESNO", "LOGICAL"
          objColumn.Type = DataTypeEnum.dbBoolean
        Case "BYTE", "TINYINT"
          objColumn.Type = DataTypeEnum.dbByte
        Case "SMALLINT", "SHORT", "INTEGER2"
          objColumn.Type = DataTypeEnum.dbInteger
        Case "INTEGER", "INT", "LONG", "COUNTER", "AUTOINCREMENT", "INTEGER4", "MEDIUMINT"
          objColumn.Type = DataTypeEnum.dbLong
        Case "BIGINT"
          objColumn.Type = DataTypeEnum.dbBigInt
        Case "CURRENCY", "MONEY"
          objColumn.Type = DataTypeEnum.dbCurrency
        Case "SINGLE"
          objColumn.Type = DataTypeEnum.dbSingle
        Case "DOUBLE", "FLOAT", "REAL", "NUMBER", "DOUBLE PRECISION"
          objColumn.Type = DataTypeEnum.dbDouble
        Case "DECIMAL", "NUMERIC"
          objColumn.Type = DataTypeEnum.dbDecimal
        Case "DATETIME", "DATE", "TIME", "TIMESTAMP"
          objColumn.Type = DataTypeEnum.dbDate
        Case "GUID", "UNIQUEIDENTIFIER"
          objColumn.Type = DataTypeEnum.dbGUID
        Case "BLOB", "BINARY", "VARBINARY", "IMAGE", "LONGBINARY", "OLEOBJECT"
          objColumn.Type = DataTypeEnum.dbLongBinary
        Case "CHAR", "VARCHAR", "NVARCHAR", "NCHAR", "TEXT", "STRING", "ALPHANUMERIC"
          objColumn.Type = DataTypeEnum.dbText
          If intSize = 0 AndAlso strBase = "TEXT" Then objColumn.Type = DataTypeEnum.dbMemo
        Case ""
          objColumn.Type = 0
        Case Else
          objColumn.Type = DataTypeEnum.dbMemo
      End Select
      If objColumn.Type = DataTypeEnum.dbText Then
        objColumn.Size = If(intSize > 0, intSize, 255)
      Else
        objColumn.Size = TypeSize(objColumn.Type)
      End If
      Return objColumn
    End Function

    Friend Shared Function TypeSize(ByVal shtType As Short) As Integer
      Select Case shtType
        Case DataTypeEnum.dbBoolean, DataTypeEnum.dbByte : Return 1
        Case DataTypeEnum.dbInteger : Return 2
        Case DataTypeEnum.dbLong, DataTypeEnum.dbSingle : Return 4
        Case DataTypeEnum.dbCurrency, DataTypeEnum.dbDouble, DataTypeEnum.dbDate, DataTypeEnum.dbBigInt : Return 8
        Case DataTypeEnum.dbGUID, DataTypeEnum.dbDecimal : Return 16
        Case Else : Return 0
      End Select
    End Function

    ''' <summary>The SQLite column type written for a DAO field type (text kinds keep text affinity).</summary>
    Friend Shared Function TypeDecl(ByVal shtType As Short, ByVal intSize As Integer) As String
      Select Case shtType
        Case DataTypeEnum.dbBoolean : Return "BIT"
        Case DataTypeEnum.dbByte : Return "BYTE"
        Case DataTypeEnum.dbInteger : Return "SMALLINT"
        Case DataTypeEnum.dbLong : Return "INTEGER"
        Case DataTypeEnum.dbBigInt : Return "BIGINT"
        Case DataTypeEnum.dbCurrency : Return "CURRENCY"
        Case DataTypeEnum.dbSingle : Return "SINGLE"
        Case DataTypeEnum.dbDouble, DataTypeEnum.dbFloat : Return "DOUBLE"
        Case DataTypeEnum.dbDecimal, DataTypeEnum.dbNumeric : Return "DECIMAL"
        Case DataTypeEnum.dbDate, DataTypeEnum.dbTime, DataTypeEnum.dbTimeStamp : Return "DATETIME"
        Case DataTypeEnum.dbGUID : Return "GUID"
        Case DataTypeEnum.dbBinary, DataTypeEnum.dbLongBinary, DataTypeEnum.dbVarBinary : Return "BLOB"
        Case DataTypeEnum.dbMemo : Return "LONGTEXT"
        Case DataTypeEnum.dbChar : Return "CHAR(" & If(intSize > 0, intSize, 255) & ")"
        Case Else : Return "VARCHAR(" & If(intSize > 0, intSize, 255) & ")"
      End Select
    End Function

    Friend Sub CreateTable(ByVal objTableDef As TableDef)
      Dim lstParts As New List(Of String)
      For Each objField As Field In objTableDef.mlstFields
        lstParts.Add("[" & objField.Name & "] " & TypeDecl(objField.Type, objField.Size))
      Next
      NonQuery("CREATE TABLE [" & objTableDef.mstrName & "] (" & String.Join(", ", lstParts) & ")")
      SaveIsam(objTableDef.mstrName)
    End Sub

    Friend Sub DropTable(ByVal strName As String)
      Dim strTable As String = FindTable(strName)
      If strTable Is Nothing Then Err.Raise(3265, "DAO.TableDefs", "Item not found in this collection.")
      NonQuery("DROP TABLE [" & strTable & "]")
      DropIsamFile(strTable)
    End Sub

    Friend Sub RenameTable(ByVal strOld As String, ByVal strNew As String)
      NonQuery("ALTER TABLE [" & strOld & "] RENAME TO [" & strNew & "]")
      If mstrIsam <> "" AndAlso mdicFiles.ContainsKey(strOld) Then
        Dim strFile As String = mdicFiles(strOld)
        mdicFiles(strNew) = Path.Combine(mstrFolder, strNew & Path.GetExtension(strFile))
        If mdicDbfFields.ContainsKey(strOld) Then mdicDbfFields(strNew) = mdicDbfFields(strOld)
        DropIsamFile(strOld)
        SaveIsam(strNew)
      End If
    End Sub

    Friend Sub SaveIsam(ByVal strTable As String)
      If mstrIsam = "" Then Return
      Dim strName As String = FindTable(strTable)
      If strName Is Nothing Then Return
      If Not mdicFiles.ContainsKey(strName) Then
        Dim strFile As String = strName
        If strFile.Contains("#") Then strFile = strFile.Replace("#"c, "."c) Else strFile &= NewFileExt()
        mdicFiles(strName) = Path.Combine(mstrFolder, strFile)
      End If
      If mstrIsam = "DBF" Then CIsam.SaveDbf(Me, strName, mdicFiles(strName)) Else CIsam.SaveText(Me, strName, mdicFiles(strName))
    End Sub

    ''' <summary>A new table's file takes the extension the folder's text tables share (e.g. .csv), as the callers expect.</summary>
    Private Function NewFileExt() As String
      If mstrIsam = "DBF" Then Return ".dbf"
      Dim lstExts As List(Of String) = mdicFiles.Values.Select(Function(f) Path.GetExtension(f)).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
      Return If(lstExts.Count = 1, lstExts(0), ".txt")
    End Function

    Private Sub DropIsamFile(ByVal strTable As String)
      If mstrIsam <> "" AndAlso mdicFiles.ContainsKey(strTable) Then
        If File.Exists(mdicFiles(strTable)) Then File.Delete(mdicFiles(strTable))
        mdicFiles.Remove(strTable)
      End If
    End Sub

    ''' <summary>Turns the Access forms that the callers send into SQLite: "strings", DELETE *, SELECT TOP n.</summary>
    Friend Shared Function Translate(ByVal strSQL As String) As String
      Dim sbOut As New StringBuilder
      Dim intPos As Integer = 0
      While intPos < strSQL.Length
        Dim chrNow As Char = strSQL(intPos)
        If chrNow = "'"c OrElse chrNow = "["c Then
          Dim chrEnd As Char = If(chrNow = "["c, "]"c, "'"c)
          Dim intEnd As Integer = intPos + 1
          While intEnd < strSQL.Length
            If strSQL(intEnd) = chrEnd Then
              If chrEnd = "'"c AndAlso intEnd + 1 < strSQL.Length AndAlso strSQL(intEnd + 1) = "'"c Then
                intEnd += 1
              Else
                Exit While
              End If
            End If
            intEnd += 1
          End While
          intEnd = Math.Min(intEnd, strSQL.Length - 1)
          sbOut.Append(strSQL, intPos, intEnd - intPos + 1)
          intPos = intEnd + 1
        ElseIf chrNow = """"c Then
          Dim sbText As New StringBuilder
          Dim intEnd As Integer = intPos + 1
          While intEnd < strSQL.Length
            If strSQL(intEnd) = """"c Then
              If intEnd + 1 < strSQL.Length AndAlso strSQL(intEnd + 1) = """"c Then
                intEnd += 1
              Else
                Exit While
              End If
            End If
            sbText.Append(strSQL(intEnd))
            intEnd += 1
          End While
          sbOut.Append("'").Append(sbText.ToString().Replace("'", "''")).Append("'")
          intPos = intEnd + 1
        Else
          sbOut.Append(chrNow)
          intPos += 1
        End If
      End While
      Dim strOut As String = Regex.Replace(sbOut.ToString(), "^\s*DELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase)
      Dim objTop As Match = Regex.Match(strOut, "^\s*SELECT\s+TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
      If objTop.Success Then strOut = "SELECT " & strOut.Substring(objTop.Length).Trim().TrimEnd(";"c) & " LIMIT " & objTop.Groups(1).Value
      Return strOut
    End Function

    ''' <summary>A value as SQLite keeps it: dates as ISO text, Yes/No as -1/0.</summary>
    Friend Shared Function StoreValue(ByVal objValue As Object) As Object
      If objValue Is Nothing Then Return DBNull.Value
      If TypeOf objValue Is DateTime Then Return CDate(objValue).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
      If TypeOf objValue Is Boolean Then Return If(CBool(objValue), -1, 0)
      If TypeOf objValue Is Guid Then Return objValue.ToString()
      Return objValue
    End Function

    ''' <summary>A value read from SQLite, as DAO hands it out for the field's type.</summary>
    Friend Shared Function ReadValue(ByVal objRaw As Object, ByVal shtType As Short) As Object
      If objRaw Is Nothing OrElse IsDBNull(objRaw) Then Return DBNull.Value
      Dim objCulture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
      Try
        Select Case shtType
          Case DataTypeEnum.dbText, DataTypeEnum.dbMemo, DataTypeEnum.dbChar, DataTypeEnum.dbGUID
            If TypeOf objRaw Is IFormattable Then Return DirectCast(objRaw, IFormattable).ToString(Nothing, objCulture)
            Return objRaw.ToString()
          Case DataTypeEnum.dbBoolean
            If TypeOf objRaw Is String Then
              Dim dblValue As Double
              If Double.TryParse(CStr(objRaw), Globalization.NumberStyles.Any, objCulture, dblValue) Then Return dblValue <> 0
              Return CBool(objRaw)
            End If
            Return Convert.ToDouble(objRaw) <> 0
          Case DataTypeEnum.dbByte : Return Convert.ToByte(objRaw, objCulture)
          Case DataTypeEnum.dbInteger : Return Convert.ToInt16(objRaw, objCulture)
          Case DataTypeEnum.dbLong : Return Convert.ToInt32(objRaw, objCulture)
          Case DataTypeEnum.dbBigInt : Return Convert.ToInt64(objRaw, objCulture)
          Case DataTypeEnum.dbSingle : Return Convert.ToSingle(objRaw, objCulture)
          Case DataTypeEnum.dbDouble, DataTypeEnum.dbFloat : Return Convert.ToDouble(objRaw, objCulture)
          Case DataTypeEnum.dbCurrency, DataTypeEnum.dbDecimal, DataTypeEnum.dbNumeric : Return Convert.ToDecimal(objRaw, objCulture)
          Case DataTypeEnum.dbDate, DataTypeEnum.dbTime, DataTypeEnum.dbTimeStamp
            If TypeOf objRaw Is DateTime Then Return objRaw
            If TypeOf objRaw Is String Then
              Dim datValue As DateTime
              If DateTime.TryParse(CStr(objRaw), objCulture, Globalization.DateTimeStyles.None, datValue) Then Return datValue
              Return CDate(objRaw)
            End If
            Return DateTime.FromOADate(Convert.ToDouble(objRaw))
        End Select
      Catch ex As Exception
      End Try
      Return objRaw
    End Function
  End Class

  Public Class TableDefs
    Implements IEnumerable

    Friend mobjDatabase As Database

    Public ReadOnly Property Count As Integer
      Get
        ' Names come from sqlite_master, so views are listed here and no system tables appear. DAO
        ' keeps saved queries in QueryDefs and lists its MSys tables in TableDefs.
        Return mobjDatabase.TableNames().Count
      End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Object) As TableDef
      Get
        Dim strTable As String = Nothing
        If TypeOf Index Is String Then
          strTable = mobjDatabase.FindTable(CStr(Index))
        Else
          Dim lstNames As List(Of String) = mobjDatabase.TableNames()
          Dim intIndex As Integer = CInt(Index)
          If intIndex >= 0 AndAlso intIndex < lstNames.Count Then strTable = lstNames(intIndex)
        End If
        If strTable Is Nothing Then Err.Raise(3265, "DAO.TableDefs", "Item not found in this collection.")
        Return MakeTableDef(strTable)
      End Get
    End Property

    Private Function MakeTableDef(ByVal strTable As String) As TableDef
      Dim objTableDef As New TableDef
      objTableDef.mstrName = strTable
      objTableDef.mobjDatabase = mobjDatabase
      Return objTableDef
    End Function

    Public Sub Append(ByVal objTableDef As TableDef)
      If mobjDatabase.FindTable(objTableDef.mstrName) IsNot Nothing Then Err.Raise(3010, "DAO.TableDefs", "Table '" & objTableDef.mstrName & "' already exists.")
      mobjDatabase.CreateTable(objTableDef)
      objTableDef.mobjDatabase = mobjDatabase
    End Sub

    Public Sub Delete(ByVal Name As String)
      mobjDatabase.DropTable(Name)
    End Sub

    ''' <summary>
    ''' Empty. The names are read from the database on each access, so nothing is cached to refresh.
    ''' </summary>
    Public Sub Refresh()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return mobjDatabase.TableNames().Select(Function(strTable) MakeTableDef(strTable)).ToList().GetEnumerator()
    End Function
  End Class

  Public Class TableDef
    Friend mobjDatabase As Database          ' Nothing until appended
    Friend mstrName As String = ""
    Friend mlstFields As New List(Of Field)
    Private mintAttributes As Integer

    Public Property Name As String
      Get
        Return mstrName
      End Get
      Set(ByVal value As String)
        If mobjDatabase IsNot Nothing AndAlso Not String.Equals(value, mstrName, StringComparison.Ordinal) Then mobjDatabase.RenameTable(mstrName, value)
        mstrName = value
      End Set
    End Property

    Public Property Attributes As Integer
      Get
        Return mintAttributes
      End Get
      Set(ByVal value As Integer)
        mintAttributes = value
      End Set
    End Property

    Public ReadOnly Property Updatable As Boolean
      Get
        Return True
      End Get
    End Property

    Public ReadOnly Property Connect As String
      Get
        Return If(mobjDatabase Is Nothing, "", mobjDatabase.mstrConnect)
      End Get
    End Property

    Public ReadOnly Property Fields As Fields
      Get
        Dim objFields As New Fields
        If mobjDatabase Is Nothing Then
          objFields.mlstFields = mlstFields
        Else
          objFields.mobjTableDef = Me
          For Each objColumn As CColumn In mobjDatabase.Columns(mstrName)
            objFields.mlstFields.Add(Field.Make(objColumn))
          Next
        End If
        Return objFields
      End Get
    End Property

    Public Function CreateField(Optional ByVal Name As Object = Nothing, Optional ByVal Type As Object = Nothing, Optional ByVal Size As Object = Nothing) As Field
      Dim objField As New Field
      objField.Name = Workspace.ArgText(Name)
      objField.Type = CShort(Workspace.ArgInt(Type))
      If Workspace.ArgInt(Size) > 0 Then objField.Size = Workspace.ArgInt(Size)
      Return objField
    End Function

    Public Function OpenRecordset(Optional ByVal Type As Object = Nothing, Optional ByVal Options As Object = Nothing) As Recordset
      If mobjDatabase Is Nothing Then Err.Raise(3420, "DAO.TableDef", "Object invalid or no longer set.")
      Return mobjDatabase.OpenRecordset(mstrName, Type, Options)
    End Function
  End Class

  Public Class Fields
    Implements IEnumerable

    Friend mlstFields As New List(Of Field)
    Friend mobjTableDef As TableDef           ' set when the fields are those of a stored table

    Public ReadOnly Property Count As Integer
      Get
        Return mlstFields.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
      Get
        If TypeOf Index Is String Then
          For Each objField As Field In mlstFields
            If String.Equals(objField.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return objField
          Next
        Else
          Dim intIndex As Integer = CInt(Index)
          If intIndex >= 0 AndAlso intIndex < mlstFields.Count Then Return mlstFields(intIndex)
        End If
        Err.Raise(3265, "DAO.Fields", "Item not found in this collection.")
        Return Nothing
      End Get
    End Property

    Public Sub Append(ByVal objField As Field)
      If mobjTableDef IsNot Nothing Then
        With mobjTableDef
          .mobjDatabase.NonQuery("ALTER TABLE [" & .mstrName & "] ADD COLUMN [" & objField.Name & "] " & Database.TypeDecl(objField.Type, objField.Size))
          .mobjDatabase.SaveIsam(.mstrName)
        End With
      End If
      mlstFields.Add(objField)
    End Sub

    Public Sub Refresh()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return mlstFields.GetEnumerator()
    End Function
  End Class

  Public Class Field
    Friend mobjRecordset As Recordset        ' set for the fields of an open recordset
    Friend mintIndex As Integer
    Private mstrName As String = ""
    Private mshtType As Short
    Private mintSize As Integer
    Private mintAttributes As Integer
    Private mobjValue As Object = DBNull.Value

    Friend Shared Function Make(ByVal objColumn As CColumn) As Field
      Dim objField As New Field
      objField.mstrName = objColumn.Name
      objField.mshtType = objColumn.Type
      objField.mintSize = objColumn.Size
      objField.mintAttributes = If(objColumn.Auto, FieldAttributeEnum.dbAutoIncrField Or FieldAttributeEnum.dbFixedField, FieldAttributeEnum.dbUpdatableField Or If(objColumn.Type = DataTypeEnum.dbText, FieldAttributeEnum.dbVariableField, FieldAttributeEnum.dbFixedField))
      Return objField
    End Function

    Public Property Name As String
      Get
        Return mstrName
      End Get
      Set(ByVal value As String)
        mstrName = value
      End Set
    End Property

    Public Property Type As Short
      Get
        Return mshtType
      End Get
      Set(ByVal value As Short)
        mshtType = value
        If mintSize = 0 Then mintSize = If(value = DataTypeEnum.dbText, 255, Database.TypeSize(value))
      End Set
    End Property

    Public Property Size As Integer
      Get
        Return mintSize
      End Get
      Set(ByVal value As Integer)
        mintSize = value
      End Set
    End Property

    Public Property Attributes As Integer
      Get
        Return mintAttributes
      End Get
      Set(ByVal value As Integer)
        mintAttributes = value
      End Set
    End Property

    Public ReadOnly Property DataUpdatable As Boolean
      Get
        If (mintAttributes And FieldAttributeEnum.dbAutoIncrField) <> 0 Then Return False
        Return mobjRecordset Is Nothing OrElse mobjRecordset.Updatable
      End Get
    End Property

    ''' <summary>
    ''' Fixed at True and read-only here, whereas in DAO AllowZeroLength is a settable property of
    ''' each field.
    ''' </summary>
    Public ReadOnly Property AllowZeroLength As Boolean
      Get
        Return True
      End Get
    End Property

    Public ReadOnly Property OrdinalPosition As Integer
      Get
        Return mintIndex
      End Get
    End Property

    Public Property Value As Object
      Get
        If mobjRecordset Is Nothing Then Return mobjValue
        Return mobjRecordset.GetValue(mintIndex)
      End Get
      Set(ByVal value As Object)
        If mobjRecordset Is Nothing Then
          mobjValue = value
        Else
          mobjRecordset.SetValue(mintIndex, value)
        End If
      End Set
    End Property
  End Class

  Public Class Recordset
    Private mobjDatabase As Database
    Private mstrSource As String = ""
    Private mstrSQL As String = ""
    Private mstrTable As String                  ' the one stored table the rows come from, if any
    Private mshtType As Short
    Private mlstColumns As List(Of CColumn)
    Private mobjFields As Fields
    Private ReadOnly mlstRows As New List(Of Object())
    Private ReadOnly mlstRowIDs As New List(Of Long)
    Private mintPos As Integer = -1
    Private mintEditMode As Integer              ' 0 none, 1 Edit, 2 AddNew
    Private mobjBuffer As Object()
    Private mblnChanged As Boolean()
    Private mblnDeleted As Boolean
    Private mblnNoMatch As Boolean
    Private mblnLockEdits As Boolean = True

    Friend Sub Open(ByVal objDatabase As Database, ByVal strSource As String, ByVal shtType As Short)
      mobjDatabase = objDatabase
      mstrSource = strSource
      Dim strTable As String = objDatabase.FindTable(strSource)
      If strTable IsNot Nothing Then
        mstrTable = strTable
        mstrSQL = "SELECT rowid AS __rid, * FROM [" & strTable & "]"
        If shtType = 0 Then shtType = RecordsetTypeEnum.dbOpenTable
      Else
        mstrSQL = Database.Translate(strSource)
        Dim objMatch As Match = Regex.Match(mstrSQL, "^\s*SELECT\s+(?<c>.+?)\s+FROM\s+(?<t>\[[^\]]+\]|\w+)(?<r>(?:\s+(?:WHERE|ORDER\s+BY|LIMIT)\b.*)?)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If objMatch.Success AndAlso Not Regex.IsMatch(objMatch.Groups("c").Value, "^\s*DISTINCT\b", RegexOptions.IgnoreCase) _
           AndAlso Not Regex.IsMatch(objMatch.Groups("r").Value, "\b(JOIN|GROUP\s+BY|UNION)\b", RegexOptions.IgnoreCase) Then
          mstrTable = objDatabase.FindTable(objMatch.Groups("t").Value)
          If mstrTable IsNot Nothing Then mstrSQL = "SELECT rowid AS __rid, " & objMatch.Groups("c").Value & " FROM " & objMatch.Groups("t").Value & objMatch.Groups("r").Value
        End If
        If shtType = 0 Then shtType = RecordsetTypeEnum.dbOpenDynaset
        If mstrTable Is Nothing AndAlso Not Regex.IsMatch(strSource, "\s") Then Err.Raise(3078, "DAO.Database", "The database engine cannot find the input table or query '" & strSource & "'.")
      End If
      mshtType = shtType
      Load()
    End Sub

    Private Sub Load()
      mlstRows.Clear()
      mlstRowIDs.Clear()
      Using objCommand As New SqliteCommand(mstrSQL, mobjDatabase.mobjConnection)
        Dim objReader As SqliteDataReader = Nothing
        Try
          objReader = objCommand.ExecuteReader()
        Catch ex As SqliteException
          Database.RaiseSqlError(ex, mstrSource)
        End Try
        Using objReader
          Dim intFirst As Integer = If(mstrTable Is Nothing, 0, 1)
          If mlstColumns Is Nothing Then
            Dim lstTable As List(Of CColumn) = If(mstrTable Is Nothing, New List(Of CColumn), mobjDatabase.Columns(mstrTable))
            mlstColumns = New List(Of CColumn)
            For intIndex As Integer = intFirst To objReader.FieldCount - 1
              Dim strName As String = objReader.GetName(intIndex)
              Dim objColumn As CColumn = lstTable.FirstOrDefault(Function(c) String.Equals(c.Name, strName, StringComparison.OrdinalIgnoreCase))
              If objColumn Is Nothing Then objColumn = Database.MakeColumn(strName, If(objReader.GetDataTypeName(intIndex), ""))
              mlstColumns.Add(objColumn)
            Next
          End If
          While objReader.Read()
            Dim objRow(mlstColumns.Count - 1) As Object
            For intIndex As Integer = 0 To mlstColumns.Count - 1
              Dim objRaw As Object = ReadRaw(objReader, intIndex + intFirst)
              If mlstColumns(intIndex).Type = 0 AndAlso Not IsDBNull(objRaw) Then
                mlstColumns(intIndex).Type = If(TypeOf objRaw Is String, DataTypeEnum.dbMemo, If(TypeOf objRaw Is Double, DataTypeEnum.dbDouble, If(TypeOf objRaw Is Byte(), DataTypeEnum.dbLongBinary, DataTypeEnum.dbLong)))
                mlstColumns(intIndex).Size = Database.TypeSize(mlstColumns(intIndex).Type)
              End If
              objRow(intIndex) = Database.ReadValue(objRaw, mlstColumns(intIndex).Type)
            Next
            mlstRows.Add(objRow)
            If intFirst = 1 Then mlstRowIDs.Add(If(IsDBNull(objReader.GetValue(0)), -1L, Convert.ToInt64(objReader.GetValue(0))))
          End While
        End Using
      End Using
      For Each objColumn As CColumn In mlstColumns
        If objColumn.Type = 0 Then objColumn.Type = DataTypeEnum.dbText : objColumn.Size = 255
      Next
      mobjFields = New Fields
      For intIndex As Integer = 0 To mlstColumns.Count - 1
        Dim objField As Field = Field.Make(mlstColumns(intIndex))
        objField.mobjRecordset = Me
        objField.mintIndex = intIndex
        mobjFields.mlstFields.Add(objField)
      Next
      mintPos = If(mlstRows.Count > 0, 0, -1)
      mintEditMode = 0
      mblnDeleted = False
    End Sub

    Private Shared Function ReadRaw(ByVal objReader As SqliteDataReader, ByVal intIndex As Integer) As Object
      Try
        Return objReader.GetValue(intIndex)
      Catch ex As Exception
        Try
          Return objReader.GetString(intIndex)
        Catch ex2 As Exception
          Return DBNull.Value
        End Try
      End Try
    End Function

    Public ReadOnly Property Name As String
      Get
        Return mstrSource
      End Get
    End Property

    Public ReadOnly Property Type As Short
      Get
        Return mshtType
      End Get
    End Property

    Public ReadOnly Property Updatable As Boolean
      Get
        Return mstrTable IsNot Nothing AndAlso mshtType <> RecordsetTypeEnum.dbOpenSnapshot AndAlso mshtType <> RecordsetTypeEnum.dbOpenForwardOnly
      End Get
    End Property

    ''' <summary>
    ''' The value is only stored here; no pessimistic or optimistic locking follows from it, as it
    ''' would in DAO.
    ''' </summary>
    Public Property LockEdits As Boolean
      Get
        Return mblnLockEdits
      End Get
      Set(ByVal value As Boolean)
        mblnLockEdits = value
      End Set
    End Property

    Public ReadOnly Property Fields As Fields
      Get
        Return mobjFields
      End Get
    End Property

    ''' <summary>
    ''' Open loads all rows, so this is the full count at once. A DAO dynaset or snapshot counts
    ''' only the rows reached so far until MoveLast.
    ''' </summary>
    Public ReadOnly Property RecordCount As Integer
      Get
        Return mlstRows.Count
      End Get
    End Property

    Public ReadOnly Property BOF As Boolean
      Get
        Return mlstRows.Count = 0 OrElse mintPos < 0
      End Get
    End Property

    Public ReadOnly Property EOF As Boolean
      Get
        Return mlstRows.Count = 0 OrElse mintPos >= mlstRows.Count
      End Get
    End Property

    Public ReadOnly Property NoMatch As Boolean
      Get
        Return mblnNoMatch
      End Get
    End Property

    Public Property AbsolutePosition As Integer
      Get
        If mintPos < 0 OrElse mintPos >= mlstRows.Count OrElse mblnDeleted Then Return -1
        Return mintPos
      End Get
      Set(ByVal value As Integer)
        If value < 0 OrElse value >= mlstRows.Count Then Err.Raise(3001, "DAO.Recordset", "Invalid argument.")
        mintEditMode = 0
        mblnDeleted = False
        mintPos = value
      End Set
    End Property

    Private Sub NoCurrentRecord()
      Err.Raise(3021, "DAO.Recordset", "No current record.")
    End Sub

    Public Sub MoveFirst()
      If mlstRows.Count = 0 Then NoCurrentRecord()
      mintEditMode = 0 : mblnDeleted = False
      mintPos = 0
    End Sub

    Public Sub MoveLast(Optional ByVal Options As Integer = 0)
      If mlstRows.Count = 0 Then NoCurrentRecord()
      mintEditMode = 0 : mblnDeleted = False
      mintPos = mlstRows.Count - 1
    End Sub

    Public Sub MoveNext()
      mintEditMode = 0
      If mblnDeleted Then
        mblnDeleted = False
        Return
      End If
      If EOF Then NoCurrentRecord()
      mintPos += 1
    End Sub

    ''' <summary>
    ''' Allowed here on a dbOpenForwardOnly recordset too, where DAO permits only forward moves.
    ''' </summary>
    Public Sub MovePrevious()
      If BOF Then NoCurrentRecord()
      mintEditMode = 0 : mblnDeleted = False
      mintPos -= 1
    End Sub

    Public Sub Requery(Optional ByVal NewQueryDef As Object = Nothing)
      Load()
    End Sub

    ''' <summary>
    ''' Works on table-type recordsets as well. DAO raises an error for the Find methods there and
    ''' expects Seek.
    ''' </summary>
    Public Sub FindFirst(ByVal Criteria As String)
      Find(Criteria, 0, 1)
    End Sub

    Public Sub FindNext(ByVal Criteria As String)
      Find(Criteria, If(mblnDeleted, mintPos, mintPos + 1), 1)
    End Sub

    ''' <summary>Tests the criteria on each row in turn (from intStart, by intStep) through SQLite; the first hit becomes current.</summary>
    Private Sub Find(ByVal strCriteria As String, ByVal intStart As Integer, ByVal intStep As Integer)
      mblnNoMatch = True
      If mlstColumns.Count = 0 Then Return
      Dim strColumns As String = String.Join(", ", mlstColumns.Select(Function(c) "[" & c.Name & "]"))
      Dim strValues As String = String.Join(", ", Enumerable.Range(0, mlstColumns.Count).Select(Function(i) "@p" & i))
      Using objCommand As New SqliteCommand("WITH __r(" & strColumns & ") AS (VALUES (" & strValues & ")) SELECT 1 FROM __r WHERE " & Database.Translate(strCriteria), mobjDatabase.mobjConnection)
        For intIndex As Integer = 0 To mlstColumns.Count - 1
          objCommand.Parameters.Add(New SqliteParameter("@p" & intIndex))
        Next
        Dim intRow As Integer = Math.Max(intStart, 0)
        While intRow >= 0 AndAlso intRow < mlstRows.Count
          For intIndex As Integer = 0 To mlstColumns.Count - 1
            objCommand.Parameters(intIndex).Value = Database.StoreValue(mlstRows(intRow)(intIndex))
          Next
          Dim objHit As Object = Nothing
          Try
            objHit = objCommand.ExecuteScalar()
          Catch ex As SqliteException
            Database.RaiseSqlError(ex, strCriteria)
          End Try
          If objHit IsNot Nothing AndAlso Not IsDBNull(objHit) Then
            mintEditMode = 0 : mblnDeleted = False
            mintPos = intRow
            mblnNoMatch = False
            Return
          End If
          intRow += intStep
        End While
      End Using
    End Sub

    Friend Function GetValue(ByVal intIndex As Integer) As Object
      If mintEditMode <> 0 Then Return mobjBuffer(intIndex)
      If mblnDeleted Then Err.Raise(3167, "DAO.Recordset", "Record is deleted.")
      If mintPos < 0 OrElse mintPos >= mlstRows.Count Then NoCurrentRecord()
      Return mlstRows(mintPos)(intIndex)
    End Function

    Friend Sub SetValue(ByVal intIndex As Integer, ByVal objValue As Object)
      If mintEditMode = 0 Then Err.Raise(3020, "DAO.Field", "Update or CancelUpdate without AddNew or Edit.")
      Dim objColumn As CColumn = mlstColumns(intIndex)
      If objColumn.Auto Then Err.Raise(3164, "DAO.Field", "Field cannot be updated.")
      mobjBuffer(intIndex) = Coerce(objValue, objColumn)
      mblnChanged(intIndex) = True
    End Sub

    ''' <summary>Converts an assigned value to the field's type the way Jet does, with Jet's errors.</summary>
    Private Shared Function Coerce(ByVal objValue As Object, ByVal objColumn As CColumn) As Object
      If objValue Is Nothing OrElse IsDBNull(objValue) Then Return DBNull.Value
      Try
        Select Case objColumn.Type
          Case DataTypeEnum.dbText, DataTypeEnum.dbChar, DataTypeEnum.dbMemo, DataTypeEnum.dbGUID
            Dim strValue As String = CStr(objValue)
            If objColumn.Type = DataTypeEnum.dbText AndAlso objColumn.Size > 0 AndAlso strValue.Length > objColumn.Size Then
              Err.Raise(3163, "DAO.Field", "The field is too small to accept the amount of data you attempted to add.")
            End If
            Return strValue
          Case DataTypeEnum.dbBoolean : Return CBool(objValue)
          Case DataTypeEnum.dbByte : Return CByte(objValue)
          Case DataTypeEnum.dbInteger : Return CShort(objValue)
          Case DataTypeEnum.dbLong : Return CInt(objValue)
          Case DataTypeEnum.dbBigInt : Return CLng(objValue)
          Case DataTypeEnum.dbSingle : Return CSng(objValue)
          Case DataTypeEnum.dbDouble, DataTypeEnum.dbFloat : Return CDbl(objValue)
          Case DataTypeEnum.dbCurrency, DataTypeEnum.dbDecimal, DataTypeEnum.dbNumeric : Return CDec(objValue)
          Case DataTypeEnum.dbDate, DataTypeEnum.dbTime, DataTypeEnum.dbTimeStamp : Return CDate(objValue)
        End Select
      Catch ex As InvalidCastException
        Err.Raise(3421, "DAO.Field", "Data type conversion error.")
      Catch ex As OverflowException
        Err.Raise(3421, "DAO.Field", "Data type conversion error.")
      End Try
      Return objValue
    End Function

    Public Sub Edit()
      If Not Updatable Then Err.Raise(3027, "DAO.Recordset", "Cannot update. Database or object is read-only.")
      If mblnDeleted Then Err.Raise(3167, "DAO.Recordset", "Record is deleted.")
      If mintPos < 0 OrElse mintPos >= mlstRows.Count Then NoCurrentRecord()
      mobjBuffer = CType(mlstRows(mintPos).Clone(), Object())
      mblnChanged = New Boolean(mlstColumns.Count - 1) {}
      mintEditMode = 1
    End Sub

    Public Sub AddNew()
      If Not Updatable Then Err.Raise(3027, "DAO.Recordset", "Cannot update. Database or object is read-only.")
      mobjBuffer = Enumerable.Repeat(CObj(DBNull.Value), mlstColumns.Count).ToArray()
      mblnChanged = New Boolean(mlstColumns.Count - 1) {}
      ' Jet hands out the AutoNumber at AddNew; the row is then inserted with it.
      For intIndex As Integer = 0 To mlstColumns.Count - 1
        If mlstColumns(intIndex).Auto Then
          mobjBuffer(intIndex) = mobjDatabase.NextAutoNumber(mstrTable, mlstColumns(intIndex).Name)
          mblnChanged(intIndex) = True
        End If
      Next
      mintEditMode = 2
    End Sub

    Public Sub CancelUpdate(Optional ByVal UpdateType As Integer = 1)
      mintEditMode = 0
    End Sub

    Public Sub Update(Optional ByVal UpdateType As Integer = 1, Optional ByVal Force As Boolean = False)
      If mintEditMode = 0 Then Err.Raise(3020, "DAO.Recordset", "Update or CancelUpdate without AddNew or Edit.")
      Dim lstNames As New List(Of String)
      Dim lstValues As New List(Of Object)
      For intIndex As Integer = 0 To mlstColumns.Count - 1
        If mblnChanged(intIndex) Then
          lstNames.Add("[" & mlstColumns(intIndex).Name & "]")
          lstValues.Add(Database.StoreValue(mobjBuffer(intIndex)))
        End If
      Next
      Dim lngRowID As Long
      If mintEditMode = 2 Then
        If lstNames.Count = 0 Then
          mobjDatabase.NonQuery("INSERT INTO [" & mstrTable & "] DEFAULT VALUES")
        Else
          mobjDatabase.NonQuery("INSERT INTO [" & mstrTable & "] (" & String.Join(", ", lstNames) & ") VALUES (" &
                                String.Join(", ", Enumerable.Range(0, lstNames.Count).Select(Function(i) "@p" & i)) & ")", lstValues.ToArray())
        End If
        lngRowID = Convert.ToInt64(mobjDatabase.Scalar("SELECT last_insert_rowid()"))
      Else
        lngRowID = mlstRowIDs(mintPos)
        If lstNames.Count > 0 Then
          lstValues.Add(lngRowID)
          mobjDatabase.NonQuery("UPDATE [" & mstrTable & "] SET " & String.Join(", ", lstNames.Select(Function(s, i) s & " = @p" & i)) &
                                " WHERE rowid = @p" & lstNames.Count, lstValues.ToArray())
        End If
      End If
      Dim objRow As Object() = ReadRow(lngRowID)
      If objRow Is Nothing Then objRow = mobjBuffer
      If mintEditMode = 2 Then
        mlstRows.Add(objRow)
        mlstRowIDs.Add(lngRowID)
      Else
        mlstRows(mintPos) = objRow
      End If
      mintEditMode = 0
      mobjDatabase.SaveIsam(mstrTable)
    End Sub

    Private Function ReadRow(ByVal lngRowID As Long) As Object()
      Try
        Using objCommand As New SqliteCommand("SELECT " & String.Join(", ", mlstColumns.Select(Function(c) "[" & c.Name & "]")) & " FROM [" & mstrTable & "] WHERE rowid = @p0", mobjDatabase.mobjConnection)
          objCommand.Parameters.AddWithValue("@p0", lngRowID)
          Using objReader As SqliteDataReader = objCommand.ExecuteReader()
            If Not objReader.Read() Then Return Nothing
            Dim objRow(mlstColumns.Count - 1) As Object
            For intIndex As Integer = 0 To mlstColumns.Count - 1
              objRow(intIndex) = Database.ReadValue(ReadRaw(objReader, intIndex), mlstColumns(intIndex).Type)
            Next
            Return objRow
          End Using
        End Using
      Catch ex As SqliteException
        Return Nothing
      End Try
    End Function

    Public Sub Delete()
      If Not Updatable Then Err.Raise(3027, "DAO.Recordset", "Cannot update. Database or object is read-only.")
      If mblnDeleted OrElse mintPos < 0 OrElse mintPos >= mlstRows.Count Then NoCurrentRecord()
      mobjDatabase.NonQuery("DELETE FROM [" & mstrTable & "] WHERE rowid = @p0", mlstRowIDs(mintPos))
      mlstRows.RemoveAt(mintPos)
      mlstRowIDs.RemoveAt(mintPos)
      mblnDeleted = True
      mintEditMode = 0
      mobjDatabase.SaveIsam(mstrTable)
    End Sub

    ''' <summary>
    ''' Only the rows and position are cleared, so the object stays usable and Requery reloads it.
    ''' DAO raises "Object invalid or no longer set" on a closed recordset.
    ''' </summary>
    Public Sub Close()
      mlstRows.Clear()
      mlstRowIDs.Clear()
      mintPos = -1
      mintEditMode = 0
    End Sub
  End Class

  ''' <summary>Jet's Val() for the criteria and queries the callers send.</summary>
  <SqliteFunction(Name:="val", Arguments:=1, FuncType:=FunctionType.Scalar)>
  Friend Class CValFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
      If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
      Return Conversion.Val(Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture))
    End Function
  End Class

  ''' <summary>Jet's Format() as the callers use it on dates, e.g. format(x, 'YYYYMMDD').</summary>
  <SqliteFunction(Name:="format", Arguments:=2, FuncType:=FunctionType.Scalar)>
  Friend Class CFormatFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
      If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
      Dim strFormat As String = Convert.ToString(args(1))
      Dim objDate As Object = Database.ReadValue(args(0), DataTypeEnum.dbDate)
      If TypeOf objDate Is DateTime AndAlso Regex.IsMatch(strFormat, "^[YyMmDd/\-. ]+$") Then
        Return CDate(objDate).ToString(strFormat.Replace("Y", "y").Replace("D", "d").Replace("m", "M"), Globalization.CultureInfo.InvariantCulture)
      End If
      Return Strings.Format(args(0), strFormat)
    End Function
  End Class
End Namespace
