' Holds the settings for one database connection: server, port, database, credential key, timeout,
' server type and project link. It persists them through custom serialization, and it opens and
' queries either an ADO connection or a MySQL connection depending on the server type.
' ConnectToServer picks the branch, rebuilds the connection object and copies the settings and a
' decrypted credential into the shared CDataImportDBServices object, which then builds the
' connection string. The Execute and Query methods reconnect on demand when their connection is
' missing or closed, run the command and turn any result set into a CLookupList through the two
' CreateList methods. Credentials must be assigned before connecting and DLLChecker before any
' MySQL work, while Diag is optional because every trace call checks it first.
Imports FOXCore
Imports FOXEnum
Imports FOXDiag
Imports FOXEncryption
Imports FOXWin32
Imports System.Runtime.Serialization
Imports MySql.Data.MySqlClient


''' <summary>
''' Both the attribute and ISerializable are present. The formatter calls GetObjectData to write and
''' the protected New(info, context) to read, so only the twelve values handled there survive a
''' round trip. Connections, credentials, diagnostics and helper objects must be assigned again
''' afterwards.
''' </summary>
<System.Serializable()> _
Public Class CSQLConnection
    Implements System.IDisposable
    Implements ISerializable

    'Implement the events, bindable properties & methods defined in the interface ISerializable

#Region " Constants for Serialisation "
    ''' <summary>
    ''' Key names under which each setting is written and looked up during serialization. The
    ''' reading constructor matches entries by these exact strings, so renaming one means data
    ''' already written under the old name is ignored and the field keeps its default.
    ''' </summary>
    Private Const mstrKEY_LETTER As String = "Bot_Letter"
    Private Const mstrKEY_DATABASE As String = "Bot_Database"
    Private Const mstrKEY_CREDNAME As String = "Bot_CredName"
    Private Const mstrKEY_SERVERNAME As String = "Bot_ServerName"
    Private Const mstrKEY_AUTHENTICATIONTYPE As String = "Bot_AuthenticationType"
    Private Const mstrKEY_PORT As String = "Bot_PortNumber"
    Private Const mstrKEY_NOTE As String = "Bot_Note"
    Private Const mstrKEY_LASTTARGETED As String = "Bot_LastTargeted"
    Private Const mstrKEY_TIMEOUT As String = "Bot_Timeout"
    ''' <summary>
    ''' These three keys are matched the same way as the Bot_ keys. A stream that lacks them leaves
    ''' LinkedToProject False, LinkedProject empty and ServerType at its zero value.
    ''' </summary>
    Private Const mstr_LinkedToProject As String = "RPA_LinkedToProject"
    Private Const mstr_LinkedProject As String = "RPA_LinkedProject"
    Private Const mstr_KEY_SERVERTYPE As String = "RPA_ServerType"

#End Region

#Region " Module Variable Declarations "

    ''' <summary>
    ''' Optional trace sink. Every use is guarded by a Nothing check and IsTraceOn, so the class
    ''' runs without it, and Dispose releases it last so the exit trace can still be written.
    ''' </summary>
    Private mobjDiag As FOXDiag.CDiag = Nothing
    Private mobjCore As FOXCore.CCore = Nothing
    Private mobjFTWin32 As FOXWin32.CWin32Helper = Nothing
    Private mobjRunSettings As FOXCore.CRunSettings = Nothing
    ''' <summary>
    ''' ADO connection used whenever ServerType is not the MySQL value. CreateSQLConnection closes
    ''' and replaces it on each ConnectToServer call, and the Execute and Query methods reuse it
    ''' while it is not closed.
    ''' </summary>
    Private mobjDBConnection As ADODB.Connection = Nothing
    'MAS-5801 
    Private mobjMySqlConnection As Object = Nothing
    ''' <summary>
    ''' Shared settings object: ConnectToServer fills its server, type, credential, port and timeout
    ''' values, and both ConnectToServer_ methods read them back to build the connection string.
    ''' </summary>
    Private WithEvents mobjDataImportFromDB As FOXCore.CDataImportDBServices
    ''' <summary>
    ''' Recordset shared by ExecuteStoredProcedure, ExecuteQuery and QueryStoredProcedures. Each one
    ''' replaces it with the result of its own command and closes it in its Cleanup block, so no
    ''' open result is meant to carry over between calls.
    ''' </summary>
    Private mobjRecordset As ADODB.Recordset
    ''' <summary>
    ''' Credential store looked up by mstrCredentialGUID. Password, Username and ConnectToServer
    ''' call Exists on it with no Nothing check, so it must be assigned through Credentials first.
    ''' </summary>
    Private mobjCredentials As FOXCore.CCredentials
    ''' <summary>
    ''' Created in both constructors and used only to decrypt the stored password in
    ''' ConnectToServer; Dispose disposes it.
    ''' </summary>
    Private mobjEncryption As FOXEncryption.CAESEncryption
    ''' <summary>
    ''' Assigned only through the DLLChecker property. The MySQL connect, query and list methods
    ''' read MySQLReady from it before doing anything, so it must be set before any of them run.
    ''' </summary>
    Private mobjDLLChecker As FOXCore.CDLLChecker
    Private mstrLetter As String
    Private mstrDatabase As String
    ''' <summary>
    ''' Key of this connection's entry in mobjCredentials. When no entry exists under it, the
    ''' connection is made without a user name or password.
    ''' </summary>
    Private mstrCredentialGUID As String
    Private mstrServerName As String
    ''' <summary>
    ''' Starts at the enum's zero value. Every branch in this class tests only for enmSQLSTMySql, so
    ''' any other value selects the ADO path.
    ''' </summary>
    Private mvenmServerType As FOXEnum.genmSQLServerType = 0
    Private mvenmAuthenticationType As FOXEnum.genmSQLAuthenticationType = FOXEnum.genmSQLAuthenticationType.Unknown
    ''' <summary>
    ''' Port and timeout are kept as integers but exposed as strings; the setters accept only
    ''' numeric text.
    ''' </summary>
    Private mintPort As Integer
    Private mstrNote As String
    Private mblnLastTargeted As Boolean
    Private mintTimeout As Integer
    Private mblnLinkedToProject As Boolean = False
    Private mstrLinkedProject As String = String.Empty
    ''' <summary>
    ''' Set by the first Dispose call so that later calls skip the release steps.
    ''' </summary>
    Private mblnDisposedValue As Boolean

#End Region

#Region "Events"

    ''' <summary>
    ''' Handlers receive only the sender and no status value, so a handler must read any state it
    ''' needs from the sender.
    ''' </summary>
    Public Delegate Sub ConnectionStatusChangedHandler(sender As Object)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedHandler

#End Region

