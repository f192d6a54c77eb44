' Builds database connection strings, lists SQL servers, databases, tables and views, and exports
' a table or query result to a dBASE III file, keeping the settings for this in properties on one
' instance. Server listing goes through ODBC handles on the Win32 helper, ADO connections serve
' the SQL Server listing and the export, and the MySQL methods work only when the DLL checker
' reports MySQL as ready. Export_Data validates the destination, then either only reports field
' renames through ChangeFieldNamesToDBIIIFormat or writes the file through SaveToDBaseIIITable via
' DAO. Both routines share the m_intSeqNo counter and append user messages to one log string. Each
' method traps errors with On Error, traces them to the diagnostics object when one is set and
' tracing is on, reports them through MyPrintErr, and returns an empty string, Nothing or False.
Imports System.IO
Imports System.Data
Imports FOXWin32
Imports FOXEnum
Imports FOXEncrypt
Imports System.Runtime.InteropServices
Imports ADODB
Imports FOXDiag
Imports FOXWin32.modWin32
Imports FOXWin32.modWin32API
Imports FOXConstants
Imports FOXTimer

Public Class CDataImportDBServices
    Implements IDisposable


#Region "Local Class..."
    ''' <summary>
    ''' Optional tracing sink; every error handler and trace call checks it for Nothing first, so
    ''' the class runs without it.
    ''' </summary>
    Private mobjDiag As CDiag
    ''' <summary>
    ''' Created in both constructors and used for the ODBC calls, the file check and the drive
    ''' listing; methods that reach it while it is Nothing fail into their own error handlers.
    ''' </summary>
    Private mobjWin32Helper As CWin32Helper
    ''' <summary>
    ''' Only the two MySQL listing methods read this, and they dereference it without a Nothing
    ''' check, so it must be supplied before either is called.
    ''' </summary>
    Private mobjDLLChecker As CDLLChecker
#End Region
#Region "Public Property..."
    Public Property Diag() As CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As CDiag)
            mobjDiag = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, so the checker can come either from here or from the second constructor; the
    ''' default constructor leaves it Nothing.
    ''' </summary>
    Public WriteOnly Property DLLChecker() As CDLLChecker

        Set(ByVal value As CDLLChecker)
            mobjDLLChecker = value
        End Set
    End Property

    ''' <summary>
    ''' Export_Data has a parameter with this same name, which hides this property inside that
    ''' method, so setting the property does not change how Export_Data builds its query.
    ''' </summary>
    Public Property IsFromTable() As Boolean
        Get
            Return m_blnIsFromTable
        End Get
        Set(ByVal value As Boolean)
            m_blnIsFromTable = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the newest-first message text built by ImportMsgLogs; Export_Data empties it at its
    ''' start, so after an export it holds only that export's messages.
    ''' </summary>
    Public Property ImportMsgLog() As String
        Get
            Return m_strImportMsgLog
        End Get
        Set(ByVal value As String)
            m_strImportMsgLog = value
        End Set
    End Property

    Public Property InitialCatalog() As String
        Get
            Return m_strInitialCatalog
        End Get
        Set(ByVal value As String)
            m_strInitialCatalog = value
        End Set
    End Property

    ''' <summary>
    ''' Export_Data reads this either as a table or view name placed after "SELECT * FROM" or as a
    ''' complete SQL statement, and puts it into the SQL text unchanged.
    ''' </summary>
    Public Property RecordSource() As String
        Get
            Return m_strRecordSource
        End Get
        Set(ByVal value As String)
            m_strRecordSource = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by m_strDestinationFileName; Export_Data takes its destination from its own
    ''' strDestFile argument instead.
    ''' </summary>
    Public Property DestinationFieldName() As String
        Get
            Return m_strDestinationFileName
        End Get
        Set(ByVal value As String)
            m_strDestinationFileName = value
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return m_strConnectionString
        End Get
        Set(ByVal value As String)
            m_strConnectionString = value
        End Set
    End Property

    Public Property UserID() As String
        Get
            Return m_strUserID
        End Get
        Set(ByVal value As String)
            m_strUserID = value
        End Set
    End Property

    Public Property password() As String
        Get
            Return m_strPassword
        End Get
        Set(ByVal value As String)
            m_strPassword = value
        End Set
    End Property

    Public Property ServerType() As FOXEnum.genmSQLServerType
        Get
            Return mvenmServerType
        End Get
        Set(ByVal value As FOXEnum.genmSQLServerType)
            mvenmServerType = value
        End Set
    End Property

    ''' <summary>
    ''' Create_ConnectionString reads this for the SQL Server data source, so callers must set it
    ''' before building a SQL Server string.
    ''' </summary>
    Public Property ServerName() As String
        Get
            Return m_strServerName
        End Get
        Set(ByVal value As String)
            m_strServerName = value
        End Set
    End Property

    Public Property IsAuthenticationRequired() As Boolean
        Get
            Return m_blnIsAuthenticationRequired
        End Get
        Set(ByVal value As Boolean)
            m_blnIsAuthenticationRequired = value
        End Set
    End Property

    Public Property PortNo() As Short
        Get
            Return m_shortPortNo
        End Get
        Set(ByVal value As Short)
            m_shortPortNo = value
        End Set
    End Property

    ''' <summary>
    ''' Only the MySQL branch of Create_ConnectionString reads this value; the other branches use
    ''' that method's intTimeout argument.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            Return m_intTimeout
        End Get
        Set(ByVal value As Integer)
            m_intTimeout = value
        End Set
    End Property

    Public Property filename() As String
        Get
            Return m_strFileName
        End Get
        Set(ByVal value As String)
            m_strFileName = value
        End Set
    End Property
#End Region
#Region "Private Variable..."
    Private m_strUserID As String
    Private m_strPassword As String
    Private m_strServerName As String
    Private mvenmServerType As genmSQLServerType
    Private m_shortPortNo As Short
    Private m_strFileName As String
    Private m_blnIsAuthenticationRequired As Boolean
    Private m_strConnectionString As String

    ''' <summary>
    ''' Reset to 1 at the start of each renaming pass, so numbering restarts for every recordset and
    ''' both renaming routines give the same names for the same fields.
    ''' </summary>
    Private m_intSeqNo As Integer 'will use for changing field's name so that will not truncing filed's name.
    ''' <summary>
    ''' Accumulates user messages; each new message is put in front of the older ones.
    ''' </summary>
    Private m_strImportMsgLog As String

    Private m_strDestinationFileName As String
    Private m_strRecordSource As String
    Private m_strInitialCatalog As String
    Private m_blnIsFromTable As Boolean
    Private m_intTimeout As Integer
