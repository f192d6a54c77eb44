' Navigates and marks the records of the class's open DAO recordset, and lists the tables of an
' external database or workbook. The Move methods wrap the recordset's cursor moves. They keep the
' shared mblnEOF and mblnBOF flags, raise pointer-change events, and put the cursor back on a real
' record when it runs off either end. Marking writes "A" into the ADDED field through
' SetFieldValRange or SetFieldValForAll; GetTotalUnmarkedRecords walks the records with MoveTo and
' MoveNext to count those without it, and MarkedRecords subtracts that count from the total.
' LegalizeFieldType and LegalizeFieldValue map source field types and values onto DAO target types
' and fields. Each method traps errors with On Error, reports them through MyPrintErr, and then
' either continues or jumps to a cleanup label.
Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXWin32

Imports System.Threading

Imports DAO = Microsoft.Office.Interop.Access.Dao
Imports Microsoft.Office.Interop.Access.Dao.DataTypeEnum

Partial Public Class CEngine_Database
#Region "Class Level Variables"

#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Opens strFileName in a separate DAO workspace with the given connect string and returns a
    ''' comma-separated list of its table names, for example "Sheet1,Orders". blnIgnoreErrorObj
    ''' decides how failures are reported: True raises the FTError event, and False records the
    ''' error in mobjRunSettings.Error_Action.
    ''' </summary>
    Public Function GetSheetNames(ByVal strFileName As String, ByVal ConnectStr As String, Optional ByVal blnIgnoreErrorObj As Boolean = False) As String
        'note Table is synonymous with Excel Sheet
        On Error GoTo ErrHnd

        ' Preset because the error handler never assigns the result, so an error before the final
        ' assignment returns an empty string.
        GetSheetNames = ""

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                "Bef call to -> objWorkspace.OpenDatabase(" & strFileName & ", False, False, " & ConnectStr & ")")
            End If
        End If

        Dim i As Integer
        ' The workspace and database opened here are both closed at ExitProc, after success and
        ' after an error alike.
        Dim objWorkspace As DAO.Workspace = mobjDBEngine.CreateWorkspace("Temp", "ADMIN", "")
        Dim objDatabase As DAO.Database = objWorkspace.OpenDatabase(strFileName, False, False, ConnectStr)

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                "Aft call to -> objWorkspace.OpenDatabase() -> " &
                                IIf(objDatabase Is Nothing, "FAILED to Open Database (objDatabase Is NOTHING)", "SUCCESSFULLY Opened Database (objDatabase is NOT Nothing)"))
            End If
        End If

        Dim intTableCount As Integer = 0
        Dim strTables As String = ""
        ' The index i is declared outside the loop so the error handler can name the table at the
        ' index that failed.
        For i = 0 To objDatabase.TableDefs.Count - 1
            ' Attributes must equal exactly one of these three values, so a table whose attributes
            ' hold any other combination of flags is skipped entirely.
            If objDatabase.TableDefs.Item(i).Attributes = 0 _
                Or objDatabase.TableDefs.Item(i).Attributes = DAO.TableDefAttributeEnum.dbAttachedTable _
                Or objDatabase.TableDefs.Item(i).Attributes = DAO.TableDefAttributeEnum.dbAttachExclusive Then
                ' The recordset is opened only to probe that the table can be read and is not
                ' kept. A failure here jumps to ErrHnd, where error 3021 names this table.
                objDatabase.OpenRecordset(objDatabase.TableDefs.Item(i).Name)
                ' Tables whose names start with TEMP, in any letter case, are still opened and
                ' probed but are left out of the returned list.
                If Left(objDatabase.TableDefs.Item(i).Name, 4).ToUpper <> "TEMP" Then
                    If Len(strTables) > 0 Then
                        strTables = strTables & ","
                    End If
                    strTables = strTables & objDatabase.TableDefs.Item(i).Name
                    intTableCount += 1

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                            "Found TableName[" & intTableCount & "] -> '" & objDatabase.TableDefs.Item(i).Name & "'")
                        End If
                    End If
                End If
            End If
        Next i

        ' With no tables found the result is this message instead of an empty string, so a caller
        ' cannot detect "none found" by testing for empty.
        If intTableCount = 0 Then
            strTables = "No Tables or Sheets Found"
        End If

        GetSheetNames = strTables

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                "Return => '" & strTables & "'")
            End If
        End If