#Region " Module Properties "

    Public Property AuthType() As FOXEnum.genmSQLAuthenticationType
        Get
            AuthType = mvenmAuthenticationType
        End Get
        Set(value As FOXEnum.genmSQLAuthenticationType)
            mvenmAuthenticationType = value
        End Set
    End Property

    Public Property Credentials() As CCredentials
        Get
            Credentials = mobjCredentials
        End Get
        Set(value As CCredentials)
            mobjCredentials = value
        End Set
    End Property

    Public Property CredentialGUID() As String
        Get
            CredentialGUID = mstrCredentialGUID
        End Get
        Set(value As String)
            mstrCredentialGUID = value
        End Set
    End Property

    Public Property Database() As String
        Get
            Database = mstrDatabase
        End Get
        Set(value As String)
            mstrDatabase = value
        End Set
    End Property
    Public Property Diag() As FOXDiag.CDiag
        Get
            Diag = mobjDiag
        End Get
        Set(value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only property. The value is kept here and also forwarded to the settings object, so
    ''' both use the same checker.
    ''' </summary>
    Public WriteOnly Property DLLChecker() As FOXCore.CDLLChecker
        Set(value As FOXCore.CDLLChecker)
            mobjDLLChecker = value
            ' Both constructors create mobjDataImportFromDB, so this forwarding applies unless
            ' Dispose has already cleared it.
            If mobjDataImportFromDB IsNot Nothing Then mobjDataImportFromDB.DLLChecker = value
        End Set
    End Property

    Public Property LastTargeted() As Boolean
        Get
            LastTargeted = mblnLastTargeted
        End Get
        Set(value As Boolean)
            mblnLastTargeted = value
        End Set
    End Property

    Public Property Letter() As String
        Get
            Letter = mstrLetter
        End Get
        Set(value As String)
            mstrLetter = value
        End Set
    End Property

    Public Property LinkedToProject() As Boolean
        Get
            LinkedToProject = mblnLinkedToProject
        End Get
        Set(value As Boolean)
            mblnLinkedToProject = value
        End Set
    End Property

    Public Property LinkedProject() As String
        Get
            LinkedProject = mstrLinkedProject
        End Get
        Set(value As String)
            mstrLinkedProject = value
        End Set
    End Property

    Public Property Note() As String
        Get
            Note = mstrNote
        End Get
        Set(value As String)
            mstrNote = value
        End Set
    End Property

    Public ReadOnly Property Password() As String
        Get
            '----------------------------------------------------------------
            'Purpose    : This function returns the encrypted password
            '             stored in Credentials or in Repository.
            'Trace      : No
            'Returns    : Password (String)
            'Date       : 08 JUL 2022
            '----------------------------------------------------------------
            Dim strPassword As String

            'Default to returning the permanent password
            strPassword = String.Empty
            ' Exists guards the lookup, so an unknown GUID gives an empty string instead of a
            ' failed lookup. The value is returned as stored and is not decrypted here, unlike in
            ' ConnectToServer.
            If mobjCredentials.Exists(mstrCredentialGUID) = True Then
                'Repository
                strPassword = mobjCredentials.Credential(mstrCredentialGUID).Password
            End If

            '2. Return value
            Password = strPassword
        End Get
    End Property

    ''' <summary>
    ''' The getter formats the integer, so an unset port reads as "0". The setter tests IsNumeric
    ''' and then converts implicitly with rounding: "3306" stores 3306, "3306.7" stores 3307, and
    ''' "abc" is ignored, keeping the previous value. Numeric text beyond the Integer range raises
    ''' an overflow from the setter.
    ''' </summary>
    Public Property Port() As String
        Get
            Port = mintPort.ToString()
        End Get
        Set(value As String)
            If IsNumeric(value) = True Then

                mintPort = value
            End If
        End Set
    End Property

    WriteOnly Property RunSettings As CRunSettings
        Set(value As CRunSettings)
            mobjRunSettings = value
        End Set
    End Property

    Public Property Server() As String
        Get
            Server = mstrServerName
        End Get
        Set(value As String)
            mstrServerName = value
        End Set
    End Property

    Public Property ServerType() As genmSQLServerType
        Get
            ServerType = mvenmServerType
        End Get
        Set(value As genmSQLServerType)
            mvenmServerType = value
        End Set
    End Property

    ''' <summary>
    ''' Same rules as Port: numeric text is rounded into the integer field and anything else is
    ''' ignored. ConnectToServer later narrows the value with CShort, so only values up to 32767 can
    ''' reach the connection settings.
    ''' </summary>
    Public Property Timeout() As String
        Get
            Timeout = mintTimeout.ToString
        End Get
        Set(value As String)
            If IsNumeric(value) = True Then

                mintTimeout = value
            End If
        End Set
    End Property

    Public ReadOnly Property Username() As String
        Get
            '----------------------------------------------------------------
            'Purpose    : This function returns the encrypted Username
            '             stored in Credentials or in Repository.
            'Trace      : No
            'Returns    : Username (String)
            'Date       : 08 JUL 2022
            '----------------------------------------------------------------

            Dim strUsername As String

            'Default to returning the permanent Username
            strUsername = String.Empty
            ' Like Password, this returns an empty string when no credential is stored under the
            ' GUID, and otherwise returns the name exactly as stored.
            If mobjCredentials.Exists(mstrCredentialGUID) = True Then
                strUsername = mobjCredentials.Credential(mstrCredentialGUID).Username
            End If

            '2. Return value
            Username = strUsername
        End Get
    End Property

#End Region

#Region " Serialisation methods "

    ''' <summary>
    ''' Writes all twelve settings under their keys with explicit types; connection objects,
    ''' credentials, diagnostics and helpers are never written. Because the handler ends with Resume
    ''' Next, a failing AddValue is logged and the remaining values are still written.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

        On Error GoTo ErrHnd

        If info Is Nothing Then
            Throw New ArgumentNullException("info")
        End If
        info.AddValue(mstrKEY_LETTER, mstrLetter, GetType(String))
        info.AddValue(mstrKEY_DATABASE, mstrDatabase, GetType(String))
        info.AddValue(mstrKEY_CREDNAME, mstrCredentialGUID, GetType(String))
        info.AddValue(mstrKEY_SERVERNAME, mstrServerName, GetType(String))
        info.AddValue(mstrKEY_AUTHENTICATIONTYPE, mvenmAuthenticationType, GetType(genmSQLAuthenticationType))
        info.AddValue(mstrKEY_PORT, mintPort, GetType(Integer))
        info.AddValue(mstrKEY_NOTE, mstrNote, GetType(String))
        info.AddValue(mstrKEY_LASTTARGETED, mblnLastTargeted, GetType(Boolean))
        info.AddValue(mstrKEY_TIMEOUT, mintTimeout, GetType(Integer))

        'MAS-4587
        info.AddValue(mstr_LinkedToProject, mblnLinkedToProject, GetType(Boolean))
        info.AddValue(mstr_LinkedProject, mstrLinkedProject, GetType(String))
        info.AddValue(mstr_KEY_SERVERTYPE, mvenmServerType, GetType(genmSQLServerType))

        ' From here on, errors are ignored rather than sent to ErrHnd, and Exit Sub keeps normal
        ' flow out of the handler block below.
        On Error Resume Next

        Exit Sub

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                                                        0, genmTraceLineColor.TraceErrSQLErr)
            End If
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        ' Resume Next continues at the statement after the one that failed, so serialization
        ' carries on past a bad value instead of aborting.
        Resume Next

    End Sub


    ''' <summary>
    ''' Reads entries by enumerating whatever names the stream holds instead of asking for each key.
    ''' A missing key therefore never raises and leaves its field at the declared default, and
    ''' unknown names fall through the Select Case untouched. Credentials, Diag and DLLChecker are
    ''' not restored and must be assigned again by the caller.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)


        On Error GoTo ErrHnd

        If info Is Nothing Then
            Throw New ArgumentNullException("info")
        End If

        Dim infoEnumerator As SerializationInfoEnumerator = info.GetEnumerator()

        Do While infoEnumerator.MoveNext()

            Select Case infoEnumerator.Name

                Case mstrKEY_AUTHENTICATIONTYPE
                    ' GetValue returns Object, and the assignment converts it back to the enum
                    ' implicitly; the same holds for the server type below.
                    mvenmAuthenticationType = info.GetValue(mstrKEY_AUTHENTICATIONTYPE, GetType(genmSQLAuthenticationType))

                Case mstrKEY_DATABASE
                    mstrDatabase = info.GetString(mstrKEY_DATABASE)

                Case mstrKEY_LASTTARGETED
                    mblnLastTargeted = info.GetBoolean(mstrKEY_LASTTARGETED)

                Case mstrKEY_LETTER
                    mstrLetter = info.GetString(mstrKEY_LETTER)

                Case mstrKEY_NOTE
                    mstrNote = info.GetString(mstrKEY_NOTE)

                Case mstrKEY_PORT
                    mintPort = info.GetInt32(mstrKEY_PORT)

                Case mstrKEY_SERVERNAME
                    mstrServerName = info.GetString(mstrKEY_SERVERNAME)

                Case mstrKEY_CREDNAME
                    mstrCredentialGUID = info.GetString(mstrKEY_CREDNAME)

                Case mstrKEY_TIMEOUT
                    mintTimeout = info.GetInt32(mstrKEY_TIMEOUT)

                Case mstr_LinkedToProject
                    mblnLinkedToProject = info.GetBoolean(mstr_LinkedToProject)

                Case mstr_LinkedProject
                    mstrLinkedProject = info.GetString(mstr_LinkedProject)

                Case mstr_KEY_SERVERTYPE
                    mvenmServerType = info.GetValue(mstr_KEY_SERVERTYPE, GetType(genmSQLServerType))

            End Select

        Loop

        ' These three objects are not serialized, so they are rebuilt here exactly as in the
        ' parameterless constructor. Without them, ConnectToServer and the list builders would
        ' fail on a Nothing reference.
        mobjDataImportFromDB = New CDataImportDBServices
        mobjFTWin32 = New FOXWin32.CWin32Helper
        mobjEncryption = New CAESEncryption

        On Error Resume Next

        Exit Sub

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                                                        0, genmTraceLineColor.TraceErrSQLErr)
            End If
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Sub

