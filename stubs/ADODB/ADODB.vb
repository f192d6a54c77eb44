' Stand-in for ADODB, written from its callers in this suite. A SQL Server or MySQL connection string is
' handed on to the local MariaDB (127.0.0.1, the string's port or 3306) through MySqlConnector, with the
' SQL Server forms that the callers send put into MariaDB's; a Jet/ACE (Access) one is handed on to the
' DAO stand-in. Recordsets hold their rows in memory and are read-only.
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySqlConnector
Imports Dao = Microsoft.Office.Interop.Access.Dao

Namespace ADODB

  Public Enum SchemaEnum
    adSchemaCatalogs = 1
    adSchemaProcedures = 16
    adSchemaTables = 20
  End Enum

  Public Enum CommandTypeEnum
    adCmdText = 1
    adCmdStoredProc = 4
  End Enum

  Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
  End Enum

  Public Enum DataTypeEnum
    adSmallInt = 2
    adInteger = 3
    adSingle = 4
    adDouble = 5
    adCurrency = 6
    adDate = 7
    adBoolean = 11
    adVariant = 12
    adDecimal = 14
    adTinyInt = 16
    adUnsignedTinyInt = 17
    adBigInt = 20
    adGUID = 72
    adBinary = 128
    adChar = 129
    adWChar = 130
    adNumeric = 131
    adDBTimeStamp = 135
    adVarChar = 200
    adLongVarChar = 201
    adVarWChar = 202
    adLongVarWChar = 203
    adVarBinary = 204
    adLongVarBinary = 205
  End Enum

  Public Class Connection
    Private mstrConnectionString As String = ""
    Private mintCommandTimeout As Integer = 30
    Friend mobjMySql As MySqlConnection
    Friend mobjJet As Dao.Database

    Public Property ConnectionString As String
      Get
        Return mstrConnectionString
      End Get
      Set(ByVal value As String)
        mstrConnectionString = value
      End Set
    End Property

    Public Property CommandTimeout As Integer
      Get
        Return mintCommandTimeout
      End Get
      Set(ByVal value As Integer)
        mintCommandTimeout = value
      End Set
    End Property

    Public ReadOnly Property State As Integer
      Get
        Return If(mobjMySql IsNot Nothing OrElse mobjJet IsNot Nothing, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
      End Get
    End Property

    Public Property DefaultDatabase As String
      Get
        Return If(mobjMySql Is Nothing, "", mobjMySql.Database)
      End Get
      Set(ByVal value As String)
        If mobjMySql IsNot Nothing Then
          Try
            mobjMySql.ChangeDatabase(value.Trim().Trim("["c, "]"c).Replace("]]", "]"))
          Catch ex As Exception
            RaiseError(ex)
          End Try
        End If
      End Set
    End Property

    Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
      If ConnectionString <> "" Then mstrConnectionString = ConnectionString
      If State = ObjectStateEnum.adStateOpen Then Err.Raise(3705, "ADODB.Connection", "Operation is not allowed when the object is open.")
      Dim dicParts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
      For Each strPart As String In mstrConnectionString.Split(";"c)
        Dim intAt As Integer = strPart.IndexOf("="c)
        If intAt > 0 Then dicParts(strPart.Substring(0, intAt).Trim()) = strPart.Substring(intAt + 1).Trim()
      Next
      Dim strProvider As String = Part(dicParts, "Provider").ToUpperInvariant()
      Dim strDriver As String = Part(dicParts, "Driver").ToUpperInvariant()
      Try
        If strProvider.Contains("JET") OrElse strProvider.Contains("ACE") OrElse strDriver.Contains("ACCESS") Then
          Dim strPassword As String = Part(dicParts, "Jet OLEDB:Database Password", "PWD")
          mobjJet = New Dao.DBEngine().OpenDatabase(Part(dicParts, "Data Source", "DBQ"), False, False, If(strPassword = "", "", ";PWD=" & strPassword))
          Return
        End If
        Dim objBuilder As New MySqlConnectionStringBuilder
        objBuilder.Server = "127.0.0.1"
        objBuilder.Port = 3306
        Dim strServer As String = Part(dicParts, "Data Source", "Server")
        If strServer.Contains(",") Then objBuilder.Port = CUInt(Val(strServer.Substring(strServer.LastIndexOf(","c) + 1)))
        If Part(dicParts, "Port") <> "" Then objBuilder.Port = CUInt(Val(Part(dicParts, "Port")))
        objBuilder.UserID = If(UserID <> "", UserID, Part(dicParts, "User ID", "UID", "User Id", "User"))
        objBuilder.Password = If(Password <> "", Password, Part(dicParts, "Password", "PWD"))
        If objBuilder.UserID = "" Then objBuilder.UserID = Environment.UserName
        objBuilder.Database = Part(dicParts, "Initial Catalog", "Database")
        If Val(Part(dicParts, "Connection Timeout", "Connect Timeout")) > 0 Then objBuilder.ConnectionTimeout = CUInt(Val(Part(dicParts, "Connection Timeout", "Connect Timeout")))
        objBuilder.SslMode = MySqlSslMode.None
        objBuilder.ConvertZeroDateTime = True
        mobjMySql = New MySqlConnection(objBuilder.ConnectionString)
        mobjMySql.Open()
      Catch ex As Exception
        mobjMySql = Nothing
        RaiseError(ex)
      End Try
    End Sub

    Private Shared Function Part(ByVal dicParts As Dictionary(Of String, String), ParamArray strKeys() As String) As String
      For Each strKey As String In strKeys
        If dicParts.ContainsKey(strKey) Then Return dicParts(strKey)
      Next
      Return ""
    End Function

    Friend Shared Sub RaiseError(ByVal ex As Exception)
      If TypeOf ex Is MySqlException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is ArgumentException Then
        Err.Raise(-2147467259, "ADODB", ex.Message)
      End If
      Throw ex
    End Sub

    Public Sub Close()
      If State = ObjectStateEnum.adStateClosed Then Err.Raise(3704, "ADODB.Connection", "Operation is not allowed when the object is closed.")
      If mobjMySql IsNot Nothing Then mobjMySql.Close()
      If mobjJet IsNot Nothing Then mobjJet.Close()
      mobjMySql = Nothing
      mobjJet = Nothing
    End Sub

    ''' <summary>
    ''' Restrictions and SchemaID are ignored here, unlike ADODB, which filters the schema rows by
    ''' the Restrictions array.
    ''' </summary>
    Public Function OpenSchema(ByVal Schema As SchemaEnum, Optional ByVal Restrictions As Object = Nothing, Optional ByVal SchemaID As Object = Nothing) As Recordset
      If State = ObjectStateEnum.adStateClosed Then Err.Raise(3704, "ADODB.Connection", "Operation is not allowed when the object is closed.")
      If mobjJet IsNot Nothing Then
        ' On an Access file this stub answers only adSchemaTables and raises for the other
        ' schemas, and it lists each TableDef with TABLE_TYPE "TABLE". The Jet provider in ADODB
        ' also reports system tables by their own type and lists saved queries as views.
        If Schema <> SchemaEnum.adSchemaTables Then Err.Raise(3251, "ADODB.Connection", "Object or provider is not capable of performing requested operation.")
        Dim objRecordset As New Recordset
        objRecordset.SetColumns({"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}, DataTypeEnum.adVarWChar)
        For Each objTableDef As Dao.TableDef In mobjJet.TableDefs
          objRecordset.mlstRows.Add(New Object() {DBNull.Value, DBNull.Value, objTableDef.Name, "TABLE"})
        Next
        objRecordset.Opened()
        Return objRecordset
      End If
      Select Case Schema
        Case SchemaEnum.adSchemaCatalogs
          Return Run("SELECT schema_name AS CATALOG_NAME, NULL AS DESCRIPTION FROM information_schema.schemata ORDER BY schema_name", CommandTypeEnum.adCmdText, Nothing, mintCommandTimeout, False)
        Case SchemaEnum.adSchemaTables
          Return Run("SELECT table_schema AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, table_name AS TABLE_NAME, CASE table_type WHEN 'BASE TABLE' THEN 'TABLE' WHEN 'VIEW' THEN 'VIEW' ELSE 'SYSTEM TABLE' END AS TABLE_TYPE FROM information_schema.tables WHERE table_schema = DATABASE() ORDER BY table_name", CommandTypeEnum.adCmdText, Nothing, mintCommandTimeout, False)
        Case Else
          Return Run("SELECT routine_schema AS PROCEDURE_CATALOG, 'dbo' AS PROCEDURE_SCHEMA, CONCAT(routine_name, ';1') AS PROCEDURE_NAME, 3 AS PROCEDURE_TYPE FROM information_schema.routines WHERE routine_schema = DATABASE() AND routine_type = 'PROCEDURE' ORDER BY routine_name", CommandTypeEnum.adCmdText, Nothing, mintCommandTimeout, False)
      End Select
    End Function

    ''' <summary>Runs a query or stored procedure; a statement without rows gives a closed recordset.</summary>
    Friend Function Run(ByVal strText As String, ByVal enmType As CommandTypeEnum, ByVal lstParameters As List(Of Parameter), ByVal intTimeout As Integer, Optional ByVal blnTranslate As Boolean = True) As Recordset
      If State = ObjectStateEnum.adStateClosed Then Err.Raise(3709, "ADODB.Command", "The connection cannot be used to perform this operation. It is either closed or invalid in this context.")
      Dim objRecordset As New Recordset
      If mobjJet IsNot Nothing Then
        ' On the Access path the command timeout and any parameters are ignored, unlike ADODB,
        ' where both are sent to the provider.
        If Regex.IsMatch(strText, "^\s*SELECT\b", RegexOptions.IgnoreCase) OrElse enmType <> CommandTypeEnum.adCmdText Then
          objRecordset.LoadFrom(mobjJet.OpenRecordset(strText, Dao.RecordsetTypeEnum.dbOpenSnapshot))
        Else
          mobjJet.Execute(strText)
        End If
        Return objRecordset
      End If
      Try
        Using objCommand As New MySqlCommand(If(blnTranslate, Translate(strText), strText), mobjMySql)
          objCommand.CommandTimeout = intTimeout
          ' Parameter values are only sent in; nothing is written back after execution. In ADODB,
          ' output parameters and @RETURN_VALUE receive their values once the procedure runs.
          If enmType = CommandTypeEnum.adCmdStoredProc Then
            objCommand.CommandText = ProcedureName(strText)
            objCommand.CommandType = CommandType.StoredProcedure
            If lstParameters IsNot Nothing Then
              For Each objParameter As Parameter In lstParameters
                If Not objParameter.Name.Equals("@RETURN_VALUE", StringComparison.OrdinalIgnoreCase) Then
                  objCommand.Parameters.AddWithValue(objParameter.Name.TrimStart("@"c), If(objParameter.Value, DBNull.Value))
                End If
              Next
            End If
          End If
          Using objReader As MySqlDataReader = objCommand.ExecuteReader()
            objRecordset.LoadFrom(objReader)
          End Using
        End Using
      Catch ex As Exception
        RaiseError(ex)
      End Try
      Return objRecordset
    End Function

    Friend Shared Function ProcedureName(ByVal strName As String) As String
      Dim strOut As String = strName.Split(";"c)(0).Trim()
      strOut = Regex.Replace(strOut, "^\[?dbo\]?\.", "", RegexOptions.IgnoreCase)
      Return strOut.Trim("["c, "]"c)
    End Function

    ''' <summary>Puts the SQL Server forms that the callers send into MariaDB's: [names], [db].[dbo].[table],
    ''' TOP n, and the sysobjects listing of tables and views.</summary>
    Friend Shared Function Translate(ByVal strSQL As String) As String
      Dim objSys As Match = Regex.Match(strSQL, "FROM\s+\[((?:[^\]]|\]\])+)\]\.dbo\.sysobjects\s+AS\s+(\w+)", RegexOptions.IgnoreCase)
      If objSys.Success Then
        strSQL = strSQL.Substring(0, objSys.Index) & "FROM (SELECT table_name AS name, CASE table_type WHEN 'VIEW' THEN 'V' ELSE 'U' END AS type FROM information_schema.tables WHERE table_schema = '" &
                 objSys.Groups(1).Value.Replace("]]", "]").Replace("'", "''") & "') AS " & objSys.Groups(2).Value & strSQL.Substring(objSys.Index + objSys.Length)
      End If
      strSQL = Regex.Replace(strSQL, "(\]|\b\w+)\.\[?dbo\]?\.", "$1.", RegexOptions.IgnoreCase)
      Dim sbOut As New StringBuilder
      Dim intPos As Integer = 0
      While intPos < strSQL.Length
        Dim chrNow As Char = strSQL(intPos)
        If chrNow = "'"c Then
          Dim intEnd As Integer = intPos + 1
          While intEnd < strSQL.Length
            If strSQL(intEnd) = "'"c Then
              If intEnd + 1 < strSQL.Length AndAlso strSQL(intEnd + 1) = "'"c Then intEnd += 1 Else Exit While
            End If
            intEnd += 1
          End While
          intEnd = Math.Min(intEnd, strSQL.Length - 1)
          sbOut.Append(strSQL, intPos, intEnd - intPos + 1)
          intPos = intEnd + 1
        ElseIf chrNow = "["c Then
          Dim sbName As New StringBuilder
          Dim intEnd As Integer = intPos + 1
          While intEnd < strSQL.Length
            If strSQL(intEnd) = "]"c Then
              If intEnd + 1 < strSQL.Length AndAlso strSQL(intEnd + 1) = "]"c Then intEnd += 1 Else Exit While
            End If
            sbName.Append(strSQL(intEnd))
            intEnd += 1
          End While
          sbOut.Append("`").Append(sbName.ToString().Replace("`", "``")).Append("`")
          intPos = intEnd + 1
        Else
          sbOut.Append(chrNow)
          intPos += 1
        End If
      End While
      Dim strOut As String = sbOut.ToString()
      Dim objTop As Match = Regex.Match(strOut, "^\s*SELECT\s+TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
      If objTop.Success Then strOut = "SELECT " & strOut.Substring(objTop.Length).Trim().TrimEnd(";"c) & " LIMIT " & objTop.Groups(1).Value
      Return strOut
    End Function
  End Class

  Public Class Command
    Private mstrCommandText As String = ""
    Private menmCommandType As CommandTypeEnum = CommandTypeEnum.adCmdText
    Private mintCommandTimeout As Integer = 30
    Private mobjConnection As Connection
    Private ReadOnly mobjParameters As New Parameters(Me)

    Public Property CommandText As String
      Get
        Return mstrCommandText
      End Get
      Set(ByVal value As String)
        mstrCommandText = value
      End Set
    End Property

    Public Property CommandType As CommandTypeEnum
      Get
        Return menmCommandType
      End Get
      Set(ByVal value As CommandTypeEnum)
        menmCommandType = value
      End Set
    End Property

    Public Property CommandTimeout As Integer
      Get
        Return mintCommandTimeout
      End Get
      Set(ByVal value As Integer)
        mintCommandTimeout = value
      End Set
    End Property

    Public Property ActiveConnection As Connection
      Get
        Return mobjConnection
      End Get
      Set(ByVal value As Connection)
        mobjConnection = value
      End Set
    End Property

    Public ReadOnly Property Parameters As Parameters
      Get
        Return mobjParameters
      End Get
    End Property

    ''' <summary>
    ''' RecordsAffected and the Parameters argument are neither set nor read here. In ADODB, Execute
    ''' returns the affected-row count through RecordsAffected and takes parameter values from the
    ''' Parameters array.
    ''' </summary>
    Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
      If mobjConnection Is Nothing Then Err.Raise(3709, "ADODB.Command", "The connection cannot be used to perform this operation. It is either closed or invalid in this context.")
      Return mobjConnection.Run(mstrCommandText, menmCommandType, mobjParameters.mlstParameters, mintCommandTimeout)
    End Function
  End Class

  Public Class Parameters
    Implements IEnumerable

    Private ReadOnly mobjCommand As Command
    Friend ReadOnly mlstParameters As New List(Of Parameter)

    Friend Sub New(ByVal objCommand As Command)
      mobjCommand = objCommand
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return mlstParameters.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Object) As Parameter
      Get
        If TypeOf Index Is String Then
          For Each objParameter As Parameter In mlstParameters
            If String.Equals(objParameter.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return objParameter
          Next
        ElseIf CInt(Index) >= 0 AndAlso CInt(Index) < mlstParameters.Count Then
          Return mlstParameters(CInt(Index))
        End If
        Err.Raise(3265, "ADODB.Parameters", "Item cannot be found in the collection corresponding to the requested name or ordinal.")
        Return Nothing
      End Get
    End Property

    ''' <summary>Reads the stored procedure's parameters from information_schema, after the return value as SQL Server gives it.</summary>
    Public Sub Refresh()
      mlstParameters.Clear()
      Dim objConnection As Connection = mobjCommand.ActiveConnection
      If objConnection Is Nothing OrElse objConnection.mobjMySql Is Nothing OrElse mobjCommand.CommandType <> CommandTypeEnum.adCmdStoredProc Then Return
      ' Refresh fills in names only, with no type, direction or size. In ADODB, Refresh reads each
      ' parameter's full description from the provider.
      mlstParameters.Add(New Parameter With {.Name = "@RETURN_VALUE"})
      Try
        Using objQuery As New MySqlCommand("SELECT parameter_name FROM information_schema.parameters WHERE specific_schema = DATABASE() AND specific_name = @name AND routine_type = 'PROCEDURE' AND ordinal_position > 0 ORDER BY ordinal_position", objConnection.mobjMySql)
          objQuery.Parameters.AddWithValue("@name", Connection.ProcedureName(mobjCommand.CommandText))
          Using objReader As MySqlDataReader = objQuery.ExecuteReader()
            While objReader.Read()
              mlstParameters.Add(New Parameter With {.Name = "@" & objReader.GetString(0)})
            End While
          End Using
        End Using
      Catch ex As Exception
        Connection.RaiseError(ex)
      End Try
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return mlstParameters.GetEnumerator()
    End Function
  End Class

  Public Class Parameter
    Public Property Name As String = ""
    Public Property Value As Object
  End Class

  Public Class Recordset
    Friend ReadOnly mlstNames As New List(Of String)
    Friend ReadOnly mlstTypes As New List(Of DataTypeEnum)
    Friend ReadOnly mlstSizes As New List(Of Integer)
    Friend ReadOnly mlstRows As New List(Of Object())
    Private mobjFields As New Fields
    Private mintPos As Integer
    Private mblnOpen As Boolean

    Friend Sub SetColumns(ByVal strNames As String(), ByVal enmType As DataTypeEnum)
      For Each strName As String In strNames
        mlstNames.Add(strName) : mlstTypes.Add(enmType) : mlstSizes.Add(255)
      Next
    End Sub

    Friend Sub Opened()
      mobjFields = New Fields
      For intIndex As Integer = 0 To mlstNames.Count - 1
        mobjFields.mlstFields.Add(New Field(Me, intIndex))
      Next
      mintPos = 0
      mblnOpen = True
    End Sub

    Friend Sub LoadFrom(ByVal objReader As MySqlDataReader)
      If objReader.FieldCount = 0 Then Return
      Dim objSchema As DataTable = objReader.GetSchemaTable()
      For intIndex As Integer = 0 To objReader.FieldCount - 1
        mlstNames.Add(objReader.GetName(intIndex))
        Dim intSize As Integer = CInt(If(IsDBNull(objSchema.Rows(intIndex)("ColumnSize")), 0, objSchema.Rows(intIndex)("ColumnSize")))
        mlstSizes.Add(intSize)
        mlstTypes.Add(AdoType(objReader.GetFieldType(intIndex), intSize))
      Next
      While objReader.Read()
        Dim objRow(objReader.FieldCount - 1) As Object
        For intIndex As Integer = 0 To objReader.FieldCount - 1
          Try
            objRow(intIndex) = objReader.GetValue(intIndex)
          Catch ex As MySqlConversionException
            objRow(intIndex) = DBNull.Value
          End Try
          If TypeOf objRow(intIndex) Is TimeSpan Then objRow(intIndex) = objRow(intIndex).ToString()
        Next
        mlstRows.Add(objRow)
      End While
      Opened()
    End Sub

    Friend Sub LoadFrom(ByVal objDao As Dao.Recordset)
      For Each objField As Dao.Field In objDao.Fields
        mlstNames.Add(objField.Name)
        mlstSizes.Add(objField.Size)
        mlstTypes.Add(AdoType(objField.Type))
      Next
      Do While Not objDao.EOF
        Dim objRow(mlstNames.Count - 1) As Object
        For intIndex As Integer = 0 To mlstNames.Count - 1
          objRow(intIndex) = objDao.Fields(intIndex).Value
        Next
        mlstRows.Add(objRow)
        objDao.MoveNext()
      Loop
      objDao.Close()
      Opened()
    End Sub

    Private Shared Function AdoType(ByVal objType As Type, ByVal intSize As Integer) As DataTypeEnum
      Select Case System.Type.GetTypeCode(objType)
        Case TypeCode.Boolean : Return DataTypeEnum.adBoolean
        Case TypeCode.SByte : Return DataTypeEnum.adTinyInt
        Case TypeCode.Byte : Return DataTypeEnum.adUnsignedTinyInt
        Case TypeCode.Int16, TypeCode.UInt16 : Return DataTypeEnum.adSmallInt
        Case TypeCode.Int32, TypeCode.UInt32 : Return DataTypeEnum.adInteger
        Case TypeCode.Int64, TypeCode.UInt64 : Return DataTypeEnum.adBigInt
        Case TypeCode.Single : Return DataTypeEnum.adSingle
        Case TypeCode.Double : Return DataTypeEnum.adDouble
        Case TypeCode.Decimal : Return DataTypeEnum.adNumeric
        Case TypeCode.DateTime : Return DataTypeEnum.adDBTimeStamp
        Case TypeCode.String : Return If(intSize > 4000, DataTypeEnum.adLongVarWChar, DataTypeEnum.adVarWChar)
      End Select
      If objType Is GetType(Guid) Then Return DataTypeEnum.adGUID
      If objType Is GetType(Byte()) Then Return If(intSize > 8000, DataTypeEnum.adLongVarBinary, DataTypeEnum.adVarBinary)
      If objType Is GetType(TimeSpan) Then Return DataTypeEnum.adVarWChar
      Return DataTypeEnum.adVariant
    End Function

    Private Shared Function AdoType(ByVal shtDaoType As Short) As DataTypeEnum
      Select Case shtDaoType
        Case Dao.DataTypeEnum.dbBoolean : Return DataTypeEnum.adBoolean
        Case Dao.DataTypeEnum.dbByte : Return DataTypeEnum.adUnsignedTinyInt
        Case Dao.DataTypeEnum.dbInteger : Return DataTypeEnum.adSmallInt
        Case Dao.DataTypeEnum.dbLong : Return DataTypeEnum.adInteger
        Case Dao.DataTypeEnum.dbBigInt : Return DataTypeEnum.adBigInt
        Case Dao.DataTypeEnum.dbCurrency : Return DataTypeEnum.adCurrency
        Case Dao.DataTypeEnum.dbSingle : Return DataTypeEnum.adSingle
        Case Dao.DataTypeEnum.dbDouble, Dao.DataTypeEnum.dbFloat : Return DataTypeEnum.adDouble
        Case Dao.DataTypeEnum.dbDecimal, Dao.DataTypeEnum.dbNumeric : Return DataTypeEnum.adNumeric
        Case Dao.DataTypeEnum.dbDate, Dao.DataTypeEnum.dbTime, Dao.DataTypeEnum.dbTimeStamp : Return DataTypeEnum.adDate
        Case Dao.DataTypeEnum.dbGUID : Return DataTypeEnum.adGUID
        Case Dao.DataTypeEnum.dbMemo : Return DataTypeEnum.adLongVarWChar
        Case Dao.DataTypeEnum.dbBinary, Dao.DataTypeEnum.dbVarBinary : Return DataTypeEnum.adVarBinary
        Case Dao.DataTypeEnum.dbLongBinary : Return DataTypeEnum.adLongVarBinary
        Case Else : Return DataTypeEnum.adVarWChar
      End Select
    End Function

    ''' <summary>
    ''' Source is always taken as SQL text, and CursorType, LockType and Options are ignored. ADODB
    ''' also accepts a Command object as Source and honours the cursor and lock settings.
    ''' </summary>
    Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As Integer = -1, Optional ByVal LockType As Integer = -1, Optional ByVal Options As Integer = -1)
      If mblnOpen Then Err.Raise(3705, "ADODB.Recordset", "Operation is not allowed when the object is open.")
      Dim objConnection As Connection = TryCast(ActiveConnection, Connection)
      If objConnection Is Nothing AndAlso TypeOf ActiveConnection Is String Then
        objConnection = New Connection
        objConnection.Open(CStr(ActiveConnection))
      End If
      If objConnection Is Nothing Then Err.Raise(3001, "ADODB.Recordset", "Arguments are of the wrong type, are out of acceptable range, or are in conflict with one another.")
      Dim objResult As Recordset = objConnection.Run(CStr(Source), CommandTypeEnum.adCmdText, Nothing, objConnection.CommandTimeout)
      mlstNames.AddRange(objResult.mlstNames)
      mlstTypes.AddRange(objResult.mlstTypes)
      mlstSizes.AddRange(objResult.mlstSizes)
      mlstRows.AddRange(objResult.mlstRows)
      If objResult.State = ObjectStateEnum.adStateOpen Then Opened()
    End Sub

    Public ReadOnly Property State As Integer
      Get
        Return If(mblnOpen, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
      End Get
    End Property

    Public ReadOnly Property Fields As Fields
      Get
        Return mobjFields
      End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
      Get
        Return mobjFields(Index)
      End Get
    End Property

    Private Sub CheckOpen()
      If Not mblnOpen Then Err.Raise(3704, "ADODB.Recordset", "Operation is not allowed when the object is closed.")
    End Sub

    ''' <summary>
    ''' Always the number of loaded rows. ADODB gives -1 when the cursor cannot count, as with its
    ''' default forward-only cursor.
    ''' </summary>
    Public ReadOnly Property RecordCount As Integer
      Get
        CheckOpen()
        Return mlstRows.Count
      End Get
    End Property

    Public ReadOnly Property BOF As Boolean
      Get
        CheckOpen()
        Return mlstRows.Count = 0 OrElse mintPos < 0
      End Get
    End Property

    Public ReadOnly Property EOF As Boolean
      Get
        CheckOpen()
        Return mlstRows.Count = 0 OrElse mintPos >= mlstRows.Count
      End Get
    End Property

    Private Sub NoCurrentRecord()
      Err.Raise(3021, "ADODB.Recordset", "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
    End Sub

    Public Sub MoveFirst()
      CheckOpen()
      mintPos = 0
    End Sub

    Public Sub MoveLast()
      CheckOpen()
      If mlstRows.Count = 0 Then NoCurrentRecord()
      mintPos = mlstRows.Count - 1
    End Sub

    Public Sub MoveNext()
      If EOF Then NoCurrentRecord()
      mintPos += 1
    End Sub

    Public Sub MovePrevious()
      If BOF Then NoCurrentRecord()
      mintPos -= 1
    End Sub

    Friend Function GetValue(ByVal intIndex As Integer) As Object
      If BOF OrElse EOF Then NoCurrentRecord()
      Return mlstRows(mintPos)(intIndex)
    End Function

    Public Sub Close()
      CheckOpen()
      mblnOpen = False
    End Sub
  End Class

  Public Class Fields
    Implements IEnumerable

    Friend ReadOnly mlstFields As New List(Of Field)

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
        ElseIf CInt(Index) >= 0 AndAlso CInt(Index) < mlstFields.Count Then
          Return mlstFields(CInt(Index))
        End If
        Err.Raise(3265, "ADODB.Fields", "Item cannot be found in the collection corresponding to the requested name or ordinal.")
        Return Nothing
      End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return mlstFields.GetEnumerator()
    End Function
  End Class

  Public Class Field
    Private ReadOnly mobjRecordset As Recordset
    Private ReadOnly mintIndex As Integer

    Friend Sub New(ByVal objRecordset As Recordset, ByVal intIndex As Integer)
      mobjRecordset = objRecordset
      mintIndex = intIndex
    End Sub

    Public ReadOnly Property Name As String
      Get
        Return mobjRecordset.mlstNames(mintIndex)
      End Get
    End Property

    Public ReadOnly Property Type As DataTypeEnum
      Get
        Return mobjRecordset.mlstTypes(mintIndex)
      End Get
    End Property

    Public ReadOnly Property DefinedSize As Integer
      Get
        Return mobjRecordset.mlstSizes(mintIndex)
      End Get
    End Property

    ''' <summary>
    ''' Read-only here. In ADODB, Field.Value can also be assigned to change the current record.
    ''' </summary>
    Public ReadOnly Property Value As Object
      Get
        Return mobjRecordset.GetValue(mintIndex)
      End Get
    End Property
  End Class
End Namespace
