' Sets one field across many records of the open recordset at once, either for every record, for
' those picked by whether LOGTEXT holds text, or for an inclusive range of record numbers, and
' then returns to the record that was current. The bulk routines raise WaitMsgLoad,
' WaitMsgProgress and WaitMsgClose so a listener can show progress, and they return 1 on success
' or -1000 on failure. Errors are written with MyPrintErr and then sent either through the FTError
' event or to the run settings' Error_Action. The Unmark wrappers clear the ADDED field by writing
' a single space through these routines, and the remaining helpers count unmarked records, detect
' an ODBC connection and clamp a record index.
Imports System.ComponentModel
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices.ComTypes
Imports VB = Microsoft.VisualBasic
Imports FOXEnum.enmDatabaseWarnings
Imports FOXEnum.enmUserSignalType
Imports FOXEnum.genmFormStyle
Imports FOXEnum.genmMsgBoxIcon
Imports FOXEnum.genmMsgBoxResult
Imports FOXEnum.genmMsgBoxStyle
Imports FOXEnum.genmOutlookObject
Imports FOXEnum.genmSort
Imports FOXEnum.genmTaggedRecordType
Imports FOXEnum.genmTraceLineColor
Imports FOXEnum.genmTraceLineType
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design
Imports MySql.Data.MySqlClient
Imports System.Data.Odbc
Imports VBA = Microsoft.VisualBasic.Strings
Imports FOXEnum.genmBulkmailOptionFieldTag
Imports FOXEnum.genmDBParamTag
Imports FOXEnum.genmEmailOptionFieldTag
Imports FOXEnum.genmPrintBarOptionFieldTag
Imports FOXEnum.genmPrintLetterOptionFieldTag
Imports FOXWin32.modWinAPI
Imports FOXLanguage.CLanguageFunctions
Imports FOXEnum.viewByType
Imports FOXEnum.genmBufferField
Imports FOXEnum.genmHistoryEventID
Imports FOXDiag

Imports Microsoft.Office.Interop.Access.Dao