#End Region

#Region " Constructors/Destructors "

    ''' <summary>
    ''' Creates the settings object, the Win32 helper used for twips conversion and hex formatting,
    ''' and the decryptor. Credentials, DLLChecker and Diag are left for the caller to assign, which
    ''' is why errors here go only to MyPrintErr and not to a trace.
    ''' </summary>
    Sub New()

        '********************************************************************
        'Module Desc: Object Constructor
        '********************************************************************

        On Error GoTo ErrHnd

        mobjDataImportFromDB = New CDataImportDBServices

        mobjFTWin32 = New FOXWin32.CWin32Helper
        mobjEncryption = New CAESEncryption

        On Error Resume Next

        Exit Sub

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Sub

    ''' <summary>
    ''' Releases everything once, in this order: Win32 helper, settings object and run settings, ADO
    ''' connection, MySQL connection (only when ServerType is the MySQL value), recordset,
    ''' credentials, encryption, core, and finally diagnostics. Diagnostics goes last so the exit
    ''' trace can still be written. The ADO connection and recordset are closed before their
    ''' references are dropped. An error in any step is logged, and the next step still runs through
    ''' Resume Next. blnDisposing only changes the trace text.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal blnDisposing As Boolean)

        '----------------------------------------------------------------
        'Date/Time      : 19MAR07 @ 12:45
        'Purpose        : CleanUp Resources
        'Parameters     : blnDisposing - Boolean - whether Disposing or not
        '----------------------------------------------------------------

        Dim lngErrNum As Integer
        Dim strErrDesc As String

        On Error GoTo ErrHnd

        'Note, this sub can be called more than once.  Resources are only released
        'the first time, so that objects which may already have been deallocated are not used again.

        If mblnDisposedValue = False Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    Call mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
                    If blnDisposing = True Then
                        Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                        "blnDisposing = True -> Explicitly called programmatically", 0, 0, False)
                    Else
                        Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                        "blnDisposing = False -> Called by Garbage Collection via Finalize() method", 0, 0, False)
                    End If
                End If
            End If

            'Dispose Windows API object
            If mobjFTWin32 IsNot Nothing Then
                mobjFTWin32.Dispose()
                mobjFTWin32 = Nothing
            End If

            'Dispose Framework data access object
            mobjDataImportFromDB = Nothing

            mobjRunSettings = Nothing

            'Cleanup unmanaged resources via DLLs
            If Not mobjDBConnection Is Nothing Then
                mobjDBConnection.Close()
                mobjDBConnection = Nothing
            End If

            'MAS-5801 
            If mvenmServerType = genmSQLServerType.enmSQLSTMySql Then Dispose_MySql()

            If Not (mobjRecordset Is Nothing) Then
                mobjRecordset.Close()
                mobjRecordset = Nothing
            End If

            mobjCredentials = Nothing

            If Not mobjEncryption Is Nothing Then
                mobjEncryption.Dispose()
                mobjEncryption = Nothing
            End If

            mobjCore = Nothing

            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    Call mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
                End If
            End If

            mobjDiag = Nothing

        End If

        ' Set outside the If, so a second call from either Dispose overload does nothing except
        ' set the flag again.
        mblnDisposedValue = True

        On Error Resume Next

        Exit Sub

