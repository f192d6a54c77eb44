' Carries out record and task-toggle actions for a script run against the loaded database, as part
' of CTarget_NoTarget. The record methods read a target kind and record numbers from the action's
' ExtProp, pass entered numbers through mobjEngine_Tokens, check them against mobjDataEng's
' 1-based record range, then change one record or a span. Turning a record off uses MarkRecords or
' writes "A" into the ADDED field, and turning it on uses UnmarkRecords or writes a space there.
' Problems are reported through mobjRunSettings.Error_Action instead of being thrown, and each
' method ends with the same handler that logs through mobjDiag and MyPrintErr and then resumes at
' the next statement.
Imports FOXClientLicense.modEncryption
Imports FOXThemes

Imports FOXToken_Base
Imports FOXTokens
Imports FOXProject

Imports FOXRecord
Imports FOXField
Imports FOXEngine_Base
Imports FOXCore
Imports FOXEnumeration
Imports FOXCollection

Imports FOXConstants.modConstants_ProductInfo
Imports FOXDiag.modDiag
Imports FOXEnum

Partial Public Class CTarget_NoTarget : Implements IDisposable

#Region "Variables - Mine"
#End Region


#Region "Execute Action Methods"
    '---------------------------------------------------------------
    Public Function Execute_TurnOffRecord(ByRef objAction As FOXProject.CAction) As Short
        '---------------------------------------------------------------

        'PURPOSE: Turn off the record.

        On Error GoTo ErrHandler
        ' lngRange1 and lngRange2 are Integer like intRecIndex, so any record number must fit in
        ' Integer once converted with CInt.
        Dim intRecIndex As Integer
        Dim enmAction As FOXEnum.genmTargetRecord
        Dim strSpecificRecord As String
        Dim blnOK As Boolean
        Dim strStartRecord As String
        Dim strEndRecord As String
        Dim lngRange1 As Integer
        Dim lngRange2 As Integer


        'TargetRecord specified:
        '---------------------------------
        enmAction = CInt(objAction.ExtProp.Value("TARGETRECORD"))

        ' A data engine must exist and have a non-empty DatabaseName before any record is touched,
        ' and an empty name counts the same as no engine at all.
        blnOK = True
        If mobjDataEng Is Nothing Then
            blnOK = False
        ElseIf mobjDataEng.DatabaseName = "" Then
            blnOK = False
        End If
        If blnOK = False Then
            Dim strErr As String
            strErr = "Unable to turn off "
            ' The message names the target kind so the user can see which action failed, and a
            ' value outside these six cases adds no phrase here.
            Select Case enmAction
                Case FOXEnum.genmTargetRecord.enmTargetRecord_CurrentRecord
                    strErr = strErr & "the current record"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_PreviousRecord
                    strErr = strErr & "the previous record"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_NextRecord
                    strErr = strErr & "the next record"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_AllRecords
                    strErr = strErr & "all records"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_ExactRecord
                    strErr = strErr & "the exact record"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_MarkRecords
                    strErr = strErr & "the record range"
            End Select
            strErr = strErr & " because no database is loaded."
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), strErr, False)
            ' Return Nothing in a function returning Short yields 0, and falling out through
            ' ExitHandler also returns 0, so callers learn of a failure only through Error_Action
            ' and not from the return value.
            Return Nothing
        End If


        ' enmAction was read from TARGETRECORD without the PropertyExists fallback that
        ' Execute_TurnOnRecord uses. Each branch checks its record numbers before changing
        ' anything, so a rejected action leaves every record as it was.
        Select Case enmAction

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_CurrentRecord
                '------------------------------

                mobjDataEng.MarkRecords(mobjDataEng.CurRecPtr, mobjDataEng.CurRecPtr, True)

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_PreviousRecord
                '------------------------------

                'Make sure it falls within the valid range of record
                If mobjDataEng.CurRecPtr > 1 Then
                    ' Previous and next are turned off by writing "A" straight into the ADDED
                    ' field of that one record instead of calling MarkRecords, and the same number
                    ' is given as both ends. Example: CurRecPtr 4 writes to record 3.
                    mobjDataEng.SetFieldValRange("ADDED", "A", mobjDataEng.CurRecPtr - 1, mobjDataEng.CurRecPtr - 1, False, True, False)

                Else
                    ' With CurRecPtr at 1 there is no earlier record, so nothing is written and
                    ' the action fails.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "There are no previous records to turn off.", False)
                    Return Nothing

                End If

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_NextRecord
                '------------------------------

                'Make sure it falls within the valid range of record
                If mobjDataEng.CurRecPtr < mobjDataEng.RecordCount Then
                    ' Example: with RecordCount 10 and CurRecPtr 9 record 10 is written. At
                    ' CurRecPtr 10 the test above fails and the else branch reports that there is
                    ' no next record.
                    mobjDataEng.SetFieldValRange("ADDED", "A", mobjDataEng.CurRecPtr + 1, mobjDataEng.CurRecPtr + 1, False, True, False)

                Else
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "There are no next records to turn off.", False)
                    Return Nothing
                End If

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_AllRecords
                '------------------------------

                mobjDataEng.MarkRecords(1, mobjDataEng.RecordCount, True)

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_ExactRecord
                '------------------------------

                strSpecificRecord = CStr(objAction.ExtProp.Value("SPECIFICRECORD"))
                ' The stored value may contain tokens, so it is translated to its final text
                ' first. The numeric test below applies to that translated text and not to the raw
                ' property.
                strSpecificRecord = mobjEngine_Tokens.TranslateEntireString(strSpecificRecord, False, False)

                ' IsNumeric accepts decimals, which CInt then rounds to the nearest even whole
                ' number: "2.5" becomes 2 and "3.5" becomes 4.
                If IsNumeric(strSpecificRecord) = False Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn off the record because the record number is invalid: " & " " & strSpecificRecord, False)
                    Return Nothing
                End If
                ' A number too large for Integer raises an overflow here. ErrHandler then resumes
                ' on the next line with intRecIndex still 0, and the range check below rejects
                ' that.
                intRecIndex = CInt(strSpecificRecord)

                'Make sure it falls within the valid range of record
                If intRecIndex < 1 OrElse intRecIndex > mobjDataEng.RecordCount Then
                    ' Valid numbers run from 1 to RecordCount. When RecordCount is 0, every number
                    ' is rejected.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn off the record because the record number is invalid: " & " " & CStr(intRecIndex), False)
                    Return Nothing
                Else
                    mobjDataEng.MarkRecords(intRecIndex, intRecIndex, True)
                End If


            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_MarkRecords
                '------------------------------

                strStartRecord = CStr(objAction.ExtProp.Value("MARKRECORDSTARTRECORD"))
                ' Start and end come from MARKRECORDSTARTRECORD and MARKRECORDENDRECORD, and each
                ' is translated separately. Execute_TurnOnRecord reads differently named keys for
                ' its span.
                strStartRecord = mobjEngine_Tokens.TranslateEntireString(strStartRecord, False, False)

                strEndRecord = CStr(objAction.ExtProp.Value("MARKRECORDENDRECORD"))
                strEndRecord = mobjEngine_Tokens.TranslateEntireString(strEndRecord, False, False)

                ' The checks run in a fixed order: start numeric, end numeric, start not after
                ' end, then the bounds. The first one that fails reports the problem and returns.
                If IsNumeric(strStartRecord) = False Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn off the record because the starting record number is invalid: " & " " & strStartRecord, False)
                    Return Nothing
                End If
                lngRange1 = CInt(strStartRecord)

                If IsNumeric(strEndRecord) = False Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn off the record because the ending record number is invalid: " & strEndRecord, False)
                    Return Nothing
                End If
                lngRange2 = CInt(strEndRecord)

                ' Example: start 7 and end 3 stop here. Equal values pass and act on a single
                ' record.
                If lngRange1 > lngRange2 Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn off the record because the starting record number [" & CStr(lngRange1) & "] is greater than the ending record number [" & CStr(lngRange2) & "].", False)
                    Return Nothing
                End If

                'Make sure it falls within the valid range of record
                If lngRange1 < 1 Then
                    ' Since start is already known to be no greater than end, requiring start ≥ 1
                    ' and end ≤ RecordCount keeps the whole span inside the records. Example: with
                    ' RecordCount 20, the span 5 to 25 fails on the end bound.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn off the record because the starting record number is invalid: " & " " & CStr(lngRange1), False)
                    Return Nothing
                ElseIf lngRange2 > mobjDataEng.RecordCount Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn off the record because the end record number is invalid: " & " " & CStr(lngRange2), False)
                    Return Nothing
                Else
                    ' Both ends are passed as given, in the same form used for a single record (n,
                    ' n) in the current and exact cases.
                    mobjDataEng.MarkRecords(lngRange1, lngRange2, True)
                End If


            '------------------------------
            Case Else
                '------------------------------

                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn off the record because the target record is an unexpected value.", False)
                ' Reached only when a database is loaded and TARGETRECORD holds a value none of
                ' the cases above handle.
                Return Nothing


        End Select


