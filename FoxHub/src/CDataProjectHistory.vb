' Keeps an in-memory list of historical job entries in step with two tables, tblMgrHistoryItems
' and tblMgrHistoryItemBots, in the FTManager.mdb file under ConfigPath. ReadHistory refills the
' list from the item table and fills each entry's bot names over the same connection.
' AddHistoryEntry inserts a row, reads back the highest ID, then writes one bot row per name.
' DeleteHistoricalEntries removes bot rows before item rows, then drops fully removed entries from
' the list. ConfigPath must be set first; with it empty the database methods do nothing, and each
' handler logs through Diag and MyPrintErr before resuming or jumping to cleanup.
#Region "Usings"
Imports FOXDiag.modDiag
Imports FOXCore
Imports FOXEnum
Imports FOXTechHllapi
Imports DraroRa
Imports IxsaZo
Imports FoxHubAPI
Imports System.Reflection
Imports FOXWin32

#End Region 'Usings

#Region "MyClass"
''' <summary>
''' HistoryList hands out the same list object this class edits, so a caller holding it sees every
''' add, removal and refill. ReadHistory clears that list in place and builds a new one only when
''' the field is Nothing. Every method that touches the database opens FTManager.mdb itself or is
''' handed an open connection by one that did. The opener always closes it at its cleanup label.
''' </summary>
Public Class CDataProjectHistory
  Implements IDisposable