ErrHnd:

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                                                        0, genmTraceLineColor.TraceErrSQLErr)
            End If
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Sub

    ''' <summary>
    ''' Runs the release with blnDisposing True, then tells the garbage collector not to finalize
    ''' this object, because its resources have already been released.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        '----------------------------------------------------------------
        'Purpose   : Implements IDisposable.Dispose
        'Date/Time : 23DEC12 @ 16:30
        '----------------------------------------------------------------

        Call Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Opens a fresh connection of the kind chosen by ServerType and returns whether it opened. It
    ''' first replaces the old connection object, then copies server, type, credential, port and
    ''' timeout into mobjDataImportFromDB. Only after that does it call the branch method, which
    ''' builds the connection string from those values, so the copy must stay ahead of the connect
    ''' call. An error is logged and execution resumes at the next line, so the result is True only
    ''' when the branch method itself returned True.
    ''' </summary>
    Public Function ConnectToServer() As Boolean
        Dim blnSuccess As Boolean
        Dim lngErrNum As Integer
        Dim strErrDesc As String
        Dim strPasswordToDisplay As String

        strPasswordToDisplay = String.Empty

        On Error GoTo ErrHnd

        blnSuccess = False
        'MAS-5772 Check for mysql connection   
        If mvenmServerType = genmSQLServerType.enmSQLSTMySql Then
            CreateMySqlConnection()
        Else
            Call CreateSQLConnection()
        End If

        With mobjDataImportFromDB

            'Populate DataImport object's 'program settings'
            .ServerName = mstrServerName
            'MAS-5772
            .ServerType = mvenmServerType

            'ALWAYS use SQL authentication. Domain security does not apply to automated bots connecting to an SQL Server.
            'Pass password only if user explicitly supplied one.

            .IsAuthenticationRequired = False

            'If option set to store user passwords in repository
            If mobjCredentials.Exists(mstrCredentialGUID) = True Then

                ' Authentication is switched on only when a credential exists. The stored password
                ' is ciphertext and is decrypted here, so mobjDataImportFromDB holds the decrypted
                ' password for building the connection string.
                Dim objCredential As CCredential = mobjCredentials.Credential(mstrCredentialGUID)

                .UserID = objCredential.Username

                'Decrypt password after retrieving ciphertext
                .password = mobjEncryption.Decrypt(objCredential.Password)
                .IsAuthenticationRequired = True

            Else
                ' Without a stored credential, both values are emptied and
                ' IsAuthenticationRequired stays False from the assignment above the If.
                .UserID = ""
                .password = ""
            End If

            .PortNo = mintPort

            'Create version of password text which is suitable for printing in the logfiles
            strPasswordToDisplay = "[***HIDDEN***]"

            ' CShort narrows the integer timeout. A value above 32767 raises an overflow, which
            ' the handler logs before resuming at the next line, so .Timeout is not assigned in
            ' that case.
            .Timeout = CShort(mintTimeout)

            ' Each setting is traced on its own line. Database is read from this object because it
            ' is not stored in mobjDataImportFromDB; it is passed straight to
            ' Create_ConnectionString by the branch methods.
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                        "Connection info: Server = " & .ServerName, 0, 0, False)
                    'MAS-4543
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                        "Connection info: Database = " & Database, 0, 0, False)
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                        "Connection info: ServerType = " & .ServerType, 0, 0, False)
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                       "Connection info: IsAuthenticationRequired = " & .IsAuthenticationRequired, 0, 0, False)
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                        "Connection info: UserID = " & .UserID, 0, 0, False)
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                        "Connection info: Password = " & strPasswordToDisplay, 0, 0, False)
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                        "Connection info: Port = " & .PortNo, 0, 0, False)
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                        "Connection info: Timeout = " & .Timeout, 0, 0, False)
                End If
            End If

        End With

        'MAS-5772
        If mvenmServerType = genmSQLServerType.enmSQLSTMySql Then
            ' The branch is decided by the same test as the connection-object step above, and
            ' ServerType does not change in between, so the object created and the one opened are
            ' of the same kind.
            blnSuccess = ConnectToServer_MySql()
        Else
            blnSuccess = ConnectToServer_SQL()
        End If

        On Error Resume Next

        Return blnSuccess

ErrHnd:

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                    0)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Function

    ''' <summary>
    ''' Copies the twelve serialized settings from another instance through the public properties
    ''' and returns True; a Nothing source returns False and changes nothing. Port and Timeout
    ''' travel as strings, so they pass through ToString and the IsNumeric check, which leaves
    ''' integer values unchanged. Credentials, Diag, DLLChecker, run settings and open connections
    ''' are not copied, so the target looks up its own store with the copied CredentialGUID.
    ''' </summary>
    Public Function CopyFromSQLConnectionObject(ByRef objSourceSQLConnection As CSQLConnection) As Boolean

        On Error GoTo ErrHnd

        Dim blnRetVal As Boolean
        blnRetVal = False

        If objSourceSQLConnection Is Nothing Then
            Exit Function
        End If

        With objSourceSQLConnection
            Letter = .Letter
            Note = .Note
            Server = .Server
            Port = .Port
            AuthType = .AuthType
            CredentialGUID = .CredentialGUID
            Database = .Database
            LastTargeted = .LastTargeted
            ServerType = .ServerType
            Timeout = .Timeout
            LinkedToProject = .LinkedToProject 'MAS-4543
            LinkedProject = .LinkedProject
        End With

        blnRetVal = True

        On Error Resume Next

        CopyFromSQLConnectionObject = blnRetVal

        Exit Function

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                    0, genmTraceLineColor.TraceErrSQLErr)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Function

    ''' <summary>
    ''' Turns the rows of an open MySQL reader into objList. Column 1 is an "Item No" counter, and
    ''' columns 2 onward mirror the reader's fields in ordinal order, each 50 pixels wide converted
    ''' to twips. Rows are read forward once, so the reader ends past its last row. It is not closed
    ''' here; the calling Execute methods close it in their Cleanup blocks.
    ''' </summary>
    Public Sub CreateListFromMySqlDataReader(ByVal objMySqlDataReader As Object, ByVal strListName As String, ByRef objList As CLookupList)

        'Purpose   : This procedure generates a list from a recordset

        'Define constants
        Const enmListTypeMySql As FOXEnum.genmListType = FOXEnum.genmListType.enmListDefault

        'Declare variables
        Dim intRecordsetCounter As Integer
        Dim intCounter As Integer
        Dim lngErrNum As Integer
        Dim strErrDesc As String
        Dim objListCol As FOXCore.CLookupListCol
        Dim strItem As String
        Dim objMySqlReader As MySql.Data.MySqlClient.MySqlDataReader
        Dim intColumnCounter As Integer

        'Set default values
        intRecordsetCounter = 1
        intCounter = 0
        strItem = String.Empty
        objListCol = Nothing

        On Error GoTo ErrHnd

        ' Returns before touching objList when the MySQL library is not ready, so the caller's
        ' list is left as it was.
        If Not mobjDLLChecker.MySQLReady Then Exit Sub

        objMySqlReader = objMySqlDataReader

        'Set list info
        objList.Name = strListName
        objList.ListType = enmListTypeMySql

        'Create a Column called 'ItemNo'
        objListCol = New CLookupListCol
        With objListCol
            .ColumnName = "Item No"

            'Set column width
            .ColumnWidthInTwips = mobjFTWin32.ConvertPixelsXToTwips(50)

            'Set List Col properties
            .ColumnOrder = 1
        End With
        objList.Columns.AddLookupListColByObject(objListCol)
        objListCol = Nothing

        ' Column orders run from 2 to FieldCount + 1 so they follow the Item No column. For a
        ' reader with fields id and name, the list gets Item No (1), id (2) and name (3).
        For intColumnCounter = 0 To objMySqlReader.FieldCount - 1

            objListCol = New CLookupListCol
            objListCol.ColumnName = objMySqlReader.GetName(intColumnCounter)

            'Set column width
            objListCol.ColumnWidthInTwips = mobjFTWin32.ConvertPixelsXToTwips(50)

            'Set List Col properties
            objListCol.ColumnOrder = intColumnCounter + 2

            objList.Columns.AddLookupListColByObject(objListCol)
            objListCol = Nothing

        Next

        'Initialise the recordset object
        objList.InitializeRecordset()

        'Set values if recordset is not empty
        If objMySqlReader.HasRows Then
            ' intRecordsetCounter starts at 1, numbers rows in read order, and is also the text
            ' stored in column 1: the third row read is stored at row 3 with "3" under Item No.
            While objMySqlReader.Read() = True
                'Store value of index col
                objList.StoreValue(intRecordsetCounter, 1, intRecordsetCounter.ToString, False)

                'Add other cols to the global list
                For intCounter = 0 To objList.Columns.Count - 2
                    ' For a list that started with no columns, Columns.Count is FieldCount + 1, so
                    ' this loop visits reader ordinals 0 to FieldCount - 1. With three fields, it
                    ' reads ordinals 0, 1 and 2 into list columns 2, 3 and 4. Database nulls are
                    ' stored as empty strings, and all other values go through CStr.
                    If IsDBNull(objMySqlReader(intCounter)) = True Then
                        strItem = String.Empty
                    Else
                        strItem = CStr(objMySqlReader(intCounter))
                    End If
                    'Add '2' to start from 2nd col
                    objList.StoreValue(intRecordsetCounter, intCounter + 2, strItem, False)
                Next intCounter

                'Move to nxt rec
                intRecordsetCounter = intRecordsetCounter + 1
            End While
        End If

        'Cleanup
ErrExit:
        ' Both the normal path and ErrHnd end here. Only the local reference is dropped; the
        ' reader itself stays open for the caller to close.
        On Error Resume Next
        objMySqlReader = Nothing

        Exit Sub