Partial Public Class CEngine_Database

    ' is called when mark property has been changed

    ' is called if a RPABotRecord object has changed

    Public Delegate Sub AfterCloseDatabaseEventHandler(ByVal strTableName As String)
    Public Delegate Sub AfterMarkingRecordsEventHandler()
    Public Delegate Sub AfterOpenDatabaseEventHandler(ByVal strNewTableName As String)
    Public Delegate Sub AfterUnmarkingRecordsEventHandler()
    Public Delegate Sub BeforeCloseDatabaseEventHandler(ByVal strTableName As String)
    Public Delegate Sub BeforeMarkingRecordsEventHandler()
    Public Delegate Sub BeforeOpenDatabaseEventHandler(ByVal strOldTableName As String)
    Public Delegate Sub BeforeUnmarkingRecordsEventHandler()
    Public Delegate Sub DSNInvalidEventHandler(ByVal strDSN As String)
    Public Delegate Sub DatabaseBOFEventHandler()
    Public Delegate Sub DatabaseEOFEventHandler()
    ''' <summary>
    ''' intFlags travels with the message so the handler can choose how to present the error; the
    ''' bulk routines in this file always pass 0 for both number and flags.
    ''' </summary>
    Public Delegate Sub FTErrorEventHandler(ByVal strMsg As String, ByVal strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)
    Public Delegate Sub FTNotifyEventHandler(ByVal strMsg As String)
    ''' <summary>
    ''' btnResponse is ByRef so the handler can write the user's answer back for the raising code to
    ''' read once RaiseEvent returns.
    ''' </summary>
    Public Delegate Sub FTQueryEventHandler(ByVal strMsg As String, ByVal strMsgTitle As String, ByRef btnResponse As FOXEnum.genmMsgBoxResult, ByVal btnDefault As FOXEnum.genmMsgBoxResult)
    Public Delegate Sub LogHistoryEventHandler(ByVal venmHistoryEventID As FOXEnum.genmHistoryEventID,
                    ByVal strDescriptionParam1 As String, ByVal strDescriptionParam2 As String, ByVal strDescriptionParam3 As String,
                    ByVal strDetail1Param1 As String, ByVal strDetail1Param2 As String, ByVal strDetail1Param3 As String,
                    ByVal strDetail2Param1 As String, ByVal strDetail2Param2 As String, ByVal strDetail2Param3 As String,
                    ByVal blnVerifyFile As Boolean, ByVal strAlternatePath As String)
    Public Delegate Sub RPABotRecordUpdatedEventHandler()
    Public Delegate Sub ReadyChangeEventHandler()
    ''' <summary>
    ''' RecPtrWillChange carries the old record pointer and RecPtrChangeCompleted the new one, so a
    ''' listener can pair the two calls around a move.
    ''' </summary>
    Public Delegate Sub RecPtrChangeCompletedEventHandler(ByVal intNewRecPtr As Integer)
    Public Delegate Sub RecPtrWillChangeEventHandler(ByVal intOldRecPtr As Integer)
    Public Delegate Sub RecValChangeCompletedEventHandler(ByVal strFieldName As String, ByVal vntNewFieldVal As Object)
    Public Delegate Sub RecValWillChangeEventHandler(ByVal strFieldName As String, ByVal vntOldFieldVal As Object)
    Public Delegate Sub UpdateFieldsEventHandler()
    Public Delegate Sub WaitMsgCloseEventHandler()
    ''' <summary>
    ''' The bulk routines here raise this with a range of 1 to the record count, a visible progress
    ''' bar and bModal False.
    ''' </summary>
    Public Delegate Sub WaitMsgLoadEventHandler(ByVal strLabel As String, ByVal intMin As Integer, ByVal intMax As Integer, ByVal bShowProgBar As Boolean, ByVal bModal As Boolean)
    Public Delegate Sub WaitMsgProgressEventHandler()
    Public Delegate Sub WaitMsgRecProcessedEventHandler(ByVal intCurRec As Integer, ByVal intMaxRec As Integer)

    ' This procedure is used to update the 'Added'
    ' field of all records in the database at once
    Public Function SetFieldValForAll(ByVal strFieldName As String, ByVal vntFieldVal As Object,
                    Optional ByVal venmTargetRecords As FOXEnum.genmTaggedRecordType = enmAllTaggedRecord,
                    Optional ByVal blnIgnoreErrorObj As Boolean = False) As Integer

        ' Any runtime error jumps to L1, which returns -1000 and restores the position only when
        ' the wait box was already shown.
        On Error GoTo L1

        ' --- if recordset is nothing or database was not opened, exit with failure ---
        If (mobjRecordset Is Nothing) OrElse Not mblnIsDatabaseOpen Then
            ' -1000 is the shared failure code, also returned by the error handler, while 1 marks
            ' success.
            SetFieldValForAll = -1000
            Exit Function
        End If

        ' --- set local variables ---
        Dim intCurrentRecno As Integer = FieldVal("RECORDNMBR", False)
        ' Tracks whether the starting record has been reached; only the first record whose
        ' RECORDNMBR equals the starting number gets True as SetFieldVal's third argument, and
        ' every other record gets False.
        Dim blnRecFound As Boolean = False
        Dim intIndex As Integer
        Dim strErr As String
        ' Tells the error handler whether there is a wait box to close and a position to restore.
        Dim blnWaitShown As Boolean = False

        ' --- move to beginning of file ---
        MoveFirst(False)

        ' --- show wait box progress bar ---
        If mstrFilter = "" Then
            ' With a filter set, the progress maximum comes from the cached mintFilteredRecCount
            ' rather than a fresh record count.
            RaiseEvent WaitMsgLoad("Processing Records", 1, GetRecordCount(False), True, False)
        Else
            RaiseEvent WaitMsgLoad("Processing Records", 1, mintFilteredRecCount, True, False)
        End If
        blnWaitShown = True

        ' Every path through the body ends at MoveNext, so the loop stops once the recordset moves
        ' past its last record.
        Do While Not EOF

            RaiseEvent WaitMsgProgress()

            ' A record counts as tagged when LOGTEXT is not null and still has characters after
            ' Trim; for example, LOGTEXT of two spaces counts as untagged. Any other target value,
            ' including the default enmAllTaggedRecord, matches no case, so every record is
            ' updated.
            Select Case venmTargetRecords
                Case enmTaggedRecords
                    If (FieldValIsNull("LOGTEXT", False)) OrElse (VB.Len(FieldVal("LOGTEXT", False).ToString.Trim) <= 0) Then
                        GoTo SetFieldVal_Next
                    End If
                Case enmUnTaggedRecord
                    If Not FieldValIsNull("LOGTEXT", False) Then
                        If (VB.Len(FieldVal("LOGTEXT", False).ToString.Trim) > 0) Then
                            GoTo SetFieldVal_Next
                        End If
                    End If
            End Select

            If Not blnRecFound Then
                If CInt(FieldVal("RECORDNMBR", False)) = intCurrentRecno Then
                    blnRecFound = True  ' flag recno found
                    SetFieldVal(strFieldName, vntFieldVal, True, False)    ' don't redisplay
                Else
                    SetFieldVal(strFieldName, vntFieldVal, False, False)
                End If
            Else
                SetFieldVal(strFieldName, vntFieldVal, False, False)
            End If