' Reached by falling out of the Select after a branch finishes. On Error Resume Next keeps any
' error in the exit path from jumping back into ErrHandler.
ExitHandler:
        On Error Resume Next

        Exit Function

ErrHandler:
        ' Err.Number and Err.Description are copied into locals first, because the calls below may
        ' reset Err.
        Dim lngErrNum As Integer
        Dim strErrDescription As String
        lngErrNum = Err.Number
        strErrDescription = Err.Description
        ' The trace entry is written only when a diagnostics object exists and tracing is on, but
        ' MyPrintErr runs in every case.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription, 0, FOXEnum.genmTraceLineColor.enmTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription)
        ' Resume Next continues at the statement after the one that failed, so the method keeps
        ' running. A failure partway through a branch can still let that branch's later lines run.
        Resume Next

    End Function

    '---------------------------------------------------------------
    Public Sub Execute_TurnOnAfterTask()
        '---------------------------------------------------------------

        'PURPOSE: Turn on the after task.

        On Error GoTo ErrHandler


        'Turn on the AfterTask 
        '----------------------------------
        If mobjProject.AfterTask Is Nothing Then
            ' Without an After task on the project the flag is left unchanged and the missing task
            ' is reported instead.
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), _
            "No 'After' Task found.", False)
            Exit Sub
        Else
            ' This method only sets the project flag and does not run the task itself.
            mobjProject.AfterTaskTurnedOn = True
        End If