#Region "Private Member Variables"
  ''' <summary>
  ''' Optional tracer. Every trace call first checks for Nothing and IsTraceOn, so leaving it unset
  ''' only silences the trace output. MyPrintErr in the error handlers still runs either way.
  ''' </summary>
  Private mobjDiag As FOXDiag.CDiag
  ''' <summary>
  ''' Used only to join ConfigPath with the database file name through FinishPath. It is created in
  ''' the constructor and released in Dispose.
  ''' </summary>
  Private mobjFTWin32 As FOXWin32.CWin32Helper
  ''' <summary>
  ''' Folder that holds FTManager.mdb. While it is empty, AddHistoryEntry does nothing, ReadHistory
  ''' returns False and RemoveHistoryItemsFromHistoryItemsTable returns False, and none of them
  ''' opens a database.
  ''' </summary>
  Private mstrConfigPath As String = ""
  ''' <summary>
  ''' In-memory mirror of the item table. It is created in the constructor, appended to by
  ''' AddHistoryEntry, refilled by ReadHistory, shrunk by DeleteHistoricalEntries and set to Nothing
  ''' by Dispose.
  ''' </summary>
  Private mobjHistoryList As Generic.List(Of CDataProjectHistoricalEntry) = Nothing
  ''' <summary>
  ''' Becomes True after the first Dispose, so the release steps run only once.
  ''' </summary>
  Private mblnDisposedValue As Boolean
#End Region 'Private Member Variables

#Region "Public Properties"
  ''' <summary>
  ''' Must be set before ReadHistory, AddHistoryEntry or DeleteHistoricalEntries; the value is read
  ''' on every call rather than cached.
  ''' </summary>
  Public Property ConfigPath() As String
    Get
      Return mstrConfigPath
    End Get
    Set(ByVal value As String)
      mstrConfigPath = value
    End Set
  End Property

  ''' <summary>
  ''' May be left Nothing; each use checks for it.
  ''' </summary>
  Public Property Diag() As FOXDiag.CDiag
    Get
      Return mobjDiag
    End Get
    Set(ByVal value As FOXDiag.CDiag)
      mobjDiag = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the live list, not a copy, and Nothing after Dispose.
  ''' </summary>
  Public ReadOnly Property HistoryList() As Generic.List(Of CDataProjectHistoricalEntry)
    Get
      Return mobjHistoryList
    End Get
  End Property

#End Region 'Public Properties

#Region "Constructor"
  ''' <summary>
  ''' Any exception while building the helper or the list is swallowed. The fields it failed to set
  ''' stay Nothing and later calls would meet them that way.
  ''' </summary>
  Public Sub New()
    Try
      mobjFTWin32 = New FOXWin32.CWin32Helper
      mobjHistoryList = New Generic.List(Of CDataProjectHistoricalEntry)()
    Catch ex As Exception
    End Try
  End Sub 'New

#End Region 'Constructor

#Region "Disposal"
  ''' <summary>
  ''' Traces which path called it and then drops the list, the Win32 helper and the tracer. The
  ''' trace exit is written before mobjDiag is set to Nothing; moving that release earlier would
  ''' lose the exit record. A repeat call skips the whole body because of the flag.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
    On Error GoTo Error_Handler
    If Not (Me.mblnDisposedValue) Then
      If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
        mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod())
        If blnDisposing Then
          mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically")
        Else
          mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
        End If
      End If
      If mobjHistoryList IsNot Nothing Then
        For Each objHistoryEntry As CDataProjectHistoricalEntry In mobjHistoryList

        Next objHistoryEntry
        mobjHistoryList = Nothing
      End If
      mobjFTWin32 = Nothing
      If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
        mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod())
      End If
      mobjDiag = Nothing
    End If
    ' Set outside the If, so repeat calls leave it True and change nothing else.
    mblnDisposedValue = True
    On Error Resume Next
    Exit Sub

' Logs the error and uses Resume Next. Execution continues with the statement after the one that
' failed, so the remaining references are still released.
Error_Handler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description
    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
      mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
    End If
    FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
    Resume Next
  End Sub 'Dispose

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Runs the release with the explicit flag, then tells the garbage collector not to run a
    ' finalizer for this object, since cleanup has already happened.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub 'Dispose

#End Region 'Disposal 

#Region "Add History Item"
  ''' <summary>
  ''' Writes one entry to tblMgrHistoryItems and learns its ID through ReadNewHistoryItemID on the
  ''' same open connection. It stores that ID in objEntry.HistoryItemID, writes the bot names
  ''' through AddHistoryBots, and appends objEntry to HistoryList. Text values go through
  ''' EscapeSqlText inside double quotes; enum values are written as unquoted integers. If the
  ''' INSERT fails with an error outside the resume group, control jumps to cleanup, so the entry
  ''' gets no ID and is not added to the list.
  ''' </summary>
  Public Sub AddHistoryEntry(ByVal objEntry As CDataProjectHistoricalEntry)
    Dim strDatabasePath As String = String.Empty
    Dim dbManager As DAO.Database = Nothing
    Dim rsHistoryItem As DAO.Recordset = Nothing
    Dim strSQL As String = String.Empty
    Dim objDatabaseHelper As CGeneric_AccessDatabase = Nothing
    Dim intHistoryItemID As Integer = 0

    On Error GoTo ErrorHandler

    ' An empty path skips all work without raising an error or touching the list.
    If mstrConfigPath = "" Then
    Else
      ' Build the full data path.
      strDatabasePath = mobjFTWin32.FinishPath(mstrConfigPath, "FTManager.mdb")

      ' Allocate the database helper.
      objDatabaseHelper = New CGeneric_AccessDatabase

      ' Open the database.
      dbManager = objDatabaseHelper.OpenAccessDatabase(strDatabasePath, False, True, FOXTOKENS.ftmanager_token, True)

      ' Column mapping: DatabasePath goes to Data, RunState to FinalState and ProjectPath to
      ' Project; the three dates and PercentComplete are stored as quoted text. For example, a
      ' Name of Job "A" becomes "Job ""A""" in the statement, and an enum whose value is 3 appears
      ' as a bare 3.
      strSQL = "INSERT INTO tblMgrHistoryItems(CreateDate, Data, FinalState, JobType, SourceType, Name, Project, StartDate, StoppedDate, PercentComplete) " &
    "VALUES (""" & EscapeSqlText(objEntry.CreatedDate) & """, """ & EscapeSqlText(objEntry.DatabasePath) & """, " & CInt(objEntry.RunState) & ", " & CInt(objEntry.JobType) & ", " &
    CInt(objEntry.SourceType) & ", """ & EscapeSqlText(objEntry.Name) & """, """ & EscapeSqlText(objEntry.ProjectPath) & """, """ & EscapeSqlText(objEntry.StartDate) & """, """ & EscapeSqlText(objEntry.StoppedDate) & """, """ & EscapeSqlText(objEntry.PercentComplete) & """)"
      ' Add the object to the database.
      dbManager.Execute(strSQL)

      ' Read the new ID.
      intHistoryItemID = ReadNewHistoryItemID(dbManager)
      ' ReadNewHistoryItemID returns -1 when it cannot read an ID, and that value is stored here
      ' and used for the bot rows as it is.
      objEntry.HistoryItemID = intHistoryItemID

      ' Add the bots.
      If AddHistoryBots(dbManager, objEntry.BotNames, intHistoryItemID) = False Then
        ' A False result from AddHistoryBots only produces a trace line; the entry is still added
        ' to the list below.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
          mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "he History bots table faied to be updated")
        End If
      End If

      ' Reached only after the database steps, so entries in HistoryList carry the HistoryItemID
      ' read back above.
      mobjHistoryList.Add(objEntry)
    End If

' Reached on the normal path and from the error handler. Resume Next here keeps a failing Close
' from re-entering the handler. The connection is closed here because this method opened it.
GracefulExit:
    On Error Resume Next

    If rsHistoryItem IsNot Nothing Then
      rsHistoryItem.Close()
      rsHistoryItem = Nothing
    End If

    If dbManager IsNot Nothing Then
      dbManager.Close()
      dbManager = Nothing
    End If

    objDatabaseHelper = Nothing

    Exit Sub

' Errors fall into three groups. Codes 3021, 3420 and 94 resume at the next statement as if
' nothing failed. Codes 3024, 3044 and 3078 go straight to cleanup without logging, unlike the
' other methods here. Every other code is traced and printed before going to cleanup.
ErrorHandler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description

    Select Case intErrNum
      Case 3021, 3420, 94
        Resume Next
      Case 3024, 3044, 3078
        GoTo GracefulExit
      Case Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
    End Select
  End Sub

#End Region 'Add History Item

#Region "Add History Bots"
  ''' <summary>
  ''' Inserts one tblMgrHistoryItemBots row per name, using a connection the caller opened and still
  ''' owns; it never closes it. For ID 12 and names BOT1 and BOT2 it runs two INSERTs, with values
  ''' (12,"BOT1") and (12,"BOT2"). A Nothing name list raises an error when the loop starts; the
  ''' handler logs it and the result stays False.
  ''' </summary>
  Public Function AddHistoryBots(ByRef dbManager As DAO.Database, lstBotNames As Generic.List(Of String), ByRef intHistoryItemID As Integer) As Boolean
    Dim objDatabaseHelper As CGeneric_AccessDatabase = Nothing
    Dim strSQL As String = String.Empty
    Dim strBots As String = String.Empty

    On Error GoTo ErrorHandler

    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())
    ' Starts False, so any jump from the handler to cleanup before the final assignment returns
    ' False.
    AddHistoryBots = False

    objDatabaseHelper = New CGeneric_AccessDatabase

    ' Parses as (dbManager Is Nothing) = False, that is, the connection exists.
    If dbManager Is Nothing = False Then
      If objDatabaseHelper.TableExists(dbManager, "tblMgrHistoryItemBots") = False Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The table tblMgrHistoryItemBots does Not EXIST.")
      Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Found table tblMgrHistoryItemBots.")

        ' One statement runs per bot. If a later insert fails, the earlier rows stay written. An
        ' error in the resume group skips just that row and the loop goes on.
        For Each strBot In lstBotNames
          'Build bots string from the following format ...
          strBots = "INSERT INTO tblMgrHistoryItemBots(HistoryItemID, BotComputerName) VALUES (" & intHistoryItemID & ",""" & EscapeSqlText(strBot) & """ )"

          dbManager.Execute(strBots)
        Next strBot
      End If
    End If

    ' Also reached when the connection is Nothing or the table is missing, so True means no error
    ' was raised, not that rows were written.
    AddHistoryBots = True

GracefulExit:
    On Error Resume Next
    objDatabaseHelper = Nothing
    Exit Function

' Here the middle and default groups behave the same: trace, print, then cleanup.
ErrorHandler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description

    Select Case intErrNum
      Case 3021, 3420, 94
        Resume Next
      Case 3024, 3044, 3078
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
      Case Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
    End Select

  End Function

#End Region 'Add History Bots

#Region "Delete History Entries"
  ''' <summary>
  ''' Deletes the entries in the caller's dictionary from both tables through
  ''' RemoveHistoryItemsFromHistoryItemsTable. Each fully removed entry is then dropped from
  ''' HistoryList and from that dictionary. It returns how many entries are left, which are the ones
  ''' that could not be removed. Entries must be the same objects held in HistoryList, because
  ''' IndexOf compares them by reference; the entry class defines no Equals.
  ''' </summary>
  Public Function DeleteHistoricalEntries(ByRef dicDataProjectsToBeDeleted As Generic.Dictionary(Of Integer, CDataProjectHistoricalEntry)) As Integer
    Dim dicRemovedHistoryItems As New Generic.Dictionary(Of Integer, CDataProjectHistoricalEntry)
    Dim intNumBotEntriesActuallyDeleted As Integer = 0


    On Error GoTo ErrorHandler

    ' Stays the result only if the final count below cannot be read, because the handler resumes
    ' past that assignment.
    DeleteHistoricalEntries = -1

    'Remove items from table
    If RemoveHistoryItemsFromHistoryItemsTable(dicDataProjectsToBeDeleted, dicRemovedHistoryItems) Then
      If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Successfully removed all [" & dicRemovedHistoryItems.Count.ToString & "] historical entries")
    Else
      ' Counts the entries not removed. For example, 5 requested and 3 removed gives 2.
      intNumBotEntriesActuallyDeleted = dicDataProjectsToBeDeleted.Count - dicRemovedHistoryItems.Count
      If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "FAILED to remove HistoryItem -> [" & intNumBotEntriesActuallyDeleted.ToString & "] historical Entries from the list and/or the Associted bots.", 0, 0, True)
    End If

    'Now lets cross reference the project Items on the Data prokect list that was successfully removed from the history items table
    Dim lstProjectBots As Generic.List(Of CDataProjectHistoricalEntry) = mobjHistoryList
    Dim intIndex As Integer = 0
    ' Each removed entry is found in the list by reference and removed. If it is absent, IndexOf
    ' gives -1 and RemoveAt raises; the handler logs that and resumes after it.
    For Each objKeyValuePair As KeyValuePair(Of Integer, CDataProjectHistoricalEntry) In dicRemovedHistoryItems
      With mobjHistoryList
        intIndex = .IndexOf(objKeyValuePair.Value)
        .RemoveAt(intIndex)
      End With
    Next objKeyValuePair

    ' With no failures, clearing the dictionary equals removing every key. Otherwise only the
    ' removed keys go, so the dictionary ends holding just the failed entries.
    If intNumBotEntriesActuallyDeleted = 0 Then
      dicDataProjectsToBeDeleted.Clear()
    Else
      'Remove the items that were successfullt removed from both tables
      For Each objKeyValuePair As KeyValuePair(Of Integer, CDataProjectHistoricalEntry) In dicRemovedHistoryItems
        dicDataProjectsToBeDeleted.Remove(objKeyValuePair.Key)
      Next objKeyValuePair
    End If

    ' For example, 5 requested and 3 removed leaves 2 keys, so the result is 2; with all removed
    ' it is 0.
    DeleteHistoricalEntries = dicDataProjectsToBeDeleted.Count