' Skipped records jump here so they still advance the cursor; without it the loop would never
' leave a skipped record.
SetFieldVal_Next:
            MoveNext(False)
        Loop

        ' --- move back to original record ---
        MoveTo(intCurrentRecno, False, False)


        ' --- close wait box progress bar ---
        RaiseEvent WaitMsgClose()
        ' Success is only reported after the original record is restored and the wait box is
        ' closed.
        SetFieldValForAll = 1      ' success

        Exit Function

        ' ********************************** error handlers ***********************************
L1:
        SetFieldValForAll = -1000
        intIndex = Err.Number
        strErr = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intIndex, strErr)

        ' Resume Next keeps a second error, raised while restoring the position or closing the
        ' wait box, from stopping the cleanup and the error report that follow.
        If blnWaitShown Then
            blnWaitShown = False
            On Error Resume Next
            ' --- move back to original record and close wait box progress bar ---
            MoveTo(intCurrentRecno, False, False)
            RaiseEvent WaitMsgClose()
        End If

        ' With blnIgnoreErrorObj the error goes to FTError listeners, with the method name as the
        ' title, instead of being recorded in Error_Action.
        If blnIgnoreErrorObj = True Then
            RaiseEvent FTError(strErr, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
        Else
            mobjRunSettings.Error_Action.SetUnexpectedError(intIndex, strErr, System.Reflection.MethodInfo.GetCurrentMethod)
        End If

    End Function

    ' This procedure is used to set a field value for a specific
    ' range of records at once
    Public Function SetFieldValRange(ByVal strFieldName As String, ByVal vntFieldVal As Object,
                                     ByRef intStart As Integer, ByRef intEnd As Integer,
                                     Optional ByVal blnLoggedTextOnly As Boolean = False,
                                     Optional ByVal blnSurpressProgressBar As Boolean = False,
                                     Optional ByVal blnIgnoreErrorObj As Boolean = False) As Integer

        ' Errors jump to L0, which reports the error and returns -1000.
        On Error GoTo L0

        ' --- if recordset is nothing or database was not opened, exit with failure ---
        If (mobjRecordset Is Nothing) OrElse Not mblnIsDatabaseOpen Then
            SetFieldValRange = -1000
            Exit Function
        End If

        ' --- set local variables ---
        Dim intCurrentRecno As Integer = FieldVal("RECORDNMBR", False)
        Dim intIndex As Integer
        Dim blnRecFound As Boolean = False
        Dim intIndexRecno As Integer
        Dim strErr As String

        ' --- show wait box progress bar ---
        If Not blnSurpressProgressBar Then
            If mstrFilter = "" Then
                RaiseEvent WaitMsgLoad("Processing Records", 1, GetRecordCount(False), True, False)
            Else
                RaiseEvent WaitMsgLoad("Processing Records", 1, mintFilteredRecCount, True, False)
            End If
        End If

        ' Visits record numbers from intStart to intEnd inclusive through MoveTo, so a start of 5
        ' and an end of 7 updates records 5, 6 and 7; if the start is above the end, nothing is
        ' updated. Both ByRef arguments are left unchanged.
        For intIndexRecno = intStart To intEnd

            MoveTo(intIndexRecno, False, False)

            If Not blnSurpressProgressBar Then
                RaiseEvent WaitMsgProgress()
            End If

            ' Unlike SetFieldValForAll, LOGTEXT is not trimmed here, so a value of only spaces
            ' counts as logged text when blnLoggedTextOnly is set.
            If (Not blnLoggedTextOnly) OrElse
                (Not FieldValIsNull("LOGTEXT", False) AndAlso (VB.Len(FieldVal("LOGTEXT", False)) > 0)) Then

                If Not blnRecFound Then
                    If CInt(FieldVal("RECORDNMBR", False)) = intCurrentRecno Then
                        blnRecFound = True  ' flag recno found
                        SetFieldVal(strFieldName, vntFieldVal, True, False)    ' don't redisplay
                    Else
                        SetFieldVal(strFieldName, vntFieldVal, False, False)
                    End If
                Else
                    SetFieldVal(strFieldName, vntFieldVal, False, False)
                End If

            End If

        Next

        ' --- move back to original record ---
        MoveTo(intCurrentRecno, False, False)

        ' --- close wait box progress bar ---
        If Not blnSurpressProgressBar Then
            ' The wait box is only closed when it was opened, which keeps WaitMsgLoad and
            ' WaitMsgClose paired.
            RaiseEvent WaitMsgClose()
        End If
        SetFieldValRange = 1    ' success
        Exit Function

L0:
        SetFieldValRange = -1000
        intIndex = Err.Number
        strErr = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intIndex, strErr)

        If blnIgnoreErrorObj = True Then
            RaiseEvent FTError(strErr, System.Reflection.MethodBase.GetCurrentMethod.ToString, 0, 0)
        Else
            mobjRunSettings.Error_Action.SetUnexpectedError(intIndex, strErr, System.Reflection.MethodInfo.GetCurrentMethod)
        End If

    End Function

    ''' <summary>
    ''' Writes a single space into ADDED, which this file uses as the unmarked value, for records
    ''' whose LOGTEXT holds text; the result code of SetFieldValForAll is not checked.
    ''' </summary>
    Public Sub UnmarkAllTaggedRecords()
        On Error GoTo L0

        SetFieldValForAll("ADDED", " ", enmTaggedRecords)

        On Error Resume Next
        Exit Sub