#End Region
#Region "Event ..."
    Public Event FTNotify(ByRef strMsg As String)
    Public Event FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, _
                         ByVal btnDefault As genmMsgBoxResult)
    ''' <summary>
    ''' Raised by Export_Data when the source query returns no rows, after the recordset has been
    ''' closed.
    ''' </summary>
    Public Event NoRecords()
#End Region
#Region "Contructor ..."
    ''' <summary>
    ''' Any failure while creating the helper is swallowed here, leaving the helper Nothing; later
    ''' calls then fail inside their own error handlers.
    ''' </summary>
    Public Sub New()
        Try
            mobjWin32Helper = New CWin32Helper
        Catch ex As Exception
            '*** do not audit
        End Try
    End Sub

    ''' <summary>
    ''' Same as the default constructor, and also stores the checker needed by the MySQL listing
    ''' methods.
    ''' </summary>
    Public Sub New(ByVal objDLLChecker As CDLLChecker)
        Try
            mobjWin32Helper = New CWin32Helper
            mobjDLLChecker = objDLLChecker
        Catch ex As Exception
            '*** do not audit
        End Try
    End Sub
#End Region
#Region "Dispose..."
    ''' <summary>
    ''' Set after the first pass, so repeated Dispose calls skip the release and tracing steps.
    ''' </summary>
    Private mblnDisposedValue As Boolean   ' To detect redundant calls

    '   IDisposable
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        ' The handler resumes at the next statement, so a failing trace call does not stop the
        ' remaining cleanup.
        On Error GoTo Err_Handler

        If Not Me.mblnDisposedValue Then

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.gintTraceLineColor_Default, -1)
                    ' The trace text only records which path called this method; both paths
                    ' release the same references.
                    If blnDisposing Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                                "blnDisposing = True -> Explicitly called programmatically", _
                                0, 0, False, genmTraceLineColor.gintTraceLineColor_Default, True, False, -1)
                    Else
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                                "blnDisposing = False -> Called by Garbage Collection via " & _
                                "Finalize() method", _
                                0, 0, False, genmTraceLineColor.gintTraceLineColor_Default, True, False, -1)
                    End If
                End If
            End If

            'free shared unmanaged resources when explicitly called
            mobjWin32Helper = Nothing

            ' The exit trace is written before mobjDiag is cleared, because the reference is gone
            ' afterwards.
            If Me.mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.gintTraceLineColor_Default, -1)
                End If
            End If

            mobjDiag = Nothing
        End If

        ' Set outside the If so the flag is true after any call, including a first one.
        Me.mblnDisposedValue = True

        On Error Resume Next
        Exit Sub

Err_Handler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Resume Next sends control back to the statement after the failing one instead of leaving
        ' Dispose early.
        Resume Next

    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal blnDisposing As Boolean ) above.
        Dispose(True)
        ' Tells the garbage collector not to finalize this object after an explicit Dispose.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Public Interface..."
    ''' <summary>
    ''' Asks the ODBC driver for the servers it can browse and returns them as the text between the
    ''' first pair of braces in the browse result, for example "srvA,srvB"; returns an empty string
    ''' on any error.
    ''' </summary>
    Public Function Get_ServerLists(ByVal udtDBType As genmDataSourceType) As String
        '***Purpose : Get the SQL Server Lists

        Dim lngEnvHandle As IntPtr
        Dim lngConHandle As IntPtr
        Dim strDriver As String
        Dim strSBuf As String
        Dim intSBufLen As Short

        Dim lngStrIndex1 As Integer
        Dim lngStrIndex2 As Integer
        Dim strServers As String

        On Error GoTo Err_Handler

        strSBuf = ""
        strDriver = ""

        ' An environment handle and a connection handle are allocated first; the connection handle
        ' is used by both browse calls and is disconnected and freed in Exit_Handler.
        mobjWin32Helper.Win32APIHelper.SQLAllocEnvHelper(lngEnvHandle)
        mobjWin32Helper.Win32APIHelper.SQLAllocConnectHelper(lngEnvHandle, lngConHandle)
        ' Only the SQL Server type gets a driver keyword; for any other type the browse request is
        ' sent with an empty driver string.
        If udtDBType = genmDataSourceType.gintDataSourceType_SQLServer Then
            strDriver = "DRIVER={SQL Server}"
        End If
        Dim SBuf As New System.Text.StringBuilder
        SBuf.Append(strSBuf)
        ' The first call passes an empty buffer so the driver reports the needed length in
        ' intSBufLen. The second call uses a buffer of that length plus two null characters.
        mobjWin32Helper.Win32APIHelper.SQLBrowseConnectHelper(lngConHandle, strDriver, Len(strDriver), SBuf, Len(strSBuf), intSBufLen)
        strSBuf = New String(Convert.ToChar(0), intSBufLen + 2)
        SBuf.Clear()
        SBuf.Append(strSBuf)
        mobjWin32Helper.Win32APIHelper.SQLBrowseConnectHelper(lngConHandle, strDriver, Len(strDriver), SBuf, Len(strSBuf), intSBufLen)
        strSBuf = SBuf.ToString
        ' A browse result such as "SERVER:Server={srvA,srvB};UID:Login ID=?" gives index1 just
        ' after "{" and index2 at "}", so Mid returns "srvA,srvB". Trailing nulls are stripped
        ' before each search.
        lngStrIndex1 = InStr(1, mobjWin32Helper.StripNulls(strSBuf), "{") + 1
        lngStrIndex2 = InStr(1, mobjWin32Helper.StripNulls(strSBuf), "}")
        ' If no closing brace is found, index2 is 0 and the length is negative, so Mid raises an
        ' error and the handler returns an empty string.
        strServers = Mid(mobjWin32Helper.StripNulls(strSBuf), lngStrIndex1, lngStrIndex2 - lngStrIndex1)
        Get_ServerLists = strServers