ErrHnd:

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        GoTo ErrExit
    End Sub

    ''' <summary>
    ''' ADO counterpart of CreateListFromMySqlDataReader, building the same Item No column plus one
    ''' column per field from a recordset. It walks from the recordset's current position to EOF, so
    ''' a recordset already at EOF yields columns but no rows. It leaves the recordset at EOF for
    ''' the caller to close.
    ''' </summary>
    Public Sub CreateListFromRecordSet(ByVal objRecordset As ADODB.Recordset, ByVal strListName As String, ByRef objList As CLookupList)

        'Purpose   : This procedure generates a list from a recordset

        'Define constants
        Const enmListTypeODBC As FOXEnum.genmListType = FOXEnum.genmListType.enmListDefault

        'Declare variables
        Dim intRecordsetCounter As Integer
        Dim intCounter As Integer
        Dim lngErrNum As Integer
        Dim strErrDesc As String
        Dim objListCol As FOXCore.CLookupListCol
        Dim strItem As String

        'Set default values
        intRecordsetCounter = 1
        intCounter = 0
        strItem = String.Empty
        objListCol = Nothing

        On Error GoTo ErrHnd

        'Set list info
        objList.Name = strListName
        objList.ListType = enmListTypeODBC

        'Create a Column called 'ItemNo'
        objListCol = New CLookupListCol
        With objListCol
            .ColumnName = "Item No"

            'Set column width
            .ColumnWidthInTwips = mobjFTWin32.ConvertPixelsXToTwips(50)

            'Set List Col properties
            .ColumnOrder = 1
        End With
        objList.Columns.AddLookupListColByObject(objListCol)
        objListCol = Nothing

        'Create the list cols
        With objRecordset
            For intCounter = 0 To .Fields.Count - 1

                objListCol = New CLookupListCol
                objListCol.ColumnName = .Fields.Item(intCounter).Name

                'Set column width
                objListCol.ColumnWidthInTwips = mobjFTWin32.ConvertPixelsXToTwips(50)

                'Set List Col properties
                objListCol.ColumnOrder = intCounter + 2

                objList.Columns.AddLookupListColByObject(objListCol)
                objListCol = Nothing
            Next
        End With

        'Initialise the recordset object
        objList.InitializeRecordset()

        'Set values if recordset is not empty
        With objRecordset
            Do Until .EOF

                'Store value of index col
                objList.StoreValue(intRecordsetCounter, 1, intRecordsetCounter.ToString, False)

                'Add other cols to the global list
                For intCounter = 0 To objList.Columns.Count - 2
                    ' Cells are converted in three ways. A database null becomes an empty string.
                    ' A byte array, recognised by its type name Byte[] compared in upper case,
                    ' becomes hex text from the Win32 helper. Any other value goes through CStr.
                    If IsDBNull(.Fields.Item(intCounter).Value) = True Then
                        strItem = String.Empty
                        'MAS-3226 Convert Byte Array To String
                    ElseIf .Fields.Item(intCounter).Value.GetType.Name.ToUpper = "BYTE[]" Then
                        'Get the byte array.
                        Dim byteImage() As Byte = CType(.Fields.Item(intCounter).Value, Byte())
                        strItem = mobjFTWin32.ConvertByteArrayToHexString(byteImage, True)
                    Else
                        strItem = CStr(.Fields.Item(intCounter).Value)
                    End If
                    'Add '2' to start from 2nd col
                    objList.StoreValue(intRecordsetCounter, intCounter + 2, strItem, False)
                Next intCounter

                ' MoveNext comes before the counter increment, so the next pass reads the next
                ' record into the next list row; without it the loop would never reach EOF.
                .MoveNext()

                'Move to nxt rec
                intRecordsetCounter = intRecordsetCounter + 1
            Loop
        End With

        'Cleanup
ErrExit:
        On Error Resume Next

        Exit Sub

ErrHnd:

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        GoTo ErrExit
    End Sub

    ''' <summary>
    ''' Runs a MySQL stored procedure and fills objList when it returns rows. It returns True when
    ''' the command ran, even if no rows came back. It returns False at once, without setting
    ''' strErrMsg, when MySQL is not ready. Any error is logged, its description is copied into
    ''' strErrMsg, and the reader is closed in Cleanup; the connection itself stays open for later
    ''' calls.
    ''' </summary>
    Public Function ExecuteMySqlStoredProcedure(ByVal strProcedure As String, ByRef objList As CLookupList, ByVal lstParameters As List(Of String), ByRef strErrMsg As String, ByVal intTimeout As Integer, ByVal strSaveTo As String, ByVal strListName As String) As Boolean

        If mobjDLLChecker.MySQLReady = False Then
            Return False
        End If

        Dim strListToUse As String
        Dim objMySqlCommand As MySqlCommand
        Dim objMySqlReader As MySqlDataReader = Nothing
        Dim intNumParameters As Integer = 0
        Dim lstParamNames As List(Of String) = Nothing

        On Error GoTo ErrHnd

        ExecuteMySqlStoredProcedure = False

        lstParamNames = New List(Of String)

        ' The connection is rebuilt through ConnectToServer only when it was never created or is
        ' Closed; in any other state it is reused as it is.
        If mobjMySqlConnection Is Nothing OrElse CType(mobjMySqlConnection, MySqlConnection).State = ConnectionState.Closed Then
            If Not ConnectToServer() Then
                strErrMsg = "Could not connect to the My SQL Server"
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strErrMsg, 0, 0, True)
                    End If
                End If
                GoTo Cleanup
            End If
        End If

        ' CommandTimeout comes from the intTimeout argument, not from the stored Timeout setting,
        ' which goes only into the connection string.
        objMySqlCommand = New MySqlCommand(strProcedure, CType(mobjMySqlConnection, MySqlConnection))
        objMySqlCommand.CommandType = System.Data.CommandType.StoredProcedure
        objMySqlCommand.CommandTimeout = intTimeout

        ' Values are matched to names by position: the n-th entry of lstParameters goes to the
        ' n-th name returned by QueryMySqlStoredProcedureParameters, prefixed with "@". A list
        ' with fewer values than names raises an index error, which ErrHnd reports through
        ' strErrMsg; extra values are ignored.
        If lstParameters IsNot Nothing Then
            objMySqlCommand.Parameters.Clear()

            ' The name lookup runs on the same connection before this command's reader is opened.
            ' It closes its own reader in its Cleanup, which leaves the connection free for
            ' ExecuteReader below.
            QueryMySqlStoredProcedureParameters(strProcedure, intNumParameters, lstParamNames)

            For intIndex As Integer = 0 To lstParamNames.Count - 1
                objMySqlCommand.Parameters.AddWithValue("@" & lstParamNames(intIndex), lstParameters(intIndex))
            Next
        End If

        objMySqlReader = objMySqlCommand.ExecuteReader

        If objMySqlReader.HasRows Then
            ' The list takes strListName only when strSaveTo is "List" and the name is not blank
            ' after trimming. For any other strSaveTo, or a blank name, the list is named after
            ' the procedure.
            If strSaveTo = "List" AndAlso strListName.Trim <> "" Then
                strListToUse = strListName
            Else
                strListToUse = strProcedure
            End If

            CreateListFromMySqlDataReader(objMySqlReader, strListToUse, objList)

        End If

        ' Reached only when no error jumped to ErrHnd, so True means the procedure executed,
        ' whether or not a list was built.
        ExecuteMySqlStoredProcedure = True

Cleanup:

        On Error Resume Next

        objMySqlCommand = Nothing

        If objMySqlReader IsNot Nothing Then objMySqlReader.Close()
        objMySqlReader = Nothing

        Exit Function

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        strErrMsg = strErrDesc

        GoTo Cleanup

    End Function

    ''' <summary>
    ''' ADO counterpart of ExecuteMySqlStoredProcedure, with the same result, list-naming and
    ''' strErrMsg rules. Parameters come from the server through Parameters.Refresh, which puts the
    ''' return value at index 0. User values therefore start at index 1, and the list must hold
    ''' exactly one fewer entry than the refreshed collection. The result recordset is kept in
    ''' mobjRecordset, turned into a list when it has fields, and closed in Cleanup.
    ''' </summary>
    Public Function ExecuteStoredProcedure(ByVal strProcedure As String, ByRef objList As CLookupList, ByVal lstParameters As List(Of String), ByRef strErrMsg As String, ByVal intTimeout As Integer, ByVal strSaveTo As String, ByVal strListName As String) As Boolean

        Dim objADOCommand As ADODB.Command
        Dim intParameterIndex As Integer
        Dim strListToUse As String = String.Empty

        On Error GoTo ErrHnd

        ExecuteStoredProcedure = False

        ' A connection is made when no ADO connection object exists or the last one did not open.
        If mobjDBConnection Is Nothing OrElse mobjDBConnection.State = ADODB.ObjectStateEnum.adStateClosed Then
            If Not ConnectToServer() Then
                strErrMsg = "Could not connect to the SQL Server"
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strErrMsg, 0, 0, True)
                    End If
                End If
                GoTo Cleanup
            End If
        End If

        objADOCommand = New ADODB.Command
        'MAS-2516 RecordSet must be part of SQLConnection
        mobjRecordset = New ADODB.Recordset

        objADOCommand.CommandText = strProcedure
        objADOCommand.CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
        objADOCommand.ActiveConnection = mobjDBConnection
        objADOCommand.CommandTimeout = intTimeout

        If Not lstParameters Is Nothing Then
            'Populate Parameter collection of command object
            'MAS-3112 Setting up correct parameters with no return value
            'Parameters with Return values come from ADO. So they are not user defined so we need to skip them
            objADOCommand.Parameters.Refresh()

            'Compare come from user - db. List, they need to match for displaying columns in the params and values.
            If lstParameters.Count <> objADOCommand.Parameters.Count - 1 Then
                strErrMsg = "Parameters do not match up. Please edit this action and verify the settings"
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Parameters do not match up", 0, 0, True)
                    End If
                End If
                GoTo Cleanup
            End If

            'Set value of each parameter
            For intParameterIndex = 0 To lstParameters.Count - 1
                ' Example: a procedure with inputs @From and @To refreshes to three parameters,
                ' return value first. lstParameters must then hold two values, which are placed at
                ' indexes 1 and 2 in list order.
                objADOCommand.Parameters(intParameterIndex + 1).Value = lstParameters(intParameterIndex)
            Next
        End If

        ' Execute returns its own recordset, which replaces the empty one created above.
        ' Fields.Count greater than zero is the test for a returned row set, and a list is built
        ' only then.
        mobjRecordset = objADOCommand.Execute()

        If mobjRecordset.Fields.Count > 0 Then
            If strSaveTo = "List" AndAlso strListName.Trim <> "" Then
                strListToUse = strListName
            Else
                strListToUse = strProcedure
            End If
            CreateListFromRecordSet(mobjRecordset, strListToUse, objList)

        End If

        ExecuteStoredProcedure = True

