' Implements script actions that need no target window: listing running processes or installed
' services into a project lookup list, moving the data engine's record pointer, hibernating the
' machine, and adding a number to a data field or a script variable. Each handler reads its
' settings from the action's ExtProp bag and expands tokens through the token engine. Problems are
' reported through mobjRunSettings.Error_Action rather than thrown, and the handler returns True
' only when it reaches its final step. The two list builders follow one path: check for a list
' with the same name, build a DataTable column by column, add one row per item, then hand the
' table to LookupLists.CreateAndAddLookupList. The increase handlers may switch the thread culture
' to parse numbers, and they restore it on their shared exit path.
Imports FOXConstants
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXProject
Imports System.Threading
Imports System.Globalization
Imports System.ServiceProcess
Imports FOXLanguage

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region "Private Property Variables"
#End Region

#Region "Action Functions"

    ''' <summary>
    ''' Execute the "Get Processes" action.
    ''' </summary>
    Public Function Execute_GetProcesses(ByRef objAction As CAction) As Boolean
        ' Any error jumps to ErrorHandler, which traces and prints it and then resumes at the
        ' statement after the one that failed, so one bad process does not end the scan.
        On Error GoTo ErrorHandler

        Dim strListName As String = String.Empty
        Dim boolReplaceFileIfExists As Boolean = False
        Dim boolIncludeDescription As Boolean = False
        Dim intCol As Integer = 0
        Dim objTable As DataTable = Nothing

        ' The status text is cleared again at ExitFunctionNow, and every early exit below goes
        ' through that label so the status is always reset.
        mobjRunSettings.UpdateExecutionStatus("Getting all processes...")
        Execute_GetProcesses = False

        If objAction Is Nothing Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Function argument has a value of NOTHING.", False)
            GoTo ExitFunctionNow
        End If

        ' Each setting is optional. A missing list name stays empty, and missing flags stay False.
        ' The list name may contain tokens, so it is expanded before it is looked up.
        With objAction.ExtProp
            If .PropertyExists("GETPROCESSESLIST") = True Then
                strListName = .Value("GETPROCESSESLIST")
                strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False)
            End If
            If .PropertyExists("GETPROCESSESREPLACE") = True Then
                boolReplaceFileIfExists = .Value("GETPROCESSESREPLACE")
            End If
            If .PropertyExists("GETPROCESSESINCLUDEDESCRIPTION") = True Then
                boolIncludeDescription = .Value("GETPROCESSESINCLUDEDESCRIPTION")
            End If
        End With

        ' A list that already has this name is rejected unless the replace flag is set. With the
        ' flag set, the old list is deleted first, and the same flag is passed again when the new
        ' list is created.
        If mobjProject.LookupLists.LookupListExists(strListName) = True Then
            If boolReplaceFileIfExists = False Then
                Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Unable to create the list because a list named " & ControlChars.Quote & strListName & ControlChars.Quote & " already exists.", False)
                GoTo ExitFunctionNow
            Else
                mobjProject.LookupLists.DeleteLookupList(strListName, True)
            End If
        End If

        objTable = New DataTable()

        ' Column positions depend on the description flag. With it off, step 3 is skipped and the
        ' table has four columns, so "Main Window Title" is at index 2 and "Start Time" at index
        ' 3. With it on, there are five columns at indices 0 to 4.
        For intCol = 1 To 5
            Dim objCol As New DataColumn()
            If intCol = 1 Then
                objCol.ColumnName = "Process ID"
            ElseIf intCol = 2 Then
                objCol.ColumnName = "Process Name"
            ElseIf intCol = 3 Then
                If boolIncludeDescription = False Then
                    ' Jumping to SkipColumn bypasses Add, so the unused DataColumn is dropped and
                    ' the column count stays at four.
                    GoTo SkipColumn
                End If
                objCol.ColumnName = "Process Description"
            ElseIf intCol = 4 Then
                objCol.ColumnName = "Main Window Title"
            ElseIf intCol = 5 Then
                objCol.ColumnName = "Start Time"
            End If
            objTable.Columns.Add(objCol)
            objCol = Nothing
SkipColumn:
        Next

        ' One row is added for each process in the snapshot that Process.GetProcesses returns when
        ' the loop starts.
        For Each prcs As Process In Process.GetProcesses
            Dim objRow As DataRow = objTable.NewRow
            ' intRowCol is the real DataRow index and is kept apart from intCol because skipping
            ' the description makes them drift. With descriptions off, intCol 4 writes to index 2
            ' and intCol 5 to index 3.
            Dim intRowCol As Integer = 0
            For intCol = 1 To 5
                Dim strValue As String = String.Empty
                If intCol = 1 Then
                    strValue = CStr(prcs.Id)
                ElseIf intCol = 2 Then
                    strValue = prcs.ProcessName
                ElseIf intCol = 3 Then
                    If boolIncludeDescription = False Then
                        ' The jump also skips the intRowCol increment, so the next value fills the
                        ' slot a description would have used.
                        GoTo SkipRowColumn
                    End If
                    ' Reading MainModule can fail for some processes. Under Resume Next a failure
                    ' leaves strValue at its empty starting value, and the row is still written.
                    On Error Resume Next
                    Dim objFileVersionInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(prcs.MainModule.FileName)
                    strValue = objFileVersionInfo.FileDescription
                    objFileVersionInfo = Nothing
                    ' Normal handling is restored so that later failures in this method reach
                    ' ErrorHandler again.
                    On Error GoTo ErrorHandler
                ElseIf intCol = 4 Then
                    strValue = prcs.MainWindowTitle
                ElseIf intCol = 5 Then
                    ' CStr formats the start time with the current thread culture. If reading
                    ' StartTime raises an error, the handler resumes at the next statement and the
                    ' cell gets the empty starting value.
                    strValue = CStr(prcs.StartTime)
                End If
                objRow.Item(intRowCol) = strValue

                intRowCol += 1
                strValue = Nothing
SkipRowColumn:
            Next
            objTable.Rows.Add(objRow)

            objRow = Nothing
            intRowCol = 0
        Next

        ' The finished table is stored as a Processes-type list. A False result is traced and
        ' reported with a localized message, and the function keeps its False return value.
        If mobjProject.LookupLists.CreateAndAddLookupList(objTable, strListName, boolReplaceFileIfExists, genmListType.Processes) = False Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "Failed to create the list with processes.", 0, genmTraceLineColor.Red, -1)
                End If
            End If
            Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_FAILEDLISTIMPORT", genmLanguage.None), False)
            GoTo ExitFunctionNow
        End If

        Execute_GetProcesses = True

ExitFunctionNow:
        ' Errors are ignored during cleanup so that resetting the status cannot re-enter
        ' ErrorHandler.
        On Error Resume Next
        objTable = Nothing
        mobjRunSettings.UpdateExecutionStatus("")
        Exit Function

ErrorHandler:
        ' Err is read into locals first, so the same number and text go to both the trace and
        ' MyPrintErr.
        Dim lngErrNum As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strError, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strError)
        ' Resume Next continues with the statement after the one that raised the error, instead of
        ' leaving the function.
        Resume Next
    End Function

    ''' <summary>
    ''' Execute the "Get Services" action.
    ''' </summary>
    Public Function Execute_GetServices(ByRef objAction As CAction) As Boolean
        ' Follows the same path as Execute_GetProcesses, but always uses a fixed four-column table
        ' with no optional columns.
        On Error GoTo ErrorHandler

        Dim strListName As String = String.Empty
        Dim boolReplaceFileIfExists As Boolean = False
        Dim intCol As Integer = 0
        Dim objTable As DataTable = Nothing

        mobjRunSettings.UpdateExecutionStatus("Getting all services...")
        Execute_GetServices = False

        If objAction Is Nothing Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Function argument has a value of NOTHING.", False)
            GoTo ExitFunctionNow
        End If

        ' GETSERVICESLIST may contain tokens and is expanded. A missing GETSERVICESREPLACE leaves
        ' replacement off.
        With objAction.ExtProp
            If .PropertyExists("GETSERVICESLIST") = True Then
                strListName = .Value("GETSERVICESLIST")
                strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False)
            End If
            If .PropertyExists("GETSERVICESREPLACE") = True Then
                boolReplaceFileIfExists = .Value("GETSERVICESREPLACE")
            End If
        End With

        ' A list with the same name is an error unless replacement is on, in which case the old
        ' list is deleted before the new one is built.
        If mobjProject.LookupLists.LookupListExists(strListName) = True Then
            If boolReplaceFileIfExists = False Then
                Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Unable to create the list because a list named " & ControlChars.Quote & strListName & ControlChars.Quote & " already exists.", False)
                GoTo ExitFunctionNow
            Else
                mobjProject.LookupLists.DeleteLookupList(strListName, True)
            End If
        End If

        objTable = New DataTable()

        ' Columns are Service Name, Display Name, Status and Type at indices 0 to 3, in the order
        ' the row loop fills them.
        For intCol = 1 To 4
            Dim objCol As New DataColumn()
            If intCol = 1 Then
                objCol.ColumnName = "Service Name"
            ElseIf intCol = 2 Then
                objCol.ColumnName = "Display Name"
            ElseIf intCol = 3 Then
                objCol.ColumnName = "Status"
            ElseIf intCol = 4 Then
                objCol.ColumnName = "Type"
            End If
            objTable.Columns.Add(objCol)

            objCol = Nothing
        Next

        ' ServiceController.GetServices returns the machine's services except device-driver
        ' services, one row each.
        For Each srvc As ServiceController In ServiceController.GetServices

            Dim objRow As DataRow = objTable.NewRow
            ' No column is ever skipped here, so intRowCol always equals intCol minus 1.
            Dim intRowCol As Integer = 0
            For intCol = 1 To 4
                Dim strValue As String = String.Empty
                If intCol = 1 Then
                    strValue = srvc.ServiceName
                ElseIf intCol = 2 Then
                    strValue = srvc.DisplayName
                ElseIf intCol = 3 Then
                    ' Status and ServiceType are stored as their enum names, for example "Running"
                    ' or "Win32OwnProcess".
                    strValue = srvc.Status.ToString
                ElseIf intCol = 4 Then
                    strValue = srvc.ServiceType.ToString
                End If
                objRow.Item(intRowCol) = strValue

                intRowCol += 1
                strValue = Nothing
            Next
            objTable.Rows.Add(objRow)

            objRow = Nothing
            intRowCol = 0
        Next

        ' The table is stored as a Services-type list. A failure is traced and reported with the
        ' same localized message that the process list uses.
        If mobjProject.LookupLists.CreateAndAddLookupList(objTable, strListName, boolReplaceFileIfExists, genmListType.Services) = False Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "Failed to create the list with services.", 0, genmTraceLineColor.Red, -1)
                End If
            End If
            Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_REGULAREXPRESSION_FAILEDLISTIMPORT", genmLanguage.None), False)
            GoTo ExitFunctionNow
        End If

        Execute_GetServices = True