' Reached both after success and after an error, so the connection handle is always disconnected
' and freed; the failures are only traced, never raised.
Exit_Handler:
        On Error Resume Next

        strDriver = vbNullString
        strSBuf = vbNullString
        strServers = vbNullString

        If mobjWin32Helper.SQLDisconnect(lngConHandle) = False Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                                "Disconnect handle [" & lngConHandle.ToString & _
                                "] Failed", 1, 0, True, genmTraceLineColor.gintTraceLineColor_Red, True, False, -1)
                End If
            End If
        End If
        If mobjWin32Helper.SQLFreeConnection(lngConHandle, 4) = False Then
            ' When there is no diagnostics object the function leaves here, which does not change
            ' the result already assigned.
            If mobjDiag Is Nothing Then Exit Function
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                            "The Free connection handle [" & lngConHandle.ToString & _
                            "] Failed", 1, 0, True, genmTraceLineColor.gintTraceLineColor_Red, True, False, -1)
            End If
        End If
        Exit Function

Err_Handler:
        ' The empty result is set before the error details are read, so the caller sees an empty
        ' string whenever browsing fails.
        Get_ServerLists = ""
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Exit_Handler

    End Function
    ''' <summary>
    ''' Builds one of three connection string layouts chosen by udtDBType: MySQL keywords, the
    ''' SQLOLEDB provider for SQL Server, or the msdaora provider for every other type. The password
    ''' is masked only in the traced copy, never in the returned string.
    ''' </summary>
    Public Function Create_ConnectionString(ByVal strDBServerName As String, _
                                           ByVal blnAuthenticationRequired As Boolean, _
                                           ByVal udtDBType As genmDataSourceType, _
                                           Optional ByVal strUserID As String = "", _
                                           Optional ByVal strPassword As String = "", _
                                           Optional ByVal intPortNum As Integer = 0, _
                                           Optional ByVal strInitialCatalog As String = "", _
                                           Optional ByVal intTimeout As Integer = 0) _
                                           As String
        '***Purpose : To Create the SQL Connection String
        '***Input : 1) Server Name
        '           2)blnAuthenticationRequired          
        '***Output : strConnectionString

        Dim strConnectionString As String = String.Empty
        Dim strPSWMasking As String = "***HIDDEN***"
        Dim strMsg As String = String.Empty

        On Error GoTo Err_Handler

        If udtDBType = genmDataSourceType.gintDataSourceType_MySQL Then
            ' MySQL layout. Example: server "db1", catalog "sales", user "u", password "p", port
            ' 3306 and Timeout 30 give "server=db1;database=sales;User
            ' Id=u;Password=p;port=3306;default command timeout=30;". MySQL always gets the user
            ' and password, whatever blnAuthenticationRequired is.
            strConnectionString = "server=" & strDBServerName & ";"
            If Not strInitialCatalog.Trim = "" Then
                strConnectionString = strConnectionString & "database" & "=" & strInitialCatalog & ";"
            End If
            strConnectionString = strConnectionString & "User Id" & "=" & strUserID & ";" & "Password" & "=" & strPassword & ";"

            ' A port of zero or less leaves the port keyword out, so the driver default applies.
            If Not intPortNum <= 0 Then
                strConnectionString = strConnectionString & "port" & "=" & intPortNum & ";"
            End If
            ' The MySQL timeout comes from the Timeout property, not from the intTimeout argument.
            strConnectionString = strConnectionString & "default command timeout" & "=" & Me.m_intTimeout & ";"
        Else
            If udtDBType = genmDataSourceType.gintDataSourceType_SQLServer Then
                ' The data source is the ServerName property, not strDBServerName; a positive port
                ' is added after a comma, so ServerName "srv" with port 1433 gives "Data
                ' Source=srv,1433;".
                strConnectionString = "Provider=SQLOLEDB.1; " & _
                                                    "Data Source=" & Me.ServerName & _
                                                    IIf(intPortNum > 0, "," & intPortNum, "") & ";"

                If Not strInitialCatalog.Trim = "" Then
                    strConnectionString = strConnectionString & "Initial Catalog" & "=" & strInitialCatalog & ";"
                End If

            Else
                ' Any type that is neither MySQL nor SQL Server ends up here; the port and initial
                ' catalog are not used in this layout.
                strConnectionString = "Provider=msdaora;" & _
                                                    "Data Source=" & strDBServerName & ";"
            End If

        End If

        ' The security and timeout keywords below apply only to the OLE DB layouts, because the
        ' MySQL branch already added its own.
        If udtDBType <> genmDataSourceType.gintDataSourceType_MySQL Then
            If blnAuthenticationRequired = False Then
                'NOTE : Integrated Security = SSPI + Persist Security Info=False 
                '          is used as to establish a Trusted/Integrated Connection to SQL Server
                If udtDBType = genmDataSourceType.gintDataSourceType_SQLServer Then
                    strConnectionString = strConnectionString & "Persist Security Info=False;" & _
                                        "Integrated Security=SSPI;"

                Else
                    ' The non-SQL Server provider is given "Integrated Security=Yes" rather than
                    ' SSPI.
                    strConnectionString = strConnectionString & "Persist Security Info=False;" & _
                                        "Integrated Security=Yes;"
                End If

            Else
                ' With authentication required, the credentials are written as UID and PWD.
                strConnectionString = strConnectionString & "Persist Security Info=False;" & _
                                "UID=" & strUserID & ";" & _
                                "PWD=" & strPassword & ";"

            End If
            ' intTimeout defaults to 0, which is written as "Connection Timeout=0;".
            strConnectionString = strConnectionString & "Connection Timeout=" & intTimeout & ";"
        End If

        ' Both password forms are masked so that neither the OLE DB nor the MySQL layout puts the
        ' real password into the trace.
        strMsg = strConnectionString.Replace("PWD=" & strPassword, "PWD=" & strPSWMasking)
        strMsg = strMsg.Replace("Password=" & strPassword, "Password=" & strPSWMasking)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                                        "Connection string = " & strMsg, _
                                        0, 0, False, genmTraceLineColor.gintTraceLineColor_Default, True, False, -1)
            End If
        End If

        Create_ConnectionString = strConnectionString

Exit_Handler:
        On Error Resume Next

        strConnectionString = String.Empty
        Exit Function

Err_Handler:
        ' An error leaves the caller with an empty string, not a partly built one.
        Create_ConnectionString = ""
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Exit_Handler


    End Function
    ''' <summary>
    ''' Returns the catalog names reported by the ADO connection schema, in reverse of the order in
    ''' which the provider returned them.
    ''' </summary>
    Public Function Get_ListOfDBs(ByVal oConnection As ADODB.Connection) As String()
        On Error GoTo Err_Handler

        Dim rsSQLServers As ADODB.Recordset = New ADODB.Recordset()
        rsSQLServers = oConnection.OpenSchema(ADODB.SchemaEnum.adSchemaCatalogs)
        Dim strDBs As String
        Dim strParts() As String
        With rsSQLServers

            If Not .BOF Then .MoveFirst()

            strDBs = ""
            While Not .EOF
                ' Each name is put in front of the string, so catalogs A, B, C build "C;B;A;", the
                ' last semicolon is removed and Split gives {"C","B","A"}.
                strDBs = CType(.Fields(0).Value, String) & ";" & strDBs
                .MoveNext()
            End While
            ' With no catalogs the string is empty, Left$ receives a length of -1 and raises; the
            ' handler then resumes at the next statement rather than jumping to the exit block.
            strDBs = Left$(strDBs, Len(strDBs) - 1)
            strParts = Split(strDBs, ";")
            Get_ListOfDBs = strParts
        End With

Exit_Handler:
        strDBs = vbNullString
        ' The array already assigned to the function result is not affected by this reset of the
        ' local variable.
        strParts = New String(0) {}

        If rsSQLServers IsNot Nothing Then
            rsSQLServers.Close()
            rsSQLServers = Nothing
        End If
        Exit Function

Err_Handler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next

    End Function
    ''' <summary>
    ''' MySQL version of Get_ListOfDBs: returns Nothing when the checker does not report MySQL as
    ''' ready, otherwise the SHOW DATABASES names in reverse order of the reader.
    ''' </summary>
    Public Function Get_ListOfMySqlDBs(ByVal objConnection) As String()

        ' mobjDLLChecker is read without a Nothing check, so an instance made with the default
        ' constructor must have DLLChecker set first.
        If Not mobjDLLChecker.MySQLReady Then
            Get_ListOfMySqlDBs = Nothing

        Else

            Dim oConnection As MySql.Data.MySqlClient.MySqlConnection
            ' The parameter is untyped; anything other than a MySqlConnection makes this cast fail
            ' before the error handler is set, so the exception reaches the caller.
            oConnection = CType(objConnection, MySql.Data.MySqlClient.MySqlConnection)

            Dim strDBs As String = String.Empty
            Dim strParts() As String
            Dim objCommand As MySql.Data.MySqlClient.MySqlCommand
            Dim objReader As MySql.Data.MySqlClient.MySqlDataReader

            On Error GoTo Err_Handler

            ' A closed connection is opened here and is left open after the method returns.
            If oConnection.State <> ConnectionState.Open Then
                oConnection.Open()
            End If

            objCommand = New MySql.Data.MySqlClient.MySqlCommand("SHOW DATABASES", oConnection)

            objReader = objCommand.ExecuteReader

            strDBs = ""
            If objReader.HasRows Then
                While objReader.Read
                    ' The same prepend-and-trim scheme as Get_ListOfDBs, so an empty server result
                    ' makes Left$ raise and the handler resumes at the next statement.
                    strDBs = CType(objReader.Item(0), String) & ";" & strDBs
                End While
            End If
            strDBs = Left$(strDBs, Len(strDBs) - 1)
            strParts = Split(strDBs, ";")
            Get_ListOfMySqlDBs = strParts

Exit_Handler:
            strDBs = vbNullString
            strParts = New String(0) {}

            ' Only the reader is closed here; the command and the connection stay as they are.
            If objReader IsNot Nothing Then
                objReader.Close()
                objReader = Nothing
            End If
            Exit Function

Err_Handler:
            Dim intErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
            End If
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
            Resume Next

        End If

    End Function

    ''' <summary>
    ''' Lists the user tables and views of strDBName, each name prefixed "~T~" for a table or "~V~"
    ''' for a view, in reverse of the query order; returns Nothing when nothing is found or on
    ''' error.
    ''' </summary>
    Public Function Get_ListOfTableNames(ByVal oConnection As ADODB.Connection, ByVal strServerName As String, ByVal strDBName As String) As String()
        Dim arrFoundNames() As String = Nothing
        Dim strCustomerNames As String = String.Empty
        Dim strSQL As String = String.Empty

        On Error GoTo Err_Handler

        Dim rsSQLServers As ADODB.Recordset = New ADODB.Recordset()
        ' The database name is placed in brackets with any "]" doubled, so a name such as "a]b"
        ' becomes "[a]]b]". Objects whose names start with "sys" are left out.
        strSQL = "SELECT thedb.name, thedb.type FROM " & "[" & Replace(strDBName, "]", "]]") & "]" & ".dbo.sysobjects AS thedb WHERE thedb.type IN ('V', 'U') AND thedb.name NOT LIKE 'sys%'"
        rsSQLServers.Open(strSQL, oConnection)
        With rsSQLServers

            If Not .BOF Then .MoveFirst()
            strCustomerNames = ""

            While Not .EOF
                Dim strTmp As String = CType(.Fields(1).Value, String).Trim

                ' Both upper and lower case type codes are accepted after trimming; any other type
                ' is skipped.
                Select Case strTmp
                    Case "U", "u"
                        ' Prepending reverses the order: rows T1 (table) then V1 (view) give
                        ' "~V~V1;~T~T1;" and, after the trim, {"~V~V1","~T~T1"}.
                        strCustomerNames = "~T~" & CType(.Fields(0).Value, String) & ";" & strCustomerNames
                    Case "V", "v"
                        strCustomerNames = "~V~" & CType(.Fields(0).Value, String) & ";" & strCustomerNames
                    Case Else
                        '*** ignore
                End Select

                .MoveNext()
            End While

            ' The function result is only assigned when at least one name was collected, so an
            ' empty database returns Nothing.
            If strCustomerNames.Trim <> "" Then
                strCustomerNames = Left$(strCustomerNames, Len(strCustomerNames) - 1)
                arrFoundNames = Split(strCustomerNames, ";")
                Get_ListOfTableNames = arrFoundNames
            End If
        End With