GracefulExit:
    On Error Resume Next

    ' Empties the local record of removed items; the caller only sees its own pruned dictionary.
    If dicRemovedHistoryItems IsNot Nothing Then
      dicRemovedHistoryItems.Clear()
      dicRemovedHistoryItems = Nothing
    End If

    Exit Function

' Logs every error and resumes at the next statement. The method therefore carries on through its
' later steps after a failure.
ErrorHandler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description

    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
    FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
    Resume Next

  End Function

#End Region 'Delete History Entries

#Region "Read History Item"
  ''' <summary>
  ''' Loads every tblMgrHistoryItems row into HistoryList, replacing what was there. For each row
  ''' with a positive ID it reads bot names from tblMgrHistoryItemBots over the same connection. It
  ''' returns True after reading all rows, and also when OpenRecordset gives Nothing, in which case
  ''' the list is untouched. An empty table returns False with the list already cleared.
  ''' </summary>
  Public Function ReadHistory() As Boolean
    Dim strDatabasePath As String = String.Empty
    Dim dbManager As DAO.Database = Nothing
    Dim rsHistoryItem As DAO.Recordset = Nothing
    Dim strSQL As String = String.Empty
    Dim objDatabaseHelper As CGeneric_AccessDatabase = Nothing


    On Error GoTo ErrorHandler

    ReadHistory = False
    ' An empty path returns False without opening anything or touching the list.
    If mstrConfigPath = "" Then
    Else
      ' Build the full data path.
      strDatabasePath = mobjFTWin32.FinishPath(mstrConfigPath, "FTManager.mdb")

      ' Allocate the database helper.
      objDatabaseHelper = New CGeneric_AccessDatabase

      ' Open the database.
      dbManager = objDatabaseHelper.OpenAccessDatabase(strDatabasePath, False, True, FOXTOKENS.ftmanager_token, True)

      strSQL = "SELECT * FROM tblMgrHistoryItems"

      ' Opened as a dynaset so the MoveLast and MoveFirst calls below can move both ways.
      rsHistoryItem = dbManager.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

      ' Parses as (rsHistoryItem Is Nothing) = False, that is, the recordset exists.
      If rsHistoryItem Is Nothing = False Then
        ' Clears in place, so callers holding the HistoryList reference see the refill. A new list
        ' is built only when the field is Nothing.
        If mobjHistoryList IsNot Nothing Then
          If mobjHistoryList.Count > 0 Then
            mobjHistoryList.Clear()
          End If
        Else
          mobjHistoryList = New Generic.List(Of CDataProjectHistoricalEntry)
        End If
        With rsHistoryItem
          ' A DAO dynaset's RecordCount counts only the rows visited so far. Moving to the last
          ' row first makes the check below see the full count.
          If .EOF = False Then
            .MoveLast()
          End If

          ' An empty table jumps to cleanup before the success assignment, so the result is False
          ' and the list stays empty.
          If .RecordCount < 1 Then
            'empty list
            GoTo GracefulExit
          Else
            ' Returns to the first row after the count so the loop reads every record.
            If .EOF = False Then
              .MoveFirst()
            End If
            Do While .EOF = False
              ' Per-row defaults. A Null column leaves its value here: an empty string for text,
              ' the zero value for the enums, and "100%" for the percentage.
              Dim intHistoryItemID As Integer = 0
              ' Never filled in this method, so entries loaded from the database have BotIDs set
              ' to Nothing.
              Dim lstBotIDs As Generic.List(Of Integer) = Nothing
              Dim lstBots As Generic.List(Of String) = Nothing
              Dim strProjectPath As String = String.Empty
              Dim strDataPath As String = String.Empty
              Dim strName As String = String.Empty
              Dim strStartDate As String = String.Empty
              Dim strStoppedDate As String = String.Empty

              Dim venmRunState As genmMgrQueueItemRunState = Nothing
              Dim venmJobType As genmMgrJobType = Nothing
              Dim venmSourceType As genmMgrSourceType = Nothing

              Dim strCreatedDate As String = String.Empty
              Dim strErrorReport As String = String.Empty
              Dim strPercentComplete As String = "100%"

              ' A Null ID stops the whole read. Control jumps to cleanup with the result False,
              ' and rows already added stay in the list.
              If IsDBNull(.Fields("HistoryItemID").Value) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                  mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read Queue Item Id!", 0, 0, True)
                  GoTo GracefulExit
                End If
                GoTo GracefulExit
              Else
                intHistoryItemID = CInt(.Fields("HistoryItemID").Value)
              End If

              ' A Null FinalState only traces and leaves the run state at its zero value.
              If IsDBNull(.Fields("FinalState").Value) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read 'Queue Item Runstate' value!", 0, 0, True)
              Else
                venmRunState = CType(.Fields("FinalState").Value, genmMgrQueueItemRunState)
              End If

              If IsDBNull(.Fields("JobType").Value) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read 'Job Type' value!", 0, 0, True)
              Else
                venmJobType = CType(.Fields("JobType").Value, genmMgrJobType)
              End If
              ' SourceType and PercentComplete are checked for existence first, so tables without
              ' those columns still load. The other columns are read without this check, and a
              ' missing one raises an error that ends the read with False.
              If IsFieldInRecordset("SourceType", rsHistoryItem) = True Then
                If IsDBNull(.Fields("SourceType").Value) Then
                  If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read 'Source Type' value!", 0, 0, True)
                  End If
                Else
                  venmSourceType = CType(.Fields("SourceType").Value, genmMgrSourceType)
                End If
              End If


              If IsFieldInRecordset("PercentComplete", rsHistoryItem) = True Then
                If IsDBNull(.Fields("PercentComplete").Value) Then
                  If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read 'Percent Complete' value!", 0, 0, True)
                  End If
                Else
                  ' PercentComplete is kept as stored text, including any percent sign.
                  strPercentComplete = .Fields("PercentComplete").Value
                End If
              End If

              ' The Data column holds what the entry exposes as DatabasePath, matching how
              ' AddHistoryEntry writes it.
              If IsDBNull(.Fields("Data").Value) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read Database Path!", 0, 0, True)
              Else
                strDataPath = .Fields("Data").Value
              End If
              If IsDBNull(.Fields("Name").Value) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read Name!", 0, 0, True)
              Else
                strName = .Fields("Name").Value
              End If
              If IsDBNull(.Fields("Project").Value) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read ProjectPath!", 0, 0, True)
              Else
                strProjectPath = .Fields("Project").Value
              End If
              If IsDBNull(.Fields("CreateDate").Value) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read Project Create date!", 0, 0, True)
              Else
                strCreatedDate = .Fields("CreateDate").Value
              End If
              If IsDBNull(.Fields("StartDate").Value) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read Project Start date!", 0, 0, True)
              Else
                strStartDate = .Fields("StartDate").Value
              End If
              If IsDBNull(.Fields("StoppedDate").Value) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to read Project Start date!", 0, 0, True)
              Else
                strStoppedDate = .Fields("StoppedDate").Value
              End If

              'read bots
              If intHistoryItemID > 0 Then
                ' The list is created only for positive IDs; otherwise BotNames on the entry stays
                ' Nothing.
                lstBots = New Generic.List(Of String)
                ' ReadHistoryBots also returns False when the table is missing or the item has no
                ' bot rows. That only traces, and the entry keeps an empty list.
                If Not ReadHistoryBots(dbManager, intHistoryItemID, lstBots) Then
                  If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "FAILED to find any Bots asssociated with history itme " & intHistoryItemID.ToString, 0)
                Else
                  If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Successfully found " & lstBots.Count.ToString & "Bots asssociated with history itme " & intHistoryItemID.ToString)
                End If
              End If

              ' Arguments are positional and follow the second constructor's order: ID, bot IDs,
              ' bot names, name, project, data path, three dates, job type, run state, source
              ' type, percentage.
              Dim objHistoryEntry As New CDataProjectHistoricalEntry(intHistoryItemID, lstBotIDs, lstBots, strName, strProjectPath, strDataPath, strCreatedDate, strStartDate, strStoppedDate, venmJobType, venmRunState, venmSourceType, strPercentComplete)
              mobjHistoryList.Add(objHistoryEntry)
              ' Advancing is what ends the loop at EOF; without it the same row would be added
              ' forever.
              .MoveNext()
            Loop
          End If
        End With

      End If
      ' Reached both after the loop and when the recordset was Nothing.
      ReadHistory = True
    End If
