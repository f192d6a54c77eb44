' Runs the target-less actions of a botflow: saving a lookup list to a file or a variable, saving
' the project, exporting a report, checking whether a Windows service exists, and setting the
' clipboard, a credential or a database field. Each handler reads its settings from
' objAction.ExtProp and resolves tokens in them through mobjEngine_Tokens. It records failures
' with mobjRunSettings.Error_Action.SetError so the caller can inspect them, and traces only when
' mobjDiag is set and tracing is on. All handlers share the same error pattern: a runtime error
' jumps to ErrorHandler, which logs it and uses Resume Next to continue at the statement after the
' one that failed. Normal exits pass through ExitHere, where shared fields are released and the
' result is assigned.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports System.Windows.Forms

Imports FOXDiag
Imports FOXEnum

Partial Public Class CTarget_NoTarget : Implements IDisposable


    'CAUTION!!! In this class, don't use any objDiag, but only mobjDiag! In debug, we have to check if objDiag is nothing. If we don't do that,
    'debugging in non-debugging mode will cause an error when objDiag is nothing!!!

    Public Function Execute_SaveList(ByRef objAction As FOXProject.CAction) As Boolean


        '********************************************************************************
        ' Procedure Type	: Function
        '
        ' Purpose			:	Save a List
        '
        ' Input Variables	:	objAction - the action
        '
        '********************************************************************************
        Dim blnFunction As Boolean
        Dim strListName As String = String.Empty
        Dim enmFileType As genmSaveList_FileType
        Dim strSaveTo As String = String.Empty
        Dim enmCsvDelimiter As genmCsvDelimiter
        Dim strCsvDelimiterCustom As String = String.Empty
        Dim strSheetName As String = String.Empty
        Dim intRowCounter As Integer = 0
        Dim strDelimiter As String = String.Empty

        ' Stays False when SAVELISTOVERWRITE is absent. It is passed only to WriteListToFile; the
        ' variable branch does not use it.
        Dim blnOverwrite As Boolean

        Dim sbCsv As Text.StringBuilder = Nothing

        ' From here on, a runtime error jumps to ErrorHandler. After logging, Resume Next
        ' continues at the statement after the failing one, so the method carries on rather than
        ' leaving at once.
        On Error GoTo ErrorHandler

        'Create a lookup list to manipulate results
        mobjLookupList = New FOXCore.CLookupList

        ' The result becomes True only at the end of the Else branch, so every GoTo ExitHere
        ' before that point returns False.
        blnFunction = False
        'We know the list name, lets retrieve it

        If objAction Is Nothing Then
            ' With no action there is nothing to read. The error is recorded and control falls
            ' straight to ExitHere with a False result.
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, _
                                 System.Reflection.MethodBase.GetCurrentMethod(), "Function argument has a value of NOTHING.", False)
        Else
            ' Every property is optional. A missing key leaves its local at the default: an empty
            ' string, an enum value of zero, or False.
            With objAction.ExtProp


                If .PropertyExists("SAVELISTLISTNAME") Then
                    strListName = CStr(.Value("SAVELISTLISTNAME"))
                    ' The name is token-translated and then trimmed before the lookup, so
                    ' surrounding spaces in the resolved text cannot cause a miss in
                    ' LookupListExists.
                    strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim
                End If

                'Retrieve the other parameters

                If .PropertyExists("SAVELISTFILETYPE") Then
                    ' DirectCast unboxes the stored Object. A value that cannot be unboxed to the
                    ' enum raises a runtime error, which ErrorHandler handles.
                    enmFileType = DirectCast(.Value("SAVELISTFILETYPE"), genmSaveList_FileType)
                End If

                If .PropertyExists("SAVELISTFILEPATH") Then
                    strSaveTo = CStr(.Value("SAVELISTFILEPATH"))
                    ' Depending on the file type, this holds either a file path or the name of an
                    ' existing variable.
                    strSaveTo = mobjEngine_Tokens.TranslateEntireString(strSaveTo, False, False)
                End If

                If .PropertyExists("SAVELISTOVERWRITE") Then
                        blnOverwrite = CBool(.Value("SAVELISTOVERWRITE"))
                End If

                If .PropertyExists("SAVELISTDELIMITER") Then
                        enmCsvDelimiter = DirectCast(.Value("SAVELISTDELIMITER"), genmCsvDelimiter)
                End If

                If .PropertyExists("SAVELISTDELIMITERCUSTOM") Then
                    strCsvDelimiterCustom = CStr(.Value("SAVELISTDELIMITERCUSTOM"))
                    ' The custom delimiter is used only when the delimiter setting selects it: by
                    ' the CSV writer and by the variable branch.
                    strCsvDelimiterCustom = mobjEngine_Tokens.TranslateEntireString(strCsvDelimiterCustom, False, False)
                End If

                If .PropertyExists("SAVELISTSHEETNAME") Then
                    strSheetName = CStr(.Value("SAVELISTSHEETNAME"))
                    ' The empty check runs before token translation. A non-empty token that
                    ' resolves to an empty string therefore stays empty rather than falling back
                    ' to Sheet1. Only the Excel case uses the sheet name.
                    If strSheetName = "" Then
                        strSheetName = "Sheet1"
                    Else
                        strSheetName = mobjEngine_Tokens.TranslateEntireString(strSheetName, False, False)
                    End If
                Else
                    strSheetName = "Sheet1"
                End If
            End With


            'Get the list 
            If mobjProject.LookupLists.LookupListExists(strListName) Then
                ' This replaces the empty list created at the top with the project's list, which
                ' is then read below. ExitHere sets the field to Nothing on the way out.
                mobjLookupList = mobjProject.LookupLists.LookupList(strListName)
            Else
                ' The message quotes the translated, trimmed name, so it shows the name that was
                ' actually looked up.
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_UnknownSubError, System.Reflection.MethodBase.GetCurrentMethod(), "The specified list """ & strListName & """ does not exist.", False)
                GoTo ExitHere
            End If

            'When saving to a variable, the variable must exist
            If enmFileType = genmSaveList_FileType.emST_Variable Then
                ' The target variable is never created here; it must already be defined in
                ' mobjVariables.
                If Not mobjVariables.VariableExists(strSaveTo) Then
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The save to variable does not exist", 0, 0, True, genmTraceLineColor.emTLC_Black, True, False, -1)

                    End If

                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_VariableDoesNotExist, System.Reflection.MethodBase.GetCurrentMethod(), strSaveTo, False)
                    GoTo ExitHere
                End If
            Else
                'Check if the path exists.
                If Not IO.Directory.Exists(IO.Path.GetDirectoryName(strSaveTo)) Then
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The save to file path is not valid", 0, 0, True, genmTraceLineColor.emTLC_Black, True, False, -1)
                    End If

                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_UnknownSubError, System.Reflection.MethodBase.GetCurrentMethod(), "The specified path is not valid.", False)
                    GoTo ExitHere

                End If
            End If


            ' Each file case delegates to WriteListToFile. Only the variable case builds the text
            ' itself. A file type that matches none of the cases writes nothing, and the method
            ' still returns True.
            Select Case enmFileType
                Case genmSaveList_FileType.emST_Access
                    ' Access output ignores delimiters, so a comma with empty custom and sheet
                    ' values is passed as filler.
                    If Not mobjLookupList.WriteListToFile(FOXEnum.genmListWriteType.emLWT_ToAccess, strSaveTo, blnOverwrite, genmCsvDelimiter.emCD_Comma, "", "") Then
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                              "Failed to save list to Access file", 0, 0, True, genmTraceLineColor.emTLC_Black, True, False, -1)
                            ' Both branches jump to ExitHere with a False result. The inner If
                            ' only decides whether the failure is traced, and SetError is not
                            ' called in this case.
                            GoTo ExitHere
                        Else
                            GoTo ExitHere
                        End If
                    End If

                Case genmSaveList_FileType.emST_CSV
                    ' CSV is the only file type that receives both the chosen delimiter and the
                    ' custom delimiter text.
                    If Not mobjLookupList.WriteListToFile(FOXEnum.genmListWriteType.emLWT_ToCSV, strSaveTo, blnOverwrite, enmCsvDelimiter, strCsvDelimiterCustom, "") Then
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                              "Failed to save list to CSV file", 0, 0, True, genmTraceLineColor.emTLC_Black, True, False, -1)
                            GoTo ExitHere
                        Else
                            GoTo ExitHere
                        End If
                    End If

                Case genmSaveList_FileType.emST_Excel
                        ' Excel is the only file type that receives the sheet name, which defaults
                        ' to Sheet1.
                        If Not mobjLookupList.WriteListToFile(FOXEnum.genmListWriteType.emLWT_ToXLS, strSaveTo, blnOverwrite, genmCsvDelimiter.emCD_Comma, "", strSheetName) Then
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                              "Failed to save list to Excel file", 0, 0, True, genmTraceLineColor.emTLC_Black, True, False, -1)
                            GoTo ExitHere
                        Else
                            GoTo ExitHere
                        End If
                    End If

                Case genmSaveList_FileType.emST_Text
                    ' The Text writer gets the delimiter choice but an empty custom string, so a
                    ' custom delimiter reaches it without its text.
                    If Not mobjLookupList.WriteListToFile(FOXEnum.genmListWriteType.emLWT_ToTXT, strSaveTo, blnOverwrite, enmCsvDelimiter, "", "") Then
                        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                              "Failed to save list to Text file", 0, 0, True, genmTraceLineColor.emTLC_Black, True, False, -1)
                            GoTo ExitHere
                        Else
                            GoTo ExitHere
                        End If
                    End If

                Case genmSaveList_FileType.emST_Variable
                    ' Maps the delimiter setting to the separator used in the variable text.
                    ' CommaSurrounded yields a plain comma here, and values are never quoted. An
                    ' unknown setting also yields a comma.
                    Select Case enmCsvDelimiter
                        Case genmCsvDelimiter.emCD_Comma
                            strDelimiter = ","
                        Case genmCsvDelimiter.emCD_CommaSurrounded
                            strDelimiter = ","
                        Case genmCsvDelimiter.emCD_Custom
                            ' An empty custom delimiter ends the action before any text is built.
                            ' The result is False and no error is recorded.
                            If strCsvDelimiterCustom <> "" Then
                                strDelimiter = strCsvDelimiterCustom
                            Else
                                GoTo ExitHere
                            End If
                        Case genmCsvDelimiter.emCD_pipe
                            strDelimiter = "|"
                        Case genmCsvDelimiter.emCD_semicolon
                            strDelimiter = ";"
                        Case genmCsvDelimiter.emCD_Space
                            strDelimiter = " "
                        Case genmCsvDelimiter.emCD_Tab
                            strDelimiter = vbTab
                        Case Else
                            strDelimiter = ","
                    End Select

                    sbCsv = New Text.StringBuilder
                    ' Builds one header line plus one line per row, skipping column 1. Example:
                    ' three columns named X, Name and City, delimiter ";", and two rows give
                    ' "Name;City", then "a;b", then "c;d", with no trailing newline.
                    With mobjLookupList
                        'Create header
                        'first column is blank to save the number of rows
                        For intRowCounter = 2 To .Columns.Count Step 1
                            sbCsv.Append(.Columns(intRowCounter).ColumnName)
                            ' The delimiter goes only between columns, never after the last one.
                            ' With just one column the header line is empty.
                            If intRowCounter < .Columns.Count Then
                                sbCsv.Append(strDelimiter)
                            End If
                        Next intRowCounter

                        'create body
                        For intRowCounter = 1 To .RowCount Step 1
                            ' Each row begins with a line break rather than ending with one. The
                            ' header is therefore the first line, and with zero rows the text
                            ' holds only the header.
                            sbCsv.AppendLine()

                            'first column is blank to save the number of rows
                            For intColCounter As Integer = 2 To .Columns.Count Step 1
                                ' Reset for every cell, so a lookup that leaves the ByRef argument
                                ' untouched yields an empty cell rather than the previous cell's
                                ' value.
                                Dim strValue As String = String.Empty
                                .GetLookupValueRowColumn(intRowCounter, intColCounter, strValue)

                                'these characters trash order of columns and
                                'rows in csv file
                                If strValue.Contains(Chr(10)) Then
                                    strValue = strValue.Replace(Chr(10), " ")
                                End If
                                If strValue.Contains(Chr(13)) Then
                                    strValue = strValue.Replace(Chr(13), " ")
                                End If
                                If strValue.Contains(Chr(9)) Then
                                    strValue = strValue.Replace(Chr(9), " ")
                                End If
                                sbCsv.Append(strValue)

                                If intColCounter < .Columns.Count Then
                                    sbCsv.Append(strDelimiter)
                                End If
                            Next intColCounter

                            'If num chars > 100000 then stop
                            If sbCsv.Length > 100000 Then
                                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), _
                                    "The string length reached more than 100.000 characters", 0, 0, True, genmTraceLineColor.emTLC_Black, True, False, -1)
                                End If
                                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_UnknownSubError, _
                                            System.Reflection.MethodBase.GetCurrentMethod(), _
                                    "The string length reached more than 100.000 characters.", False)
                                GoTo ExitHere
                            End If
                        Next intRowCounter

                    End With
                    ' The variable is written only once, after every row has been built, so a
                    ' failure part-way leaves its old value in place.
                    If Not mobjVariables.SetVariableValue(strSaveTo, sbCsv.ToString, True) Then
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod(), "FAILED to save the list to the Variable.", False)
                        GoTo ExitHere
                    End If


            End Select

            blnFunction = True
        End If

ExitHere:
        ' Runs on every exit path, so the shared mobjLookupList field never keeps a list from one
        ' call to the next.
        mobjLookupList = Nothing
        sbCsv = Nothing
        ' Errors raised during the final assignment are ignored instead of re-entering
        ' ErrorHandler.
        On Error Resume Next
        Execute_SaveList = blnFunction
        Exit Function
ErrorHandler:
        ' Err is copied into locals first, because the tracing and printing calls that follow
        ' could reset it.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.emTLC_Red, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        ' Resumes at the statement after the one that raised the error, so the method continues
        ' from there rather than jumping to ExitHere.
        Resume Next
    End Function
    ''' <summary>
    ''' Decides from session and run state whether the project should be saved now. When the save is
    ''' skipped on purpose, the method still returns True; it returns False only when SaveProject
    ''' fails.
    ''' </summary>
    Public Function Execute_SaveBotflow(ByRef objAction As FOXProject.CAction) As Boolean

        '********************************************************************************
        ' Procedure Type	: Function
        '
        ' Purpose			:	Save the botflow.
        '
        ' Input Variables	:	objAction - the action
        '
        '********************************************************************************
        Dim blnExecute As Boolean = False
        Dim blnFunction As Boolean = False

        On Error GoTo ErrorHandler

        With objAction.ExtProp
            ' In Hub-controlled bot mode blnExecute stays False. Nothing is saved and the result
            ' is still True.
            If mobjSessionSettings.ControlledByHub AndAlso mobjSessionSettings.BotMode Then
                ' Only execute this action if a botflow is being runned from tool inside
                ' Hub, DONOT execute this action if we are runing a botflow normally (via the tool)
                blnExecute = False
            Else
                ' -1 is the integer value of VB True, so this branch is taken when nighttime mode
                ' is on. In that mode the project is saved only while the run state is Stopped.
                If CInt(.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.emPROP_IsNighttimeMode))) = -1 Then
                    If mobjRunSettings.RunState = genmRunState.emRS_Stopped Then
                        blnExecute = True
                    Else
                        blnExecute = False
                    End If
                Else
                    blnExecute = True
                End If
            End If
        End With

        If blnExecute Then
            mobjRunSettings.UpdateExecutionStatus("Saving botflow ... please wait.")
            ' A failed save skips the success flag, so the method returns False.
            If Not mobjProject.SaveProject(False, False, False) Then GoTo ExitHere
        End If
        blnFunction = True

ExitHere:
        On Error Resume Next
        ' The status text is cleared on every exit, including runs where no save message was ever
        ' shown.
        mobjRunSettings.UpdateExecutionStatus("")
        Execute_SaveBotflow = blnFunction
        Exit Function
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.emTLC_Red, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Function
    ''' <summary>
    ''' Does no exporting itself. It raises DisplayReport with the report type, False and the
    ''' resolved target path, and the event's handlers do the work. With no handler attached,
    ''' RaiseEvent does nothing.
    ''' </summary>
    Public Sub Execute_SaveReport(ByRef objAction As FOXProject.CAction)

        '********************************************************************************
        ' Procedure Type	: Sub
        '
        ' Purpose			:	Save session SLA report (PDF/CSV)
        '
        ' Input Variables	:	objAction - the action
        '
        '********************************************************************************

        Dim voldCursor As Cursor = Cursors.Default

        On Error GoTo ErrorHandler

        ' The current cursor is saved so ExitHere can restore it. After an error, Resume Next lets
        ' the flow still reach that restore.
        voldCursor = Cursor.Current

        Cursor.Current = Cursors.WaitCursor

        With objAction.ExtProp

            ' Option Strict Off lets the Object property values convert implicitly to the enum and
            ' to String. A value that cannot be converted raises a runtime error, which
            ' ErrorHandler handles.
            Dim enmType As genmReportType = .Value("REPORTTOSAVE")
            Dim strExportTo As String = .Value("SAVEREPORTSAVETO")

            strExportTo = mobjEngine_Tokens.TranslateEntireString(strExportTo, False, False)

            ' Unknown means no report was chosen, so no event is raised and the sub only restores
            ' the cursor.
            If enmType <> genmReportType.emRT_Unknown Then
                RaiseEvent DisplayReport(enmType, False, strExportTo)
            End If

        End With

ExitHere:
        On Error Resume Next
        Cursor.Current = voldCursor
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.emTLC_Red, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Checks whether the named Windows service exists, then stores the result in either a database
    ''' field or a variable. The kind of destination comes from the token given in
    ''' SERVICEEXISTS_SENDRESULTO.
    ''' </summary>
    Public Sub Execute_ServiceExists(ByRef objAction As FOXProject.CAction)


        'Purpose: function that checks if a windows service exists

        Dim strService As String = String.Empty
        Dim strSendResultTo As String = String.Empty

        Dim strSendResultToExtended As String = String.Empty
        ' Starts at -1. If the destination does not parse into a database field or variable token
        ' type, the Select below takes Case Else and reports an invalid destination.
        Dim enmTokenType As genmTokenType = -1
        Dim strInfoRec As String = String.Empty
        Dim strInfoField As String = String.Empty

        Dim lngInfoFieldSize As Integer = 0
        Dim strPredefinedFieldValue As String = String.Empty
        Dim blnExistsFlag As Boolean = False

        On Error GoTo ErrorHandler
        strService = objAction.ExtProp.Value("SERVICEEXISTS_SERVICE")
        strSendResultTo = objAction.ExtProp.Value("SERVICEEXISTS_SENDRESULTO")
        ' The destination is translated only with TranslateDownToLastToken rather than
        ' TranslateEntireString. GetInfoFromToken then reads from it the field or variable name
        ' and the token type that select the branch below.
        strSendResultTo = mobjEngine_Tokens.TranslateDownToLastToken(strSendResultTo)

        With mobjEngine_Tokens
            strService = .TranslateEntireString(strService, False, False)
            .GetInfoFromToken(strSendResultTo, strInfoField, strInfoRec, strSendResultToExtended, enmTokenType, genmSpecialItemsCategory.emSIC_None, "")
        End With

        ' The service name is fully token-translated first. Only an explicit True from
        ' ServiceExists sets the flag; anything else leaves it False.
        If mobjWin32Helper.ServiceExists(strService, Nothing) = True Then
            blnExistsFlag = True
        End If

        Select Case enmTokenType
            Case genmTokenType.emTT_DatabaseField
                ' The checks run in a fixed order: a current record must exist, then the field,
                ' and the field must not be protected. Each failure records its own error type and
                ' stops before any write.
                If mobjDataEng.RecIsNothing Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_NothingRecord, System.Reflection.MethodBase.GetCurrentMethod(), "", False)
                    GoTo ExitHere
                End If
                If Not mobjDataEng.FieldExists(strInfoField) Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_FieldDoesNotExist, System.Reflection.MethodBase.GetCurrentMethod, strInfoField, False)
                    GoTo ExitHere
                End If
                If mobjDataEng.IsProtectedField(strInfoField) Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_GENERAL_ERROR_PROTECTEDFIELD", genmLanguage.emLNG_Default).Replace("~#1", strInfoField), False)
                    GoTo ExitHere
                End If

                ' The flag is converted to suit the field type: a Boolean as is, 1 or 0 for the
                ' numeric types, "TRUE" or "FALSE" for text.
                Select Case mobjDataEng.FieldType(strInfoField, False)
                    Case FOXEnum.genmFieldTypeDAO.emDT_DAO_Boolean
                        If Not mobjDataEng.SetFieldVal(strInfoField, blnExistsFlag, True, False) Then
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod, "Failed to copy the service exists result to the database field """ & strInfoField & """.", False)
                            GoTo ExitHere
                        End If

                    Case FOXEnum.genmFieldTypeDAO.emDT_DAO_Int, FOXEnum.genmFieldTypeDAO.emDT_DAO_Long, _
                         FOXEnum.genmFieldTypeDAO.emDT_DAO_Sing, FOXEnum.genmFieldTypeDAO.emDT_DAO_Doub, _
                         FOXEnum.genmFieldTypeDAO.emDT_DAO_Numeric, FOXEnum.genmFieldTypeDAO.emDT_DAO_Decimal, _
                         FOXEnum.genmFieldTypeDAO.emDT_DAO_Float

                        Dim intPredefinedFieldValue As Integer = 0
                        If blnExistsFlag = True Then
                            intPredefinedFieldValue = 1
                        Else
                            intPredefinedFieldValue = 0
                        End If

                        'Fill the data
                        If Not mobjDataEng.SetFieldVal(strInfoField, intPredefinedFieldValue, True, False) Then
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod, "Failed to copy the service exists result to the database field """ & strInfoField & """.", False)
                            GoTo ExitHere
                        End If

                    Case FOXEnum.genmFieldTypeDAO.emDT_DAO_Text

                        strPredefinedFieldValue = String.Empty
                        If blnExistsFlag = True Then
                            strPredefinedFieldValue = "TRUE"
                        Else
                            strPredefinedFieldValue = "FALSE"
                        End If

                        ' Text that does not fit is cut to the field size. Example: with a size of
                        ' 3, the stored values become "TRU" or "FAL"; with a size of 0, Left gives
                        ' an empty string.
                        lngInfoFieldSize = mobjDataEng.FieldSize(strInfoField, False)

                        'The length of the string is not allowed to exceed the field length, so trim it!
                        If strPredefinedFieldValue.Length > lngInfoFieldSize Then
                            strPredefinedFieldValue = Left(strPredefinedFieldValue, lngInfoFieldSize)
                        End If

                        'Fill the data
                        If Not mobjDataEng.SetFieldVal(strInfoField, strPredefinedFieldValue, True, False) Then
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod, "Failed to copy the service exists result to the database field """ & strInfoField & """.", False)
                            GoTo ExitHere
                        End If
                    ' Any other field type, for example a date, ends the action without writing
                    ' and without recording an error.
                    Case Else
                        GoTo ExitHere
                End Select

            Case genmTokenType.emTT_Variable
                ' For a variable the Boolean flag is stored directly, and the variable must
                ' already exist.
                If mobjVariables Is Nothing Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_VariableDoesNotExist, System.Reflection.MethodBase.GetCurrentMethod, strInfoField, False)
                    GoTo ExitHere
                End If
                If Not mobjVariables.VariableExists(strInfoField) Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_VariableDoesNotExist, System.Reflection.MethodBase.GetCurrentMethod, strInfoField, False)
                    GoTo ExitHere
                End If
                If Not mobjVariables.SetVariableValue(strInfoField, blnExistsFlag, True) Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod, "FAILED to save the result to the Variable.", False)
                    GoTo ExitHere
                End If
            Case Else
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod, "The destination for the service exists is invalid.", False)
                GoTo ExitHere
        End Select

ExitHere:

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.emTLC_Red, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Resolves tokens in the configured text, clears the clipboard, then puts the text on it. The
    ''' Windows Forms Clipboard raises an exception for empty text and needs an STA thread. Either
    ''' failure reaches ErrorHandler after the clipboard has already been cleared.
    ''' </summary>
    Public Function Execute_SetClipboard(ByRef objAction As FOXProject.CAction) As Boolean

        '********************************************************************************
        ' Procedure Type	: Function
        '
        ' Purpose			:	Actually sets the text in the clipboard
        '                   
        ' Input Variables	:	objAction - the action
        '
        '********************************************************************************
        On Error GoTo ErrorHandler

        Dim blnFunction As Boolean = False
        Dim strText As String
        strText = CStr(objAction.ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.emPROP_Clipboard_Text)))
        strText = mobjEngine_Tokens.TranslateEntireString(strText, False, False)

        Clipboard.Clear()
        Clipboard.SetText(strText)

        blnFunction = True

ExitHere:
        On Error Resume Next
        Execute_SetClipboard = blnFunction
        Exit Function
ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.emTLC_Red, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Function
    ''' <summary>
    ''' Changes one part of a named project credential at run time. The part is the user name, the
    ''' password or a custom field, chosen by the ELEMENT property.
    ''' </summary>
    Public Sub Execute_SetCredential(ByRef objAction As FOXProject.CAction)

        'Purpose: function that locally stores values that can be later used to set Web and Citrix elements

        'Local objects
        Dim objCredential As FOXCore.CCredential = Nothing

        'Local variables
        Dim strCredential As String = String.Empty
        Dim strElement As String = String.Empty
        Dim strValue As String = String.Empty

        On Error GoTo ErrorHandler

        ' Any other action type makes this sub do nothing.
        If objAction.ActionType = FOXEnum.genmActionType.emTG_Target_SetCredential Then
            With objAction.ExtProp

                ' A missing property leaves its value empty, so an absent CREDENTIAL name can only
                ' match a credential whose name is empty.
                If .PropertyExists("CREDENTIAL") Then
                    strCredential = .Value("CREDENTIAL")
                End If
                If .PropertyExists("ELEMENT") Then
                    strElement = .Value("ELEMENT")
                End If
                If .PropertyExists("VALUE") Then
                    strValue = .Value("VALUE")
                End If
            End With

            If mobjProject.Credentials.ExistsByName(strCredential) Then
                objCredential = mobjProject.Credentials.CredentialByName(strCredential)



                ' Only the user name is token-translated, here through mobjCore. A password or a
                ' custom field value is stored exactly as given in the action.
                Select Case strElement
                    Case "USERNAME"
                        strValue = mobjCore.TranslateEntireString(strValue)
                        objCredential.Username = strValue
                    Case "PASSWORD" : objCredential.Password = strValue
                    Case Else
                        ' Custom fields are found by key in the credential's Fields dictionary. An
                        ' unknown key records an error whose message names the credential, and
                        ' changes nothing.
                        If objCredential.Fields.ContainsKey(strElement) Then
                            objCredential.Fields(strElement).Value = strValue
                        Else
                            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Field GUID " & strElement & " of Credential " & objCredential.Name & " DOES NOT exist!", 0, 0, True, genmTraceLineColor.emTLC_Black, True, False, -1)
                            End If
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_SETCREDENTIAL_ERROR_FIELDDOESNOTEXIST", genmLanguage.emLNG_Default).Replace("~#1", objCredential.Name), False)
                        End If
                End Select

            Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Credential DOES NOT exist!", 0, 0, True, genmTraceLineColor.emTLC_Black, True, False, -1)
                End If
                ' The error text comes from the language table and carries no name, so the trace
                ' line just above is the only extra detail.
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_NONE_SETCREDENTIAL_ERROR_DOESNOTEXIST", genmLanguage.emLNG_Default), False)
            End If

        End If

ExitHere:
        On Error Resume Next
        objCredential = Nothing
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.emTLC_Red, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Resolves the field name, strips its prefix, checks that the field exists and is not
    ''' protected, and only then translates and writes the value. The result is True only when
    ''' SetFieldVal succeeds.
    ''' </summary>
    Public Function Execute_SetField(ByRef objAction As FOXProject.CAction) As Boolean

        '********************************************************************************
        ' Procedure Type	: Function
        '
        ' Purpose			:	Actually sets the text in a database field
        '                   
        ' Input Variables	:	objAction - the action
        '
        '********************************************************************************
        On Error GoTo ErrorHandler
        Dim blnFunction As Boolean = False
        Dim strField As String
        Dim strText As String
        strField = CStr(objAction.ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.emPROP_Field_Field)))
        strField = mobjEngine_Tokens.TranslateDownToLastToken(strField)

        ' When the first two characters match the field prefix constant, Mid keeps characters 3 to
        ' n-1 of an n-character name. Example: for 10 characters it keeps characters 3 to 9, so
        ' the first two and the last one are dropped.
        If Left(strField, 2) = CStr(mobjConst.GetConst(FOXConstants.CConstants.genm.emSP_FieldPrefix)) Then
            'Remove the field prefix {FI}
            strField = Mid(strField, 3, Len(strField) - 3)
        End If

        'Check if the field exists
        If Not mobjDataEng.FieldExists(strField) Then
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_FieldDoesNotExist, System.Reflection.MethodBase.GetCurrentMethod(), strField, False)
            GoTo ExitHere
        End If

        'Check if the field is protected and thuse cannot be written to
        If mobjDataEng.IsProtectedField(strField) Then
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod(), mobjLanguage.Lang("TARGET_GENERAL_ERROR_PROTECTEDFIELD", genmLanguage.emLNG_Default).Replace("~#1", strField), False)
            GoTo ExitHere
        End If

        strText = CStr(objAction.ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.emPROP_Field_Value)))
        ' The value is fully token-translated and then written as a string, whatever the field's
        ' type.
        strText = mobjEngine_Tokens.TranslateEntireString(strText, False, False)
        If Not mobjDataEng.SetFieldVal(strField, strText, True, False) Then
            ' An error that SetFieldVal has already recorded is kept.
            If Not mobjRunSettings.Error_Action.ErrorOccurred Then mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.emACT_OtherError, System.Reflection.MethodBase.GetCurrentMethod(), "Failed to set the value of the database field """ & strField & """.", False)
            GoTo ExitHere
        End If
        blnFunction = True

ExitHere:
        ' Unlike the other handlers, this exit has no On Error Resume Next, so it simply returns
        ' the flag.
        Execute_SetField = blnFunction
        Exit Function
ErrorHandler:
        ' The error is recorded in the action's error state first, which the other handlers here
        ' do not do. Err still holds its values for the copies on the next lines because nothing
        ' runs in between.
        mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod())
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.emTLC_Red, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        ' Resumes after the failing statement. The method then continues with its remaining steps
        ' and returns through ExitHere.
        Resume Next
    End Function

End Class