Exit_Handler:
        ' Error handling is turned off first, so closing a recordset that never opened cannot jump
        ' back into the handler.
        On Error Resume Next
        strCustomerNames = vbNullString
        strSQL = vbNullString
        arrFoundNames = New String(0) {}

        If rsSQLServers IsNot Nothing Then
            rsSQLServers.Close()
            rsSQLServers = Nothing
        End If
        Exit Function

Err_Handler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Exit_Handler

    End Function

    ''' <summary>
    ''' MySQL version of Get_ListOfTableNames with the same "~T~" and "~V~" prefixes; returns
    ''' Nothing when the checker does not report MySQL as ready, when no names are found, or on
    ''' error.
    ''' </summary>
    Public Function Get_ListOfMySqlTableNames(ByVal objConnection As Object, ByVal strServerName As String, ByVal strDBName As String) As String()

        If Not mobjDLLChecker.MySQLReady Then
            Get_ListOfMySqlTableNames = Nothing

        Else

            Dim oConnection As MySql.Data.MySqlClient.MySqlConnection
            oConnection = CType(objConnection, MySql.Data.MySqlClient.MySqlConnection)

            Dim arrFoundNames() As String = Nothing
            Dim strCustomerNames As String = String.Empty
            Dim strSQL As String = String.Empty
            Dim objCommand As MySql.Data.MySqlClient.MySqlCommand
            Dim objReader As MySql.Data.MySqlClient.MySqlDataReader


            On Error GoTo Err_Handler

            ' Switches the connection's current database to strDBName; backticks in the name are
            ' doubled so the quoting holds. The switch stays in effect on the caller's connection.
            objCommand = New MySql.Data.MySqlClient.MySqlCommand("Use `" & Replace(strDBName, "`", "``") & "`", oConnection)
            objCommand.ExecuteNonQuery()
            ' Base tables are read first and views second, and each name is prepended, so in the
            ' result all views come before all tables.
            objReader = New MySql.Data.MySqlClient.MySqlCommand("SHOW FULL TABLES IN `" & Replace(strDBName, "`", "``") & "` WHERE TABLE_TYPE LIKE 'BASE TABLE'", oConnection).ExecuteReader

            If objReader.HasRows Then
                While objReader.Read
                    strCustomerNames = "~T~" & CType(objReader.Item(0), String) & ";" & strCustomerNames
                End While
            End If

            ' The first reader must be closed before the second command runs, because a MySQL
            ' connection allows only one open reader at a time.
            objReader.Close()
            objReader = New MySql.Data.MySqlClient.MySqlCommand("SHOW FULL TABLES IN `" & Replace(strDBName, "`", "``") & "` WHERE TABLE_TYPE LIKE 'VIEW'", oConnection).ExecuteReader

            If objReader.HasRows Then
                While objReader.Read
                    strCustomerNames = "~V~" & CType(objReader.Item(0), String) & ";" & strCustomerNames
                End While
            End If
            objReader.Close()

            ' As in the ADO version, the result is assigned only when at least one name was
            ' collected.
            If strCustomerNames.Trim <> "" Then
                strCustomerNames = Left$(strCustomerNames, Len(strCustomerNames) - 1)
                arrFoundNames = Split(strCustomerNames, ";")
                Get_ListOfMySqlTableNames = arrFoundNames
            End If

Exit_Handler:
            strCustomerNames = vbNullString
            arrFoundNames = New String(0) {}

            If objReader IsNot Nothing Then
                ' The reader may already be closed on the normal path, so IsClosed is checked
                ' before closing it again.
                If objReader.IsClosed = False Then objReader.Close()
                objReader = Nothing
            End If
            Exit Function

Err_Handler:
            Dim intErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
            End If
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
            Resume Exit_Handler

        End If
    End Function

    ''' <summary>
    ''' Opens the source on the given ADO connection and, for dBASE III output, either only reports
    ''' field renames (CheckFieldNames True) or writes the file. Returns True only when one of those
    ''' two steps completes; an empty source, a failed path check, IsDBaseIII False or an error all
    ''' give False.
    ''' </summary>
    Public Function Export_Data(ByVal objConnection As Connection, _
                                Optional ByVal strDestFile As String = "", _
                                Optional ByVal IsFromTable As Boolean = True, _
                                Optional ByVal IsDBaseIII As Boolean = False, _
                                Optional ByVal CheckFieldNames As Boolean = False _
                                ) As Boolean

        'IF fourth parameter is false --  Import all the Limited Fields from a view
        'In case for Tables -- Import only those fields which required

        Dim oRs As ADODB.Recordset
        Dim strSQL As String
        Dim blnStatus As Boolean = False

        On Error GoTo Err_Handler
        ' Clearing the log first makes ImportMsgLog describe only this call.
        If m_strImportMsgLog <> "" Then
            m_strImportMsgLog = ""
        End If


        ' The IsFromTable parameter decides this, not the property of the same name.
        If IsFromTable Then
            strSQL = "SELECT * FROM " & RecordSource
        Else
            strSQL = RecordSource.Trim
        End If

        oRs = New ADODB.Recordset
        oRs.Open(strSQL, objConnection)

        ' BOF right after opening means no rows. This path closes the recordset itself because it
        ' leaves through Exit Function, not through Exit_Handler, and returns the default False.
        If oRs.BOF Then
            ImportMsgLogs("There are no records to import.")

            oRs.Close()
            oRs = Nothing
            RaiseEvent NoRecords()
            Exit Function
        End If

        ' Path checks and deletion of an existing file happen only when a file is actually going
        ' to be written; a field-name check skips them.
        If CheckFieldNames = False Then
            If strDestFile = "" Then
                ImportMsgLogs("Empty file location and name.")
                GoTo Exit_Handler

            ElseIf Not InStr(1, strDestFile.Trim, ":", CompareMethod.Text) = 2 Then

                ImportMsgLogs("Detected improper File Path")
                GoTo Exit_Handler

            ElseIf Not DriveExists(strDestFile) = True Then
                ImportMsgLogs("Drive Letter " & Mid$(strDestFile, 1, 1) & " is not exist.")
                GoTo Exit_Handler
            End If

            ' An existing file of that name is deleted, so the export always writes a new file.
            If mobjWin32Helper.FileExists(strDestFile, True, False) = True Then
                Kill(strDestFile)
            End If

        End If

        ' This only logs the renames that an export would make; no file is written and the result
        ' is True.
        If CheckFieldNames = True And IsDBaseIII = True Then
            ChangeFieldNamesToDBIIIFormat(oRs)
            blnStatus = True

        ElseIf IsDBaseIII = True Then
            blnStatus = SaveToDBaseIIITable(strDestFile, oRs)

        End If

Exit_Handler:
        ' Error handling is off here, so closing an unopened or already closed recordset cannot
        ' loop back into Err_Handler.
        On Error Resume Next

        oRs.Close()
        oRs = Nothing
        Return blnStatus

Err_Handler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Exit_Handler

    End Function

#End Region

#Region "Private Interface..."
    ''' <summary>
    ''' Creates a dBASE III table through DAO and copies every row of oRs into it. Binary and
    ''' unmapped fields are skipped, long field names are shortened, and text values are cut to 254
    ''' characters. Returns True only after all rows are written.
    ''' </summary>
    Private Function SaveToDBaseIIITable(ByVal strFileName As String, ByVal oRs As ADODB.Recordset) As Boolean
        'Start DBaseIIITable Code 

        Dim blnStatus As Boolean
        Dim dbTemp As DAO.Database
        Dim recTemp As DAO.Recordset
        Dim arrParts() As String
        Dim strPath As String
        Dim strFieldName As String
        Dim strSourceFieldName As String
        Dim strFields As String
        Dim objAccessDAO As DAO.Field = New DAO.Field
        Dim objTableDef As DAO.TableDef = New DAO.TableDef()
        On Error GoTo Err_Handler

        ' A missing recordset or a blank file name is logged and returns False before any DAO
        ' object is opened.
        If oRs Is Nothing Then
            ImportMsgLogs("Import failed due to empty recordset.")
            Return False
        ElseIf strFileName = "" Or Len(strFileName.Trim) <= 0 Then
            ImportMsgLogs("Import failed due to missing File Name.")
            Return False
        End If

        ' Forward slashes become backslashes so that InStrRev below finds the last folder
        ' separator.
        strFileName = Replace(strFileName.Trim, "/", "\", , , CompareMethod.Text)


        Dim objDBEngine As DAO.DBEngine
        Dim wsTemp As DAO.Workspace
        objDBEngine = New DAO.DBEngine
        ' The folder is the DAO database and the file name is the table: "C:\data\out.dbf" gives
        ' the path "C:\data" and the table "out.dbf". A name with no backslash makes Left$ receive
        ' -1 and raise, so the method returns False.
        strPath = Left$(strFileName, InStrRev(strFileName, "\", , CompareMethod.Text) - 1)
        wsTemp = objDBEngine.CreateWorkspace("Temp", "ADMIN", "")
        ' Opens the folder through the dBASE III ISAM, where each file in it is a table.
        dbTemp = wsTemp.OpenDatabase(strPath, False, False, "dBASE III;")
        objTableDef = dbTemp.CreateTableDef(Mid(strFileName, InStrRev(strFileName, "\", , CompareMethod.Text) + 1))
        ' The counter restarts here, so renames are numbered 001, 002 and so on for each export.
        m_intSeqNo = 1
        strFields = ""
        Dim i As Integer
        For i = 0 To oRs.Fields.Count - 1
            strFieldName = oRs.Fields(i).Name
            ' Binary fields are tested first, so they never use up a sequence number; fields that
            ' fall into Case Else below are still renamed and counted even though they are not
            ' exported.
            If oRs.Fields(i).Type <> DataTypeEnum.adBinary And oRs.Fields(i).Type <> DataTypeEnum.adVarBinary _
                And oRs.Fields(i).Type <> DataTypeEnum.adLongVarBinary Then
                ' dBASE III names hold up to 10 characters, so a longer name keeps its first 7
                ' characters plus a three-digit number: "CustomerAddress" with counter 1 becomes
                ' "Custome001", and with counter 12 "Custome012".
                If Len(strFieldName) > 10 Then
                    ' The cases cover counters of one to three digits; from 1000 on no case
                    ' matches and the long name is kept.
                    Select Case Len(CStr(m_intSeqNo))
                        Case 3
                            strFieldName = Mid(strFieldName, 1, 7) & CStr(m_intSeqNo)
                        Case 2
                            strFieldName = Mid(strFieldName, 1, 7) & "0" & CStr(m_intSeqNo)
                        Case 1
                            strFieldName = Mid(strFieldName, 1, 7) & "00" & CStr(m_intSeqNo)
                    End Select
                    ImportMsgLogs("* The '" & oRs.Fields(i).Name & "' field will be renamed to '" & strFieldName & "'.")
                    m_intSeqNo = m_intSeqNo + 1
                End If

            End If
            Select Case oRs.Fields(i).Type
                Case DataTypeEnum.adBinary, DataTypeEnum.adVarBinary, DataTypeEnum.adLongVarBinary
                    strSourceFieldName = ""
                    ImportMsgLogs("+ Unable to import Field Name " & oRs.Fields(i).Name.ToUpper & ", due to unsupported Data Type(Binary).")

                Case DataTypeEnum.adBoolean
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbBoolean)
                    objTableDef.Fields.Append(objAccessDAO)
                ' All character types, variants and timestamps become 254-character text fields;
                ' the copy loop cuts values to the same length.
                Case DataTypeEnum.adChar, DataTypeEnum.adDBTimeStamp, DataTypeEnum.adVariant, _
                     DataTypeEnum.adVarChar, DataTypeEnum.adLongVarChar, DataTypeEnum.adVarWChar, _
                     DataTypeEnum.adWChar, DataTypeEnum.adLongVarWChar
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbText, 254)
                    objTableDef.Fields.Append(objAccessDAO)
                Case DataTypeEnum.adCurrency
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbCurrency)
                    objTableDef.Fields.Append(objAccessDAO)
                Case DataTypeEnum.adDate
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbDate)
                    objTableDef.Fields.Append(objAccessDAO)
                Case DataTypeEnum.adDecimal
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbDecimal)
                    objTableDef.Fields.Append(objAccessDAO)
                Case DataTypeEnum.adDouble
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbDouble)
                    objTableDef.Fields.Append(objAccessDAO)
                ' Every integer type, including 64-bit integers, is mapped to a DAO Long field.
                Case DataTypeEnum.adSmallInt, DataTypeEnum.adTinyInt, DataTypeEnum.adUnsignedTinyInt, _
                         DataTypeEnum.adBigInt, DataTypeEnum.adInteger
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbLong)
                    objTableDef.Fields.Append(objAccessDAO)
                Case DataTypeEnum.adGUID
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbGUID)
                    objTableDef.Fields.Append(objAccessDAO)
                Case DataTypeEnum.adNumeric
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbDouble)
                    objTableDef.Fields.Append(objAccessDAO)
                Case DataTypeEnum.adSingle
                    strSourceFieldName = oRs.Fields(i).Name
                    objAccessDAO = objTableDef.CreateField(strFieldName, DAO.DataTypeEnum.dbSingle)
                    objTableDef.Fields.Append(objAccessDAO)
                ' Any ADO type not listed is logged with its numeric type code and left out of the
                ' new table.
                Case Else
                    strSourceFieldName = ""
                    ImportMsgLogs("+ Unable to import Field Name " & oRs.Fields(i).Name.ToUpper & ", due to unsupported Data Type (" & CInt(oRs.Fields(i).Type) & ").")

            End Select
            ' Only exported fields are recorded, in the order their DAO fields were appended, so
            ' position i in arrParts is the source of field i in the new table.
            If strSourceFieldName <> "" Then
                strFields = strFields & ";" & strSourceFieldName
            End If


        Next i
        ' strFields starts with a separator, for example ";ID;Name", so Mid from 2 gives "ID;Name"
        ' and Split gives {"ID","Name"}.
        strFields = Mid(strFields, 2)
        arrParts = Split(strFields.Trim(), ";")
        ' Appending the TableDef creates the file; the recordset is then opened by the same table
        ' name.
        dbTemp.TableDefs.Append(objTableDef)
        recTemp = dbTemp.OpenRecordset(Mid(strFileName, InStrRev(strFileName, "\", , CompareMethod.Text) + 1))

        strSourceFieldName = ""
        With oRs

            If Not .BOF Then .MoveFirst()
            While Not oRs.EOF
                recTemp.AddNew()
                ' The loop walks the new table's fields and finds each source value by name
                ' through arrParts, which relies on the two lists staying the same length and
                ' order.
                For i = 0 To recTemp.Fields.Count - 1
                    strSourceFieldName = arrParts(i)
                    ' Nothing and DBNull values are not assigned, so those fields keep DAO's
                    ' default value in the new row.
                    If oRs.Fields(strSourceFieldName).Value IsNot Nothing AndAlso Not IsDBNull(oRs.Fields(strSourceFieldName).Value) Then
                        ' Text values are cut to 254 characters to fit the field size set when the
                        ' table was defined.
                        If recTemp.Fields(i).Type = DAO.DataTypeEnum.dbText Then
                            recTemp.Fields(i).Value = Mid$(CStr(oRs.Fields(strSourceFieldName).Value), 1, 254)
                        Else
                            recTemp.Fields(i).Value = oRs.Fields(strSourceFieldName).Value
                        End If
                    End If

                Next i
                ' Saves the row added by AddNew before the source moves to its next row.
                recTemp.Update(DAO.UpdateCriteriaEnum.dbUpdateRegular, False)
                .MoveNext()
            End While
        End With

        blnStatus = True

' Reached on success and after errors alike; the recordset, database and workspace are closed in
' that order, with error handling off so each close is tried.
Exit_Handler:
        On Error Resume Next
        strSourceFieldName = vbNullString
        strPath = vbNullString
        strFields = vbNullString
        arrParts = New String(0) {}
        objAccessDAO = Nothing
        objTableDef = Nothing
        If recTemp IsNot Nothing Then recTemp.Close()
        recTemp = Nothing
        If dbTemp IsNot Nothing Then dbTemp.Close()
        dbTemp = Nothing
        If wsTemp IsNot Nothing Then wsTemp.Close()
        wsTemp = Nothing

        '*** return to caller
        Return blnStatus

Err_Handler:
        ' False is set here, so a failure at any step returns False even after some rows were
        ' written.
        blnStatus = False
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Exit_Handler

    End Function
    ''' <summary>
    ''' Reports, through the import log, which fields would be renamed or skipped in a dBASE III
    ''' export. The recordset itself is not changed, and the same renaming rules as
    ''' SaveToDBaseIIITable are used so that the messages match what an export would produce.
    ''' </summary>
    Public Sub ChangeFieldNamesToDBIIIFormat(ByVal objRecordset As ADODB.Recordset)
        On Error GoTo Err_Handler

        Dim strTmpName As String
        'Changing field Name to dBASE III Format
        If objRecordset Is Nothing Then
            ImportMsgLogs("Import failed due to empty recordset.")

            Exit Sub
        End If

        ' Restarted for each recordset, in step with SaveToDBaseIIITable, so both report the same
        ' shortened names.
        m_intSeqNo = 1

        With objRecordset
            For j As Integer = 0 To .Fields.Count() - 1
                strTmpName = .Fields.Item(j).Name

                ' The same binary test and 7-characters-plus-number scheme as the export, which
                ' keeps the numbering of the two routines identical.
                If .Fields.Item(j).Type <> ADODB.DataTypeEnum.adBinary And .Fields.Item(j).Type <> ADODB.DataTypeEnum.adVarBinary _
                    And .Fields.Item(j).Type <> ADODB.DataTypeEnum.adLongVarBinary Then
                    If Len(strTmpName) > 10 Then
                        Select Case Len(CStr(m_intSeqNo))
                            Case 3
                                strTmpName = Mid(strTmpName, 1, 7) & CStr(m_intSeqNo)
                            Case 2
                                strTmpName = Mid(strTmpName, 1, 7) & "0" & CStr(m_intSeqNo)
                            Case 1
                                strTmpName = Mid(strTmpName, 1, 7) & "00" & CStr(m_intSeqNo)
                        End Select
                        ImportMsgLogs("* The '" & .Fields.Item(j).Name & "' field will be renamed to '" & strTmpName & "'.")
                        m_intSeqNo = m_intSeqNo + 1
                    End If
                End If

                ' The first case lists the types the export can write and logs nothing for them;
                ' binary types and any other type get a skip message.
                Select Case .Fields.Item(j).Type

                    Case ADODB.DataTypeEnum.adSmallInt, ADODB.DataTypeEnum.adInteger, ADODB.DataTypeEnum.adSingle, _
                    ADODB.DataTypeEnum.adDouble, ADODB.DataTypeEnum.adCurrency, ADODB.DataTypeEnum.adDate, _
                    ADODB.DataTypeEnum.adBoolean, ADODB.DataTypeEnum.adVariant, ADODB.DataTypeEnum.adDecimal, _
                    ADODB.DataTypeEnum.adTinyInt, ADODB.DataTypeEnum.adUnsignedTinyInt, ADODB.DataTypeEnum.adBigInt, _
                    ADODB.DataTypeEnum.adGUID, ADODB.DataTypeEnum.adChar, ADODB.DataTypeEnum.adWChar, _
                    ADODB.DataTypeEnum.adNumeric, ADODB.DataTypeEnum.adDBTimeStamp, ADODB.DataTypeEnum.adVarChar, _
                    ADODB.DataTypeEnum.adLongVarChar, ADODB.DataTypeEnum.adVarWChar, ADODB.DataTypeEnum.adLongVarWChar
                        'fields of other types, no change for field name

                    Case ADODB.DataTypeEnum.adBinary, ADODB.DataTypeEnum.adVarBinary, _
                    ADODB.DataTypeEnum.adLongVarBinary
                        ImportMsgLogs("* The '" & .Fields.Item(j).Name & "' field contains unsupported binary data and will not be imported.")

                    Case Else
                        ImportMsgLogs("* The '" & .Fields.Item(j).Name & "' field contains unsupported data and will not be imported.")
                End Select
            Next
        End With

        Exit Sub

' The handler has no Resume, so after an error the method ends without logging the remaining
' fields.
Err_Handler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

    End Sub
    ''' <summary>
    ''' Returns True when the first character of strDrive appears in the logical drive string list,
    ''' compared without regard to case; an empty input returns False.
    ''' </summary>
    Private Function DriveExists(ByVal strDrive As String) As Boolean

        On Error GoTo Err_Handler
        Dim arrDrives(64) As Char

        If Len(strDrive) = 0 Then Exit Function

        ' Fills the character buffer with the drive root strings, such as "C:\" and "D:\", each
        ' ending in a null.
        mobjWin32Helper.Win32APIHelper.GetLogicalDriveStringsHelper(Len(arrDrives), arrDrives)
        ' InStr searches the whole buffer for the letter, so "d:\file.dbf" matches a "D:\" entry.
        DriveExists = Not (InStr(1, arrDrives, Left$(strDrive, 1), vbTextCompare) = 0)

        arrDrives = Nothing
        Exit Function

Err_Handler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

    End Function
    ''' <summary>
    ''' Prepends one message to the import log with a "* " prefix and a line break before the older
    ''' text, so the log reads newest first; empty messages are ignored.
    ''' </summary>
    Private Sub ImportMsgLogs(ByVal strLogMsg As String)

        On Error GoTo Err_Handler

        If strLogMsg = "" Then Exit Sub
        ' Example: logging "A" and then "B" gives "* B" + CrLf + "* A". Messages that already
        ' begin with "* " end up with the prefix twice.
        m_strImportMsgLog = "* " & strLogMsg &
            IIf(m_strImportMsgLog <> "", ControlChars.CrLf & m_strImportMsgLog, "")

        Exit Sub

Err_Handler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.gintTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

    End Sub
    ''' <summary>
    ''' Blocks the calling thread for the length given by intValue, in the units CTimer.Pause uses;
    ''' a new timer is created on each call.
    ''' </summary>
    Public Sub myTimer(ByVal intValue As Integer)
        Dim objTimer As New CTimer
        'Wait a specific time
        objTimer.Pause(intValue, 0)

    End Sub
#End Region

End Class