Cleanup:

        ' Errors are ignored from here, so a Close that fails on the recordset does not send
        ' control back to ErrHnd.
        On Error Resume Next

        objADOCommand = Nothing
        'MAS-2516 RecordSet must be part of SQLConnection
        mobjRecordset.Close()

        Exit Function

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        strErrMsg = strErrDesc

        GoTo Cleanup

    End Function

    ''' <summary>
    ''' Runs plain SQL text on the MySQL connection and fills objList, named strName, when rows come
    ''' back. The text is executed as given with no parameters bound. Not-ready, reconnect, error
    ''' and cleanup handling match ExecuteMySqlStoredProcedure.
    ''' </summary>
    Public Function ExecuteMySqlQuery(ByVal strQuery As String, ByRef objList As CLookupList, ByVal strName As String, ByRef strErrMsg As String, ByVal intTimeout As Integer) As Boolean

        If mobjDLLChecker.MySQLReady = False Then
            Return False
        End If

        Dim objMySqlCommand As MySqlCommand
        Dim objMySqlReader As MySqlDataReader = Nothing

        On Error GoTo ErrHnd

        ExecuteMySqlQuery = False

        If mobjMySqlConnection Is Nothing OrElse CType(mobjMySqlConnection, MySqlConnection).State = ConnectionState.Closed Then
            If Not ConnectToServer() Then
                strErrMsg = "Could not connect to the MySql Server"
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strErrMsg, 0, 0, True)
                    End If
                End If
                GoTo Cleanup
            End If
        End If


        ' As with the procedure call, the command timeout is the intTimeout argument and not the
        ' stored Timeout setting.
        objMySqlCommand = New MySqlCommand(strQuery, CType(mobjMySqlConnection, MySqlConnection))
        objMySqlCommand.CommandType = System.Data.CommandType.Text
        objMySqlCommand.CommandTimeout = intTimeout

        objMySqlReader = objMySqlCommand.ExecuteReader

        If objMySqlReader.HasRows Then
            CreateListFromMySqlDataReader(objMySqlReader, strName, objList)
        End If
        ExecuteMySqlQuery = True

Cleanup:

        On Error Resume Next

        objMySqlCommand = Nothing

        If Not IsNothing(objMySqlReader) Then objMySqlReader.Close()
        objMySqlReader = Nothing

        Exit Function

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        strErrMsg = strErrDesc

        GoTo Cleanup

    End Function

    ''' <summary>
    ''' ADO text-command counterpart of ExecuteMySqlQuery. It reconnects when needed, runs strQuery
    ''' with the given timeout, builds a list named strName when the recordset has fields, and
    ''' closes the recordset in Cleanup. It has no DLL-readiness check because the ADO path never
    ''' reads the checker.
    ''' </summary>
    Public Function ExecuteQuery(ByVal strQuery As String, ByRef objList As CLookupList, ByVal strName As String, ByRef strErrMsg As String, ByVal intTimeout As Integer) As Boolean

        Dim objADOCommand As ADODB.Command

        On Error GoTo ErrHnd

        ExecuteQuery = False

        If mobjDBConnection Is Nothing OrElse mobjDBConnection.State = ADODB.ObjectStateEnum.adStateClosed Then
            If Not ConnectToServer() Then
                strErrMsg = "Could not connect to the SQL Server"
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strErrMsg, 0, 0, True)
                    End If
                End If
                GoTo Cleanup
            End If
        End If

        objADOCommand = New ADODB.Command
        'MAS-2516 RecordSet must be part of SQLConnection
        mobjRecordset = New ADODB.Recordset

        objADOCommand.CommandText = strQuery
        objADOCommand.CommandType = ADODB.CommandTypeEnum.adCmdText
        objADOCommand.CommandTimeout = intTimeout
        objADOCommand.ActiveConnection = mobjDBConnection


        mobjRecordset = objADOCommand.Execute

        If mobjRecordset Is Nothing Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                          "After call to objCommand.Execute() : mobjRecordset is Nothing.", 0, 0, True)
                End If
            End If
        End If

        If mobjRecordset.Fields.Count > 0 Then
            CreateListFromRecordSet(mobjRecordset, strName, objList)
        End If
        ExecuteQuery = True

Cleanup:
        On Error Resume Next

        objADOCommand = Nothing
        'MAS-2516 RecordSet must be part of SQLConnection

        mobjRecordset.Close()

        Exit Function

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        strErrMsg = strErrDesc

        GoTo Cleanup

    End Function

    Public Function QueryMySqlStoredProcedures(ByRef lstProcedures As List(Of String)) As Boolean

        If mobjDLLChecker.MySQLReady = False Then
            Return False
        End If

        Dim objMySqlCommand As MySqlCommand = Nothing
        Dim objMySqlReader As MySqlDataReader = Nothing

        On Error GoTo ErrHnd

        QueryMySqlStoredProcedures = False

        If mobjMySqlConnection Is Nothing OrElse CType(mobjMySqlConnection, MySqlConnection).State = ConnectionState.Closed Then
            If Not ConnectToServer() Then
                GoTo Cleanup
            End If
        End If

        objMySqlCommand = New MySqlCommand("SHOW PROCEDURE STATUS WHERE db = @db;", CType(mobjMySqlConnection, MySqlConnection))
        objMySqlCommand.Parameters.AddWithValue("@db", Database)
        objMySqlReader = objMySqlCommand.ExecuteReader

        If objMySqlReader.HasRows Then
            While objMySqlReader.Read() = True
                ' Ordinal 1 of SHOW PROCEDURE STATUS is the Name column, ordinal 0 being Db, so
                ' only the procedure name is kept.
                lstProcedures.Add(objMySqlReader(1).ToString)
            End While
        End If
        QueryMySqlStoredProcedures = True

Cleanup:
        On Error Resume Next

        If Not IsNothing(objMySqlReader) Then objMySqlReader.Close()

        Exit Function

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        GoTo Cleanup


    End Function

    ''' <summary>
    ''' Reads the procedures schema rowset instead of running a query, and returns True only when a
    ''' connection object exists to read it from. It appends to lstProcedures without clearing it
    ''' and skips rows whose schema field is "sys".
    ''' </summary>
    Public Function QueryStoredProcedures(ByRef lstProcedures As List(Of String)) As Boolean

        'Purpose: Queries the database and returns a list of strings containing the names of all stored procedures in the current database.

        'Date: 2016.09.29
        'Changelog: First Implementation
        'Bug refs: WA-30178
        'EDIT HISTORY:
        '**********************************************
        'v14.7.0.0 - Retrofit for MAS-4543
        '**********************************************

        On Error GoTo ErrHnd

        Dim strProcedure As String

        QueryStoredProcedures = False

        If mobjDBConnection Is Nothing OrElse mobjDBConnection.State = ADODB.ObjectStateEnum.adStateClosed Then
            If Not ConnectToServer() Then
                GoTo Cleanup
            End If
        End If

        If mobjRecordset Is Nothing Then
            mobjRecordset = New ADODB.Recordset
        End If

        If (Not mobjDBConnection Is Nothing) Then
            ' OpenSchema returns a new recordset, which replaces the one created just above.
            mobjRecordset = mobjDBConnection.OpenSchema(ADODB.SchemaEnum.adSchemaProcedures)

            'MAS-4543
            strProcedure = String.Empty

            With mobjRecordset
                Do While Not .EOF

                    ' Field 2 is the procedure name and field 1 its schema. Text from the first
                    ' semicolon on is dropped, so "GetOrders;1" is listed as "GetOrders". Names
                    ' are kept without their schema, so the same name in two schemas appears
                    ' twice.
                    strProcedure = .Fields(2).Value.ToString().Split(";"c)(0)
                    If Not .Fields(1).Value.ToString().Equals("sys") Then
                        lstProcedures.Add(strProcedure)
                    End If

                    .MoveNext()
                Loop
            End With

            QueryStoredProcedures = True
        End If