ExitFunctionNow:
        ' Errors are ignored during cleanup so that clearing the status cannot re-enter
        ' ErrorHandler.
        On Error Resume Next
        objTable = Nothing
        mobjRunSettings.UpdateExecutionStatus("")
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strError, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strError)
        ' Execution continues after the failing statement, so a single bad service does not stop
        ' the rest of the scan.
        Resume Next
    End Function

    ''' <summary>
    ''' Goto a specific record in a database.
    ''' </summary>
    ''' <param name="objAction">The action object which contains properties and understands how to execute it.</param>
    ''' <returns>"True" if it works.</returns>
    ''' <remarks>This will only work if an actual data file is loaded.</remarks>
    Public Function Execute_GoToRecord(ByRef objAction As CAction) As Boolean
        ' strNewRecord holds the raw text for the "Record" choice, and lngNewRecord holds its
        ' converted record number. boolOn and boolOff select a constrained search for turned-on or
        ' turned-off records.
        Dim strNewRecord As String
        Dim lngNewRecord As Integer
        Dim lngOriginal As Integer
        Dim boolOn As Boolean
        Dim boolOff As Boolean

        ' Any error records an unexpected error and then falls off the end of the function, so the
        ' result stays False.
        On Error GoTo ErrorHandler

        Execute_GoToRecord = False

        ' The action, the data engine and the variables object must all be set before any record
        ' move is tried.
        If objAction Is Nothing OrElse mobjDataEng Is Nothing OrElse mobjVariables Is Nothing Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Function argument has a value of NOTHING.", False)
            Exit Function
        End If

        'Verify a database is open. We can't go to record of nothing.
        If mobjDataEng.Database Is Nothing Then
            ' A missing database and an empty database path are both reported as NoDatabase, with
            ' no message text.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.NoDatabase, System.Reflection.MethodBase.GetCurrentMethod, "", False)
            Exit Function
        End If
        If mobjDataEng.DatabasePath.Trim = "" Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.NoDatabase, System.Reflection.MethodBase.GetCurrentMethod, "", False)
            Exit Function
        End If

        ' lngOriginal keeps the starting position. A failed constrained search moves back to it,
        ' and it is also passed to MarkRecords at the end.
        lngOriginal = mobjDataEng.CurRecPtr

        With objAction

            'Find out if we are going to the first, next, previous, last, or a record number.
            Select Case CType(.ExtProp.Value(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordRecord)), genmGoToRecRecord)
                ' The ExtProp value is cast to genmGoToRecRecord to choose the move. Moves made
                ' while stepping through a search pass False, and the final positioning passes
                ' True.
                Case genmGoToRecRecord.First
                    mobjDataEng.MoveFirst(True)
                Case genmGoToRecRecord.Previous
                    ' Records are numbered from 1, so Previous is only attempted above record 1.
                    ' Otherwise the else branch records that there are no more records, and
                    ' execution still continues to the mark step.
                    If mobjDataEng.CurRecPtr > 1 Then
                        boolOn = False
                        boolOff = False
                        ' WithConst turns a constraint on, and WithOn then chooses turned-on
                        ' records (True) or turned-off records (False). If WithConst is missing or
                        ' False, both flags stay False and a plain move is made.
                        If .ExtProp.PropertyExists(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordWithConst)) Then
                            If CBool(.ExtProp.Value(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordWithConst))) Then
                                If CBool(.ExtProp.Value(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordWithOn))) Then
                                    boolOn = True
                                Else
                                    boolOff = True
                                End If
                            End If
                        End If

                        'Move to the previous record
                        If boolOn = False AndAlso boolOff = False Then
                            'There is no constraint on which record to move to.
                            mobjDataEng.MovePrevious(True)
                        Else

                            'There is some record constraints so we have to manually look for the previous record.
                            If boolOn = True Then
                                'We want to move to a turned on record.
                                Do
                                    ' Steps back one record at a time. It stops at record 1 or at
                                    ' the first record whose ADDED field is blank, which this code
                                    ' treats as turned on.
                                    If mobjDataEng.CurRecPtr <= 1 Then
                                        Exit Do
                                    End If
                                    mobjDataEng.MovePrevious(False)
                                    If CStr(mobjDataEng.FieldVal("ADDED", False)).Trim = "" Then Exit Do
                                Loop

                                ' The test is repeated because the loop can also stop at record 1
                                ' without a match. For example, from record 5 with records 4 to 1
                                ' all holding "A", the loop ends at 1, the test fails, and the
                                ' pointer goes back to 5.
                                If CStr(mobjDataEng.FieldVal("ADDED", False)).Trim = "" Then
                                    'We successfully found the previous turned on record.
                                    mobjDataEng.MoveTo(mobjDataEng.CurRecPtr, True, False)
                                Else
                                    'We couldn't find a previous turned on record.
                                    mobjDataEng.MoveTo(lngOriginal, False, False)
                                    ' The pointer has already been moved back to lngOriginal
                                    ' before this error is recorded, so a failed search leaves the
                                    ' position unchanged.
                                    Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Unable to move to the previous turned on record." & vbCrLf & "All previous records are turned off.", False)
                                End If
                            ElseIf boolOff = True Then
                                'We want to move to a turned off record.
                                Do
                                    ' Same backward scan, but it matches an ADDED value of "A" in
                                    ' either case, which this code treats as turned off.
                                    If mobjDataEng.CurRecPtr <= 1 Then
                                        Exit Do
                                    End If
                                    mobjDataEng.MovePrevious(False)
                                    If CStr(mobjDataEng.FieldVal("ADDED", False)).ToUpper = "A" Then Exit Do
                                Loop

                                ' The ADDED value is checked again to tell a real match apart from
                                ' the loop simply reaching record 1.
                                If CStr(mobjDataEng.FieldVal("ADDED", False)).ToUpper = "A" Then
                                    'We successfully found the previous turned off record.
                                    mobjDataEng.MoveTo(mobjDataEng.CurRecPtr, True, False)
                                Else
                                    'We couldn't find a previous turned off record.
                                    mobjDataEng.MoveTo(lngOriginal, False, False)
                                    Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Unable to move to the previous turned off record." & vbCrLf & "All previous records are turned on.", False)
                                End If
                            End If
                        End If
                    Else
                        Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Unable to move to the previous record." & vbCrLf & "There are no more records.", False)
                    End If
                Case genmGoToRecRecord.Nxt
                    ' Next is only attempted while the pointer is below RecordCount, which is the
                    ' number of the last record.
                    If mobjDataEng.CurRecPtr < mobjDataEng.RecordCount Then
                        boolOn = False
                        boolOff = False
                        If .ExtProp.PropertyExists(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordWithConst)) Then
                            If CBool(.ExtProp.Value(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordWithConst))) Then
                                If CBool(.ExtProp.Value(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordWithOn))) Then
                                    boolOn = True
                                Else
                                    boolOff = True
                                End If
                            End If
                        End If

                        'Move to the next record
                        If boolOn = False AndAlso boolOff = False Then
                            'There is no constraint on which record to move to.
                            mobjDataEng.MoveNext(True)
                        Else

                            'There is some record constraints so we have to manually look for the next record.
                            If boolOn = True Then
                                'We want to move to a turned on record.
                                Do
                                    ' The forward scan stops at RecordCount, so it never steps
                                    ' past the last record.
                                    If mobjDataEng.CurRecPtr >= mobjDataEng.RecordCount Then Exit Do
                                    mobjDataEng.MoveNext(False)
                                    If CStr(mobjDataEng.FieldVal("ADDED", False)).Trim = "" Then Exit Do
                                Loop

                                ' For example, starting at record 3 of 6 with records 4 to 6 all
                                ' holding "A", the scan ends at 6 with no blank ADDED, and the
                                ' pointer is restored to 3.
                                If CStr(mobjDataEng.FieldVal("ADDED", False)).Trim = "" Then
                                    'We successfully found the next turned on record.
                                    mobjDataEng.MoveTo(mobjDataEng.CurRecPtr, True, False)
                                Else
                                    'We couldn't find a next turned on record.
                                    mobjDataEng.MoveTo(lngOriginal, False, False)
                                    Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Unable to move to the next turned on record." & vbCrLf & "All next records are turned off.", False)
                                End If
                            ElseIf boolOff = True Then
                                'We want to move to a turned off record.
                                Do
                                    ' Forward scan for a turned-off record; "a" and "A" both match
                                    ' because the value is upper-cased first.
                                    If mobjDataEng.CurRecPtr >= mobjDataEng.RecordCount Then Exit Do
                                    mobjDataEng.MoveNext(False)
                                    If CStr(mobjDataEng.FieldVal("ADDED", False)).ToUpper = "A" Then Exit Do
                                Loop

                                ' The value is checked again after the loop because the loop may
                                ' have stopped at the last record without finding "A".
                                If CStr(mobjDataEng.FieldVal("ADDED", False)).ToUpper = "A" Then
                                    'We successfully found the next turned off record.
                                    mobjDataEng.MoveTo(mobjDataEng.CurRecPtr, True, False)
                                Else
                                    'We couldn't find a next turned off record.
                                    mobjDataEng.MoveTo(lngOriginal, False, False)
                                    Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Unable to move to the next turned off record." & vbCrLf & "All next records are turned on.", False)
                                End If
                            End If
                        End If
                    Else
                        ' The pointer is already on the last record, so nothing moves, and only
                        ' the error is recorded.
                        Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Unable to move to the next record." & vbCrLf & "There are no more records.", False)
                    End If
                Case genmGoToRecRecord.Last
                    ' First and Last move without any range check or on/off constraint.
                    mobjDataEng.MoveLast(True)
                Case genmGoToRecRecord.Record
                    strNewRecord = CStr(.ExtProp.Value(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordNumber)))
                    ' The token-expanded text is assigned to an Integer, so it is converted
                    ' implicitly. Text that cannot convert raises an error, which goes to
                    ' ErrorHandler.
                    lngNewRecord = mobjEngine_Tokens.TranslateEntireString(strNewRecord, False, False)
                    If Not IsNumeric(lngNewRecord) Then
                        Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "The Action failed. Record number must be numeric.", False)
                        Exit Function
                    End If

                    ' The valid range is 1 to RecordCount inclusive. For example, with 10 records,
                    ' both 0 and 11 are rejected and the function returns False.
                    If lngNewRecord < 1 OrElse lngNewRecord > mobjDataEng.RecordCount Then
                        Me.mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "The Action failed. Record number " & lngNewRecord & " does not exist.", False)
                        Exit Function
                    End If
                    mobjDataEng.MoveTo(lngNewRecord, True, False)
            End Select

            'If the mark record(s) on exit was turned on mark records.
            If .ExtProp.PropertyExists(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordMark)) = True Then
                ' Marking happens after every kind of move, including a failed constrained search,
                ' and always starts from the saved original position.
                If CBool(.ExtProp.Value(mobjConst.GetConst(CConstants.genm.constExtActnProp_GoToRecordMark))) = True Then
                    mobjDataEng.MarkRecords(lngOriginal, 0, True)
                End If
            End If

        End With

        'If we made it this far, then we've succeeded.
        Return True

