' Exposes the state of a DAO-backed database engine (open recordset, names, paths, filter, record
' counts, run flags) and provides routines that reset fields across records and close the
' database. Most read-only getters check whether a recordset exists and the open flag is set. If
' not, they blank or force their backing field before returning it, so reading a property can
' change stored state. Setting Filter reopens the recordset through the DAO database object and
' recomputes the filtered count, bracketed by open events. ClearRPA_Result and ClearField choose a
' type-appropriate reset value and pass it to the shared field-setting routines. CloseDatabase
' raises close events, shuts the recordset, database and workspace in that order, clears cached
' state and drops Ready.
Imports DAO = Microsoft.Office.Interop.Access.Dao
Imports FOXCollection
Imports FOXConstants
Imports FOXConstants.CEnums
Imports FOXDataMgr.CDataMgr
Imports FOXDiag
Imports FOXDiag.CDiag
Imports FOXEnum
Imports FOXEnum.CEnums
Imports FOXIO.CIO
Imports FOXIO.modFileIO
Imports FOXSession.CSession
Imports FOXWin32
Imports FOXWin32.CWin32Helper
Imports System.ComponentModel

Partial Public Class CEngine_Database

  Private mblnMgrDatabase As Boolean = False
  Private mblnRPABotMode As Boolean = False

  ''' <summary>
  ''' Of these events, BeforeCloseDatabase and AfterCloseDatabase are raised by CloseDatabase,
  ''' ReadyChange by the Ready setter and UpdateFields by ClearField.
  ''' </summary>
  Public Event BeforeCloseDatabase As BeforeCloseDatabaseEventHandler
  Public Event AfterCloseDatabase As AfterCloseDatabaseEventHandler
  Public Event BeforeUnmarkingRecords As BeforeUnmarkingRecordsEventHandler
  Public Event AfterUnmarkingRecords As AfterUnmarkingRecordsEventHandler
  Public Event BeforeMarkingRecords As BeforeMarkingRecordsEventHandler
  Public Event AfterMarkingRecords As AfterMarkingRecordsEventHandler
  Public Event ReadyChange As ReadyChangeEventHandler
  Public Event UpdateFields As UpdateFieldsEventHandler
  Public Event RPABotRecordUpdated As RPABotRecordUpdatedEventHandler

  #Region " Properties:"
  Public Property ABORT() As Boolean
    Get
      Return mblnAbort
    End Get
    Set(ByVal value As Boolean)
      mblnAbort = value
    End Set
  End Property

  Public Property AccessDSN() As String
    Get
      Return mstrAccessDSN
    End Get
    Set(ByVal value As String)
      mstrAccessDSN = value
    End Set
  End Property

  ''' <summary>
  ''' Starts True in the constructor; CloseDatabase sets it to its argument only for the Ready =
  ''' False step and then back to True, so a ReadyChange handler raised there reads the caller's
  ''' choice.
  ''' </summary>
  Public ReadOnly Property AdjustRunMode() As Boolean
    Get
      Return mblnAdjustRunMode
    End Get
  End Property

  ''' <summary>
  ''' A missing recordset or a cleared open flag forces the stored BOF to True, and it stays True
  ''' until other code updates the field; EOF behaves the same way.
  ''' </summary>
  Public ReadOnly Property BOF() As Boolean
    Get
      If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
        mblnBOF = True
      End If
      Return mblnBOF
    End Get
  End Property

  ''' <summary>
  ''' Like the other guarded getters, a closed state blanks the cached connect string itself rather
  ''' than only returning an empty value, so it stays empty until an open sets it again.
  ''' </summary>
  Public ReadOnly Property ConnectStr() As String
    Get
      If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
        mstrConnect = ""
      End If
      Return mstrConnect
    End Get
  End Property

  ''' <summary>
  ''' Reads the current row's RECORDNMBR field, so the recordset must contain a field with that
  ''' name; a closed database, a missing field, a null value or a failed conversion all yield 0,
  ''' which cannot be told apart from a stored record number of 0.
  ''' </summary>
  Public ReadOnly Property CurRecPtr() As Integer
    Get
      Try
        If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
          Return 0
        End If
        Return CInt(mobjRecordset.Fields("RECORDNMBR").Value)
      Catch oErr As Exception
        Return 0
      End Try
    End Get
  End Property

  Public ReadOnly Property Database() As DAO.Database
    Get
      Return mobjDatabase
    End Get
  End Property

  ''' <summary>
  ''' CloseDatabase relies on this getter returning "" when nothing is open to decide whether to log
  ''' history and raise AfterCloseDatabase.
  ''' </summary>
  Public ReadOnly Property DatabaseName() As String
    Get
      If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
        mstrDbaseName = ""
      End If
      Return mstrDbaseName
    End Get
  End Property

  Public ReadOnly Property DatabasePath() As String
    Get
      If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
        mstrDBFullPath = ""
      End If
      Return mstrDBFullPath
    End Get
  End Property

  Public Property DDE() As Boolean
    Get
      Return mblnDDE
    End Get
    Set(ByVal value As Boolean)
      mblnDDE = value
    End Set
  End Property

  Public Property DefaultConType() As genmDataSourceType
    Get
      Return mvenmDefaultConnectionType
    End Get
    Set(ByVal value As genmDataSourceType)
      mvenmDefaultConnectionType = value
    End Set
  End Property

  ''' <summary>
  ''' Pushes the same diagnostics object into the Win32 helper so both trace to one place; the
  ''' helper is created in the constructor, so it is missing only if construction failed before that
  ''' step.
  ''' </summary>
  Public Property Diag() As CDiag
    Get
      Return mobjDiag
    End Get
    Set(ByVal value As CDiag)
      mobjDiag = value
      If Not mobjFTWin32 Is Nothing Then
        mobjFTWin32.Diag = value
      End If
    End Set
  End Property

  Public Property EmailNotify() As Boolean
    Get
      Return mblnEmailNotify
    End Get
    Set(ByVal value As Boolean)
      mblnEmailNotify = value
    End Set
  End Property

  Public ReadOnly Property EOF() As Boolean
    Get
      If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
        mblnEOF = True
      End If
      Return mblnEOF
    End Get
  End Property

  ''' <summary>
  ''' Reading the filter while closed wipes the stored text to "", so setting the same text
  ''' afterwards is treated as a change and reopens the recordset.
  ''' </summary>
  Public Property Filter() As String
    Get
      If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
        mstrFilter = ""
      End If
      Return mstrFilter
    End Get
    Set(ByVal value As String)
      ' Holds the previous filter so the catch block can restore it if reopening throws.
      Dim strOldFilter As String = String.Empty
      Try
        ' Setting the same text again does nothing: no events, no reopen, no recount.
        If mstrFilter <> value Then
          strOldFilter = mstrFilter
          ' Stored before reopening because the non-empty branches read mstrFilter as the
          ' recordset source.
          mstrFilter = value
          RaiseEvent BeforeOpenDatabase(mstrTableName)
          ' On ODBC the whole table is opened with a bracketed SELECT, or the filter text itself
          ' is run, as a dynaset with pessimistic locking; for example, filter "" on table Orders
          ' opens "SELECT * FROM [Orders]".
          If UsingODBC() Then
            If value = "" Then
              mobjRecordset = mobjDatabase.OpenRecordset("SELECT * FROM [" & mstrTableName & "]", DAO.RecordsetTypeEnum.dbOpenDynaset, 0, DAO.LockTypeEnum.dbPessimistic)
            Else
              mobjRecordset = mobjDatabase.OpenRecordset(mstrFilter, DAO.RecordsetTypeEnum.dbOpenDynaset, 0, DAO.LockTypeEnum.dbPessimistic)
            End If
          ElseIf value = "" Then
            mobjRecordset = mobjDatabase.OpenRecordset(mstrTableName, mobjRecordset.Type)
          Else
            mobjRecordset = mobjDatabase.OpenRecordset(mstrFilter, mobjRecordset.Type)
          End If
          ' A non-empty filter recounts through GetRecordCount(True); clearing the filter copies
          ' the full count into the filtered count, so 250 rows in the table gives
          ' FilteredRecordCount 250 without running a query.
          If value <> "" Then
            GetRecordCount(True)
          Else
            mintFilteredRecCount = mintRecCount
          End If
          RaiseEvent AfterOpenDatabase(mstrTableName)
          mstrFilter = value
        End If
      Catch oErr As Exception
        ' Only the stored text is reverted; AfterOpenDatabase is not raised for the failed attempt
        ' and the exception is not passed on to the caller.
        mstrFilter = strOldFilter
      End Try
    End Set
  End Property

  Public ReadOnly Property FilteredRecordCount() As Integer
    Get
      Return mintFilteredRecCount
    End Get
  End Property

  Public ReadOnly Property InputFilePath() As String
    Get
      If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
        mstrInputFilePath = ""
      End If
      Return mstrInputFilePath
    End Get
  End Property

  ''' <summary>
  ''' Clears the open flag whenever no recordset exists, so a database whose recordset was released
  ''' reports False.
  ''' </summary>
  Public ReadOnly Property IsOpen() As Boolean
    Get
      If mobjRecordset Is Nothing Then
        mblnIsDatabaseOpen = False
      End If
      Return mblnIsDatabaseOpen
    End Get
  End Property

  Public Property MgrDatabase() As Boolean
    Get
      Return mblnMgrDatabase
    End Get
    Set(ByVal value As Boolean)
      mblnMgrDatabase = value
    End Set
  End Property

  Public ReadOnly Property OpenedViaAutomation() As Boolean
    Get
      Return mblnOpenedViaAutomation
    End Get
  End Property

  Public Property Ready() As Boolean
    Get
      Return mblnReady
    End Get
    Set(ByVal value As Boolean)
      ' ReadyChange fires only on a real transition, so assigning the current value raises
      ' nothing.
      If value <> mblnReady Then
        mblnReady = value
        RaiseEvent ReadyChange()
      End If
    End Set
  End Property

  Public ReadOnly Property RecordCount() As Integer
    Get
      Return mintRecCount
    End Get
  End Property

  Public ReadOnly Property RecSource() As String
    Get
      If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
        mstrRecSource = ""
      End If
      Return mstrRecSource
    End Get
  End Property

  Public Property RunSettings() As CRunSettings
    Get
      Return mobjRunSettings
    End Get
    Set(ByVal value As CRunSettings)
      mobjRunSettings = value
    End Set
  End Property

  Public Property RPABotMode() As Boolean
    Get
      Return mblnRPABotMode
    End Get
    Set(ByVal value As Boolean)
      mblnRPABotMode = value
    End Set
  End Property

  ''' <summary>
  ''' The getter hands out the inner dictionary of the observable wrapper; the setter builds a new
  ''' wrapper around the supplied dictionary, replacing any previous one.
  ''' </summary>
  Public Property RPABotRecord() As Dictionary(Of String, Object)
    Get
      Return mobjRPABotRecord.Dictionary
    End Get
    Set(ByVal value As Dictionary(Of String, Object))
      mobjRPABotRecord = New ObservableDictionary(Of String, Object)(value)
    End Set
  End Property

  Public WriteOnly Property SessionSettings() As CSessionSettings
    Set(ByVal value As CSessionSettings)
      mobjSessionSettings = value
    End Set
  End Property

  Public ReadOnly Property TableName() As String
    Get
      If mobjRecordset Is Nothing OrElse Not mblnIsDatabaseOpen Then
        mstrTableName = ""
      End If
      Return mstrTableName
    End Get
  End Property

  Public Property UseDSN() As Boolean
    Get
      Return mblnUseDSN
    End Get
    Set(ByVal value As Boolean)
      mblnUseDSN = value
    End Set
  End Property

  Public Property UseOfficeExcel() As Boolean
    Get
      Return mblnUseOfficeExcel
    End Get
    Set(ByVal value As Boolean)
      mblnUseOfficeExcel = value
    End Set
  End Property
  #End Region

  #Region " CEngine_Database() Constructor:"
  ''' <summary>
  ''' Any exception during setup is swallowed, leaving later fields at their defaults; for example,
  ''' if the DAO engine cannot be created, the Win32 helper is never made and mintRecCount stays 0
  ''' rather than -1.
  ''' </summary>
  Public Sub New()
    Try
      mobjDBEngine = New DAO.DBEngine 			' Create an instance of DAO's database engine.
      Me.mobjFTWin32 = New CWin32Helper			' Create instance of Win32Helper to be used for multiple events.
      mblnAbort = False 											' Initialize abort flag to False.
      mblnDDE = False													' Initialize Dynamic Data Exchange flag to False.
      mblnEmailNotify = False 								' Initialize eMail notify flag to False.
      mblnOpenedViaAutomation = False 				' Initialize opened via automation to False.
      mblnAdjustRunMode = True								' Initialize adjust run mode to True.
      mintRecCount = -1												' Initialize record count to -1 (invalid).
      mvenmDefaultConnectionType = genmDataSourceType.eDAOAccess ' Initialize the connection type to DAO/Access.
      mblnIsDatabaseOpen = False 							' Initialize isDatabseOpen flag to False.
      ' Goes through the property rather than the field; since mblnReady already starts False,
      ' this raises no ReadyChange.
      Ready = False 													' Initialize the ready flag to False.
    Catch oErr As Exception
    End Try
  End Sub
  #End Region

  #Region " RPA:"
  ''' <summary>
  ''' A positive start with a positive end clears that span, a positive start alone clears just that
  ''' record, and a start of 0 or less clears every record and ignores the end; for example, (5, 9)
  ''' clears records 5 to 9, (5, 0) clears record 5 and (0, 9) clears all records.
  ''' </summary>
  Public Sub ClearRPA_Result(Optional intStartingRecord As Integer = 0, Optional intEndingRecord As Integer = 0)
    On Error GoTo L0

    If intStartingRecord > 0 Then
      If intEndingRecord > 0 Then
        ClearField("RPA_RESULT", intStartingRecord, intEndingRecord)
        Exit Sub
      Else
        ClearField("RPA_RESULT", intStartingRecord, intStartingRecord)
        Exit Sub
      End If
    End If

    ' The blanket reset skips the field-type lookup and writes a single space to every record.
    SetFieldValForAll("RPA_RESULT", " ", genmTaggedRecordType.eAllRecords, False)

    Exit Sub

    L0:
    Dim lngErr As Integer = Err.Number
    Dim strErrDesc As String = Err.Description
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErrDesc)

    ' Resume Next continues at the statement after the one that failed, so a failed range clear
    ' falls into the Exit Sub that follows it, and a failed blanket reset reaches Exit Sub as
    ' well.
    Resume Next
  End Sub

  ''' <summary>
  ''' Clears one field over a record range. It chooses a blank value for the field's type, writes it
  ''' through SetFieldValRange and then raises UpdateFields so handlers can reread the fields.
  ''' </summary>
  Public Sub ClearField(ByVal strFieldName As String, ByVal intStartRecord As Integer, ByVal intEndRecord As Integer)
    On Error GoTo L0

    Dim intFieldType As Integer
    Dim objValue As Object

    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
      mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.eBlack, -1)
      mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Inbound param -> (strFieldName='" & strFieldName & "')", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
      mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Inbound param -> (intStartRecord=" & CStr(intStartRecord) & ")", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
      mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Inbound param -> (intEndRecord=" & CStr(intEndRecord) & ")", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
    End If

    ' If the type lookup fails, the handler logs the error and resumes after this line with
    ' intFieldType still 0, which lands in Case Else and resets the field as a single-space
    ' string.
    intFieldType = FieldType(strFieldName, False)

    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
      mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Field Type -> (intFieldType=" & CStr(intFieldType) & ")", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
    End If

    'Pick the reset value that matches the field's data type.
    Select Case intFieldType
      ' Codes are grouped as the trace text labels them. Any code not listed falls through to the
      ' string reset.
      Case 2, 3, 4, 5, 6, 7, 16, 19, 20, 21
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Resetting NUMERIC field to Zero.", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
        End If
        objValue = 0
      Case 8, 23
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Resetting DATE field to '1/1/1900'.", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
        End If
        ' Dates are reset to a fixed 1 January 1900 value rather than to a null.
        objValue = DateSerial(1900, 1, 1)
      Case 1, 9, 11, 17
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Resetting BOOLEAN field to False.", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
        End If
        objValue = False
      Case Else
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Resetting STRING field to "" "".", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
        End If
        objValue = " "
    End Select

    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
      mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "BEFORE calling SetFieldValRange().", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
    End If

    SetFieldValRange(strFieldName, objValue, intStartRecord, intEndRecord, False, False, False)

    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
      mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "AFTER calling SetFieldValRange().", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
    End If

    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
      mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "BEFORE raising UpdateFields() event.", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
    End If

    ' Raised even if the write above failed, because the error handler resumes at the next
    ' statement.
    RaiseEvent UpdateFields()

    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
      mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "AFTER raising UpdateFields() event.", 0, 0, False, genmTraceLineColor.eBlack, True, False, -1)
    End If

    ' From here errors are ignored, so a failure while writing the exit trace cannot re-enter the
    ' L0 handler after the work is done.
    On Error Resume Next
    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
      mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.eBlack, -1)
    End If

    Exit Sub

    L0:
    Dim lngErr As Integer = Err.Number
    Dim strErrDesc As String = Err.Description
    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
      mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErrDesc, 0, genmTraceLineColor.eRed, -1)
    End If
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErrDesc)

    ' Resumes after the failing statement, so the method carries on with its remaining steps,
    ' including raising UpdateFields.
    Resume Next
  End Sub
  #End Region

  #Region " LOGTEXT:"
  ''' <summary>
  ''' Blanks LOGTEXT on every record with a single space. Unlike the other handlers here, this one
  ''' has no Resume, so after logging an error the method simply ends.
  ''' </summary>
  Public Sub ClearLogtext()
    On Error GoTo L0

    SetFieldValForAll("LOGTEXT", " ", genmTaggedRecordType.eAllRecords, False)
    On Error Resume Next
    Exit Sub

    L0:
    Dim lngErr As Integer = Err.Number
    Dim strErrDesc As String = Err.Description
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErrDesc)

  End Sub
#End Region

  #Region " CloseDatabase() Method:"
  ' *****************************************************************************************************************
  ' Name:		  	CloseDatabase()
  ' Inputs:    blnAdjustRunMode
  ' Returns:  	N/A
  ' Purpose: 	This method is responsible for closing any open relational tables and data sets.
  ' *****************************************************************************************************************
  Public Sub CloseDatabase(Optional ByVal blnAdjustRunMode As Boolean = True)
    On Error GoTo L0

    ' Captures the record source before it is cleared below, so both close events receive the name
    ' that was in effect when closing began.
    Dim strTableName As String = mstrRecSource 			' Save current table name in a local variable for processing.
    Dim strDbPath As String
    Dim blnFireEvent As Boolean

    ' Raised on every call, even when nothing is open.
    RaiseEvent BeforeCloseDatabase(strTableName)     ' Fire the BeforeCloseDatabase() event for any trapping Sub's.

    ' DatabaseName returns "" and clears its field unless a recordset exists and the open flag is
    ' set, so the history entry and AfterCloseDatabase happen only when something was open to
    ' close.
    If DatabaseName <> "" Then
      ' Read here because the resets below blank the path.
      strDbPath = DatabasePath

      'This is where we used to SaveRecordset(). That functionality has been moved to the UI layer. This COM public
      'Property cannot Save to disk and then Close a File, therefore, the data layer is only responsible for
      'Closing the file.

      'Log an entry in the Histories table showing that the turn was Closed.
      RaiseEvent LogHistory(FOXEnum.genmHistoryEventID.eCloseDatabase, gstrCOMPONENT_DATABASE, gstrEMPTY_STRING, _
                            "", strDbPath, "", "", "", "", "", False, "")

      'OK to fire the event if we have a Surveyor recordset object that is being closed.
      blnFireEvent = True
    End If

    'Only close a recordset that is opened, otherwise bypass closing
    'it because it is closed or closing it generates an error and
    'goes into an endless loop.
    If Not mobjRecordset Is Nothing Then
      ' Each close is guarded by the open flag, and children close before their parents:
      ' recordset, then database, then workspace. If the flag is already False, the objects keep
      ' their references and are not closed.
      If mblnIsDatabaseOpen Then
        mobjRecordset.Close()
        mobjRecordset = Nothing
      End If
    End If

    'Close the database object in the Surveyor workspace collection that was 
    'assigned to the database object.
    If Not mobjDatabase Is Nothing Then
      If mblnIsDatabaseOpen Then
        mobjDatabase.Close()
        mobjDatabase = Nothing
      End If
    End If

    'Close the workspace object in the DAO workspace collection
    'associated with the application name recorded in .lng file.
    If Not mobjWorkspace Is Nothing Then
      If mblnIsDatabaseOpen Then
        mobjWorkspace.Close()
        mobjWorkspace = Nothing
      End If
    End If

    'Reset recordset properties
    mintRecCount = -1
    ' These resets leave cached state empty, so the names, paths and filter read blank even before
    ' the getters' own guards run.
    mstrRecSource = gstrEMPTY_STRING
    mstrDBFullPath = gstrEMPTY_STRING
    mblnIsDatabaseOpen = False
    mstrConnect = gstrEMPTY_STRING
    mstrTableName = gstrEMPTY_STRING
    mstrDbaseName = gstrEMPTY_STRING
    mstrInputFilePath = gstrEMPTY_STRING
    mstrFilter = gstrEMPTY_STRING

    'Fire the AfterCloseDatabase() event for any trapping Sub's.
    If blnFireEvent Then RaiseEvent AfterCloseDatabase(strTableName)     ' Fire the event for any trapping Sub's.
    ' AdjustRunMode holds the caller's argument only while Ready = False runs, then returns to
    ' True. If Ready was already False, no ReadyChange fires and the argument has no visible
    ' effect.
    mblnAdjustRunMode = blnAdjustRunMode
    Ready = False
    mblnAdjustRunMode = True

    'Request garbage collection
    On Error Resume Next
    System.GC.Collect()
    ' Runs queued window messages before returning, so handlers triggered by the events above may
    ' execute at this point.
    System.Windows.Forms.Application.DoEvents()

    Exit Sub

    L0:
    Dim lngErr As Integer = Err.Number
    Dim strErrDesc As String = Err.Description
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErrDesc)
    ' Errors before this point are logged and execution resumes at the next statement, so a
    ' failing close still reaches the state resets and the Ready change.
    Resume Next
  End Sub
  #End Region


End Class