Cleanup:
        On Error Resume Next

        mobjRecordset.Close()

        Exit Function

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        GoTo Cleanup

    End Function

    ''' <summary>
    ''' Parameter names are appended to lstParamNames without a leading @. intNumParameters receives
    ''' the total count in the list.
    ''' </summary>
    Public Function QueryMySqlStoredProcedureParameters(ByVal strProcedure As String, ByRef intNumParameters As Integer, ByRef lstParamNames As List(Of String)) As Boolean

        'strprocedure variable is used in query

        If mobjDLLChecker.MySQLReady = False Then
            Return False
        End If

        ' Looks up parameters by SPECIFIC_NAME and keeps them in the order the server returns the
        ' rows; ExecuteMySqlStoredProcedure binds its values by that order. It returns False
        ' without touching the outputs when MySQL is not ready or the connection cannot be made.
        Dim objMySqlCommand As MySqlCommand = Nothing
        Dim objMySqlReader As MySqlDataReader = Nothing

        On Error GoTo ErrHnd

        QueryMySqlStoredProcedureParameters = False

        If mobjMySqlConnection Is Nothing OrElse CType(mobjMySqlConnection, MySqlConnection).State = ConnectionState.Closed Then
            If Not ConnectToServer() Then
                GoTo Cleanup
            End If
        End If

        ' The procedure name is bound as @procname, so it is compared as data and never becomes
        ' part of the SQL text.
        objMySqlCommand = New MySqlCommand("SELECT * FROM information_schema.parameters WHERE SPECIFIC_NAME = @procname;", CType(mobjMySqlConnection, MySqlConnection))
        objMySqlCommand.Parameters.AddWithValue("@procname", strProcedure)
        objMySqlReader = objMySqlCommand.ExecuteReader

        If objMySqlReader.HasRows Then
            While objMySqlReader.Read() = True
                ' Ordinal 5 is PARAMETER_NAME in the information_schema.parameters column order;
                ' ordinal 1, SPECIFIC_SCHEMA, keeps out a procedure of the same name in another database.
                If String.Equals(objMySqlReader(1).ToString, Database, StringComparison.OrdinalIgnoreCase) Then lstParamNames.Add(objMySqlReader(5).ToString)
            End While
        End If

        intNumParameters = lstParamNames.Count
        QueryMySqlStoredProcedureParameters = True


Cleanup:
        On Error Resume Next

        If Not IsNothing(objMySqlReader) Then objMySqlReader.Close()

        Exit Function

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        GoTo Cleanup


    End Function

    ''' <summary>
    ''' Names are appended to lstParamNames without the leading @, the same form as the MySQL
    ''' version. intNumParameters receives the total count in the list.
    ''' </summary>
    Public Function QueryStoredProcedureParameters(ByVal strProcedure As String, ByRef intNumParameters As Integer, ByRef lstParamNames As List(Of String)) As Boolean

        'Params:
        'strProcedure: stored procedure name
        'intNumParameters: number of parameters in SP
        'lstParamNames: list of procedure parameters

        'Purpose: Queries the database and returns a list of strings containing the names of all parameters in the stored procedure.
        '   The query will search the parameters of a stored procedure using ado command parameters refresh, in a similar method to how a stored procedure is executed.
        '   The user must explicitly perform a refresh on the parameters collection.

        'Date: 2016.09.29
        'Changelog: First implementation
        'Bug refs: WA-30178
        '*****************************************
        ' v14.7.0.0 - For MAS-4543
        '*****************************************

        On Error GoTo ErrHnd

        ' Uses the same Parameters.Refresh call as ExecuteStoredProcedure, so the names come out
        ' in the order ADO reports them. The entry named exactly "@RETURN_VALUE" is skipped, and
        ' the others lose their leading "@": "@CustomerId" becomes "CustomerId", matching the form
        ' the MySQL version produces.
        Dim objADOCommand As ADODB.Command
        Dim objParameter As ADODB.Parameter
        Dim enumObjParameters As IEnumerator

        QueryStoredProcedureParameters = False

        If mobjDBConnection Is Nothing OrElse mobjDBConnection.State = ADODB.ObjectStateEnum.adStateClosed Then
            If Not ConnectToServer() Then
                GoTo Cleanup
            End If
        End If

        objADOCommand = New ADODB.Command

        'Give command the stored procedure name.
        objADOCommand.CommandText = strProcedure
        objADOCommand.CommandType = ADODB.CommandTypeEnum.adCmdStoredProc
        objADOCommand.ActiveConnection = mobjDBConnection

        'Try setting params - if strProcedure name is incorrect, you get an Err (#3709).
        objADOCommand.Parameters.Refresh()

        'Get the parameters from the refreshed parameter list, and store them into a list.
        enumObjParameters = objADOCommand.Parameters.GetEnumerator

        While enumObjParameters.MoveNext
            objParameter = enumObjParameters.Current
            If Not objParameter.Name.Equals("@RETURN_VALUE") Then
                lstParamNames.Add(objParameter.Name.TrimStart("@"c))
            End If
        End While

        'Cleanup - Dispose() an enumerator if it is possible to do so.
        If TypeOf enumObjParameters Is IDisposable Then
            TryCast(enumObjParameters, IDisposable).Dispose()
        End If

        intNumParameters = lstParamNames.Count
        QueryStoredProcedureParameters = True

