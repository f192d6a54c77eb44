' Writes a single cell of a named project lookup list, taking the list name, column name, row
' number and new value from the action's extended properties after token translation. The inputs
' are checked in turn: the list must exist, the column must be given, present and not the Item No
' column, and the row must be numeric and in range. The first failed check records an action error
' through the run settings and leaves without writing. A valid column name is turned into its
' column order, so the final StoreValue call addresses the cell by row and column numbers.
Option Strict On
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXProject
Imports FOXEnum
Imports FOXCore
Imports System.Reflection

Partial Public Class CTarget_NoTarget

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SetListValue action.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Sub Execute_SetListValue(ByRef objAction As CAction)

        ' A missing property leaves its variable empty, and an empty list, column or row then
        ' fails its check below instead of raising.
        Dim strList As String = String.Empty
        Dim strCol As String = String.Empty
        Dim strRow As String = String.Empty
        Dim strValue As String = String.Empty

        On Error GoTo ErrorHandler

        Dim objLookupList As CLookupList

        With objAction.ExtProp
            If .PropertyExists("SETLISTVALUELIST") Then
                strList = CStr(.Value("SETLISTVALUELIST"))
                ' List and column names are trimmed after translation, but the row and value are
                ' kept exactly as translated, so a value with spaces is stored with them.
                strList = mobjEngine_Tokens.TranslateEntireString(strList, False, False).Trim
            End If
            If .PropertyExists("SETLISTVALUECOLUMN") Then
                strCol = CStr(.Value("SETLISTVALUECOLUMN"))
                strCol = mobjEngine_Tokens.TranslateEntireString(strCol, False, False).Trim
            End If
            If .PropertyExists("SETLISTVALUEROW") Then
                strRow = CStr(.Value("SETLISTVALUEROW"))
                strRow = mobjEngine_Tokens.TranslateEntireString(strRow, False, False)
            End If
            If .PropertyExists("SETLISTVALUEVALUE") Then
                strValue = CStr(.Value("SETLISTVALUEVALUE"))
                strValue = mobjEngine_Tokens.TranslateEntireString(strValue, False, False)
            End If
        End With

        If mobjProject.LookupLists.LookupListExists(strList) Then
            objLookupList = mobjProject.LookupLists.LookupList(strList)
        Else
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeExecution, MethodBase.GetCurrentMethod, "The specified list " & Chr(34) & strList & Chr(34) & " does not exist.", False)
            GoTo Function_Exit
        End If

        With objLookupList

            If strCol.ToString <> "" Then
                If .Columns.LookupListColExists(strCol) Then
                    ' The Item No column is refused even though it exists; this is an exact,
                    ' case-sensitive comparison with the trimmed name.
                    If strCol = "Item No" Then
                        mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeExecution, MethodBase.GetCurrentMethod, "You cannot change the values in the Item No column.", False)
                        GoTo Function_Exit
                    Else
                        ' strCol now holds the column's order as text. For example, a column whose
                        ' ColumnOrder is 3 becomes "3", and CInt reads it back for StoreValue.
                        strCol = .Columns.GetColumnByName(strCol).ColumnOrder.ToString
                    End If
                Else
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeExecution, MethodBase.GetCurrentMethod, "The specified column does not exist.", False)
                    GoTo Function_Exit
                End If
            Else
                ' An empty column field is recorded as a client error, while a missing list or
                ' missing column is an execution error.
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The column field is empty", 0, genmTraceLineColor.genmTraceLineColorError, -1)
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeClient, MethodBase.GetCurrentMethod, "The column field is empty.", False)
                GoTo Function_Exit
            End If

            If strRow.ToString <> "" Then
                If IsNumeric(strRow) Then
                Else
                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The row field " & Chr(34) & strRow & Chr(34) & " is not numeric", 0, genmTraceLineColor.genmTraceLineColorError, -1)
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeClient, MethodBase.GetCurrentMethod, "The row field " & Chr(34) & strRow & Chr(34) & " is not numeric.", False)
                    GoTo Function_Exit
                End If
            Else
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The row field is empty", 0, genmTraceLineColor.genmTraceLineColorError, -1)
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeClient, MethodBase.GetCurrentMethod, "The row field is empty.", False)
                GoTo Function_Exit
            End If

            ' Rows are 1-based. With RowCount 5, rows 1 to 5 pass and "6" fails with the range
            ' "1-5" in the message. CInt rounds a fractional row such as "2.4" to 2 before this
            ' check.
            If CInt(strRow) <= .RowCount AndAlso CInt(strRow) >= 1 Then
            Else
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeExecution, MethodBase.GetCurrentMethod, "The specified row " & Chr(34) & strRow & Chr(34) & " is outside the range of rows: 1-" & objLookupList.RowCount, False)
                GoTo Function_Exit
            End If

            objLookupList.StoreValue(CInt(strRow), CInt(strCol), strValue, False)

        End With

Function_Exit:
        On Error Resume Next

        objLookupList = Nothing
        Exit Sub

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, genmTraceLineColor.genmTraceLineColorError, -1)
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' After tracing and printing the error, Resume Next carries on at the statement after the
        ' one that raised it.
        Resume Next
    End Sub

End Class