ExitHandler:
        On Error Resume Next

        Exit Sub

' Same capture, trace, print and Resume Next handling as the record methods.
ErrHandler:
        Dim lngErrNum As Integer
        Dim strErrDescription As String
        lngErrNum = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription, 0, FOXEnum.genmTraceLineColor.enmTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription)
        Resume Next
    End Sub


    '---------------------------------------------------------------
    Public Sub Execute_TurnOnBeforeTask()
        '---------------------------------------------------------------

        'PURPOSE: Turn on the Before task.

        On Error GoTo ErrHandler


        'Turn on the BeforeTask 
        '----------------------------------
        If mobjProject.BeforeTask Is Nothing Then
            ' Without a Before task on the project the flag is left unchanged and the missing task
            ' is reported instead.
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), _
            "No 'Before' Task found.", False)
            Exit Sub
        Else
            ' This method only sets the project flag and does not run the task itself.
            mobjProject.BeforeTaskTurnedOn = True
        End If


ExitHandler:
        On Error Resume Next

        Exit Sub

' Same capture, trace, print and Resume Next handling as the record methods.
ErrHandler:
        Dim lngErrNum As Integer
        Dim strErrDescription As String
        lngErrNum = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription, 0, FOXEnum.genmTraceLineColor.enmTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription)
        Resume Next
    End Sub


    '---------------------------------------------------------------
    Public Sub Execute_TurnOnRecord(ByRef objAction As FOXProject.CAction)
        '---------------------------------------------------------------

        'PURPOSE: Turn on the record.

        On Error GoTo ErrHandler
        ' Same locals as Execute_TurnOffRecord. This method returns nothing, so failures are known
        ' only through Error_Action.
        Dim intRecIndex As Integer
        Dim enmAction As FOXEnum.genmTargetRecord
        Dim strSpecificRecord As String
        Dim blnOK As Boolean
        Dim strStartRecord As String
        Dim strEndRecord As String
        Dim lngRange1 As Integer
        Dim lngRange2 As Integer


        'Figure out what we are supposed to do.  (Set to All if it isn't flagged.)
        If objAction.ExtProp.PropertyExists("TARGETRECORD") = False Then
            ' When TARGETRECORD is absent the target defaults to all records, so an action saved
            ' without that property turns every record on.
            enmAction = FOXEnum.genmTargetRecord.enmTargetRecord_AllRecords
        Else
            ' CType converts the stored value to genmTargetRecord. A value outside the enum still
            ' converts and then reaches the Case Else below.
            enmAction = CType(objAction.ExtProp.Value("TARGETRECORD"), genmTargetRecord)
        End If


        ' The database check and message mirror Execute_TurnOffRecord, with "turn on" wording.
        blnOK = True
        If mobjDataEng Is Nothing Then
            blnOK = False
        ElseIf mobjDataEng.DatabaseName = "" Then
            blnOK = False
        End If
        If blnOK = False Then
            Dim strErr As String
            strErr = "Unable to turn on "
            Select Case enmAction
                Case FOXEnum.genmTargetRecord.enmTargetRecord_CurrentRecord
                    strErr = strErr & "the current record"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_PreviousRecord
                    strErr = strErr & "the previous record"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_NextRecord
                    strErr = strErr & "the next record"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_AllRecords
                    strErr = strErr & "all records"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_ExactRecord
                    strErr = strErr & "the exact record"
                Case FOXEnum.genmTargetRecord.enmTargetRecord_MarkRecords
                    strErr = strErr & "the record range"
            End Select
            strErr = strErr & " because no database is loaded."
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), strErr, False)
            Exit Sub
        End If


        ' The branches mirror Execute_TurnOffRecord, but they call UnmarkRecords, which takes no
        ' third argument, and previous and next write a single space into ADDED instead of "A".
        Select Case enmAction

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_CurrentRecord
                '------------------------------

                mobjDataEng.UnmarkRecords(mobjDataEng.CurRecPtr, mobjDataEng.CurRecPtr)

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_PreviousRecord
                '------------------------------

                'Make sure it falls within the valid range of record
                If mobjDataEng.CurRecPtr > 1 Then
                    ' Example: CurRecPtr 4 writes a space into ADDED for record 3. CurRecPtr 1 has
                    ' no earlier record and fails.
                    mobjDataEng.SetFieldValRange("ADDED", " ", mobjDataEng.CurRecPtr - 1, mobjDataEng.CurRecPtr - 1, False, True, False)

                Else
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "There are no previous records to turn on.", False)
                    Exit Sub

                End If

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_NextRecord
                '------------------------------

                'Make sure it falls within the valid range of record
                If mobjDataEng.CurRecPtr < mobjDataEng.RecordCount Then
                    ' Example: with RecordCount 10 and CurRecPtr 9 record 10 is written. CurRecPtr
                    ' 10 has no later record and fails.
                    mobjDataEng.SetFieldValRange("ADDED", " ", mobjDataEng.CurRecPtr + 1, mobjDataEng.CurRecPtr + 1, False, True, False)

                Else
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "There are no next records to turn on.", False)
                    Exit Sub
                End If

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_AllRecords
                '------------------------------

                mobjDataEng.UnmarkRecords(1, mobjDataEng.RecordCount)

            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_ExactRecord
                '------------------------------

                strSpecificRecord = CStr(objAction.ExtProp.Value("SPECIFICRECORD"))
                ' Translation comes before the numeric test, as in the turn-off path, so a token
                ' that resolves to a number is accepted.
                strSpecificRecord = mobjEngine_Tokens.TranslateEntireString(strSpecificRecord, False, False)

                If IsNumeric(strSpecificRecord) = False Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn on the record because the record number is invalid: " & " " & strSpecificRecord, False)
                    Exit Sub
                End If
                ' An overflow here leaves intRecIndex at 0 after Resume Next, and the range check
                ' then rejects it.
                intRecIndex = CInt(strSpecificRecord)

                'Make sure it falls within the valid range of record
                If intRecIndex < 1 OrElse intRecIndex > mobjDataEng.RecordCount Then
                    ' Valid numbers run from 1 to RecordCount, so an empty database rejects every
                    ' number.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn on the record because the record number is invalid: " & " " & CStr(intRecIndex), False)
                    Exit Sub
                Else
                    mobjDataEng.UnmarkRecords(intRecIndex, intRecIndex)
                End If


            '------------------------------
            Case FOXEnum.genmTargetRecord.enmTargetRecord_MarkRecords
                '------------------------------

                strStartRecord = CStr(objAction.ExtProp.Value("UNMARKRECORDSTARTRECORD"))
                ' The span is read from UNMARKRECORDSTARTRECORD and UNMARKRECORDENDRECORD, which
                ' are separate from the MARK keys used when turning records off.
                strStartRecord = mobjEngine_Tokens.TranslateEntireString(strStartRecord, False, False)

                strEndRecord = CStr(objAction.ExtProp.Value("UNMARKRECORDENDRECORD"))
                strEndRecord = mobjEngine_Tokens.TranslateEntireString(strEndRecord, False, False)

                ' Checks run in the same order as the turn-off path, and the first one that fails
                ' exits without unmarking anything.
                If IsNumeric(strStartRecord) = False Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn on the record because the starting record number is invalid: " & " " & strStartRecord, False)
                    Exit Sub
                End If
                lngRange1 = CInt(strStartRecord)

                If IsNumeric(strEndRecord) = False Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn on the record because the ending record number is invalid: " & strEndRecord, False)
                    Exit Sub
                End If
                lngRange2 = CInt(strEndRecord)

                ' Example: start 7 and end 3 stop here. Equal values unmark a single record.
                If lngRange1 > lngRange2 Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn on the record because the starting record number [" & CStr(lngRange1) & "] is greater than the ending record number [" & CStr(lngRange2) & "].", False)
                    Exit Sub
                End If

                'Make sure it falls within the valid range of record
                If lngRange1 < 1 Then
                    ' With start ≤ end already ensured, these two bounds keep the whole span
                    ' within 1..RecordCount. Example: start 0 fails here whatever the end is.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn on the record because the starting record number is invalid: " & " " & CStr(lngRange1), False)
                    Exit Sub
                ElseIf lngRange2 > mobjDataEng.RecordCount Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn on the record because the end record number is invalid: " & " " & CStr(lngRange2), False)
                    Exit Sub
                Else
                    ' Both ends are passed as given, in the same form as the single-record calls
                    ' (n, n) above.
                    mobjDataEng.UnmarkRecords(lngRange1, lngRange2)
                End If


            '------------------------------
            Case Else
                '------------------------------

                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), "Unable to turn on the record because the target record is an unexpected value.", False)
                ' Reached only when a database is loaded and the target value matches none of the
                ' cases.
                Exit Sub


        End Select