' The recordset is closed before the database that owns it.
GracefulExit:
    On Error Resume Next

    If rsHistoryItem IsNot Nothing Then
      rsHistoryItem.Close()
      rsHistoryItem = Nothing
    End If

    If dbManager IsNot Nothing Then
      dbManager.Close()
      dbManager = Nothing
    End If

    objDatabaseHelper = Nothing

    Exit Function

' Unlike the other methods, code 3021 is not in the resume group here. Any error before the
' success assignment leaves the result False; the middle group also sets False explicitly.
ErrorHandler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description

    Select Case intErrNum
      Case 3420, 94
        Resume Next
      Case 3024, 3044, 3078
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        ReadHistory = False
        GoTo GracefulExit
      Case Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
    End Select

  End Function
#End Region 'Read History Item

#Region "Read History Item Bots"
  ''' <summary>
  ''' Appends BotComputerName values for one ID to the caller's list, mutating it rather than
  ''' replacing it. It returns True only when at least one bot row exists; a missing table, a
  ''' Nothing connection or no rows give False. Null names are skipped and still count toward True.
  ''' The connection belongs to the caller and stays open.
  ''' </summary>
  Private Function ReadHistoryBots(ByRef dbManager As DAO.Database, intHistoryItemID As Integer, ByRef lstBotNames As Generic.List(Of String)) As Boolean
    Dim strSQL As String = String.Empty
    Dim rsHistoryItemBots As DAO.Recordset = Nothing
    Dim objDatabaseHelper As CGeneric_AccessDatabase = Nothing

    On Error GoTo ErrorHandler


    ReadHistoryBots = False
    If dbManager Is Nothing Then
    Else
      ' Allocate the database helper.
      objDatabaseHelper = New CGeneric_AccessDatabase

      If objDatabaseHelper.TableExists(dbManager, "tblMgrHistoryItemBots") = False Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The table tblMgrHistoryItemBots does Not EXIST.")
        GoTo GracefulExit
      Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Found table tblMgrHistoryItemBots.")
      End If

      ' The ID is an Integer joined in unquoted. For example, 12 gives WHERE HistoryItemID = 12.
      strSQL = "SELECT * FROM tblMgrHistoryItemBots WHERE HistoryItemID = " & intHistoryItemID
      rsHistoryItemBots = dbManager.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

      ' Do we have any records?
      If objDatabaseHelper.IsEmptyRecordset(rsHistoryItemBots) Then
        ' No.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The Query '" & strSQL & "' found NO botIds for HistoryItemID -> " & intHistoryItemID.ToString(), 0, 0, True)
        GoTo GracefulExit
      End If

      With rsHistoryItemBots

        ' Visiting the last row and returning to the first makes the RecordCount in the trace
        ' below the full count.
        If .EOF = False Then
          .MoveLast()
        End If

        If .EOF = False Then
          .MoveFirst()
        End If
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The Query '" & strSQL & "' found [" & .RecordCount.ToString() & "] Bots for HistoryItemID -> " & intHistoryItemID.ToString())

        'Loop through each record found
        Do While .EOF = False
          'Add the bot name tot he list
          If IsDBNull(rsHistoryItemBots.Fields("BotComputerName").Value) = False Then
            ' Adds to the list passed in, so names build up there if the caller reuses a list.
            lstBotNames.Add(CStr(rsHistoryItemBots.Fields("BotComputerName").Value))
          Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Value for 'BotComputerName' field for BotId contains a NULL value")
          End If
          .MoveNext()
        Loop
      End With
      ReadHistoryBots = True
    End If