L0:
        Dim intNum As Integer = Err.Number
        Dim strDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intNum, strDesc)

    End Sub

    ''' <summary>
    ''' Same as UnmarkAllTaggedRecords, but only for records whose LOGTEXT is null or blank.
    ''' </summary>
    Public Sub UnmarkAllUntaggedRecords()
        On Error GoTo L0

        SetFieldValForAll("ADDED", " ", enmUnTaggedRecord)

        On Error Resume Next
        Exit Sub
L0:
        Dim intNum As Integer = Err.Number
        Dim strDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intNum, strDesc)

    End Sub


    ''' <summary>
    ''' When no database is open the count is 0; otherwise the full record count and intRtn go to
    ''' GetTotalUnmarkedRecords, which produces the total.
    ''' </summary>
    Public Function UnmarkedRecords() As Integer
        ' Purpose:  Returns zero if no untagged items found, else returns
        '           total number of unmark records

        ' ** local variables **
        '   intNumRecs  - number of database records
        '   intRtn      - return code
        Dim IntNumRecs As Integer = 0
        Dim intRtn As Integer = 1
        Dim intTotal As Integer = 0

        On Error GoTo L1

        ' Set before any work so that the error path, which jumps to L0, returns 0.
        UnmarkedRecords = 0

        If (mobjRecordset Is Nothing) OrElse Not mblnIsDatabaseOpen Then
            intTotal = 0
        Else
            IntNumRecs = GetRecordCount(False)
            intTotal = GetTotalUnmarkedRecords(intRtn, IntNumRecs)
        End If

        UnmarkedRecords = intTotal

' Shared exit, reached both after normal completion and from the error handler through GoTo L0.
L0:
        On Error Resume Next
        Exit Function

L1:
        Dim lngNumber As Integer = Err.Number
        Dim strDescription As String = Err.Description

        ' The error goes to the trace only when a diagnostics object exists and tracing is on;
        ' MyPrintErr below runs in every case.
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngNumber, strDescription,
                0, enmTraceBlack, -1)
            End If
        End If

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngNumber, strDescription)

        GoTo L0

    End Function

    ''' <summary>
    ''' A start of 0 or less clears every record; a positive start with an end of 0 or less clears
    ''' only that record, so UnmarkRecords(4) touches record 4 alone; two positive values clear the
    ''' inclusive range.
    ''' </summary>
    Public Sub UnmarkRecords(Optional ByVal intStartingRecord As Integer = 0,
                                Optional ByVal intEndingRecord As Integer = 0)
        On Error GoTo L0

        If intStartingRecord > 0 Then
            If intEndingRecord > 0 Then
                SetFieldValRange("ADDED", " ", intStartingRecord, intEndingRecord)
            Else
                SetFieldValRange("ADDED", " ", intStartingRecord, intStartingRecord)
            End If
        Else
            SetFieldValForAll("ADDED", " ")
        End If

        ' Raised whether or not the clearing call succeeded, since neither return code is checked.
        RaiseEvent AfterUnmarkingRecords()

        Exit Sub

