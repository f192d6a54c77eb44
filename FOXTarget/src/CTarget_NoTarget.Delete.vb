' Runs project actions that write a diagnostic trace line, disable a service's startup, delete
' lookup-list columns or rows, and delete variables. Each Execute_ method reads its settings from
' objAction.ExtProp, translates tokens in the text values, validates them, and then calls objects
' held in class fields such as mobjProject.LookupLists, mobjVariables, mobjWin32Helper and
' mobjDiag. Problems are recorded through mobjRunSettings.Error_Action.SetError, except in
' Execute_DiagnosticLine, which returns a Boolean and fills strError. Every method has an On Error
' handler that traces the error when tracing is on, prints it through MyPrintErr, and then resumes
' at the statement after the one that failed.
Imports FOXCore.CProperties
Imports FOXConstants.CConstants
Imports System.Drawing.Text
Imports System.Drawing.Printing
Imports FOXDiag

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region "Diagnostic"

    ''' <summary>
    ''' Returns True only when mobjDiag accepts the line. The three guard checks run in order:
    ''' missing action, missing diagnostic object, tracing off. Each one sets strError and leaves
    ''' the result False. The message, colour and indentation come from ExtProp keys looked up
    ''' through mobjConst.
    ''' </summary>
    Public Function Execute_DiagnosticLine(ByRef objAction As FOXProject.CAction, ByRef strError As String) As Boolean

        Dim strErrorString As String
        Dim intErrorNumber As Integer

        On Error GoTo ErrorHandler
        ' These defaults matter only if a read at 33–35 raises: the handler resumes at the next
        ' read, so the value that failed stays at its default, for example a "?" message.
        Dim strMessage As String = "?"
        Dim enmColor As FOXEnum.genmTraceLineColor = FOXEnum.genmTraceLineColor.BLACK
        Dim intIndentations As Integer = 0

        Execute_DiagnosticLine = False

        If objAction Is Nothing Then
            strError = "objAction is Nothing."
        ElseIf mobjDiag Is Nothing Then
            strError = "The Diagnostic object is not available."
        ElseIf Not mobjDiag.IsTraceOn Then
            strError = "Diagnostic logging is not turned on."
        Else
            With objAction.ExtProp
                strMessage = .Value(mobjConst.GetConst(FOXConstants.CConstants.genm.enGsDiagLine))
                enmColor = .Value(mobjConst.GetConst(FOXConstants.CConstants.genm.enGsDiagLineColor))
                intIndentations = .Value(mobjConst.GetConst(FOXConstants.CConstants.genm.enGsDiagLineIndentation))
            End With
            'Translate the message
            strMessage = mobjCore.TranslateEntireString(strMessage)

            'Write the line
            If Not mobjDiag.Execute_DiagnosticLine(strMessage, enmColor, intIndentations, strError) Then
                ' The message supplied by mobjDiag is kept when it has one; the generic text is
                ' used only when strError is still blank.
                If strError = "" Then
                    strError = "Failed to write to the diagnostic log file."
                End If
            Else
                Execute_DiagnosticLine = True
            End If
        End If

        ' The handler is turned off before leaving, so nothing after this point jumps back into
        ' ErrorHandler.
        On Error Resume Next
        Exit Function
ErrorHandler:
        intErrorNumber = Err.Number
        strErrorString = Err.Description
        ' Tracing the error needs a live diagnostic object with tracing on; MyPrintErr below runs
        ' in every case.
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrorNumber, strErrorString, 0, FOXEnum.genmTraceLineColor.RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrorNumber, strErrorString)
        ' Execution continues after the failing statement, so the function still returns whatever
        ' its result held at that point, usually False.
        Resume Next
    End Function

#End Region
#Region "Services"
    Public Sub Execute_DisableService(ByRef objAction As FOXProject.CAction)

        Dim strServiceName As String
        Dim strErrorString As String = String.Empty

        On Error GoTo ErrorHandler

        mobjRunSettings.UpdateExecutionStatus("Disabling service...")

        ' The property key is the literal "SERVICE", not a constant from mobjConst. Tokens in the
        ' name are expanded before use.
        strServiceName = objAction.ExtProp.Value("SERVICE")
        strServiceName = mobjEngine_Tokens.TranslateEntireString(strServiceName, False, False)

        ' When the helper fails, its own error text is passed to SetError as the action's error
        ' message.
        If Not mobjWin32Helper.SetServiceStartupState(strServiceName, ServiceProcess.ServiceStartMode.Disabled, strErrorString) Then
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorCodeError, System.Reflection.MethodInfo.GetCurrentMethod, strErrorString, False)
        End If

        On Error Resume Next
        mobjRunSettings.UpdateExecutionStatus("")

        Exit Sub