ExitProc:
        ' Errors while closing are ignored so that cleanup cannot re-enter ErrHnd.
        On Error Resume Next
        If objDatabase IsNot Nothing Then
            objDatabase.Close()
            objDatabase = Nothing
        End If
        If objWorkspace IsNot Nothing Then
            objWorkspace.Close()
            objWorkspace = Nothing
        End If

        Exit Function
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                "Error " & lngErrNumber & ": '" & strErrDescription & "'")
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

        ' Errors 3018 and 3343 fall out of the Select and reach ExitProc with the result still
        ' empty. Only 3021 returns into the table loop.
        Select Case lngErrNumber
            Case 3018 'Can't find installable ISAM
                If blnIgnoreErrorObj = True Then
                    RaiseEvent FTError("Invalid Database.", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, MsgBoxStyle.Exclamation)
                Else
                    mobjRunSettings.Error_Action.SetError(
                                genmActionErrorType.ferrError,
                                System.Reflection.MethodBase.GetCurrentMethod(),
                                "Invalid Database.", False)
                End If
            Case 3021 'If its corrupted            
                If blnIgnoreErrorObj = True Then
                    RaiseEvent FTError("Table '" & objDatabase.TableDefs.Item(i).Name & "' is damaged or missing.", System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, MsgBoxStyle.Exclamation)
                Else
                    mobjRunSettings.Error_Action.SetError(
                            genmActionErrorType.ferrError,
                            System.Reflection.MethodBase.GetCurrentMethod(),
                            "Table '" & objDatabase.TableDefs.Item(i).Name & "' is damaged or missing.", False)
                End If
                ' Resume Next continues at the statement after the one that failed. For a failed
                ' probe that is the TEMP-name check, so the damaged table's name is still added to
                ' the list and the scan goes on.
                Resume Next
            Case 3343 'Then MS Access into not installed on machine
                ' The DSN hint appears only when ConnectStr equals the string ConTypeToConStr
                ' gives for ODBC. Any other connect string treats 3343 like an unexpected error.
                If ConnectStr = ConTypeToConStr(genmDataSourceType.fdstODBC, False) Then
                    If blnIgnoreErrorObj = True Then
                        RaiseEvent FTError("Before this Access database can be opened, you must turn on the 'Use DSN for Access' option in the Admin Center.", "Warning", 0, MsgBoxStyle.Exclamation)
                    Else
                        mobjRunSettings.Error_Action.SetError(
                                    genmActionErrorType.ferrError,
                                    System.Reflection.MethodBase.GetCurrentMethod(),
                                    "Before this Access database can be opened, you must turn on the 'Use DSN for Access' option in the Admin Center.", False)
                    End If
                Else

                    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

                    If blnIgnoreErrorObj = True Then
                        RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
                    Else
                        mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
                    End If
                End If

            Case Else
                MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)

                If blnIgnoreErrorObj = True Then
                    RaiseEvent FTError(strErrDescription, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
                Else
                    mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod)
                End If
        End Select
        GoTo ExitProc
    End Function
    ''' <summary>
    ''' Counts records from intStartRec up to intEndRec whose ADDED field is not "A", then puts the
    ''' cursor back where it was. It moves with events off, so listeners see no pointer changes
    ''' during the scan.
    ''' </summary>
    Public Function GetTotalUnmarkedRecords(ByVal intStartRec As Integer, ByVal intEndRec As Integer) As Integer
        'NOTE: This funct is so you won't have to tag all the records prior to processing a coded procedure. 
        'All of the records LESS than intStartRec and intEndRec will NOT be marked or tagged for processing!!!

        On Error GoTo ErrHnd

        GetTotalUnmarkedRecords = 0

        Dim intCurRecHold As Integer
        ' The caller's position is saved so it can be restored after the scan has moved the
        ' cursor.
        intCurRecHold = CurRecPtr

        MoveTo(intStartRec, False, False)

        Dim intUnMarkedRec As Integer = 0
        ' Any ADDED value other than "A" counts as unmarked, including a blank or other text.
        Do While CurRecPtr <= intEndRec
            If FieldVal("ADDED", False) <> "A" Then
                intUnMarkedRec += 1
            End If
            MoveNext(False)
            ' MoveNext never leaves the cursor past the end; on EOF it steps back onto the last
            ' record. CurRecPtr then stops growing, so this flag is the only exit when intEndRec
            ' lies beyond the last record.
            If mblnEOF Then
                Exit Do
            End If
        Loop
        ' Example: with five records where only records 2 and 4 hold "A", a scan from 1 to 5
        ' counts records 1, 3 and 5 and returns 3.
        GetTotalUnmarkedRecords = intUnMarkedRec

        MoveTo(intCurRecHold, False, False)

        Exit Function
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        ' After reporting, execution resumes after the failing statement instead of leaving, so
        ' the later steps, including restoring the saved pointer, still run.
        Resume Next
    End Function
    ''' <summary>
    ''' Returns True only for the names RECORDNMBR and ADDED; ADDED is the field that the marking
    ''' methods in this class write "A" into.
    ''' </summary>
    Public Function IsProtectedField(ByVal strFieldName As String) As Boolean
        On Error GoTo ErrHnd

        IsProtectedField = False

        If strFieldName = "RECORDNMBR" Or strFieldName = "ADDED" Then
            IsProtectedField = True
        End If

ExitProc:
        On Error Resume Next
        Exit Function
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        GoTo ExitProc
    End Function    
    ''' <summary>
    ''' Chooses a DAO type for a source field type code given the source kind. Any code or source
    ''' kind that no case matches yields dbText.
    ''' </summary>
    Public Function LegalizeFieldType(ByVal venmDataSourceType As genmDataSourceType, ByVal venmFieldType As Integer) As DAO.DataTypeEnum
        'purpose is to legalize the source field type based on the target database
        'venmFieldType is the 'SOURCE' field type
        Dim strErrDescription As String
        On Error GoTo ErrHnd

        ' Preset so unmatched codes, unmatched source kinds, and the error path all return dbText.
        LegalizeFieldType = dbText

        Select Case venmDataSourceType
            Case genmDataSourceType.fdstAccess, genmDataSourceType.fdstExcel
                Select Case venmFieldType
                    ' Example: an Access or Excel source with code 4 returns dbDouble, while code
                    ' 8 matches nothing in this branch and stays dbText.
                    Case 3, 4, 5, 6, 7, 11, 16, 19, 20, 21 'number
                        LegalizeFieldType = dbDouble
                    Case 1 'byte
                        LegalizeFieldType = dbBoolean
                End Select
            ' In this branch the listed varchar codes and Case Else both give dbText, so only
            ' codes 1 and 8 change the result.
            Case genmDataSourceType.fdstVisionExclusive
                Select Case venmFieldType
                    Case 10, 18 'varchar
                        LegalizeFieldType = dbText
                    Case 1
                        LegalizeFieldType = dbBoolean
                    Case 8 'date
                        LegalizeFieldType = dbDate
                    Case Else
                        LegalizeFieldType = dbText
                End Select
        End Select

ExitProc:
        On Error Resume Next
        Exit Function
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        strErrDescription = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        GoTo ExitProc
    End Function
    ''' <summary>
    ''' Copies one field value into a target field, converting it to the target's type. When the
    ''' source value is null, it writes a type-dependent default instead.
    ''' </summary>
    Public Sub LegalizeFieldValue(ByVal objSourceField As DAO.Field, ByVal objTargetField As DAO.Field)
        'NOTE: default to text
        On Error GoTo ErrHnd

        ' The first test checks the field object itself and the second checks its value. If the
        ' object test fails, nothing is written at all.
        If IsDBNull(objSourceField) = False Then
            If IsDBNull(objSourceField.Value) = False Then
                If objSourceField.Type = dbText Then
                    ' Empty source text is written as a single space. Neither branch ever passes
                    ' an empty string to the target.
                    If objSourceField.Value = "" Then
                        objTargetField.Value = " "
                        Exit Sub
                    End If
                End If

                ' When the types already match, the value is copied unchanged and no conversion
                ' runs.
                If objSourceField.Type = objTargetField.Type Then
                    objTargetField.Value = objSourceField.Value
                    Exit Sub
                End If

                ' Conversion is chosen by the target's type. A dbBinary target and any target type
                ' not listed here are left unchanged.
                Select Case objTargetField.Type
                    Case dbBinary 'byty
                        Exit Sub
                    Case dbText
                        objTargetField.Value = CStr(objSourceField.Value)
                    Case dbDate
                        objTargetField.Value = CDate(objSourceField.Value)
                    Case dbDouble
                        objTargetField.Value = CDbl(objSourceField.Value)
                    Case dbBoolean 'bit
                        objTargetField.Value = mobjFTWin32.strBool(objSourceField.Value)
                End Select
            Else
                ' For a null source value the default is chosen by the source type, not the target
                ' type. Example: a null dbLong source writes 0, and a null dbDate source writes 1
                ' January 1900, converted by CDate.
                Select Case objSourceField.Type
                    Case dbBoolean, dbBigInt, dbCurrency, dbDecimal, dbDouble, dbFloat, dbInteger, dbLong, dbNumeric, dbSingle, dbVarBinary
                        objTargetField.Value = 0
                    Case dbDate
                        objTargetField.Value = CDate("01/01/1900")
                    Case dbTime, dbTimeStamp
                        objTargetField.Value = CDate("12:00")
                    Case Else
                        objTargetField.Value = " "
                End Select
            End If
        End If

ExitProc:
        On Error Resume Next
        Exit Sub
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        ' If a conversion throws, Resume Next skips the failed assignment, so the target keeps its
        ' previous value.
        Resume Next
    End Sub
    ''' <summary>
    ''' Writes "A" into ADDED on the records selected as tagged by SetFieldValForAll.
    ''' </summary>
    Public Sub MarkAllTaggedRecords()
        On Error GoTo ErrHnd
        
        SetFieldValForAll("ADDED", "A", genmTaggedRecordType.ftagTaggedRecords, False)