L0:
        Dim intNum As Integer = Err.Number
        Dim strDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intNum, strDesc)

        ' Continues at the statement after the one that failed, so an error in the clearing call
        ' still lets AfterUnmarkingRecords be raised.
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True only when the open database's Connect string contains "ODBC;"; it returns False
    ''' when no database is open or when reading the string fails.
    ''' </summary>
    Public Function UsingODBC() As Boolean

        On Error GoTo L1

        UsingODBC = False

        If (mobjRecordset Is Nothing) OrElse Not mblnIsDatabaseOpen Then
            Exit Function
        End If

        ' InStr is 1-based and returns 0 when the text is absent, so any match gives a positive
        ' value.
        If InStr(mobjDatabase.Connect, "ODBC;") > 0 Then
            UsingODBC = True

        End If
L0:
        On Error Resume Next
        Exit Function

L1:
        Dim lngNumber As Integer = Err.Number
        Dim strDescription As String = Err.Description

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngNumber, strDescription)
        UsingODBC = False

        GoTo L0

    End Function


    ''' <summary>
    ''' Converts a 1-based record number to a 0-based index and clamps it into range; with 10
    ''' records, 5 becomes 4, 0 becomes 0 and 11 becomes 9.
    ''' </summary>
    Private Function AdjustIndex(ByVal intIndex As Integer) As Integer
        ' records are numbered starting with zero, not 1,
        ' since Access Data Objects have the first record number as 1
        On Error GoTo L0

        AdjustIndex = intIndex - 1
        If AdjustIndex < 0 Then
            AdjustIndex = 0
        ElseIf AdjustIndex >= GetRecordCount(False) Then
            AdjustIndex = GetRecordCount(False) - 1
        End If

        Exit Function

L0:
        Dim intNum As Integer = Err.Number
        Dim strDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intNum, strDesc)
    End Function

    ''' <summary>
    ''' Passes the collection change on to UI listeners as a parameterless RPABotRecordUpdated, so
    ''' the details of what changed do not reach them.
    ''' </summary>
    Private Sub mobjRPABotRecord_RecordChanged() Handles mobjRPABotRecord.CollectionChanged
        '=========================================
        'Purpose:  Raise RPABotRecordUpdated() Event to notify the UI
        'Inputs:   none
        'Outputs:  none
        '=========================================

        RaiseEvent RPABotRecordUpdated()

    End Sub

End Class
