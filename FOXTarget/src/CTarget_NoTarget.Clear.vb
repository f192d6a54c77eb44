#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports System.ComponentModel.DataAnnotations
Imports System.IO.Ports
Imports System.Reflection
Imports FOXBrowser
Imports FOXCollection
Imports FOXConstants
Imports FOXCore
Imports FOXDiag
Imports FOXEncrypt.CEncrypt
Imports FOXEncryption
Imports FOXEncryptionHelper
Imports FOXEnum
Imports FOXLanguage
Imports FOXProject
Imports FOXTimer
Imports FOXTokens
Imports FOXWin32
Imports FOXWin32API


#End Region

#Region " CTarget "

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region "Properties"

#Region " References "


#End Region

#End Region

#Region " IDisposable "


#End Region

#Region "Functions"

#Region "Actions"

#Region "ClearField"

    ''' <summary>
    '''     Clears fields of the loaded database for the selected records.
    ''' </summary>
    ''' <param name="objAction"> The action object. </param>
    ''' <returns>[BOOLEAN] Returns true if the function was completed successfully, returns false otherwise.</returns>
    Public Function Execute_ClearField(ByRef objAction As CAction) As Boolean

        '**************************************************************************************************
        ' Execute_ClearField
        '
        ' This function clears the specified fields of the loaded database.
        '
        ' Returns: Boolean - True on success, False otherwise
        '
        '**************************************************************************************************

        ' The OnError statement below initiates a global error handler for this function or subroutine.
        ' It is only necessary when there is no Try/Catch block in the procedure.
        On Error GoTo ERROR_HANDLER

        ' Every path that jumps to CLEAN_UP before the end leaves the result False. True is set
        ' only after both Select blocks complete.
        Execute_ClearField = False
        Dim clearType As genmClearFieldClearType
        Dim targetRecord As genmClearFieldTargetRecord
        Dim fieldName As String = ""
        Dim startRecord As String = ""
        Dim endRecord As String = ""
        Dim blnSkip As Boolean = False
        Dim intStartRecord As Integer = 0
        Dim intEndRecord As Integer = 0
        Dim intFieldCount As Integer = 0
        Dim intField As Integer = 0
        Dim intIndex As Integer = 0
        Dim strMsg As String = ""

        ' Needed input validation
        If objAction Is Nothing Then
            strMsg = "The action is NOTHING!"
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The action is NOTHING!", 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), strMsg, False)
            GoTo CLEAN_UP
        End If

        If mobjDataEng Is Nothing Then
            strMsg = "The mobjDataEng is NOTHING!"
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), strMsg, 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), strMsg, False)
            GoTo CLEAN_UP
        End If

        ' A field count of zero or less is taken to mean no table is loaded. This check comes
        ' before any parameter is read, so nothing is cleared.
        intFieldCount = mobjDataEng.FieldCount(False)
        If intFieldCount <= 0 Then
            strMsg = "There is no database loaded."
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "There is no database loaded.", 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
            ' The trace gets the fixed English text, while the action error uses the language
            ' lookup.
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_ACTION_CLEARFIELD_NODATABASE", genmLanguage.genmLang_Default), False)
            GoTo CLEAN_UP
        End If

        ' Obtain the required parameters.
        With objAction
            ' All four parameters are read before any of them is validated. The start and end
            ' strings are used only by the Specific and Range targets.
            clearType = CType(.ExtProp.Value(CStr(mobjConst.GetConst(CConstants.genm.CLEARFIELD_CLEARTYPE))), genmClearFieldClearType)
            targetRecord = CType(.ExtProp.Value(CStr(mobjConst.GetConst(CConstants.genm.CLEARFIELD_TARGETRECORD))), genmClearFieldTargetRecord)
            startRecord = CStr(.ExtProp.Value(CStr(mobjConst.GetConst(CConstants.genm.CLEARFIELD_STARTRECORD))))
            endRecord = CStr(.ExtProp.Value(CStr(mobjConst.GetConst(CConstants.genm.CLEARFIELD_ENDRECORD))))
        End With

        ' Determine the range of records to clear.
        Select Case targetRecord
            ' Records are numbered from 1, so All covers 1 through RecordCount.
            Case genmClearFieldTargetRecord.genmCFTR_All
                intStartRecord = 1
                intEndRecord = mobjDataEng.RecordCount

            Case genmClearFieldTargetRecord.genmCFTR_Current
                intStartRecord = mobjDataEng.CurRecPtr
                intEndRecord = intStartRecord

            ' Specific and Range are validated the same way. Both expressions must translate to
            ' whole numbers with 1 <= start <= end. So "5" and "5" clears record 5 alone, and "3"
            ' and "7" clears five records.
            Case genmClearFieldTargetRecord.genmCFTR_Specific, genmClearFieldTargetRecord.genmCFTR_Range
                ' Check Expression
                startRecord = mobjCore.TranslateEntireString(startRecord)
                ' Emptiness is tested before parsing, so an expression that translates to nothing
                ' gets its own message rather than the whole-number one.
                If startRecord = "" Then
                    strMsg = "No starting record information was provided."
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), strMsg, 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_ACTION_CLEARFIELD_INVALIDSTARTRECORD", genmLanguage.genmLang_Default), False)
                    GoTo CLEAN_UP
                End If

                ' Check Expression
                endRecord = mobjCore.TranslateEntireString(endRecord)
                If endRecord = "" Then
                    strMsg = "No ending record information was provided."
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), strMsg, 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_ACTION_CLEARFIELD_INVALIDENDRECORD", genmLanguage.genmLang_Default), False)
                    GoTo CLEAN_UP
                End If

                ' Integer.TryParse accepts surrounding spaces and a sign, but not decimals or
                ' thousands separators. So " 12" parses, while "12.5" and "1,000" fail here. "-3"
                ' parses and is then refused by the next check.
                If Not Integer.TryParse(startRecord, intStartRecord) Then
                    strMsg = "The starting record provided in NOT a whole number."
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), strMsg, 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_ACTION_CLEARFIELD_INVALIDSTARTRECORD", genmLanguage.genmLang_Default), False)
                    GoTo CLEAN_UP
                End If

                If Not Integer.TryParse(endRecord, intEndRecord) Then
                    strMsg = "The ending record provided was not a whole number."
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), strMsg, 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_ACTION_CLEARFIELD_INVALIDENDRECORD", genmLanguage.genmLang_Default), False)
                    GoTo CLEAN_UP
                End If

                If intStartRecord < 1 Then
                    strMsg = "The starting record must be greater than 0."
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), strMsg, 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_ACTION_CLEARFIELD_INVALIDSTARTRECORD", genmLanguage.genmLang_Default), False)
                    GoTo CLEAN_UP
                End If

                If intStartRecord > intEndRecord Then
                    strMsg = "The starting record is greater than the ending record."
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), strMsg, 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_ACTION_CLEARFIELD_INVALIDRANGE", genmLanguage.genmLang_Default), False)
                    GoTo CLEAN_UP
                End If

            Case Else
                strMsg = "Unexpected Target record type."
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), strMsg, 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_ACTION_CLEARFIELD_UNEXPECTEDRECORDTYPE", genmLanguage.genmLang_Default), False)
                GoTo CLEAN_UP
        End Select

        ' Clear the fields.
        Select Case clearType
            Case genmClearFieldClearType.genmCFCT_Except
                ' Clear every field except the listed ones.
                With objAction
                    For intField = 0 To intFieldCount - 1
                        blnSkip = False
                        fieldName = mobjDataEng.FieldName(intField, False)
                        ' The counter is reset for every table field, so the whole exclusion list
                        ' is scanned again each time. With 10 fields and 3 listed names that is up
                        ' to 40 property lookups.
                        intIndex = 0
                        ' The Except and All modes never clear RECORDNMBR, whatever the action
                        ' lists.
                        If fieldName <> "RECORDNMBR" Then
                            Do
                                intIndex = intIndex + 1
                                ' The listed fields are the properties named by the
                                ' CLEARFIELD_FIELD constant followed by 1, 2, 3 and so on. The
                                ' first missing number ends the list, so with entries 1, 2 and 4
                                ' the fourth is never read.
                                If Not .ExtProp.PropertyExists(CStr(mobjConst.GetConst(CConstants.genm.CLEARFIELD_FIELD)) & CStr(intIndex)) Then
                                    Exit Do
                                End If
                                If fieldName = CStr(.ExtProp.Value(CStr(mobjConst.GetConst(CConstants.genm.CLEARFIELD_FIELD)) & CStr(intIndex))) Then
                                    blnSkip = True
                                    Exit Do
                                End If
                            Loop

                            If Not blnSkip Then
                                mobjDataEng.ClearField(fieldName, intStartRecord, intEndRecord)
                            End If
                        End If
                    Next
                End With

            Case genmClearFieldClearType.genmCFCT_All
                ' Clear every field.
                For intField = 0 To intFieldCount - 1
                    fieldName = mobjDataEng.FieldName(intField, False)
                    If fieldName <> "RECORDNMBR" Then
                        mobjDataEng.ClearField(fieldName, intStartRecord, intEndRecord)
                    End If
                Next

            Case genmClearFieldClearType.genmCFCT_Specific
                ' Clear only the listed fields.
                With objAction
                    Do
                        intIndex = intIndex + 1
                        If .ExtProp.PropertyExists(CStr(mobjConst.GetConst(CConstants.genm.CLEARFIELD_FIELD)) & CStr(intIndex)) Then
                            fieldName = CStr(.ExtProp.Value(CStr(mobjConst.GetConst(CConstants.genm.CLEARFIELD_FIELD)) & CStr(intIndex)))
                            mobjDataEng.ClearField(fieldName, intStartRecord, intEndRecord)
                        Else
                            Exit Do
                        End If
                    Loop
                End With

            Case Else
                strMsg = "Unexpected Clear field type."
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), strMsg, 0, 0, False, genmTraceLineColor.genmTLC_Default, True, False, -1)
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), mobjLanguage.Lang("ERRMSG_ACTION_CLEARFIELD_UNEXPECTEDCLEARFIELDTYPE", genmLanguage.genmLang_Default), False)
                GoTo CLEAN_UP
        End Select

        ' Success!
        Execute_ClearField = True

CLEAN_UP:
        ' The On Error Resume Next statement is included to protect the cleanup code in the event of an error.
        On Error Resume Next

        Exit Function

ERROR_HANDLER:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription, 0, genmTraceLineColor.genmTLC_Error, -1)

        ' Display Diag message if necessary
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription)

        ' Resuming at CLEAN_UP skips the remaining steps once the error has been traced, so the
        ' result stays False.
        Resume CLEAN_UP

    End Function

#End Region

#Region "ClearList"

    ''' <summary>
    '''     Clears a specified list.
    ''' </summary>
    ''' <param name="objAction"> The action object. </param>
    ''' <returns>[BOOLEAN] Returns true if the function was completed successfully, returns false otherwise.</returns>
    Public Function Execute_ClearList(ByRef objAction As CAction) As Boolean

        '**************************************************************************************************
        ' Execute_ClearList
        '
        ' This function clears an existing list.
        '
        ' Returns: Boolean - True on success, False otherwise
        '
        '**************************************************************************************************

        Dim listName As String = String.Empty
        ' The function returns True only when a list with the translated name is found and
        ' cleared.
        Dim lookupList As CLookupList = Nothing

        ' The OnError statement below initiates a global error handler for this function or subroutine.
        ' It is only necessary when there is no Try/Catch block in the procedure.
        On Error GoTo ERROR_HANDLER
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.genmTLC_Default, -1)

        Execute_ClearList = False

        ' Needed input validation
        If objAction Is Nothing OrElse mobjProject Is Nothing OrElse mobjProject.LookupLists Is Nothing Then
            ' Any of these three missing references ends the action with False, but no action
            ' error is set and no trace item is written.
            GoTo CLEAN_UP
        End If

        ' Obtain the required parameters.
        With objAction.ExtProp
            ' List name
            If .PropertyExists("LISTNAME") Then listName = CStr(.Value("LISTNAME"))
        End With

        ' Check Expression
        If Not mobjEngine_Tokens Is Nothing Then
            With mobjEngine_Tokens
                ' Without a token engine the raw LISTNAME value is used untranslated. The
                ' comparison below trims both names either way.
                listName = .TranslateEntireString(listName, False, False).Trim
            End With
        End If


        ' Find the list in the project's list collection
        For Each list As CLookupList In mobjProject.LookupLists
            ' A missing LISTNAME leaves the name empty, which matches only a list whose trimmed
            ' name is also empty.
            If list.Name.Trim = listName.Trim Then
                lookupList = list
                Exit For
            End If
        Next


        If lookupList Is Nothing Then
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Failed to obtain a reference to list: " & listName & ".", 0, 0, True, genmTraceLineColor.genmTLC_Default, True, False, -1)

            ' Report error
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_NotFound, MethodBase.GetCurrentMethod(), "The specified list """ & listName & """ does not exist.", False)
            GoTo CLEAN_UP
        End If
        ' Otherwise clear it
        lookupList.ClearRecordset(True)

        ' Success!
        Execute_ClearList = True

        ' Jumping over the handler keeps a successful run from being reset to False.
        GoTo CLEAN_UP

' This handler has no Resume. After tracing, it falls through into CLEAN_UP and the function
' returns False. The exit trace is written on every path.
ERROR_HANDLER:

        ' We have an error so assume the worst
        Execute_ClearList = False

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription, 0, genmTraceLineColor.genmTLC_Error, -1)

        ' Display debug message if necessary
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription)

CLEAN_UP:
        ' The On Error Resume Next statement is included to protect the cleanup code in the event of an error.
        ' Set all references to Nothing.
        On Error Resume Next
        lookupList = Nothing

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.genmTLC_Default, -1)

    End Function

#End Region

#Region "ClearListColumn"

    ''' <summary>
    ''' Clears the contents of the specified column in an existing list.
    ''' </summary>
    ''' <param name="objAction">The action object.</param>
    Public Sub Execute_ClearListColumn(ByRef objAction As CAction)

        '**************************************************************************************************
        ' Execute_ClearListColumn
        '
        '
        ' This function clears an existing list column.
        '
        '**************************************************************************************************

        Dim listName As String = String.Empty
        ' List and column names are token-translated and trimmed before use. An absent property
        ' leaves its name empty.
        Dim columnName As String = String.Empty
        Dim lookupList As CLookupList = Nothing

        ' The OnError statement below initiates a global error handler for this function or subroutine.
        ' It is only necessary when there is no Try/Catch block in the procedure.
        On Error GoTo ERROR_HANDLER

        ' Obtain the required parameters.
        With objAction.ExtProp
            ' List name
            If .PropertyExists("CLEARLISTCOLUMNLIST") Then
                listName = CStr(.Value("CLEARLISTCOLUMNLIST"))
                ' Check Expression
                listName = mobjEngine_Tokens.TranslateEntireString(listName, False, False).Trim
            End If
            ' Column name
            If .PropertyExists("CLEARLISTCOLUMNCOLUMN") Then
                columnName = CStr(.Value("CLEARLISTCOLUMNCOLUMN"))
                ' Check Expression
                columnName = mobjEngine_Tokens.TranslateEntireString(columnName, False, False).Trim
            End If
        End With

        ' The list is checked before the column, so a missing list is reported even when the
        ' column name is also empty.
        If mobjProject.LookupLists.LookupListExists(listName) Then
            lookupList = mobjProject.LookupLists.LookupList(listName)
        Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_NotFound, MethodBase.GetCurrentMethod(), "The specified list """ & listName & """ does not exist.", False)
            Exit Sub
        End If

        'Check if the Columns textbox is empty
        If columnName = "" Then
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The column field is empty", 0, genmTraceLineColor.genmTLC_Error, -1)

            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), "The column field is empty.", False)
            Exit Sub
        End If


        With lookupList
            'Check for minimum limit of columns that the list can hold
            ' Clearing removes no column, so only a list with no column besides Item No is refused,
            ' with an action error as every other failure in this method.
            If .Columns.Count < 2 Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), "The minimum limit of " & 2 & " columns has been reached.", False)
                Exit Sub
            End If

            'Check for valid columnName
            If Not .Columns.LookupListColExists(columnName) Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_NotFound, MethodBase.GetCurrentMethod(), "The specified column does not exist.", False)
                Exit Sub
            ElseIf columnName = "Item No" Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_NotFound, MethodBase.GetCurrentMethod(), "You cannot clear the Item No column.", False)
                Exit Sub
            End If
        End With

        If mobjProject.LookupLists.ClearColumn(listName, columnName) = False Then
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "An error occurred while clearing the column.", 0, genmTraceLineColor.genmTLC_Error, -1)
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), "An error occurred while clearing the column.", False)
        End If

CLEAN_UP:
        ' The On Error Resume Next statement is included to protect the cleanup code in the event of an error.
        ' Set all references to Nothing.
        On Error Resume Next
        lookupList = Nothing

        Exit Sub

ERROR_HANDLER:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription, 0, genmTraceLineColor.genmTLC_Error, -1)

        ' Display Diag message if necessary
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription)

        ' Resume Next continues after the failing statement, so the later checks and the clear
        ' itself still run once the error has been traced.
        Resume Next

    End Sub

#End Region

#Region "ClearListRow"

    ''' <summary>
    ''' Clears the contents of an entire row. The column values for the specified row are set to the empty string "".
    ''' </summary>
    ''' <param name="objAction">The action object.</param>
    Public Sub Execute_ClearListRow(ByRef objAction As CAction)

        '**************************************************************************************************
        ' Execute_ClearListRow
        '
        '
        ' This function clears an existing list row.
        '
        '**************************************************************************************************

        Dim listName As String = String.Empty
        ' The row text is token-translated but not trimmed, unlike the list name.
        Dim rowPosition As String = String.Empty
        Dim iRowPos As Integer = 0
        Dim lookupList As CLookupList = Nothing

        ' The OnError statement below initiates a global error handler for this function or subroutine.
        ' It is only necessary when there is no Try/Catch block in the procedure.
        On Error GoTo ERROR_HANDLER

        ' Obtain the required parameters.
        With objAction.ExtProp
            ' List name
            If .PropertyExists("CLEARLISTROWLIST") Then
                listName = CStr(.Value("CLEARLISTROWLIST"))
                ' Check Expression
                listName = mobjEngine_Tokens.TranslateEntireString(listName, False, False).Trim
            End If
            ' Row position
            If .PropertyExists("CLEARLISTROWROW") Then
                rowPosition = CStr(.Value("CLEARLISTROWROW"))
                ' Check Expression
                rowPosition = mobjEngine_Tokens.TranslateEntireString(rowPosition, False, False)
            End If
        End With

        ' The list is checked before the row text, so a missing list is reported even when the row
        ' is empty or not numeric.
        If mobjProject.LookupLists.LookupListExists(listName) Then
            lookupList = mobjProject.LookupLists.LookupList(listName)
        Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_NotFound, MethodBase.GetCurrentMethod(), "The specified list """ & listName & """ does not exist.", False)
            Exit Sub
        End If

        If rowPosition = "" Then
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The row position field """ & rowPosition & """ is empty", 0, genmTraceLineColor.genmTLC_Error, -1)

            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), "The row position field """ & rowPosition & """ is empty.", False)
            Exit Sub
        ElseIf Not IsNumeric(rowPosition) Then
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The row position field """ & rowPosition & """ is not numeric", 0, genmTraceLineColor.genmTLC_Error, -1)

            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), "The row position field """ & rowPosition & """ is not numeric.", False)
            Exit Sub
        Else
            ' IsNumeric accepts decimals, and CInt rounds a tie to the nearest even whole number.
            ' So "2.5" clears row 2 and "3.5" clears row 4.
            iRowPos = CInt(rowPosition)
            ' Rows are numbered from 1, so a list with 5 rows accepts 1 through 5.
            If iRowPos <= lookupList.RowCount AndAlso iRowPos >= 1 Then
                'Do Nothing
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_NotFound, MethodBase.GetCurrentMethod(), "The specified row """ & CStr(iRowPos) & """ is outside the range of rows: 1-" & lookupList.RowCount, False)
                Exit Sub
            End If
        End If

        If mobjProject.LookupLists.ClearRow(listName, iRowPos) = False Then
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "An error occurred while clearing the row.", 0, genmTraceLineColor.genmTLC_Error, -1)
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmAET_InvalidParameter, MethodBase.GetCurrentMethod(), "An error occurred while clearing the row.", False)
        End If

CLEAN_UP:
        ' The On Error Resume Next statement is included to protect the cleanup code in the event of an error.
        ' Set all references to Nothing.
        On Error Resume Next
        lookupList = Nothing

        Exit Sub

ERROR_HANDLER:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription, 0, genmTraceLineColor.genmTLC_Error, -1)


        ' Display Diag message if necessary
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNum, strErrDescription)

        ' Resume Next continues after the failing statement, so the later checks and the clear
        ' itself still run once the error has been traced.
        Resume Next

    End Sub

#End Region

#Region "ClearCredential"

    ''' <summary>
    ''' Executes the ClearCredential action.
    ''' </summary>
    ''' <param name="objAction">The action object.</param>
    ''' <returns>Returns TRUE if the function completes successfully, returns FALSE otherwise.</returns>
    Public Function Execute_ClearCredential(ByRef objAction As CAction) As Boolean

        '**************************************************************************************************
        ' Execute_ClearCredential
        '
        '
        ' This function clears a specified credential element.
        '
        ' It is USED for all targets
        '
        '**************************************************************************************************

        ' The OnError statement below initiates a global error handler for this function or subroutine.
        ' It is only necessary when there is no Try/Catch block in the procedure.
        On Error GoTo ERROR_HANDLER
        ' The function returns blnSuccess, which is True only when the clear type is Specific,
        ' Except or All. Any other type returns False without setting an action error.
        Dim clearType As genmClearCredentialClearType
        Dim credElement As genmClearCredentialElement
        Dim credName As String
        Dim blnSuccess As Boolean = False

        Dim objCredential As CCredential
        Dim blnClear As Boolean
        Dim i As Integer
        Dim intCredIndex As Integer
        Dim intCredCount As Integer
        Dim intEntryIndex As Integer
        Dim strListedName As String

        ' Retrieve the clear type, element to clear and name of the credential (is applicable) from the action's parameters.
        With objAction.ExtProp
            clearType = CType(.Value("CLEARPASSWORDTYPE"), genmClearCredentialClearType)
            credElement = CType(.Value("CREDENTIALELEMENT"), genmClearCredentialElement)

            Select Case clearType
                Case genmClearCredentialClearType.genmCCCT_Specific
                    ' Iterate through each of the listed password tokens.
                    Do
                        i = i + 1
                        If .PropertyExists("PASSWORD_" & CStr(i)) Then
                            credName = CStr(.Value("PASSWORD_" & CStr(i)))

                            ' A listed name with no matching credential is skipped without an
                            ' error.
                            If Me.mobjProject.Credentials.ExistsByName(credName) Then
                                ' credElement selects which part of the credential is cleared. The
                                ' same element applies to every credential this action touches.
                                Me.mobjProject.Credentials.CredentialByName(credName).Clear(credElement)
                            End If
                        Else
                            Exit Do
                        End If
                    Loop

                Case genmClearCredentialClearType.genmCCCT_Except
                    ' Iterate through all of the credentials currently defined for the project.

                    intCredCount = mobjProject.Credentials.Count
                    ' Credentials are indexed from 1 to Count.
                    For intCredIndex = 1 To intCredCount
                        objCredential = mobjProject.Credentials.Item(intCredIndex)
                        ' Setting blnClear to True here means the credential will be cleared. It
                        ' turns False only when the credential's name appears among the PASSWORD_
                        ' entries, and that is what exempts it.
                        blnClear = True

                        ' Iterate through each of the listed password tokens.
                        Do
                            intEntryIndex = intEntryIndex + 1
                            If .PropertyExists("PASSWORD_" & CStr(intEntryIndex)) Then
                                strListedName = CStr(.Value("PASSWORD_" & CStr(intEntryIndex)))
                            Else
                                Exit Do
                            End If

                            ' If the credential name and the password both match, then we need to skip this credential.
                            If strListedName = objCredential.Name Then
                                blnClear = False
                                intEntryIndex = 0
                                Exit Do
                            End If
                        Loop

                        ' Resetting the counter makes the next credential scan the PASSWORD_
                        ' entries again from PASSWORD_1. Without the reset, the second credential
                        ' would start where the first one stopped.
                        intEntryIndex = 0

                        ' Clear the current credential if we didn't find a match.
                        If blnClear = True Then objCredential.Clear(credElement)
                    Next

                Case genmClearCredentialClearType.genmCCCT_All

                    ' Clear all credentials currently defined for the project.
                    intCredCount = mobjProject.Credentials.Count
                    For intCredIndex = 1 To intCredCount
                        Me.mobjProject.Credentials.Item(intCredIndex).Clear(credElement)
                    Next

                Case Else
                    GoTo CLEAN_UP

            End Select
        End With

        blnSuccess = True

CLEAN_UP:
        ' The On Error Resume Next statement is included to protect the cleanup code in the event of an error.
        ' Set all references to Nothing.
        On Error Resume Next
        objCredential = Nothing

        Execute_ClearCredential = blnSuccess

        Exit Function

ERROR_HANDLER:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.genmTLC_Error, -1)

        ' Display Diag message if necessary
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)

        ' Resuming at CLEAN_UP stops the loops once the error has been traced, so the return
        ' value stays False.
        Resume CLEAN_UP

    End Function

#End Region

#Region "ClearTransactionLogs"

    ''' <summary>
    ''' Clears the transaction log of the target database on the current workstation.
    ''' </summary>
    ''' <returns>TRUE if no errors occurred; FALSE otherwise.</returns>
    Public Function Execute_ClearTransactionLog() As Boolean

        ' The ClearTransactionLog function is used to clear the transaction log.

        ' The OnError statement below initiates a global error handler for this function or subroutine.
        ' It is only necessary when there is no Try/Catch block in the procedure.
        On Error GoTo ERROR_HANDLER

        Dim strMyLogFile As String

        ' The log file is the trimmed table name plus ".log" in the executable's folder. For
        ' example, a table named "Orders " gives "Orders.log".
        strMyLogFile = mobjFTWin32API.FinishPath(mobjSessionSettings.ExePath, Trim(mobjDataEng.TableName) & ".log")

        ' A missing log file is not an error, and the function still returns True.
        If mobjWin32Helper.FileExists(strMyLogFile, True, False) Then
            Kill(strMyLogFile)
        End If

        Execute_ClearTransactionLog = True

CLEAN_UP:
        ' The On Error Resume Next statement is included to protect the cleanup code in the event of an error.
        ' Set all references to Nothing.
        On Error Resume Next

        Exit Function

ERROR_HANDLER:
        Execute_ClearTransactionLog = False

        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDescription, 0, genmTraceLineColor.genmTLC_Error, -1)

        ' Display Diag message if necessary
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDescription)

        ' Leaving through CLEAN_UP instead of resuming keeps the False set by the handler as the
        ' result.
        GoTo CLEAN_UP

    End Function

#End Region

#End Region

#End Region

End Class

#End Region