ExitProc:
        On Error Resume Next
        Exit Sub
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume ExitProc
    End Sub
    ''' <summary>
    ''' Same as MarkAllTaggedRecords, but the selection is the untagged records.
    ''' </summary>
    Public Sub MarkAllUntaggedRecords()
        On Error GoTo ErrHnd

        SetFieldValForAll("ADDED", "A", genmTaggedRecordType.ftagUntaggedRecords, False)

ExitProc:
        On Error Resume Next
        Exit Sub
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume ExitProc
    End Sub
    ''' <summary>
    ''' Derives the marked count by subtraction rather than counting "A" values directly. It returns
    ''' 0 when no recordset is open.
    ''' </summary>
    Public Function MarkedRecords() As Integer
        'NOTE: Returns the number of marked records.
        Dim intThreadID As Integer = Thread.CurrentThread.ManagedThreadId

        Dim intTotalRecords As Integer = 0
        Dim intStartingRec As Integer = 1
        Dim intEndingRec As Integer = 0
        Dim intUnmarkedRecords As Integer = 0
        Dim intMarkedRecords As Integer = 0

        On Error GoTo ErrHnd

        MarkedRecords = 0 'default

        ' Either condition alone skips the count. ExitProc still assigns intMarkedRecords, which
        ' is 0 here.
        If mobjRecordset Is Nothing Or mblnIsDatabaseOpen = False Then
            intMarkedRecords = 0
            GoTo ExitProc
        End If

        intTotalRecords = GetRecordCount(False)

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                "intTotalRecords = " & intTotalRecords, , , , , , , intThreadID)
            End If
        End If

        ' The range runs from record 1 to the total, so the whole recordset is scanned.
        ' GetTotalUnmarkedRecords restores the cursor afterwards.
        intUnmarkedRecords = GetTotalUnmarkedRecords(intStartingRec, intTotalRecords)

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                "GetTotalUnmarkedRecords(" & intStartingRec & "," & intTotalRecords & ") = " & intUnmarkedRecords, , , , , , , intThreadID)
            End If
        End If

        ' Example: 10 records with 3 unmarked gives 7 marked.
        intMarkedRecords = intTotalRecords - intUnmarkedRecords

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(),
                                "intMarkedRecords = " & intMarkedRecords, , , , , , , intThreadID)
            End If
        End If

ExitProc:
        ' The result is assigned at ExitProc, so the error path also returns intMarkedRecords,
        ' which is still 0 if the subtraction was never reached.
        MarkedRecords = intMarkedRecords

        On Error Resume Next
        Exit Function
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(),
                               lngErrNumber, strErrDescription, , genmTraceLineColor.ftcError)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        GoTo ExitProc
    End Function
    ''' <summary>
    ''' Writes "A" into ADDED for a record range, a single record, or through SetFieldValForAll, and
    ''' then raises AfterMarkingRecords.
    ''' </summary>
    Public Sub MarkRecords(Optional ByVal intStartingRecord As Integer = 0,
                            Optional ByVal intEndingRecord As Integer = 0,
                            Optional ByVal blnSupressProgressBar As Boolean = False)
        'mark the records in the database for processing
        On Error GoTo ErrHnd

        ' Example: (5, 9) marks records 5 through 9; (5, 0) marks only record 5; a start of 0 or
        ' less ignores the end value.
        If intStartingRecord > 0 Then
            If intEndingRecord > 0 Then
                SetFieldValRange("ADDED", "A", intStartingRecord, intEndingRecord, False, blnSupressProgressBar, False)
            Else
                SetFieldValRange("ADDED", "A", intStartingRecord, intStartingRecord, False, blnSupressProgressBar, False)
            End If
        Else
            ' Tag type 0 is passed here, not either of the named tagged or untagged selections
            ' used by MarkAllTaggedRecords and MarkAllUntaggedRecords.
            SetFieldValForAll("ADDED", "A", 0, False)
        End If

        ' Raised whichever branch ran. Because the handler uses Resume Next, it is also raised
        ' after a marking call that failed.
        RaiseEvent AfterMarkingRecords()

ExitProc:
        On Error Resume Next
        Exit Sub
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Moves to the first record and maintains mblnBOF and mblnEOF. When blnRaiseEvents is True,
    ''' RecPtrWillChange receives the old CurRecPtr before the move and RecPtrChangeCompleted
    ''' receives the new one after it.
    ''' </summary>
    Public Sub MoveFirst(Optional ByVal blnRaiseEvents As Boolean = False)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'move to first record in recordset
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error GoTo ErrHnd

        ' EOF is cleared first and set again only by the closed or empty checks, so after a
        ' successful move both flags are False.
        mblnEOF = False

        'if no current recordset then exit
        If mobjRecordset Is Nothing Or mblnIsDatabaseOpen = False Then
            mblnEOF = True
            mblnBOF = True
            GoTo ExitProc
        End If

        ' On an empty recordset both flags are set and no events are raised, because the move
        ' never happens.
        If IsEmpty() = True Then
            mblnBOF = True
            mblnEOF = True
            GoTo ExitProc
        End If

        If blnRaiseEvents = True Then
            RaiseEvent RecPtrWillChange(CurRecPtr)
        End If

        mblnBOF = False

        mobjRecordset.MoveFirst()

        If blnRaiseEvents = True Then
            RaiseEvent RecPtrChangeCompleted(CurRecPtr)
        End If