' The error is recorded as unexpected. No Resume follows, so the function ends with its False
' result.
ErrorHandler:
        mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod)
    End Function

    ''' <summary>
    ''' Execute a "Hibernate a computer" action.
    ''' </summary>
    Public Function Execute_Hibernate(ByRef objAction As CAction) As Boolean
        On Error GoTo ErrorHandler

        ' The managed thread id tags the enter and exit trace lines, so they can be matched up in
        ' the trace.
        Dim lngThreadId As Integer = Thread.CurrentThread.ManagedThreadId
        Dim boolForce As Boolean = False
        Dim boolExecuteHibernate As Boolean = False
        Dim strMsg As String = String.Empty

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Normal, lngThreadId)
            End If
        End If

        ' FORCE is read before anything else and passed unchanged as the second argument to
        ' SetSuspendState.
        boolForce = objAction.ExtProp.Value("FORCE")

        Execute_Hibernate = False

        With objAction.ExtProp
            ' With ONLYIFRUNNING set, hibernation happens only while the run state is Started.
            ' Otherwise the user is told it would have happened, in a message titled with the
            ' action's display name, and the result stays False.
            If CBool(.Value("ONLYIFRUNNING")) = True Then
                If mobjRunSettings.RunState = genmRunState.Started Then
                    boolExecuteHibernate = True
                Else
                    boolExecuteHibernate = False
                End If
            Else
                boolExecuteHibernate = True
            End If
        End With

        If boolExecuteHibernate = False Then
            'A hibernate would have occured if the application was running, but it wasn't.
            strMsg = mobjLanguage.Lang("ACTIONFORM_HIBERNATE_WOULDHAVEIFRUNNING", genmLanguage.None)
            MsgBox(strMsg, MsgBoxStyle.Information, mobjActionDefs.RetrieveActionNameFromActionType(objAction.ActionType))
            GoTo ExitFunctionNow
        End If

        'Execute the hibernate.
        Execute_Hibernate = SetSuspendState(System.Windows.Forms.PowerState.Hibernate, boolForce, False)

        'We put this line AFTER we issue the hibernate command because after this line, the project stops executing so this line won't work if we run it before doing the hibernate.
        'Also, because of the hibernate, we want to wait for our command to complete before aborting the script.  That's why this line is after the hibernate process.
        mobjAbort.AbortScript(genmAbortCondition.Success, False)
        ' The result of SetSuspendState is already the return value, so the abort and this notice
        ' run whether or not that call reported success.
        MsgBox(mobjLanguage.Lang("TARGET_NONE_HIBERNATE_WARNING_SCRIPTSTOPPED", genmLanguage.None), MsgBoxStyle.Information, gstrPRODUCT_NAME_FOXTROT)

ExitFunctionNow:
        ' Errors are ignored on exit so that writing the exit trace cannot loop back into
        ' ErrorHandler.
        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.Normal, lngThreadId)
            End If
        End If
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strError As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strError, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strError)
        ' Resume Next continues after the failing statement, so a failure before the hibernate
        ' call can still fall through to it.
        Resume Next
    End Function

    ''' <summary>
    ''' Increase a field.
    ''' </summary>
    Public Function Execute_IncreaseField(ByRef objAction As CAction) As Boolean
        ' The handler records an unexpected error and jumps to ExitFunctionNow, which restores the
        ' thread culture.
        On Error GoTo ErrorHandler

        Dim strVariable As String = String.Empty
        Dim strValue As String = String.Empty
        Dim strNumber As String = String.Empty
        Dim dblNumber As Double = 0
        Dim objOriginalCulture As CultureInfo = Nothing
        Dim boolIsCultureMismatch As Boolean = False

        Execute_IncreaseField = False

        ' The culture is saved before anything can change it, so both the inline restore and the
        ' exit path put back the same value.
        objOriginalCulture = Thread.CurrentThread.CurrentCulture

        ' FIELD is trimmed and translated down to its last token. That token's first two
        ' characters must match the field-token prefix constant.
        strVariable = CType(objAction.ExtProp.Value("FIELD"), String).Trim
        strVariable = mobjEngine_Tokens.TranslateDownToLastToken(strVariable)

        If Left(strVariable, 2) = CStr(mobjConst.GetConst(CConstants.genm.constTokenPrefix_Field)) Then
            ' Mid removes the two-character prefix and one closing character. For a 10-character
            ' token, it keeps characters 3 to 9, which is 7 characters.
            strVariable = Mid(strVariable, 3, Len(strVariable) - 3)
            ' The inner name is translated again, so a field name built from tokens resolves to
            ' the actual field, which must then exist in the data engine.
            strVariable = mobjCore.TranslateEntireString(strVariable).Trim

            If mobjDataEng.FieldExists(strVariable) = False Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidField, System.Reflection.MethodBase.GetCurrentMethod, strVariable, False)
                GoTo ExitFunctionNow
            End If
        Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Invalid Destination.", False)
            ' This path leaves directly rather than through ExitFunctionNow; the culture has not
            ' been changed yet at this point.
            Exit Function
        End If

        strValue = CStr(objAction.ExtProp.Value("INCREMENTBY"))
        ' An increment whose raw text contains "[?" is parsed with en-US after token expansion.
        ' For example, "1.5" then reads as one and a half even when the thread culture uses a
        ' comma decimal.
        If strValue.Contains("[?") = True Then
            boolIsCultureMismatch = True
        End If
        strValue = mobjEngine_Tokens.TranslateEntireString(strValue, False, False)
        ' IsNumeric checks the expanded text under the current thread culture, before any switch
        ' to en-US.
        If Not IsNumeric(strValue) Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "The increment value must be numeric.", False)
            GoTo ExitFunctionNow
        End If
        If boolIsCultureMismatch = True Then
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US")
            dblNumber = CDbl(strValue)
            Thread.CurrentThread.CurrentCulture = objOriginalCulture
        Else
            dblNumber = CDbl(strValue)
        End If

        ' A blank field counts as 0, so the first increase on an empty field just stores the
        ' increment. Text that is neither blank nor numeric stops the action.
        strNumber = mobjDataEng.FieldVal(strVariable, False).ToString
        If strNumber.Trim = String.Empty Then
            strNumber = "0"
        Else
            If Not IsNumeric(strNumber) Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "The field value is not numeric.", False)
                GoTo ExitFunctionNow
            End If
        End If

        ' The field text is parsed with the current culture. For example, a field holding "10"
        ' with an increment of "2.5" becomes 12.5.
        dblNumber = CDbl(strNumber) + dblNumber

        ' The sum is written back as a Double, and the result is only True once this write has
        ' returned.
        mobjDataEng.SetFieldVal(strVariable, dblNumber, True, False)
        Execute_IncreaseField = True