' Reached by falling out of the Select after a branch finishes. On Error Resume Next keeps the
' exit from re-entering ErrHandler.
ExitHandler:
        On Error Resume Next

        Exit Sub

ErrHandler:
        ' Err is copied to locals first, because the calls below may reset it.
        Dim lngErrNum As Integer
        Dim strErrDescription As String
        lngErrNum = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription, 0, FOXEnum.genmTraceLineColor.enmTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription)
        ' Resume Next continues after the failing statement instead of leaving the method.
        Resume Next
    End Sub

    '---------------------------------------------------------------
    Public Sub Execute_UnknownAction(ByRef objAction As FOXProject.CAction)
        '---------------------------------------------------------------

        'PURPOSE: Reports that the action cannot be run in this version.

        Dim strErr As String
        ' The message starts empty because the "script has been stopped" prefix below is added
        ' only in some cases, and the main text is always appended to whatever is there.
        strErr = ""

        On Error GoTo ErrHandler


        ' Any run state other than script-running adds the stopped notice, followed by a blank
        ' line, ahead of the main text.
        If mobjRunSettings.RunState <> genmRunState.enmRunState_Script_Running Then
            strErr = "The script has been stopped." & vbNewLine & vbNewLine
        End If

        ' Cursor.Current is reset to the default pointer before the error is raised.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' The product name comes from gstrPRODUCT_NAME_FOXTROT, and vbNewLine splits the message
        ' into two lines.
        strErr = strErr & "This Action cannot be run in this version of " & gstrPRODUCT_NAME_FOXTROT & "." & vbNewLine & _
                "It may have been created in a newer version."

        ' The error goes through the same Error_Action channel as the other actions, so the caller
        ' handles it the same way.
        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enmActionError_Unknown, System.Reflection.MethodBase.GetCurrentMethod(), strErr, False)


' Reached after SetError. On Error Resume Next keeps the exit from re-entering ErrHandler.
ExitHandler:
        On Error Resume Next

        Exit Sub

ErrHandler:
        ' Err is copied before tracing and printing, as in the other methods.
        Dim lngErrNum As Integer
        Dim strErrDescription As String
        lngErrNum = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription, 0, FOXEnum.genmTraceLineColor.enmTraceLineColor_Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription)
        ' Resume Next continues after the failing statement, so a failure while building the
        ' message can still let SetError run.
        Resume Next

    End Sub


#End Region


End Class