ExitProc:
        On Error Resume Next
        Exit Sub
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume ExitProc
    End Sub
    ''' <summary>
    ''' Moves to the last record. Unlike MoveFirst, MoveNext and MovePrevious, it does not check
    ''' IsEmpty before moving.
    ''' </summary>
    Public Sub MoveLast(Optional ByVal blnRaiseEvents As Boolean = False)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'move to last record in recordset
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error GoTo ErrHnd

        mblnBOF = False

        'if no current recordset then exit
        If mobjRecordset Is Nothing Or mblnIsDatabaseOpen = False Then
            mblnBOF = True
            mblnEOF = True
            GoTo ExitProc
        End If

        If blnRaiseEvents = True Then
            RaiseEvent RecPtrWillChange(CurRecPtr)
        End If

        mobjRecordset.MoveLast()
        ' EOF is cleared only after the move succeeds. If MoveLast fails, the handler leaves EOF
        ' as it was.
        mblnEOF = False

        If blnRaiseEvents = True Then
            RaiseEvent RecPtrChangeCompleted(CurRecPtr)
        End If

ExitProc:
        On Error Resume Next
        Exit Sub
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume ExitProc
    End Sub
    ''' <summary>
    ''' Advances one record. Running past the end sets mblnEOF, raises DatabaseEOF, and returns the
    ''' cursor to the last record, so callers must test mblnEOF rather than expect the pointer to
    ''' move off the data.
    ''' </summary>
    Public Sub MoveNext(Optional ByVal blnRaiseEvents As Boolean = False)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'move to next record in recordset
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error GoTo ErrHnd

        mblnBOF = False

        'if no current recordset then exit
        If mobjRecordset Is Nothing Or mblnIsDatabaseOpen = False Then
            mblnBOF = True
            mblnEOF = True
            GoTo ExitProc
        End If

        If IsEmpty() = True Then
            mblnBOF = True
            mblnEOF = True
            GoTo ExitProc
        End If

        If blnRaiseEvents = True Then
            RaiseEvent RecPtrWillChange(CurRecPtr)
        End If

        mobjRecordset.MoveNext()
        ' DatabaseEOF is raised whatever blnRaiseEvents is. Stepping back with MoveLast keeps
        ' CurRecPtr on a valid record, which GetTotalUnmarkedRecords relies on to stop its loop.
        If mobjRecordset.EOF Then
            mblnEOF = True

            RaiseEvent DatabaseEOF()

            mobjRecordset.MoveLast()
        Else
            mblnEOF = False
        End If

        If blnRaiseEvents = True Then
            RaiseEvent RecPtrChangeCompleted(CurRecPtr)
        End If

ExitProc:
        On Error Resume Next
        Exit Sub
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume ExitProc
    End Sub
    ''' <summary>
    ''' Steps back one record, mirroring MoveNext. Running before the first record sets mblnBOF,
    ''' raises DatabaseBOF, and returns the cursor to the first record.
    ''' </summary>
    Public Sub MovePrevious(Optional ByVal blnRaiseEvents As Boolean = False)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'move to previous record in recordset
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error GoTo ErrHnd

        mblnEOF = False

        'if no current recordset then exit
        If mobjRecordset Is Nothing Or mblnIsDatabaseOpen = False Then
            mblnBOF = True
            mblnEOF = True
            GoTo ExitProc
        End If

        If IsEmpty() = True Then
            mblnBOF = True
            mblnEOF = True
            GoTo ExitProc
        End If

        If blnRaiseEvents = True Then
            RaiseEvent RecPtrWillChange(CurRecPtr)
        End If

        mobjRecordset.MovePrevious()
        ' DatabaseBOF is raised whatever blnRaiseEvents is. Calling MoveFirst afterwards means
        ' RecPtrChangeCompleted reports the first record, not a position before it.
        If mobjRecordset.BOF Then
            mblnBOF = True

            RaiseEvent DatabaseBOF()

            mobjRecordset.MoveFirst()
        Else
            mblnBOF = False
        End If

        If blnRaiseEvents = True Then
            RaiseEvent RecPtrChangeCompleted(CurRecPtr)
        End If

ExitProc:
        On Error Resume Next
        Exit Sub
ErrHnd:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume ExitProc
    End Sub
#End Region
End Class