Cleanup:
        On Error Resume Next

        objADOCommand = Nothing

        Exit Function

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        GoTo Cleanup
    End Function
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Builds a MySQL connection string from the values ConnectToServer placed in
    ''' mobjDataImportFromDB plus this object's Database. It traces a copy with the password
    ''' removed, then assigns the string to the connection made by CreateMySqlConnection and opens
    ''' it. It returns False without connecting when MySQL is not ready.
    ''' </summary>
    Private Function ConnectToServer_MySql() As Boolean
        Dim lngErrNum As Integer
        Dim blnSuccess As Boolean
        Dim strErrDesc As String
        Dim strPasswordToDisplay As String
        Dim strConStringToPrint As String

        strPasswordToDisplay = String.Empty
        strConStringToPrint = String.Empty

        On Error GoTo ErrHnd

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        blnSuccess = False

        With mobjDataImportFromDB

            If mobjDLLChecker.MySQLReady = True Then
                .ConnectionString = .Create_ConnectionString(.ServerName, .IsAuthenticationRequired,
                                                         genmDataSourceType.enmMySQLDataSource, .UserID,
                                                         .password, .PortNo, Database, .Timeout)

                'Create version of conn string suitable for printing in the logfiles
                If .password <> "" Then
                    ' Replace swaps every occurrence of the password in the string for
                    ' strPasswordToDisplay, which is empty here, so the traced string has the
                    ' password text removed rather than masked.
                    strConStringToPrint = .ConnectionString.Replace(.password, strPasswordToDisplay)
                Else
                    strConStringToPrint = .ConnectionString
                End If

                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                                   "Connection string = " & strConStringToPrint, 0, 0, False)
                    End If
                End If

                'Connect to db
                CType(mobjMySqlConnection, MySqlConnection).ConnectionString = .ConnectionString
                ' The string is assigned just before Open because CreateMySqlConnection creates
                ' the object with no connection string.
                CType(mobjMySqlConnection, MySqlConnection).Open()

                blnSuccess = True
            End If

        End With

        On Error Resume Next

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        Return blnSuccess

ErrHnd:

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                                                        0)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Function

    ''' <summary>
    ''' Same sequence as the MySQL branch but for ADO, using the ODBC data source type: build the
    ''' string, trace a password-stripped copy, open mobjDBConnection, then check its state. Only an
    ''' open connection sets the default database and reaches the True assignment; a closed state is
    ''' traced and jumps to Cleanup with False. An exception from Open is logged, and execution
    ''' resumes at the state test, which then sees the connection as not open.
    ''' </summary>
    Private Function ConnectToServer_SQL() As Boolean
        Dim blnSuccess As Boolean
        Dim lngErrNum As Integer
        Dim strErrDesc As String
        Dim strPasswordToDisplay As String
        Dim strConStringToPrint As String

        strPasswordToDisplay = String.Empty
        strConStringToPrint = String.Empty

        On Error GoTo ErrHnd

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        blnSuccess = False

        With mobjDataImportFromDB

            .ConnectionString = .Create_ConnectionString(.ServerName, .IsAuthenticationRequired,
                genmDataSourceType.enmODBCDataSource, .UserID, .password, .PortNo, Database, .Timeout)

            'Create version of conn string suitable for printing in the logfiles
            If .password <> "" Then
                strConStringToPrint = .ConnectionString.Replace(.password, strPasswordToDisplay)
            Else
                strConStringToPrint = .ConnectionString
            End If

            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                               "Connection string = " & strConStringToPrint, 0, 0, False)
                End If
            End If

            'Connect to db
            Call mobjDBConnection.Open(.ConnectionString)

            If mobjDBConnection.State = ADODB.ObjectStateEnum.adStateOpen Then
                ' The database name is wrapped in square brackets, so "Sales Data" is sent as
                ' "[Sales Data]" and a name with spaces is taken as one identifier.
                mobjDBConnection.DefaultDatabase = "[" & mstrDatabase & "]"
            Else
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        Call mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                               "Connection Failed to Open!", 0, 0, True)
                    End If
                End If
                GoTo Cleanup
            End If
        End With

        blnSuccess = True

Cleanup:
        On Error Resume Next

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        Return blnSuccess

ErrHnd:

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                                                        0)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Function

    ''' <summary>
    ''' Closes and drops any existing MySQL connection and creates a new, unopened one, but only
    ''' when MySQL is ready; otherwise the previous object is left as it was. ConnectToServer calls
    ''' this before ConnectToServer_MySql, which sets the string and opens the new object.
    ''' </summary>
    Private Sub CreateMySqlConnection()
        '*****************************************************
        'Desc: Create a new MySQL connection
        '*****************************************************

        Dim lngErrNum As Integer
        Dim strErrDesc As String

        On Error GoTo ErrHnd

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        If mobjDLLChecker.MySQLReady Then
            If mobjMySqlConnection IsNot Nothing Then
                If CType(mobjMySqlConnection, MySqlConnection).State <> ConnectionState.Closed Then
                    CType(mobjMySqlConnection, MySqlConnection).Close()
                End If
                mobjMySqlConnection = Nothing
            End If

            mobjMySqlConnection = New MySqlConnection
        End If

        On Error Resume Next

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        Exit Sub

ErrHnd:

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                                                        0)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Sub

    ''' <summary>
    ''' Closes any ADO connection that is not already closed and replaces it with a new, unopened
    ''' ADODB.Connection for ConnectToServer_SQL to open. Closing first ends the old session
    ''' explicitly rather than just dropping the reference.
    ''' </summary>
    Private Sub CreateSQLConnection()
        '*****************************************************
        'Desc: Create a new SQL connection
        '*****************************************************

        Dim lngErrNum As Integer
        Dim strErrDesc As String

        On Error GoTo ErrHnd

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        If Not mobjDBConnection Is Nothing Then
            If mobjDBConnection.State <> ADODB.ObjectStateEnum.adStateClosed Then
                mobjDBConnection.Close()
            End If
            mobjDBConnection = Nothing
        End If

        mobjDBConnection = New ADODB.Connection


        On Error Resume Next

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        Exit Sub

ErrHnd:

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                    0)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Sub

    ''' <summary>
    ''' Closes and drops the MySQL connection; Dispose calls this only when ServerType is the MySQL
    ''' value. If Close raises an error, it is logged, and Resume Next still clears the reference on
    ''' the following line.
    ''' </summary>
    Private Sub Dispose_MySql()

        On Error GoTo ErrHnd

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        If mobjMySqlConnection IsNot Nothing Then
            CType(mobjMySqlConnection, MySqlConnection).Close()
            mobjMySqlConnection = Nothing
        End If

        On Error Resume Next

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
            End If
        End If

        Exit Sub

ErrHnd:
        Dim lngErrNum As Integer
        Dim strErrDesc As String

        lngErrNum = Err.Number
        strErrDesc = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc,
                                                        0, genmTraceLineColor.TraceErrSQLErr)
            End If
        End If

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)

        Resume Next

    End Sub

#End Region

End Class