ExitFunctionNow:
        ' The culture is restored here as well because an error raised while it was switched to
        ' en-US would skip the inline restore.
        On Error Resume Next
        If Not objOriginalCulture Is Nothing Then
            Thread.CurrentThread.CurrentCulture = objOriginalCulture
        End If
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strError As String = Err.Description
        mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strError, System.Reflection.MethodBase.GetCurrentMethod)
        ' Going to ExitFunctionNow rather than resuming makes sure the culture is restored and the
        ' result stays False after any unexpected error.
        GoTo ExitFunctionNow
    End Function

    ''' <summary>
    ''' Increase a variable.
    ''' </summary>
    Public Function Execute_IncreaseVariable(ByRef objAction As CAction) As Boolean
        ' Follows the same steps as Execute_IncreaseField, but targets a script variable and uses
        ' that variable's own culture to read its current value.
        On Error GoTo ErrorHandler

        Dim strVariable As String = String.Empty
        Dim strValue As String = String.Empty
        Dim strNumber As String = String.Empty
        Dim dblNumber As Double = 0
        Dim dblOriginalNumber As Double = 0
        Dim dblNewNumber As Double = 0
        Dim objOriginalCulture As CultureInfo = Nothing
        Dim boolIsCultureMismatch As Boolean = False
        Dim objVariable As CVariable = Nothing

        Execute_IncreaseVariable = False

        objOriginalCulture = Thread.CurrentThread.CurrentCulture

        strVariable = CType(objAction.ExtProp.Value("VARIABLE"), String).Trim
        strVariable = mobjEngine_Tokens.TranslateDownToLastToken(strVariable)

        ' The token left after translation must start with the variable-token prefix constant; any
        ' other destination is rejected.
        If Left(strVariable, 2) = CStr(mobjConst.GetConst(CConstants.genm.constTokenPrefix_Variable)) Then
            ' The prefix and the closing character are stripped as in the field case, and the
            ' result is translated and trimmed to give the variable name.
            strVariable = Mid(strVariable, 3, Len(strVariable) - 3)
            strVariable = mobjCore.TranslateEntireString(strVariable).Trim

            If mobjVariables.VariableExists(strVariable) = False Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidVariable, System.Reflection.MethodBase.GetCurrentMethod, strVariable, False)
                GoTo ExitFunctionNow
            End If
        Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "Invalid Destination.", False)
            Exit Function
        End If

        strValue = CStr(objAction.ExtProp.Value("INCREMENTBY"))
        ' The "[?" check looks at the raw text before expansion and decides whether the increment
        ' is parsed with en-US.
        If strValue.Contains("[?") = True Then
            boolIsCultureMismatch = True
        End If
        strValue = mobjEngine_Tokens.TranslateEntireString(strValue, False, False)
        If Not IsNumeric(strValue) Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "The increment value must be numeric.", False)
            GoTo ExitFunctionNow
        End If
        If boolIsCultureMismatch = True Then
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US")
            dblNumber = CDbl(strValue)
            Thread.CurrentThread.CurrentCulture = objOriginalCulture
        Else
            dblNumber = CDbl(strValue)
        End If

        ' The variable is looked up again by name to read its value and culture. A blank value
        ' counts as 0, and non-numeric text stops the action.
        objVariable = mobjVariables.VariableByName(strVariable)
        strNumber = objVariable.Value(True).ToString
        If strNumber.Trim = String.Empty Then
            strNumber = "0"
        Else
            If Not IsNumeric(strNumber) Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.InvalidArgument, System.Reflection.MethodBase.GetCurrentMethod, "The variable value is not numeric.", False)
                GoTo ExitFunctionNow
            End If
        End If

        'Convert the ideal variable number into the culture variable which increases the value of the variable.
        If objVariable.Culture <> genmCulture.None Then
            ' A variable whose culture is not None has its current text parsed with that culture's
            ' code from the language definitions. For example, under a comma-decimal culture "3,5"
            ' reads as 3.5, and an increment of 1 gives 4.5.
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(objVariable.Culture).CultureCode)
            dblOriginalNumber = CDbl(strNumber)
            Thread.CurrentThread.CurrentCulture = objOriginalCulture
        Else
            dblOriginalNumber = CDbl(strNumber)
        End If

        ' Both parsed values are plain Doubles, so the sum does not depend on either culture.
        dblNewNumber = dblOriginalNumber + dblNumber

        ' The new value is passed as a Double, and any formatting of it is left to
        ' SetVariableValue.
        mobjVariables.SetVariableValue(strVariable, dblNewNumber, True)
        Execute_IncreaseVariable = True

ExitFunctionNow:
        On Error Resume Next
        ' The culture is restored here too, covering an error raised while the variable's culture
        ' or en-US was active.
        If Not objOriginalCulture Is Nothing Then
            Thread.CurrentThread.CurrentCulture = objOriginalCulture
        End If

        If Not objVariable Is Nothing Then
            ' The local reference is cleared on every path through the exit label.
            objVariable = Nothing
        End If

        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strError As String = Err.Description
        mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strError, System.Reflection.MethodBase.GetCurrentMethod)
        ' Jumping to ExitFunctionNow restores the culture and leaves the result False after any
        ' unexpected error.
        GoTo ExitFunctionNow
    End Function


#End Region

End Class