' Closes only the recordset; the connection stays open for the caller's next row.
GracefulExit:
    On Error Resume Next

    If rsHistoryItemBots IsNot Nothing Then
      rsHistoryItemBots.Close()
      rsHistoryItemBots = Nothing
    End If

    objDatabaseHelper = Nothing

    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod())

    Exit Function

' Same three error groups as AddHistoryBots: resume, or log and go to cleanup.
ErrorHandler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description

    Select Case intErrNum
      Case 3021, 3420, 94
        Resume Next
      Case 3024, 3044, 3078
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
      Case Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
    End Select

  End Function


#End Region

#Region "ReadNewHistoryItemID"
  ''' <summary>
  ''' Returns the highest HistoryItemID in tblMgrHistoryItems, read from the last row of a dynaset
  ''' ordered by that column.
  ''' Returns -1 when the connection is Nothing, the table is missing, the table is empty or that ID
  ''' is Null. AddHistoryEntry calls it right after its INSERT on the same connection, so the result
  ''' is the new ID while the inserted row holds the highest ID.
  ''' </summary>
  Private Function ReadNewHistoryItemID(ByRef dbManager As DAO.Database) As Integer
    Dim rsHistoryItem As DAO.Recordset = Nothing
    Dim strSQL As String = String.Empty
    Dim objDatabaseHelper As CGeneric_AccessDatabase = Nothing
    Dim intHistoryItemID As Integer = -1

    On Error GoTo ErrorHandler
    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())

    ' Starts at -1, so every exit that does not reach the read below returns -1.
    ReadNewHistoryItemID = -1
    If dbManager Is Nothing Then

    Else
      objDatabaseHelper = New CGeneric_AccessDatabase

      If objDatabaseHelper.TableExists(dbManager, "tblMgrHistoryItems") = False Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The table tblMgrHistoryItems does Not EXIST.")
      Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Found table tblMgrHistoryItems.")

        strSQL = "SELECT * FROM tblMgrHistoryItems ORDER BY HistoryItemID"
        rsHistoryItem = dbManager.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

        ' On an empty table the method skips the move and returns -1.
        If objDatabaseHelper.IsEmptyRecordset(rsHistoryItem) = False Then
          With rsHistoryItem
            ' The ID read below comes from whatever row MoveLast lands on. The SQL orders by
            ' HistoryItemID, so that is the row with the highest ID.
            .MoveFirst()
            .MoveLast()
          End With

          If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            ' The two trace writes run while holding the tracer's lock. They stay together only
            ' against other code that locks the same object.
            SyncLock mobjDiag
              mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "rsHistoryItem.RecordCount = " & CStr(rsHistoryItem.RecordCount))
              mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "rsHistoryItem.Fields(HistoryItemID).Value  = " & CStr(rsHistoryItem.Fields("HistoryItemID").Value))
            End SyncLock
          End If
          ' A Null ID leaves the -1 result in place.
          If IsDBNull(rsHistoryItem.Fields("HistoryItemID").Value) = False Then

            intHistoryItemID = CInt(rsHistoryItem.Fields("HistoryItemID").Value)
            ReadNewHistoryItemID = intHistoryItemID

          Else
            'if field has no value then return -1
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Value for 'HistoryItemID' field contains a NULL value -> Return -1")
          End If

        Else
          If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "A record was not found", 0, 0, True)
        End If
      End If
    End If

' Closes the recordset but not the connection, which AddHistoryEntry still uses for the bot
' inserts.
GracefulExit:
    On Error Resume Next
    objDatabaseHelper = Nothing

    If rsHistoryItem IsNot Nothing Then
      rsHistoryItem.Close()
      rsHistoryItem = Nothing
    End If


    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod())

    Exit Function

ErrorHandler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description

    Select Case intErrNum
      Case 3021, 3420, 94
        Resume Next
      Case 3024, 3044, 3078
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
      Case Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
    End Select

  End Function


#End Region

#Region "RemoveHistoryItemsFromHistoryItemsTable"
  ''' <summary>
  ''' Works per entry: first it deletes the entry's bot rows through
  ''' RemoveHistoryItemBotsFromtblHistoryItemBots, and only if that succeeds does it delete the item
  ''' row. Entries whose item row was deleted, or that had none, are added to dicHistoryItemsRemoved
  ''' under the same key. That dictionary must exist and must not already hold those keys, or Add
  ''' raises and the handler ends the method with False. True means every entry passed both steps.
  ''' </summary>
  Public Function RemoveHistoryItemsFromHistoryItemsTable(dicDataProjectsToBeDeleted As Generic.Dictionary(Of Integer, CDataProjectHistoricalEntry), ByRef dicHistoryItemsRemoved As Generic.Dictionary(Of Integer, CDataProjectHistoricalEntry)) As Boolean
    Dim objDatabaseHelper As CGeneric_AccessDatabase = Nothing
    Dim dbManager As DAO.Database = Nothing
    Dim rsHistoryItem As DAO.Recordset = Nothing
    Dim strSQL As String = String.Empty
    Dim strDatabasePath As String = String.Empty
    Dim blnHistoryItemBotsRemovalFailed As Boolean = False

    On Error GoTo ErrorHandler
    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())

    ' A Nothing dictionary or empty path returns the default False without opening the database.
    If dicDataProjectsToBeDeleted Is Nothing OrElse mstrConfigPath = "" Then

    Else
      ' Set before any work, so every early jump to cleanup returns False.
      RemoveHistoryItemsFromHistoryItemsTable = False

      strDatabasePath = mobjFTWin32.FinishPath(mstrConfigPath, "FTManager.mdb")

      'Lets Allocate and then the database used toremove the app items
      objDatabaseHelper = New CGeneric_AccessDatabase

      'open the FTManager database
      dbManager = objDatabaseHelper.OpenAccessDatabase(strDatabasePath, False, True, FOXTOKENS.ftmanager_token, True)

      'if we hav ea database was open successfully
      If dbManager IsNot Nothing Then
        ' The connection opened here is closed at the cleanup label on every path.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Successfully connected to the database FTManager.mdb.")
        'check that the so we have the table were looking at
        If objDatabaseHelper.TableExists(dbManager, "tblMgrHistoryItems") = False Then
          If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The table tblMgrHistoryItems does Not EXIST.")
          ' A missing item table ends the method with False, and no entry is recorded as removed.
          GoTo GracefulExit
        Else
          If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Found table tblMgrHistoryItems.")

        End If
      Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "FAILED to connect to the database FTManager.mdb!", 0, 0, True)

        GoTo GracefulExit
      End If

      'Lets loop through each data project and remove it from the history items table
      For Each objKeyPair As KeyValuePair(Of Integer, CDataProjectHistoricalEntry) In dicDataProjectsToBeDeleted

        'loops through data project and remove history item from the Bots table
        If RemoveHistoryItemBotsFromtblHistoryItemBots(objKeyPair.Value, dbManager) = True Then
          ' An item row is deleted only after its bot rows are gone; an entry whose bot removal
          ' failed keeps its item row. For example, ID 12 gives WHERE HistoryItemID = 12.
          strSQL = "SELECT * FROM tblMgrHistoryItems WHERE HistoryItemID = " & CStr(objKeyPair.Value.HistoryItemID)

          rsHistoryItem = dbManager.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

          If objDatabaseHelper.IsEmptyRecordset(rsHistoryItem) = False Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The recordset is open and ready.")
            If objDatabaseHelper.DeleteRecordsetRecords(rsHistoryItem, True) = False Then
              blnHistoryItemBotsRemovalFailed = True
              If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The call to objDatabaseHelper.DeleteRecordsetRecords(rsHistoryItems, True) FAILED to remove all records for history item -> " & objKeyPair.Value.HistoryItemID.ToString, 0, 0, True)

            Else
              dicHistoryItemsRemoved.Add(objKeyPair.Key, objKeyPair.Value)
            End If
            ' Closed on each pass because the next entry reassigns rsHistoryItem, and the cleanup
            ' label does not close it.
            If rsHistoryItem IsNot Nothing Then
              rsHistoryItem.Close()
              rsHistoryItem = Nothing
            End If
          Else
            ' No matching item row means nothing is left in the table, so the entry is counted as
            ' removed.
            dicHistoryItemsRemoved.Add(objKeyPair.Key, objKeyPair.Value) 'item is considered clean
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "There are No records to remove for HistoryItemID -> " & objKeyPair.Value.HistoryItemID.ToString, 0, 0, True)
          End If
        Else
          blnHistoryItemBotsRemovalFailed = True
          If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to remove ALL bots for " & objKeyPair.Value.HistoryItemID.ToString, 0, 0, True)
        End If
      Next objKeyPair

      ' True only when no entry failed either step.
      If blnHistoryItemBotsRemovalFailed = False Then
        RemoveHistoryItemsFromHistoryItemsTable = True
      Else
        RemoveHistoryItemsFromHistoryItemsTable = False
      End If
    End If


