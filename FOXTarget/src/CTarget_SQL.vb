' Runs two kinds of database actions, an ad hoc SQL statement and a stored procedure, for a
' project action whose settings are read from its extended properties. Each run expands tokens in
' the settings, finds a connection in the project by its letter, connects, and calls either the
' MySQL or the SQL Server form of the call. The result rows land in a lookup list, which can then
' be written to an ACCDB table and opened by the data engine, added to the project as a list, or
' written to a file. The host must assign the collaborators through the properties before calling
' Execute_*: Engine_Tokens, Project, CurrentUser, RunSettings and DataEng. The class creates its
' own SQL connection collection, and the Diag, Project and SessionSettings setters push values
' into that collection. Errors are caught by On Error handlers that log through MyPrintErr and the
' trace, then resume at the next statement.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports FOXDiag
Imports FOXEncrypt
Imports FOXEnum
Imports FOXProject
Imports GalvaTor
Imports LandeZa

''' <summary>
''' Holds references to engine objects supplied by the host. Only the encryption object and the SQL
''' connection collection are created by this class, in New.
''' </summary>
Public Class CTarget_SQL
    Implements IDisposable

    'Private variables-----------------------------------------------------------------
    Private mobjActionDefs As FOXProject.CActionDefs = Nothing
    Private mobjCurrentUser As FOXCore.CUser = Nothing
    ''' <summary>
    ''' WithEvents is declared here, but the class defines handlers only for mobjSQLConnections.
    ''' </summary>
    Private WithEvents mobjDiag As FOXDiag.CDiag = Nothing
    Private mobjEngine_Tokens As FOXTokens.CEngine_Tokens = Nothing
    ''' <summary>
    ''' Because this field is WithEvents, the letter-rename event of whatever collection it holds is
    ''' handled by mobjSQLConnections_UpdateSQLConnectionLetterInAllActionsEvent. Assigning a new
    ''' collection moves that handler to the new object.
    ''' </summary>
    Private WithEvents mobjSQLConnections As LandeZa.CSQLConnections = Nothing
    Private WithEvents mobjSessionSettings As FOXCore.CSessionSettings = Nothing
    Private mobjRunSettings As FOXCore.CRunSettings = Nothing
    Private mobjProject As FOXProject.CProject = Nothing
    Private mobjStack As FOXProject.CStack = Nothing
    Private mobjVariables As FOXCore.CVariables = Nothing
    ''' <summary>
    ''' Created in New and cleared in both Dispose methods.
    ''' </summary>
    Private mobjEncryption As FOXEncrypt.CEncryption = Nothing
    Private mobjGlobals As FOXCore.CGlobals = Nothing
    ''' <summary>
    ''' Read only by the "Data" save paths, which call GetDatabase on the ACCDB table that was just
    ''' written.
    ''' </summary>
    Private WithEvents mobjDataEng As FOXCore.CEngine_Database = Nothing

#Region "Properties----------------------------------------------------------------"
    Public Property ActionDefs As FOXProject.CActionDefs
        Get
            Return mobjActionDefs
        End Get
        Set
            mobjActionDefs = Value
        End Set
    End Property

    Public Property CurrentUser As FOXCore.CUser
        Get
            Return mobjCurrentUser
        End Get
        Set
            mobjCurrentUser = Value
        End Set
    End Property

    Public Property DataEng As FOXCore.CEngine_Database
        Get
            Return mobjDataEng
        End Get
        Set
            mobjDataEng = Value
        End Set
    End Property

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set
            mobjDiag = Value
            ' Passes the same diagnostics object to the owned collection so its trace output goes
            ' to the same place. The null check covers the case where New swallowed an exception
            ' and left the collection as Nothing.
            If mobjSQLConnections IsNot Nothing Then mobjSQLConnections.Diag = Value
        End Set
    End Property

    Public Property Engine_Tokens As FOXTokens.CEngine_Tokens
        Get
            Return mobjEngine_Tokens
        End Get
        Set
            mobjEngine_Tokens = Value
        End Set
    End Property

    Public Property Globals As FOXCore.CGlobals
        Get
            Return mobjGlobals
        End Get
        Set
            mobjGlobals = Value
        End Set
    End Property

    Public Property Project As FOXProject.CProject
        Get
            Return mobjProject
        End Get
        Set
            mobjProject = Value
            ' Whenever a project is assigned, its credentials are copied onto the owned
            ' collection. Assigning Nothing leaves the credentials copied earlier in place.
            If mobjProject IsNot Nothing Then mobjSQLConnections.Credentials = mobjProject.Credentials
            ' The DLL checker is pushed again here. Whichever of Project and SessionSettings is
            ' set first, the collection ends up holding the checker from the session settings.
            If mobjSessionSettings IsNot Nothing Then mobjSQLConnections.DLLChecker = mobjSessionSettings.DLLChecker
        End Set
    End Property

    Public Property RunSettings As FOXCore.CRunSettings
        Get
            Return mobjRunSettings
        End Get
        Set
            mobjRunSettings = Value
        End Set
    End Property

    Public Property SessionSettings As FOXCore.CSessionSettings
        Get
            Return mobjSessionSettings
        End Get
        Set
            mobjSessionSettings = Value
            ' Pushes the checker to the owned collection right away, so the collection has it even
            ' if Project is never reassigned.
            mobjSQLConnections.DLLChecker = Value.DLLChecker
        End Set
    End Property

    Public Property SQLConnections As LandeZa.CSQLConnections
        Get
            Return mobjSQLConnections
        End Get
        Set
            ' Replacing the collection does not carry over the Diag, credentials or checker that
            ' were pushed into the previous one. Set those properties again afterwards if the new
            ' collection needs them.
            mobjSQLConnections = Value
        End Set
    End Property

    Public Property Stack As FOXProject.CStack
        Get
            Return mobjStack
        End Get
        Set
            mobjStack = Value
        End Set
    End Property

    Public Property Variables As FOXCore.CVariables
        Get
            Return mobjVariables
        End Get
        Set
            mobjVariables = Value
        End Set
    End Property

#End Region

#Region "Events--------------------------------------------------------------------"

#End Region

#Region "Methods-------------------------------------------------------------------"

    ''' <summary>
    ''' Any exception here is swallowed. The owned fields can then stay Nothing, and the setters
    ''' that write into mobjSQLConnections without a check would raise on first use.
    ''' </summary>
    Public Sub New()
        Try
            mobjEncryption = New FOXEncrypt.CEncryption
            mobjSQLConnections = New LandeZa.CSQLConnections
        Catch ex As Exception

        End Try

    End Sub

#Region "IDisposable Support-------------------------------------------------------"

    ''' <summary>
    ''' Set at the end of Dispose(Boolean) on every call, so a second call skips the clearing block.
    ''' </summary>
    Private mblnDisposedValue As Boolean    ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(blnDisposing As Boolean)
        ' A failure jumps to L0, which logs it and resumes at the statement after the one that
        ' failed, so the remaining fields are still cleared.
        On Error GoTo L0
        If Not Me.mblnDisposedValue Then
            ' The trace records whether the call was explicit (blnDisposing True) or came from
            ' finalization.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
                    If blnDisposing = True Then
                        mobjDiag.addTraceItem(Reflection.MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
                    Else
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                    End If
                End If
            End If

            ' References are only dropped, not disposed. Most of these objects come from the host
            ' through the properties above.
            mobjActionDefs = Nothing
            mobjCurrentUser = Nothing
            mobjEngine_Tokens = Nothing
            mobjRunSettings = Nothing
            mobjProject = Nothing
            mobjStack = Nothing
            mobjVariables = Nothing
            mobjSQLConnections = Nothing
            mobjDataEng = Nothing
            mobjEncryption = Nothing
            mobjGlobals = Nothing
            mobjSessionSettings = Nothing

            ' Diag is cleared last so that it can still write the exit trace.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
                End If
                mobjDiag = Nothing
            End If

        End If
        ' Reached both on the first call and on later ones, so the flag stays True.
        Me.mblnDisposedValue = True
        ' Turns off the GoTo handler before leaving, so nothing after the normal exit can jump
        ' into L0.
        On Error Resume Next
        Return
L0:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            End If
        End If
        ' MyPrintErr runs whether or not tracing is on, so errors are reported even without a Diag
        ' object.
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Execution continues with the statement after the failing one, and cleanup goes on.
        Resume Next
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        mobjEncryption = Nothing
        ' mobjEncryption is cleared just above this call and outside the disposed check, so it is
        ' dropped on every call. Dispose(True) then marks the trace as an explicit call.
        Dispose(True)
        ' Tells the runtime not to finalize this object, since cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    '************************************************************************************
    '* FUNCTION: Execute_ExecuteSQL
    '*   Executes the specified SQL against the specified SQL Connection.
    '************************************************************************************
    'Make it a  Public Function so it can be referenced
    Public Function Execute_ExecuteSQL(ByRef objAction As FOXProject.CAction) As Boolean
        ' Returns True only when the connection, the execution and the chosen save step all
        ' succeed. objAction is read but never replaced, even though it is passed ByRef.
        Dim strLetter As String = String.Empty
        Dim strErrMsg As String = String.Empty
        Dim objSQLConnection As LandeZa.CSQLConnection = Nothing
        Dim strSave As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strFile As String = String.Empty
        Dim blnOverwrite As Boolean = False
        Dim strName As String = String.Empty
        Dim objList As FOXCore.CLookupList = Nothing
        Dim lngTimeout As Integer = 0
        Dim strTimeout As String = String.Empty
        ' Any runtime error goes to L1, which logs it and resumes at the next statement, so the
        ' method keeps running. For example, a timeout text of "abc" makes CInt fail, lngTimeout
        ' stays 0, and execution continues with 0.
        On Error GoTo L1

        ' When mobjDiag is Nothing, the null-conditional gives Nothing, which If treats as False,
        ' so tracing is skipped without a separate check.
        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
        ' Stays False unless the success path reaches the assignment of True near the end.
        Execute_ExecuteSQL = False
        ' With no action the method goes straight to cleanup and returns False, without recording
        ' an action error.
        If objAction Is Nothing Then GoTo L0
        With objAction.ExtProp
            'Get the passed Letter information
            strLetter = CStr(.Value("SQL_LETTER")).Trim.ToUpper
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "strLetter = '" & strLetter & "'")
            'Get the Execute SQL sttement
            strSQL = CStr(.Value("SQLEXECUTEQUERY"))
            ' The query text goes through token translation before it is run. The save option read
            ' below is not translated, so it must literally be "None", "Data", "List" or "File".
            strSQL = mobjEngine_Tokens.TranslateEntireString(strSQL, False, False)
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "SQL Statement = '" & strSQL & "'")
            'Get the Execute Saved Name
            strName = CStr(.Value("SQLEXECUTENAME"))
            strName = mobjEngine_Tokens.TranslateEntireString(strName, False, False)
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Name = '" & strName & "'")
            'Get the save to option
            strSave = CStr(.Value("SQLEXECUTESAVE"))
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Save To = '" & strSave & "'")
            'Get the Execute File Name
            strFile = CStr(.Value("SQLEXECUTEFILE"))
            strFile = mobjEngine_Tokens.TranslateEntireString(strFile, False, False)
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "File = '" & strFile & "'")
            'Get the Execute Overwrite boolean
            blnOverwrite = CBool(.Value("SQLEXECUTEOVERWRITE"))
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Overwrite = '" & CStr(blnOverwrite) & "'")
            'Get the Timeout
            strTimeout = CStr(.Value("SQLEXECUTETIMEOUT"))
            ' An empty timeout falls back to the current user's preference read through FTOPrefVal
            ' with code 12325. Otherwise the text is token-translated and converted with CInt, so
            ' "30" becomes 30.
            If strTimeout = "" Then
                lngTimeout = CInt(mobjCurrentUser.FTOPrefVal(CType(12325, genmFTO)))
            Else
                strTimeout = mobjEngine_Tokens.TranslateEntireString(strTimeout, False, False)
                lngTimeout = CInt(strTimeout)
            End If
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Timeou = '" & CStr(lngTimeout) & "'")
        End With

        'Try to get the SQLConnection from list of SQL Connections in the botflow
        objSQLConnection = mobjProject.SQLConnections.SQLConnection(strLetter)
        ' A missing letter is only traced. strErrMsg stays empty, so cleanup records no action
        ' error and the method returns False.
        If objSQLConnection Is Nothing Then
            If mobjDiag?.IsTraceOn Then
                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "FAILED to find SQL Connection '" & strLetter & "'.")
            End If
        Else
            If mobjDiag?.IsTraceOn Then
                mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Successfully found SQL Connection '" & strLetter & "'.")
            End If
            'Create Lookup List Object
            objList = New FOXCore.CLookupList
            objList.Diag = mobjDiag
            'Connect to the Server
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .ConnectToServer().")
            ' A connection failure sets strErrMsg. Control then falls through to L0, where the
            ' message is logged as a LogAndContinue action error.
            If objSQLConnection.ConnectToServer = False Then
                strErrMsg = "FAILED to connect to the SQL Server."
                If mobjDiag?.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, strErrMsg)
                End If
            Else
                If mobjDiag?.IsTraceOn Then
                    mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY connected to the SQL Server.")
                End If

                ' The server type decides between the MySQL call and the SQL Server call, which
                ' take the same arguments. On a False result control jumps to L0, where a
                ' non-empty strErrMsg is logged.
                If objSQLConnection.ServerType = genmSQLServerType.MySQL Then 'MySQL Server

                    If mobjDiag?.IsTraceOn Then
                        mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Working with a MySQL Server (not a SQL Server).")
                        mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .ExecuteMySqlQuery().")
                    End If

                    If objSQLConnection.ExecuteMySqlQuery(strSQL, objList, strName, strErrMsg, lngTimeout) = False Then
                        If mobjDiag?.IsTraceOn Then
                            mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "FAILED to executed the SQL statement.")
                            mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, strErrMsg, , , True)
                        End If
                        GoTo L0
                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY executed the SQL statement.")
                    End If

                Else 'Sql Server

                    If mobjDiag?.IsTraceOn Then
                        mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Working with a SQL Server (not a MySQL Server).")
                        mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .ExecuteQuery().")
                    End If

                    If objSQLConnection.ExecuteQuery(strSQL, objList, strName, strErrMsg, lngTimeout) = False Then
                        If mobjDiag?.IsTraceOn Then
                            mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "FAILED to executed the SQL statement.")
                            mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, strErrMsg, , , True)
                        End If
                        GoTo L0
                    Else
                        If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY executed the SQL statement.")
                    End If

                End If 'Server Type

                ' Saving is skipped for "None" and for an empty result. With zero rows nothing is
                ' written, yet the method still returns True.
                If strSave <> "None" Then
                    If objList.RowCount > 0 Then
                        Select Case strSave
                            ' "Data" writes the rows to an ACCDB file as table strName. The data
                            ' engine then opens "file!table"; for example, strFile "out.accdb" and
                            ' strName "Orders" give "out.accdb!Orders".
                            Case "Data"
                                If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .WriteListToFile() -> (strFile=""" & strFile & """)")
                                If objList.WriteListToFile(genmListWriteType.ACCDB, strFile, blnOverwrite, , , strName) = False Then
                                    If mobjDiag?.IsTraceOn Then
                                        mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "FAILED to create the ACCDB file!")
                                    End If
                                    GoTo L0
                                Else
                                    If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY to create the ACCDB file.")
                                End If
                                If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .GetDatabase().")
                                ' Called only after the file write succeeds, so the engine opens
                                ' the table that was just created.
                                mobjDataEng.GetDatabase(strFile & "!" & strName, genmDataSourceType.ACCDB, True)
                                If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "AFTER calling .GetDatabase().")
                            Case "List"
                                With mobjProject.LookupLists
                                    ' A list with the same name is deleted, including its file on
                                    ' disk. Its GUID is copied to the new list so that the
                                    ' replacement keeps the old identity.
                                    If .LookupListExists(objList.Name) Then
                                        If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "The target List already exists -> """ & objList.Name & """")
                                        'We need to delete it, but keep its GUID
                                        Dim strGUID As String = .LookupList(objList.Name).GUID
                                        .DeleteLookupList(objList.Name, True) 'Including from disk
                                        objList.GUID = strGUID
                                    End If
                                    If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .AddLookupListByObject().")
                                    ' A False result goes to cleanup and returns False. strErrMsg
                                    ' is unchanged, so no action error is added here.
                                    If .AddLookupListByObject(objList, True) = False Then
                                        If mobjDiag?.IsTraceOn Then
                                            mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "FAILED to add the List to the project!")
                                        End If
                                        GoTo L0
                                    Else
                                        If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY added the List to the project.")
                                    End If
                                End With
                            Case "File"
                                Dim venmListWriteType As genmListWriteType

                                ' The write type comes from the file extension, compared after
                                ' lower-casing: ".accdb", ".csv", ".xls" or ".xlsx". Any other
                                ' extension leaves venmListWriteType at the enum's zero value.
                                If strFile.ToLower.EndsWith(".accdb") = True Then
                                    venmListWriteType = genmListWriteType.ACCDB
                                ElseIf strFile.ToLower.EndsWith(".csv") = True Then
                                    venmListWriteType = genmListWriteType.CSV
                                ElseIf strFile.ToLower.EndsWith(".xls") = True OrElse strFile.ToLower.EndsWith(".xlsx") = True Then
                                    venmListWriteType = genmListWriteType.EXCEL
                                End If

                                If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "List Write Type -> (venmListWriteType=" & venmListWriteType.ToString & ")")
                                If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .WriteListToFile() -> (strFile=""" & strFile & """)(blnOverwrite=" & blnOverwrite.ToString & ")")
                                ' strName is passed as the table or sheet name, as in the "Data"
                                ' case. Execute_StoredProcedure passes the file's base name
                                ' instead.
                                If objList.WriteListToFile(venmListWriteType, strFile, blnOverwrite, , , strName) = False Then
                                    If mobjDiag?.IsTraceOn Then
                                        mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "FAILED to write to the file!")
                                    End If
                                    GoTo L0
                                Else
                                    If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY wrote the file.")
                                End If
                        End Select
                    End If
                End If
                ' Set only after the connection, the execution and any save all succeeded.
                Execute_ExecuteSQL = True
            End If
        End If

' Every path ends here, including paths resumed after an error. On Error Resume Next stops a
' cleanup failure from re-entering L1.
L0:
        On Error Resume Next
        objSQLConnection = Nothing
        objList = Nothing
        ' A non-empty message is logged as a LogAndContinue error and forces the result to False,
        ' even if True was set above.
        If strErrMsg <> String.Empty Then
            If mobjDiag?.IsTraceOn Then
                mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "strErrMsg=""" & strErrMsg & """")
            End If
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.LogAndContinue, Reflection.MethodBase.GetCurrentMethod, strErrMsg, False)
            Execute_ExecuteSQL = False
        End If
        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
        ' Leaves before the handler label so the handler code never runs on a normal exit.
        Exit Function

        'Error handler
L1:
        ' Err is read first so that the values logged are those of the failing statement.
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Continues at the statement after the failure, so the method still reaches L0 and its
        ' cleanup.
        Resume Next
    End Function

    ''' <summary>
    ''' Follows the same flow as Execute_ExecuteSQL, but runs a stored procedure with positional
    ''' parameters. No entry or exit trace is written, and a missing connection letter is reported
    ''' through SetError with LogAndStop.
    ''' </summary>
    Public Function Execute_StoredProcedure(ByRef objAction As FOXProject.CAction) As Boolean
        Dim strLetter As String = String.Empty
        Dim strErrMsg As String = String.Empty
        Dim objSQLConnection As LandeZa.CSQLConnection = Nothing
        Dim strSave As String = String.Empty
        Dim strProcedure As String = String.Empty
        Dim strFile As String = String.Empty
        Dim blnOverwrite As Boolean = False
        Dim strName As String = String.Empty
        Dim lngNumParam As Integer = 0
        Dim lstParam As List(Of String) = Nothing
        Dim strParam As String = String.Empty
        Dim objList As FOXCore.CLookupList = Nothing
        Dim lngTimeout As Integer = 0
        Dim strTimeout As String = String.Empty
        Dim strSheetName As String = String.Empty
        Dim venmListWriteType As genmListWriteType
        ' Errors go to L1, which logs them and resumes at the next statement, as in
        ' Execute_ExecuteSQL.
        On Error GoTo L1

        ' Stays False unless the method reaches the assignment of True after the save step.
        Execute_StoredProcedure = False
        If objAction Is Nothing Then GoTo L0
        With objAction.ExtProp
            'Get the passed Letter information
            strLetter = CStr(.Value("SQL_LETTER")).Trim.ToUpper
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "strLetter = '" & strLetter & "'")
            'Get the Stored Procedure
            strProcedure = CStr(.Value("STOREDPROCEDUREPROC"))
            strProcedure = mobjEngine_Tokens.TranslateEntireString(strProcedure, False, False)
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Procedure = '" & strProcedure & "'")
            'Get the Save Parameters
            lngNumParam = CInt(.Value("STOREDPROCEDURENUMPARAM"))
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "NumParameters = '" & lngNumParam.ToString & "'")
            ' With a count of zero or less, lstParam stays Nothing, and Nothing is what the
            ' procedure call receives.
            If lngNumParam > 0 Then
                lstParam = New List(Of String)
                For i As Integer = 1 To lngNumParam
                    If .PropertyExists("STOREDPROCEDUREPARAM" & i.ToString) = True Then
                        strParam = CStr(.Value("STOREDPROCEDUREPARAM" & i.ToString))
                        strParam = mobjEngine_Tokens.TranslateEntireString(strParam, False, False)
                        lstParam.Add(strParam)
                    End If
                Next
            End If
            'Get the save to option 
            strSave = CStr(.Value("STOREDPROCEDURESAVE"))
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Save To = '" & strSave & "'")
            'Get the Execute File Name
            strFile = CStr(.Value("STOREDPROCEDUREFILE"))
            strFile = mobjEngine_Tokens.TranslateEntireString(strFile, False, False)
            ' The sheet name is the file name without folder or extension; for example,
            ' "Reports\Sales.xlsx" gives "Sales". Only the "File" case uses it.
            strSheetName = Path.GetFileNameWithoutExtension(strFile)
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "File Path = '" & strFile & "'")
            'Get the Execute Saved Name
            strName = CStr(.Value("STOREDPROCEDURENAME"))
            strName = mobjEngine_Tokens.TranslateEntireString(strName, False, False)
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Name = '" & strName & "'")
            'Get the Execute Overwrite boolean
            blnOverwrite = CBool(.Value("STOREDPROCEDUREOVERWRITE"))
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Overwrite = '" & CStr(blnOverwrite) & "'")
            'Get the Timeout
            strTimeout = CStr(.Value("STOREDPROCEDURETIMEOUT"))
            If strTimeout = "" Then
                ' An empty timeout falls back to the user preference with code 12304, otherwise
                ' the translated text goes through CInt. A non-numeric value fails, and the
                ' handler leaves the timeout at 0.
                lngTimeout = CInt(mobjCurrentUser.FTOPrefVal(CType(12304, genmFTO)))
            Else
                strTimeout = mobjEngine_Tokens.TranslateEntireString(strTimeout, False, False)
                lngTimeout = CInt(strTimeout)
            End If
            If mobjDiag?.IsTraceOn Then mobjDiag.addTraceitem(Reflection.MethodBase.GetCurrentMethod, "Timeout = '" & CStr(lngTimeout) & "'")
        End With

        'Try to get the SQLConnection from list of SQL Connections in the botflow
        objSQLConnection = mobjProject.SQLConnections.SQLConnection(strLetter)
        If objSQLConnection Is Nothing Then
            ' The message shows the raw SQL_LETTER value, not the trimmed, upper-cased letter used
            ' for the lookup. strErrMsg is also non-empty at cleanup, so SetError is called again
            ' there with LogAndContinue.
            strErrMsg = "SQL " & CStr(objAction.ExtProp.Value("SQL_LETTER")) & " does not exist in the botflow."
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.LogAndStop, Reflection.MethodBase.GetCurrentMethod, strErrMsg, True)
        Else
            ' This list is not given the Diag object, unlike the list in Execute_ExecuteSQL.
            objList = New FOXCore.CLookupList
            ' A failed connection jumps to cleanup with strErrMsg still empty, so the method
            ' returns False and records no action error.
            If objSQLConnection.ConnectToServer() = False Then GoTo L0
            If objSQLConnection.ServerType = genmSQLServerType.MySQL Then ' MySQL Server
                ' The save option and name go into the procedure call as well as driving the save
                ' step below. lstParam may be Nothing here.
                If objSQLConnection.ExecuteMySqlStoredProcedure(strProcedure, objList, lstParam, strErrMsg, lngTimeout, strSave, strName) = False Then
                    If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, strErrMsg, , , True)
                    GoTo L0
                End If
            Else ' Sql Server
                If objSQLConnection.ExecuteStoredProcedure(strProcedure, objList, lstParam, strErrMsg, lngTimeout, strSave, strName) = False Then
                    If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, strErrMsg, , , True)
                    GoTo L0
                End If
            End If

            ' Zero rows or "None" skip saving, and the method still returns True.
            If strSave <> "None" Then
                If objList.RowCount > 0 Then
                    Select Case strSave
                        Case "Data"
                            ' The rows are written as table strName, and that table is opened
                            ' through the data engine.
                            If objList.WriteListToFile(genmListWriteType.ACCDB, strFile, blnOverwrite, , , strName) = False Then
                                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Failed Create ACCDB for Data Import", , , True)
                                GoTo L0
                            End If
                            ' The table is written and opened under the saved name, as in Execute_ExecuteSQL.
                            mobjDataEng.GetDatabase(strFile & "!" & strName, genmDataSourceType.ACCDB, True)
                        Case "List"
                            With mobjProject.LookupLists
                                ' An existing list of the same name is deleted from disk, and its
                                ' GUID is copied to the new list so the project keeps the same
                                ' identity for it.
                                If .LookupListExists(objList.Name) = True Then
                                    Dim strGUID As String = .LookupList(objList.Name).GUID
                                    .DeleteLookupList(objList.Name, True) 'Including from disk
                                    objList.GUID = strGUID
                                End If
                                If .AddLookupListByObject(objList, True) = False Then
                                    If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Failed to add List to Project", , , True)
                                    GoTo L0
                                End If
                            End With

                        Case "File"
                            ' The extension is tested upper-cased here, so this gives the same
                            ' choices as the lower-cased test in Execute_ExecuteSQL. An unmatched
                            ' extension leaves the enum's zero value.
                            If strFile.ToUpper.EndsWith(".ACCDB") = True Then
                                venmListWriteType = genmListWriteType.ACCDB
                            ElseIf strFile.ToUpper.EndsWith(".CSV") = True Then
                                venmListWriteType = genmListWriteType.CSV
                            ElseIf strFile.ToUpper.EndsWith(".XLS") = True OrElse strFile.ToUpper.EndsWith(".XLSX") = True Then
                                venmListWriteType = genmListWriteType.EXCEL
                            End If
                            ' strSheetName, the file's base name, is passed where
                            ' Execute_ExecuteSQL passes strName.
                            If objList.WriteListToFile(venmListWriteType, strFile, blnOverwrite,,, strSheetName) = False Then
                                If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Failed to write results of " & strProcedure & " to " & strFile, , , True)
                                GoTo L0
                            End If
                    End Select
                End If
            End If
            'TRUE = Stored Procedure was successfuly executed.
            Execute_StoredProcedure = True

        End If
' Every path ends here. The result is left unchanged, even if a message is logged below.
L0:
        On Error Resume Next
        objSQLConnection = Nothing
        objList = Nothing
        lstParam = Nothing
        ' Unlike Execute_ExecuteSQL, a non-empty message is logged without resetting the result. A
        ' procedure call that returns True but fills strErrMsg still yields True.
        If strErrMsg <> String.Empty Then mobjRunSettings.Error_Action.SetError(genmActionErrorType.LogAndContinue, Reflection.MethodBase.GetCurrentMethod, strErrMsg, False)
        Exit Function

        'Error handler
L1:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' AddTraceErr is called whenever Diag exists, even with tracing off.
        If mobjDiag IsNot Nothing Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Each Case jumps to L0 with False on a mismatch. Otherwise control falls out of the Select
    ''' and sets True. All tests are case-sensitive, so "Invoice 12" IsLike "invoice" is False. An
    ''' operator not listed returns False.
    ''' </summary>
    Private Function IsMatch(strValueToInspect As String, _
                             venmFilterOperator As genmGetEmail_FilterOperator, _
                             strFilterValue As String) As Boolean
        Dim blnIsMatch As Boolean = False
        On Error GoTo L1

        Select Case venmFilterOperator
            Case genmGetEmail_FilterOperator.IsEqual
                If strValueToInspect.Equals(strFilterValue) = False Then GoTo L0
            Case genmGetEmail_FilterOperator.IsNotEqual
                If strValueToInspect.Equals(strFilterValue) = True Then GoTo L0
            Case genmGetEmail_FilterOperator.IsLike
                If strValueToInspect.Contains(strFilterValue) = False Then GoTo L0
            Case genmGetEmail_FilterOperator.IsNotLike
                If strValueToInspect.Contains(strFilterValue) = True Then GoTo L0
            Case genmGetEmail_FilterOperator.StartsWith
                If strValueToInspect.StartsWith(strFilterValue) = False Then GoTo L0
            Case genmGetEmail_FilterOperator.DoesNotStartWith
                If strValueToInspect.StartsWith(strFilterValue) = True Then GoTo L0
            Case genmGetEmail_FilterOperator.EndsWith
                If strValueToInspect.EndsWith(strFilterValue) = False Then GoTo L0
            Case genmGetEmail_FilterOperator.DoesNotEndWith
                If strValueToInspect.EndsWith(strFilterValue) = True Then GoTo L0
            Case Else
                GoTo L0
        End Select

        blnIsMatch = True

L0:
        On Error Resume Next
        ' The only return point for both the match and mismatch paths. It is also reached after
        ' the handler resumes.
        Return blnIsMatch

L1:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' The comparisons use Date.Equals and the sign of CompareTo, both based on ticks, so time of
    ''' day counts. For equal values CompareTo gives 0: GREATER_THAN jumps to L0 and returns False,
    ''' while GREATER_THAN_OR_EQUAL_TO passes.
    ''' </summary>
    Private Function IsMatch(objValueToInspect As Date, _
                             venmDateOperator As genmDateOperator, _
                             objFilterValue As Date) As Boolean
        Dim blnIsMatch As Boolean = False
        On Error GoTo L1

        Select Case venmDateOperator
            Case genmDateOperator.EQUAL_TO
                If objValueToInspect.Equals(objFilterValue) = False Then GoTo L0
            Case genmDateOperator.GREATER_THAN
                If objValueToInspect.CompareTo(objFilterValue) <= 0 Then GoTo L0
            Case genmDateOperator.GREATER_THAN_OR_EQUAL_TO
                If objValueToInspect.CompareTo(objFilterValue) < 0 Then GoTo L0
            Case genmDateOperator.LESS_THAN
                If objValueToInspect.CompareTo(objFilterValue) >= 0 Then GoTo L0
            Case genmDateOperator.LESS_THAN_OR_EQUAL_TO
                If objValueToInspect.CompareTo(objFilterValue) > 0 Then GoTo L0
            Case Else
                GoTo L0
        End Select

        blnIsMatch = True

L0:
        On Error Resume Next
        Return blnIsMatch

L1:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Each name operator scans the attachments in order and stops at the first that satisfies it.
    ''' A negative operator therefore means "at least one attachment does not", not "none does".
    ''' Only NoAttachments and IsAnyAttachment can return True for a message with no attachments.
    ''' </summary>
    Private Function IsMatch(ByRef objEmailMessage As CEmailMessage, _
                             venmAttachmentOperator As genmGetEmail_AttachmentFilterOperator, _
                             strFilterAttachmentValue As String) As Boolean

        Dim blnIsMatch As Boolean = False
        Dim strAttachmentRoot As String = String.Empty
        Dim strExt As String = String.Empty
        On Error GoTo L1

        Select Case venmAttachmentOperator
            Case genmGetEmail_AttachmentFilterOperator.NoAttachments
                ' True only when the count is exactly zero.
                If objEmailMessage.AttachmentCount <> 0 Then GoTo L0
                blnIsMatch = True

            Case genmGetEmail_AttachmentFilterOperator.HavingAttachments
                If objEmailMessage.AttachmentCount <= 0 Then GoTo L0
                blnIsMatch = True

            Case genmGetEmail_AttachmentFilterOperator.AttachmentRootNameEquals
                If objEmailMessage.AttachmentCount = 0 Then GoTo L0
                For i As Integer = 0 To objEmailMessage.AttachmentCount - 1
                    With objEmailMessage.RealEmailMessage.Attachments(i)
                        strAttachmentRoot = .Name
                        ' FileInfo.Extension is the text from the last period onward, so
                        ' "report.final.pdf" gives ".pdf" and the root compared is "report.final".
                        ' A name with no period is compared in full.
                        strExt = FileIO.FileSystem.GetFileInfo(strAttachmentRoot).Extension 'Will return the last period and the stuff after it.
                        If strExt.Length > 0 Then strAttachmentRoot = strAttachmentRoot.Remove(.Name.Length - strExt.Length)
                        If strAttachmentRoot.Equals(strFilterAttachmentValue) = True Then
                            blnIsMatch = True
                            Exit For
                        End If
                    End With
                Next
                If blnIsMatch = False Then GoTo L0

            Case genmGetEmail_AttachmentFilterOperator.AttachmentNameDoesNotEqual
                If objEmailMessage.AttachmentCount = 0 Then GoTo L0
                For i As Integer = 0 To objEmailMessage.AttachmentCount - 1
                    With objEmailMessage.RealEmailMessage.Attachments(i)
                        ' With attachments "a.pdf" and "b.pdf" and the filter "a.pdf", the second
                        ' name differs, so the result is True.
                        If .Name.Equals(strFilterAttachmentValue) = False Then
                            blnIsMatch = True
                            Exit For
                        End If
                    End With
                Next
                If blnIsMatch = False Then GoTo L0

            Case genmGetEmail_AttachmentFilterOperator.AttachmentNameContains
                If objEmailMessage.AttachmentCount = 0 Then GoTo L0
                For i As Integer = 0 To objEmailMessage.AttachmentCount - 1
                    With objEmailMessage.RealEmailMessage.Attachments(i)
                        ' Case-sensitive substring test. The first attachment whose name contains
                        ' the filter ends the scan with True.
                        If .Name.Contains(strFilterAttachmentValue) = True Then
                            blnIsMatch = True
                            Exit For
                        End If
                    End With
                Next
                If blnIsMatch = False Then GoTo L0

            Case genmGetEmail_AttachmentFilterOperator.AttachmentNameDoesNotContain
                If objEmailMessage.AttachmentCount = 0 Then GoTo L0
                For i As Integer = 0 To objEmailMessage.AttachmentCount - 1
                    With objEmailMessage.RealEmailMessage.Attachments(i)
                        ' True as soon as one attachment name lacks the filter text, even if
                        ' others contain it.
                        If .Name.Contains(strFilterAttachmentValue) = False Then
                            blnIsMatch = True
                            Exit For
                        End If
                    End With
                Next
                If blnIsMatch = False Then GoTo L0

            Case genmGetEmail_AttachmentFilterOperator.AttachmentNameStartsWith
                If objEmailMessage.AttachmentCount = 0 Then GoTo L0
                For i As Integer = 0 To objEmailMessage.AttachmentCount - 1
                    With objEmailMessage.RealEmailMessage.Attachments(i)
                        If .Name.StartsWith(strFilterAttachmentValue) = True Then
                            blnIsMatch = True
                            Exit For
                        End If
                    End With
                Next
                If blnIsMatch = False Then GoTo L0

            Case genmGetEmail_AttachmentFilterOperator.AttachmentNameDoesNotStartWith
                If objEmailMessage.AttachmentCount = 0 Then GoTo L0
                For i As Integer = 0 To objEmailMessage.AttachmentCount - 1
                    With objEmailMessage.RealEmailMessage.Attachments(i)
                        If .Name.StartsWith(strFilterAttachmentValue) = False Then
                            blnIsMatch = True
                            Exit For
                        End If
                    End With
                Next
                If blnIsMatch = False Then GoTo L0

            Case genmGetEmail_AttachmentFilterOperator.AttachmentNameEndsWith
                If objEmailMessage.AttachmentCount = 0 Then GoTo L0
                For i As Integer = 0 To objEmailMessage.AttachmentCount - 1
                    With objEmailMessage.RealEmailMessage.Attachments(i)
                        If .Name.EndsWith(strFilterAttachmentValue) = True Then
                            blnIsMatch = True
                            Exit For
                        End If
                    End With
                Next
                If blnIsMatch = False Then GoTo L0

            Case genmGetEmail_AttachmentFilterOperator.AttachmentNameDoesNotEndWith
                If objEmailMessage.AttachmentCount = 0 Then GoTo L0
                For i As Integer = 0 To objEmailMessage.AttachmentCount - 1
                    With objEmailMessage.RealEmailMessage.Attachments(i)
                        If .Name.EndsWith(strFilterAttachmentValue) = False Then
                            blnIsMatch = True
                            Exit For
                        End If
                    End With
                Next
                If blnIsMatch = False Then GoTo L0

            ' Uses the same suffix test as AttachmentNameDoesNotEndWith. With the filter "pdf" and
            ' attachments "x.pdf" and "y.txt", the match comes from "y.txt".
            Case genmGetEmail_AttachmentFilterOperator.AttachmentExtensionDoesNotEqual
                If objEmailMessage.AttachmentCount = 0 Then GoTo L0
                For i As Integer = 0 To objEmailMessage.AttachmentCount - 1
                    With objEmailMessage.RealEmailMessage.Attachments(i)
                        If .Name.EndsWith(strFilterAttachmentValue) = False Then
                            blnIsMatch = True
                            Exit For
                        End If
                    End With
                Next
                If blnIsMatch = False Then GoTo L0

            Case genmGetEmail_AttachmentFilterOperator.IsAnyAttachment
                ' True without looking at the attachment count.
                blnIsMatch = True

        End Select

L0:
        On Error Resume Next
        Return blnIsMatch

L1:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Maps each filter value to the MailPriority member of the same name. Any other filter value
    ''' returns False. The ByRef parameter is only read.
    ''' </summary>
    Private Function IsMatch(ByRef venmPriorityToInspect As System.Net.Mail.MailPriority, _
                             venmPriorityValue As genmGetEmail_PriorityType) As Boolean
        Dim blnIsMatch As Boolean = False
        On Error GoTo L1

        Select Case venmPriorityValue
            Case genmGetEmail_PriorityType.High
                If venmPriorityToInspect <> Net.Mail.MailPriority.High Then GoTo L0
            Case genmGetEmail_PriorityType.Normal
                If venmPriorityToInspect <> Net.Mail.MailPriority.Normal Then GoTo L0
            Case genmGetEmail_PriorityType.Low
                If venmPriorityToInspect <> Net.Mail.MailPriority.Low Then GoTo L0
            Case Else
                GoTo L0
        End Select
        blnIsMatch = True

L0:
        On Error Resume Next
        Return blnIsMatch

L1:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Raised by the owned collection when a connection letter changes, and passes the old and new
    ''' letters to the project. If Project is not set, the call raises, the error is logged at L0,
    ''' and the handler resumes and exits.
    ''' </summary>
    Private Sub mobjSQLConnections_UpdateSQLConnectionLetterInAllActionsEvent(ByVal strOldLetter As String, ByVal strNewLetter As String) Handles mobjSQLConnections.UpdateSQLConnectionLetterInAllActionsEvent
        On Error GoTo L0
        Call mobjProject.UpdateSQLLetterInAllActions(strOldLetter, strNewLetter)
        On Error Resume Next
        Exit Sub
L0:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag?.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

End Class