ErrorHandler:

        Dim intErrorNumber As Integer = Err.Number
        Dim strError As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrorNumber, strError, 0, FOXEnum.genmTraceLineColor.RED, -1)
        End If

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrorNumber, strError)
        Resume Next
    End Sub
#End Region

#Region "Lists"

    ''' <summary>
    '''Delete Lookuplist Column
    ''' </summary>
    Public Sub Execute_DeleteListColumn(ByRef objAction As FOXProject.CAction)

        ' Supports two modes: delete one named column, or delete every column from 2 upward that
        ' is blank in all rows. Validation failures jump to ExitPoint after recording an error.
        Dim objList As FOXCore.CLookupList = Nothing
        Dim strListName As String = String.Empty
        Dim strColumnName As String = String.Empty
        Dim eColPos As FOXEnum.genmDeleteListColumnPosition
        Dim colColumns As List(Of String) = Nothing

        On Error GoTo ErrorHandler

        With objAction.ExtProp

            'Get the list name
            If .PropertyExists("DELETELISTCOLUMNLIST") Then
                strListName = .Value("DELETELISTCOLUMNLIST")
                strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim
            End If

            'Get the list position
            If .PropertyExists("DELETELISTCOLUMNPOSITION") Then
                eColPos = DirectCast(.Value("DELETELISTCOLUMNPOSITION"), FOXEnum.genmDeleteListColumnPosition)
            Else
                ' With no position property, the action defaults to deleting by column name.
                eColPos = FOXEnum.genmDeleteListColumnPosition.enLpColumnName
            End If

            'Get the column name
            If .PropertyExists("DELETELISTCOLUMNCOLUMNNAME") Then
                strColumnName = .Value("DELETELISTCOLUMNCOLUMNNAME")
                strColumnName = mobjEngine_Tokens.TranslateEntireString(strColumnName, False, False).Trim
            End If

        End With

        'Validate the list name
        If mobjProject.LookupLists.LookupListExists(strListName) Then
            objList = mobjProject.LookupLists.LookupList(strListName)
        Else
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorValidation, System.Reflection.MethodInfo.GetCurrentMethod, "The specified list """ & strListName & """ does not exist.", False)
            GoTo ExitPoint
        End If

        'Check the column field
        If eColPos = FOXEnum.genmDeleteListColumnPosition.enLpColumnName Then
            ' A column name is required only in by-name mode; empty-column mode ignores it.
            If strColumnName = "" Then
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, 0, "The column field is empty", 0, FOXEnum.genmTraceLineColor.RED, -1)
                End If
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorCodeError, System.Reflection.MethodInfo.GetCurrentMethod, "The column field is empty.", False)
                GoTo ExitPoint
            End If
        End If

        With objList
            ' The two-column floor applies to both modes. It is reported with a modal message box
            ' instead of SetError, so no action error is recorded.
            If .Columns.Count <= 2 Then
                MsgBox("The minimum limit of " & 2 & " columns has been reached.", MsgBoxStyle.Exclamation, Title:="Warning")
                GoTo ExitPoint
            ElseIf Not .Columns.LookupListColExists(strColumnName) Then
                If eColPos = FOXEnum.genmDeleteListColumnPosition.enLpColumnName Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorValidation, System.Reflection.MethodInfo.GetCurrentMethod, "The specified column """ & strColumnName & """ does not exist.", False)
                    GoTo ExitPoint
                End If
            ElseIf strColumnName = "Item No" Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorValidation, System.Reflection.MethodInfo.GetCurrentMethod, "You cannot delete the Item No column.", False)
                GoTo ExitPoint
            End If
        End With

        If eColPos = FOXEnum.genmDeleteListColumnPosition.enLpColumnName Then

            ' DeleteColumn takes a list of names, so the single name is wrapped in a one-element
            ' list.
            colColumns = New List(Of String)
            colColumns.Add(strColumnName)

            If Not mobjProject.LookupLists.DeleteColumn(objList.Name, colColumns) Then
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, 0, "An error occurred while deleting the column to the list.", 0, FOXEnum.genmTraceLineColor.RED, -1)
                End If
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorCodeError, System.Reflection.MethodInfo.GetCurrentMethod, "An error occurred while deleting the column to the list.", False)
                GoTo ExitPoint
            End If

        ElseIf eColPos = FOXEnum.genmDeleteListColumnPosition.enLpEmpty Then

            Dim lngRows As Integer = objList.RowCount
            Dim lngColumns As Integer = objList.Columns.Count
            Dim lngRow As Integer = 0
            Dim blnColumnEmpty As Boolean = False
            Dim lngColumn As Integer = 0
            Dim strContent As String = String.Empty
            colColumns = New List(Of String)

            With objList
                ' Column 1 is never examined or deleted. A column counts as empty only when every
                ' row holds "". Example: with 4 columns and 3 rows where only column 3 is blank in
                ' every row, the list gets that one column name. With no rows at all, every column
                ' from 2 up counts as empty. Collecting stops once only two columns would remain.
                For lngColumn = 2 To lngColumns
                    blnColumnEmpty = True
                    For lngRow = 1 To lngRows
                        ' The cell at this row and column is read into strContent. The first
                        ' non-blank cell ends the row scan for this column.
                        .GetLookupValueRowColumn(lngRow, lngColumn, strContent)
                        If Not strContent = "" Then
                            blnColumnEmpty = False
                            Exit For
                        End If
                    Next
                    If blnColumnEmpty = True AndAlso lngColumns - colColumns.Count > 2 Then
                        ' The name is taken from the same position index that was used to read the
                        ' cells.
                        colColumns.Add(objList.Columns(lngColumn).ColumnName)
                    End If
                Next

                ' When no column qualifies, the empty list is still passed on, and DeleteColumn's
                ' result alone decides whether an error is recorded.
                If Not mobjProject.LookupLists.DeleteColumn(strListName, colColumns) Then
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, 0, "An error occurred while deleting empty rows.", 0, FOXEnum.genmTraceLineColor.RED, -1)
                    End If
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorCodeError, System.Reflection.MethodInfo.GetCurrentMethod, "An error occurred while deleting empty rows.", False)
                    GoTo ExitPoint
                End If
            End With

        End If

' Validation failures and normal completion both end here. On Error Resume Next keeps the cleanup
' from re-entering the handler.
ExitPoint:
        On Error Resume Next
        objList = Nothing
        colColumns = Nothing
        Exit Sub
ErrorHandler:
        Dim lngError As Integer = Err.Number
        Dim strErrorDescrp As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngError, strErrorDescrp, 0, FOXEnum.genmTraceLineColor.RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngError, strErrorDescrp)
        ' Continues at the statement after the failure, so later steps can still run with whatever
        ' values were set before the error.
        Resume Next
    End Sub

    ''' <summary>
    '''Delete Lookuplist Row
    ''' </summary>
    Public Sub Execute_DeleteListRow(ByRef objAction As FOXProject.CAction)

        ' Supports two modes: delete one row by its 1-based number, or delete every row whose
        ' columns 2 and up are all blank.
        Dim objList As FOXCore.CLookupList
        Dim strListName As String = String.Empty
        Dim strRowPosition As String = String.Empty
        Dim intRowNumber As Integer = 0
        Dim ePosition As FOXEnum.genmDeleteListRowPosition

        On Error GoTo ErrorHandler

        With objAction.ExtProp

            'Get the list name
            If .PropertyExists("DELETELISTROWLIST") Then
                strListName = .Value("DELETELISTROWLIST")
                strListName = mobjEngine_Tokens.TranslateEntireString(strListName, False, False).Trim
            End If

            'Get the list position
            If .PropertyExists("DELETELISTROWPOSITION") Then
                ePosition = DirectCast(.Value("DELETELISTROWPOSITION"), FOXEnum.genmDeleteListRowPosition)
            Else
                ' With no position property, the action defaults to deleting by row number.
                ePosition = FOXEnum.genmDeleteListRowPosition.enLpRowNumber
            End If

            'Get the row number
            If .PropertyExists("DELETELISTROWROWNUMBER") Then
                strRowPosition = .Value("DELETELISTROWROWNUMBER")
                ' The row text is not trimmed; IsNumeric below accepts surrounding spaces.
                strRowPosition = mobjEngine_Tokens.TranslateEntireString(strRowPosition, False, False)
            End If

        End With

        If mobjProject.LookupLists.LookupListExists(strListName) Then
            objList = mobjProject.LookupLists.LookupList(strListName)
        Else
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorValidation, System.Reflection.MethodInfo.GetCurrentMethod, "The specified list """ & strListName & """ does not exist.", False)
            GoTo ExitPoint
        End If

        'Check the row field
        If ePosition = FOXEnum.genmDeleteListRowPosition.enLpRowNumber Then
            If strRowPosition = "" Then
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, 0, "The row position field is empty", 0, FOXEnum.genmTraceLineColor.RED, -1)
                End If
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorCodeError, System.Reflection.MethodInfo.GetCurrentMethod, "The row position field is empty.", False)
                GoTo ExitPoint
            Else
                If Not IsNumeric(strRowPosition) Then
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, 0, "The row number """ & strRowPosition & """ is not numeric", 0, FOXEnum.genmTraceLineColor.RED, -1)
                    End If
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorCodeError, System.Reflection.MethodInfo.GetCurrentMethod, "The row number """ & strRowPosition & """ is not numeric.", False)
                    GoTo ExitPoint
                Else
                    ' CInt rounds fractional text to the nearest integer, with halves going to the
                    ' even number: "3.7" gives 4 and "2.5" gives 2. Text beyond the Integer range
                    ' raises; after the handler resumes, intRowNumber stays 0 and the range check
                    ' below rejects it.
                    intRowNumber = CInt(strRowPosition)
                End If
            End If
        End If

        'Position = 2 - row number / Position = 1 - empty rows
        If ePosition = FOXEnum.genmDeleteListRowPosition.enLpRowNumber Then
            ' The valid range is 1 to RowCount. For example, with 5 rows, "6" is rejected with the
            ' message "1-5". An empty list rejects every number.
            If intRowNumber > objList.RowCount OrElse intRowNumber < 1 Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorValidation, System.Reflection.MethodInfo.GetCurrentMethod, "The specified row """ & intRowNumber & """ is outside the range of rows: 1-" & objList.RowCount, False)
                GoTo ExitPoint
            End If
        End If

        If ePosition = FOXEnum.genmDeleteListRowPosition.enLpRowNumber Then

            'delete row
            If Not mobjProject.LookupLists.DeleteRow(objList.Name, intRowNumber, Nothing) Then
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, 0, "An error occurred while deleting the row to the list.", 0, FOXEnum.genmTraceLineColor.RED, -1)
                End If
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorCodeError, System.Reflection.MethodInfo.GetCurrentMethod, "An error occurred while deleting the row to the list.", False)
                GoTo ExitPoint
            End If

        ElseIf ePosition = FOXEnum.genmDeleteListRowPosition.enLpEmpty Then

            'delete empty rows
            Dim lngRows As Integer = objList.RowCount
            Dim lngColumns As Integer = objList.Columns.Count

            Dim lngRow As Integer = 0
            Dim blnEmptyRows As Boolean = False
            Dim lngColumn As Integer = 0
            Dim strContent As String = String.Empty
            Dim colEmptyRows As List(Of Integer) = Nothing

            colEmptyRows = New List(Of Integer)()

            With objList
                ' Column 1 is skipped, as in the column scan. If the list has only one column, the
                ' inner loop never runs, so every row counts as empty.
                For lngRow = 1 To lngRows
                    blnEmptyRows = True
                    For lngColumn = 2 To lngColumns
                        .GetLookupValueRowColumn(lngRow, lngColumn, strContent)
                        If Not strContent = "" Then
                            blnEmptyRows = False
                            Exit For
                        End If
                    Next
                    If blnEmptyRows = True Then
                        ' Row numbers are collected in ascending order before anything is deleted,
                        ' so they all refer to positions in the unchanged list.
                        colEmptyRows.Add(lngRow)
                    End If
                Next

                ' The whole set of blank rows goes to a single DeleteRow call, with 0 as the row
                ' number. An empty set is still passed on.
                If Not mobjProject.LookupLists.DeleteRow(strListName, 0, colEmptyRows) Then
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, 0, "An error occurred while deleting the empty rows.", 0, FOXEnum.genmTraceLineColor.RED, -1)
                    End If
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.enGeErrorCodeError, System.Reflection.MethodInfo.GetCurrentMethod, "An error occurred while deleting the empty rows.", False)
                    GoTo ExitPoint
                Else
                    colEmptyRows = Nothing
                End If
            End With

        End If
' Validation failures, completed deletions and resumed errors all end here.
ExitPoint:
        On Error Resume Next
        objList = Nothing
        Exit Sub
ErrorHandler:
        Dim lngError As Integer = Err.Number
        Dim strErrorDescrp As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, lngError, strErrorDescrp, 0, FOXEnum.genmTraceLineColor.RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngError, strErrorDescrp)
        Resume Next

    End Sub

#End Region

#Region "Variables"

    ''' <summary>
    ''' The delete type selects the mode: delete the listed variables, keep only the listed
    ''' variables, or delete all of them. The listed names are numbered properties: the
    ''' DeleteVariableName key with 1, 2, 3 and so on appended.
    ''' </summary>
    Public Sub Execute_DeleteVariable(ByRef objAction As FOXProject.CAction)

        Dim eDeleteType As FOXEnum.genmDeleteVariableDeleteType
        Dim strVariableName As String
        Dim objVariable As FOXCore.CVariable
        Dim blnDeleted As Boolean

        On Error GoTo ErrorHandler

        With objAction.ExtProp

            eDeleteType = .Value(mobjConst.GetConst(FOXConstants.CConstants.genm.enGsDeleteVariableDeleteType))

            Select Case eDeleteType

                ' Properties are read from number 1 upward until the first missing number, so a
                ' gap stops the scan. For example, with names 1, 2 and 4 set, only 1 and 2 are
                ' processed. Names that do not match an existing variable are skipped without an
                ' error.
                Case FOXEnum.genmDeleteVariableDeleteType.enVsSelectedVariable, FOXEnum.genmDeleteVariableDeleteType.enVsSpecificVariable
                    Dim lngCnt As Integer

                    Do
                        lngCnt += 1

                        'Check if we should delete a specific variable
                        If .PropertyExists(mobjConst.GetConst(FOXConstants.CConstants.genm.enGsDeleteVariableName) & lngCnt) Then

                            'Check if the variable exists
                            strVariableName = .Value(mobjConst.GetConst(FOXConstants.CConstants.genm.enGsDeleteVariableName) & lngCnt)
                            strVariableName = mobjCore.TranslateEntireString(strVariableName)

                            'Delete the variable
                            If mobjVariables.VariableExists(strVariableName) Then mobjVariables.DeleteVariable(strVariableName, True)

                        Else
                            Exit Do
                        End If

                    Loop

                ' Deletes every existing variable whose name is not in the numbered list. Unlike
                ' the branch above, the listed names are compared without token translation.
                Case FOXEnum.genmDeleteVariableDeleteType.enVsExistingVariable
                    Dim lngCntNew As Integer

                    Dim lngCntExist As Integer = 0

                    Do

                        ' Variables are addressed by position starting at 1. The body runs once
                        ' before the loop condition checks mobjVariables.Count.
                        lngCntExist += 1

                        'Get the variable
                        objVariable = mobjVariables.Item(lngCntExist)
                        blnDeleted = True

                        'Check in the custom variable list
                        Do
                            lngCntNew += 1

                            'Check if we should delete a specific variable
                            If .PropertyExists(mobjConst.GetConst(FOXConstants.CConstants.genm.enGsDeleteVariableName) & lngCntNew) Then

                                strVariableName = .Value(mobjConst.GetConst(FOXConstants.CConstants.genm.enGsDeleteVariableName) & lngCntNew)

                            Else
                                Exit Do
                            End If

                            'Compare it against the existing name
                            If strVariableName = objVariable.Name Then
                                ' A match means the variable stays; blnDeleted is the delete-it
                                ' flag.
                                blnDeleted = False
                                lngCntNew = 0
                                Exit Do
                            End If

                        Loop

                        lngCntNew = 0

                        If blnDeleted Then
                            mobjVariables.DeleteVariable(objVariable.Name, True)
                            ' After a deletion the next variable shifts into the same position, so
                            ' the counter steps back to re-read it. For example, with A, B and C
                            ' and B listed: A is deleted (counter 0), B at position 1 is kept, C
                            ' at position 2 is deleted (counter 1), and 1 < 1 ends the loop.
                            lngCntExist -= 1
                        End If

                    Loop While lngCntExist < mobjVariables.Count

                ' All variables are removed in one call, with the same True flag passed to
                ' DeleteVariable above.
                Case FOXEnum.genmDeleteVariableDeleteType.enVsAllVariables

                    'Delete the variable
                    mobjVariables.DeleteAllVariables(True)

            End Select

        End With

        ' Cleanup runs with errors ignored, so releasing the reference cannot re-enter the
        ' handler.
        On Error Resume Next
        objVariable = Nothing

        Exit Sub
ErrorHandler:

        Dim intErrorNumber As Integer = Err.Number
        Dim strError As String = Err.Description

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrorNumber, strError, 0, FOXEnum.genmTraceLineColor.RED, -1)
        End If

        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrorNumber, strError)
        ' Execution continues after the failing statement. In the keep-only loop this can go on to
        ' the next pass with the previous objVariable still set.
        Resume Next
    End Sub
#End Region


End Class