' Closes the connection this method opened; the helpers it called left it open.
GracefulExit:
    On Error Resume Next
    If dbManager IsNot Nothing Then
      dbManager.Close()
      dbManager = Nothing
    End If

    objDatabaseHelper = Nothing

    Exit Function

ErrorHandler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description

    Select Case intErrNum
      Case 3021, 3420, 94
        Resume Next
      Case 3024, 3044, 3078
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
      Case Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
    End Select


  End Function
#End Region 'RemoveHistoryItemsFromHistoryItemsTable

#Region "ReadHistoryBots"
  ''' <summary>
  ''' Returns True when the entry's bot rows were deleted or none existed. A Nothing connection or
  ''' entry, a missing table or a failed delete give False. Because a missing bots table gives
  ''' False, RemoveHistoryItemsFromHistoryItemsTable then keeps every item row.
  ''' </summary>
  Private Function RemoveHistoryItemBotsFromtblHistoryItemBots(objHistoryItem As CDataProjectHistoricalEntry, ByRef dbManager As DAO.Database) As Boolean
    Dim objDatabaseHelper As CGeneric_AccessDatabase = Nothing


    Dim strSQL As String = String.Empty
    Dim rsHistoryItemBots As DAO.Recordset = Nothing
    Dim blnBotEntriesRemovedFromBotsTable As Boolean = False

    On Error GoTo ErrorHandler


    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())
    RemoveHistoryItemBotsFromtblHistoryItemBots = False

    If dbManager Is Nothing OrElse objHistoryItem Is Nothing Then

    Else
      ' Allocate & Initialize the Database Helper objectto connet to the FTManager database
      objDatabaseHelper = New CGeneric_AccessDatabase

      'Check if the table
      If objDatabaseHelper.TableExists(dbManager, "tblMgrHistoryItemBots") = False Then
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The table tblMgrHistoryItemBots does Not EXIST.")
      Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Found table tblMgrHistoryItemBots.")

        ' The ID is joined in unquoted. For example, 12 gives WHERE HistoryItemID = 12.
        strSQL = "SELECT * FROM tblMgrHistoryItemBots WHERE HistoryItemID = " & CStr(objHistoryItem.HistoryItemID)
        rsHistoryItemBots = dbManager.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

        If objDatabaseHelper.IsEmptyRecordset(rsHistoryItemBots) = False Then
          If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The recordset is open and ready.")
          'Attempt to delete the records
          If objDatabaseHelper.DeleteRecordsetRecords(rsHistoryItemBots, True) = False Then
            '---log errror
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The call to objDatabaseHelper.DeleteRecordsetRecords(rsHistoryItemBots, True) FAILED!", 0, 0, True)

          Else
            'records were removed successfully
            blnBotEntriesRemovedFromBotsTable = True
          End If

        Else
          If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "There are No records to remove.", 0, 0, True)
          ' No bot rows counts as success, so the caller goes on to delete the item row.
          blnBotEntriesRemovedFromBotsTable = True
        End If
      End If

    End If

GracefulExit:
    On Error Resume Next

    ' Assigned at cleanup, so every path, including jumps from the handler, returns the flag's
    ' current value.
    RemoveHistoryItemBotsFromtblHistoryItemBots = blnBotEntriesRemovedFromBotsTable

    If rsHistoryItemBots IsNot Nothing Then
      rsHistoryItemBots.Close()
      rsHistoryItemBots = Nothing
    End If

    objDatabaseHelper = Nothing

    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod())

    Exit Function

ErrorHandler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description

    Select Case intErrNum
      Case 3021, 3420, 94
        Resume Next
      Case 3024, 3044, 3078
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
      Case Else
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
        GoTo GracefulExit
    End Select


  End Function


#End Region

#Region "GetAssociatedBotsListFromString"
  ''' <summary>
  ''' Splits on single spaces and keeps the tokens that parse as Integer. For example, "3 7  x 12"
  ''' gives 3, 7 and 12, because the empty token and x fail to parse. Any exception, such as from a
  ''' Nothing input, is swallowed and the list built so far is returned. It is the reverse of
  ''' GetAssociatedBotsDatabaseString.
  ''' </summary>
  Private Function GetAssociatedBotsListFromString(strDatabaseString As String) As Generic.List(Of Integer)
    Dim lstBotIDs As New Generic.List(Of Integer)
    Try
      Dim strBotIDList() As String = strDatabaseString.Split(New Char() {" "c})
      Dim intBotID As Integer = 0
      For Each strBotID As String In strBotIDList
        If Integer.TryParse(strBotID, intBotID) = True Then
          lstBotIDs.Add(intBotID)
        End If
      Next strBotID

    Catch ex As Exception

    End Try
    Return lstBotIDs
  End Function 'GetAssociatedBots

#End Region

#Region "GetBotDatabaseString"
  ''' <summary>
  ''' Joins the IDs with single spaces and no trailing space. For example, 3, 7 and 12 give "3 7
  ''' 12", and an empty list gives an empty string. An exception, such as from a Nothing list, is
  ''' swallowed and whatever text was built is returned.
  ''' </summary>
  Private Function GetAssociatedBotsDatabaseString(lstAssociatedBots As Generic.List(Of Integer)) As String
    Dim sbAssociatedBots As New System.Text.StringBuilder
    Try
      For intIndex As Integer = 0 To lstAssociatedBots.Count - 1
        Dim intBotID As Integer = lstAssociatedBots.Item(intIndex)
        sbAssociatedBots.Append(intBotID)
        If intIndex < lstAssociatedBots.Count - 1 Then
          sbAssociatedBots.Append(" ")
        End If
      Next intIndex
    Catch ex As Exception

    End Try
    Return sbAssociatedBots.ToString
  End Function
#End Region 'GetBotDatabaseString

  ''' <summary>
  ''' Tests for a column by reading it from Fields. A missing name raises, the handler runs and the
  ''' result stays False. A missing column is therefore also written to the error log even though
  ''' the callers treat it as normal.
  ''' </summary>
  Private Function IsFieldInRecordset(strFieldName As String, rsRecordSet As DAO.Recordset) As Boolean
    On Error GoTo ErrorHandler

    IsFieldInRecordset = False
    If rsRecordSet Is Nothing Then

    Else
      Dim objField As DAO.Field = rsRecordSet.Fields(strFieldName)
      'If we reached Here then it exists
      IsFieldInRecordset = True
    End If

GracefulExit:
    On Error Resume Next
    Exit Function

ErrorHandler:
    Dim intErrNum As Integer = Err.Number
    Dim strError As String = Err.Description

    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
    FOXDiag.modDiag.MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strError)
    GoTo GracefulExit

  End Function

  ' Doubles the quote characters so a value can be placed inside a double-quoted SQL literal.
  Private Function EscapeSqlText(ByVal strValue As String) As String
    ' For example, He said "hi" becomes He said ""hi"", which reads back as the original inside a
    ' double-quoted literal.
    Return Replace(strValue, """", """""")
  End Function

#Region "CDataProjectHistoricalEntry"
  ''' <summary>
  ''' One history record. The first constructor builds it from a live queue item, with no
  ''' HistoryItemID yet and an empty StoppedDate. The second builds it from stored column values,
  ''' with QueueItemID 0.
  ''' </summary>
  Public Class CDataProjectHistoricalEntry

#Region "Private Member Variables"
    ''' <summary>
    ''' Filled from the queue item by the first constructor; entries loaded by ReadHistory get
    ''' Nothing.
    ''' </summary>
    Private mlstBotIDs As Generic.List(Of Integer)
    Private mlstBotNames As Generic.List(Of String)
    ''' <summary>
    ''' Set only by the queue-item constructor; the database constructor forces it to 0.
    ''' </summary>
    Private mintQueueItemID As Integer = 0
    ''' <summary>
    ''' Stays 0 until AddHistoryEntry stores the ID read back after the insert, which may be -1.
    ''' </summary>
    Private mintHistoryItemID As Integer = 0
    Private mstrName As String = String.Empty
    Private mstrProjectPath As String = String.Empty
    Private mstrDatabasePath As String = String.Empty
    Private mstrCreatedDate As String = String.Empty
    Private mstrStartedDate As String = String.Empty
    Private mstrStoppedDate As String = String.Empty
    ''' <summary>
    ''' Neither written to nor read from the tables in this class, so loaded entries always carry
    ''' the empty default.
    ''' </summary>
    Private mstrErrorReport As String = String.Empty
    ''' <summary>
    ''' Nothing on an enum is its zero value.
    ''' </summary>
    Private mvenmJobType As genmMgrJobType = Nothing
    Private mvenmQueueItemRunState As genmMgrQueueItemRunState
    Private mvenmSourceType As genmMgrSourceType = Nothing
    ''' <summary>
    ''' Kept as text with its percent sign. It is written and read back as a quoted string, not a
    ''' number.
    ''' </summary>
    Private mstrPercentComplete As String = "100%"
#End Region 'Private Member Variables

#Region "Public Functions"
    ''' <summary>
    ''' The queue-item constructor stores a new list made by ToList, so changes to the queue item's
    ''' collection afterward do not reach this entry.
    ''' </summary>
    Public Property BotIDs() As Generic.List(Of Integer)
      Get
        Return mlstBotIDs
      End Get
      Set(ByVal value As Generic.List(Of Integer))
        mlstBotIDs = value
      End Set
    End Property

    ''' <summary>
    ''' AddHistoryBots loops over this list. Entries built from a queue item leave it Nothing until
    ''' a caller assigns it.
    ''' </summary>
    Public Property BotNames() As Generic.List(Of String)
      Get
        Return mlstBotNames
      End Get
      Set(ByVal value As Generic.List(Of String))
        mlstBotNames = value
      End Set
    End Property

    Public Property CreatedDate() As String
      Get
        Return mstrCreatedDate
      End Get
      Set(ByVal value As String)
        mstrCreatedDate = value
      End Set
    End Property
    Public Property DatabasePath() As String
      Get
        Return mstrDatabasePath
      End Get
      Set(ByVal value As String)
        mstrDatabasePath = value
      End Set
    End Property
    Public Property ErrorReport() As String
      Get
        Return mstrErrorReport
      End Get
      Set(ByVal value As String)
        mstrErrorReport = value
      End Set
    End Property
    ''' <summary>
    ''' 0 until saved; AddHistoryEntry sets it from ReadNewHistoryItemID, which yields -1 when no ID
    ''' could be read.
    ''' </summary>
    Public Property HistoryItemID() As Integer
      Get
        Return mintHistoryItemID
      End Get
      Set(ByVal value As Integer)
        mintHistoryItemID = value
      End Set
    End Property
    Public Property JobType() As genmMgrJobType
      Get
        Return mvenmJobType
      End Get
      Set(ByVal value As genmMgrJobType)
        mvenmJobType = value
      End Set
    End Property
    Public Property Name() As String
      Get
        Return mstrName
      End Get
      Set(ByVal value As String)
        mstrName = value
      End Set
    End Property

    ''' <summary>
    ''' Holds text such as "42%". It is not parsed anywhere in this class.
    ''' </summary>
    Public Property PercentComplete() As String
      Get
        Return mstrPercentComplete
      End Get
      Set(ByVal value As String)
        mstrPercentComplete = value
      End Set
    End Property

    Public Property ProjectPath() As String
      Get
        Return mstrProjectPath
      End Get
      Set(ByVal value As String)
        mstrProjectPath = value
      End Set
    End Property
    Public Property QueueItemID() As Integer
      Get
        Return mintQueueItemID
      End Get
      Set(ByVal value As Integer)
        mintQueueItemID = value
      End Set
    End Property
    Public Property RunState() As genmMgrQueueItemRunState
      Get
        Return mvenmQueueItemRunState
      End Get
      Set(ByVal value As genmMgrQueueItemRunState)
        mvenmQueueItemRunState = value
      End Set
    End Property
    Public Property SourceType() As genmMgrSourceType
      Get
        Return mvenmSourceType
      End Get
      Set(ByVal value As genmMgrSourceType)
        mvenmSourceType = value
      End Set
    End Property

    Public Property StartDate() As String
      Get
        Return mstrStartedDate
      End Get
      Set(ByVal value As String)
        mstrStartedDate = value
      End Set
    End Property
    Public Property StoppedDate() As String
      Get
        Return mstrStoppedDate
      End Get
      Set(ByVal value As String)
        mstrStoppedDate = value
      End Set
    End Property

    ''' <summary>
    ''' Copies the queue item's fields. It leaves HistoryItemID, StoppedDate and BotNames at their
    ''' defaults, so BotNames must be assigned before AddHistoryEntry if bot rows are wanted.
    ''' ErrorReport comes from the optional argument.
    ''' </summary>
    Public Sub New(objQueueItem As CQueueItem, Optional strErrorReport As String = "")
      ' ToList makes a separate list, so the entry's bot IDs stay fixed after construction.
      Me.BotIDs = objQueueItem.BotIDs.ToList()
      Me.QueueItemID = objQueueItem.QueueItemID
      Me.Name = objQueueItem.Nickname
      Me.DatabasePath = objQueueItem.FullDataPath
      Me.ProjectPath = objQueueItem.ProjectPath
      Me.RunState = objQueueItem.QueueItemRunState
      Me.StartDate = objQueueItem.StartDate
      Me.CreatedDate = objQueueItem.CreateDate
      Me.JobType = objQueueItem.JobType
      Me.ErrorReport = strErrorReport
      Me.SourceType = objQueueItem.SourceType

      Dim intPercentComplete As Integer, intMarqueePosition As Integer, intIterations As Integer


      ' PackageServer jobs use GetProgress: a result of 42 gives "42%". Project jobs give "100%"
      ' when Finished and "0%" otherwise. Any other job type keeps the field's "100%" default.
      If Me.JobType = genmMgrJobType.PackageServer Then
        Me.PercentComplete = objQueueItem.GetProgress(intPercentComplete, intMarqueePosition, intIterations).ToString & "%"
      ElseIf Me.JobType = genmMgrJobType.Project Then
        If Me.RunState = genmMgrQueueItemRunState.Finished Then
          Me.PercentComplete = "100%"
        Else
          Me.PercentComplete = "0%"
        End If
      End If
    End Sub

    ''' <summary>
    ''' Sets every field from stored values and leaves QueueItemID at 0, since a loaded entry has no
    ''' live queue item. ReadHistory calls this with BotIDs Nothing and with BotNames Nothing when
    ''' the ID is not positive.
    ''' </summary>
    Public Sub New(intHistoryItemID As Integer, lstAssociatedBots As Generic.List(Of Integer), lstAssociatedBotNames As Generic.List(Of String), strName As String, strProjectPath As String, strDatabasePath As String, strCreateDate As String, strStartDate As String, strStoppedDate As String, venmJobType As genmMgrJobType, venmQueueItemRunState As genmMgrQueueItemRunState, venmSourceType As genmMgrSourceType, strPercentComplete As String, Optional strErrorReport As String = "")
      Me.QueueItemID = 0
      Me.HistoryItemID = intHistoryItemID
      Me.BotIDs = lstAssociatedBots
      Me.BotNames = lstAssociatedBotNames
      Me.Name = strName
      Me.ProjectPath = strProjectPath
      Me.DatabasePath = strDatabasePath
      Me.CreatedDate = strCreateDate
      Me.StartDate = strStartDate
      Me.StoppedDate = strStoppedDate
      Me.JobType = venmJobType
      Me.RunState = venmQueueItemRunState
      Me.ErrorReport = strErrorReport
      Me.SourceType = venmSourceType
      ' The value is used as given. ReadHistory passes "100%" when the column is missing or Null.
      Me.PercentComplete = strPercentComplete
    End Sub
#End Region 'Public Functions

  End Class
#End Region


End Class
#End Region 'MyClass
