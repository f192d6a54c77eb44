' Randomly reorders the rows of a named project lookup list while keeping each row's cells
' together. The cells are read as a recordset keyed by (row, column), the row numbers are shuffled
' by repeated swaps, a relabelled recordset is built, and every cell is written back with
' StoreValue. Between phases it yields to the UI and leaves if the break button was clicked or the
' run is stopping. It returns True only after the write-back loop finishes.
Option Strict On
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXProject
Imports FOXEnum
Imports FOXWin32
Imports FOXCore
Imports System.Reflection
Imports System.Windows.Forms

Partial Public Class CTarget_NoTarget

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the ShuffleList action.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Function Execute_ShuffleList(ByRef objAction As CAction) As Boolean
        Dim strList As String = String.Empty
        Dim dicRecordset As Dictionary(Of Tuple(Of Integer, Integer), String) = Nothing            'row, col, value
        Dim dicNewRecordset As Dictionary(Of Tuple(Of Integer, Integer), String) = Nothing
        Dim aryRows As New List(Of Integer)
        Dim objLookupList As CLookupList = Nothing
        Dim intRowCount As Integer = 0
        Dim intRandomRow As Integer = 0
        Dim intNewRowOrder As Integer = 0
        Dim blnListFound As Boolean = False

        On Error GoTo ErrorHandler

        Execute_ShuffleList = False

        ' With no action, no project or no lookup lists, it returns False without recording an
        ' action error.
        If objAction Is Nothing OrElse mobjProject Is Nothing OrElse mobjProject.LookupLists.Count <= 0 Then GoTo Function_Exit

        With objAction.ExtProp
            If .PropertyExists("SHUFFLELIST") Then
                strList = CStr(.Value("SHUFFLELIST")).Trim
            End If
        End With
        If Not mobjEngine_Tokens Is Nothing Then strList = mobjEngine_Tokens.TranslateEntireString(strList, False, False)

        blnListFound = False

        'get list reference
        For Each objLookupList In mobjProject.LookupLists
            ' The list name is compared trimmed and case-insensitively with each list, and the
            ' first match is used.
            If strList.Trim().ToUpper = objLookupList.Name.ToUpper Then
                blnListFound = True
                Exit For
            End If
        Next

        If blnListFound = False Then
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Failed to obtain a reference to list: " & strList & ".", 0, 0, True, genmTraceLineColor.genmTraceLineColorNormal, True, False, -1)
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeExecution, MethodBase.GetCurrentMethod, "The specified list " & Chr(34) & strList & Chr(34) & " does not exist.", False)
            GoTo Function_Exit
        End If

        dicRecordset = objLookupList.RowsRecordset
        intNewRowOrder = 0

        'STATUS UPDATE
        mobjRunSettings.UpdateExecutionStatus("Shuffling '" & objLookupList.Name & "'")

        'GET ROW ORDERS
        For Each kvp As KeyValuePair(Of Tuple(Of Integer, Integer), String) In dicRecordset
            ' aryRows holds each cell's row number in the dictionary's enumeration order. The
            ' rebuild loop below relies on enumerating dicRecordset in that same order, index for
            ' index.
            aryRows.Add(kvp.Key.Item1)
        Next
        Application.DoEvents()
        If mobjRunSettings.BreakButtonClicked OrElse mobjRunSettings.RunState = genmRunState.genmRSStop Then GoTo Function_Exit

        intRowCount = objLookupList.RowCount
        For i As Integer = 1 To intRowCount
            ' Each pass swaps row labels i and intRandomRow across all cells, so the cells of one
            ' row always share a label and the result is a permutation of row numbers. With 3
            ' rows, if i=1 draws 3, row 3's cells become row 1 and row 1's become row 3; drawing i
            ' itself changes nothing.
            intRandomRow = mobjWin32Helper.GetRandomNumber(1, intRowCount)

            For lngRowOrder As Integer = 0 To aryRows.Count - 1
                If aryRows(lngRowOrder) = intRandomRow Then
                    aryRows(lngRowOrder) = i
                ElseIf aryRows(lngRowOrder) = i Then
                    aryRows(lngRowOrder) = intRandomRow
                End If
            Next
        Next

        Application.DoEvents()
        If mobjRunSettings.BreakButtonClicked OrElse mobjRunSettings.RunState = genmRunState.genmRSStop Then GoTo Function_Exit

        dicNewRecordset = New Dictionary(Of Tuple(Of Integer, Integer), String)
        intNewRowOrder = 0

        For Each kvp As KeyValuePair(Of Tuple(Of Integer, Integer), String) In dicRecordset
            Dim kvpNew As New Tuple(Of Integer, Integer)(aryRows(intNewRowOrder), kvp.Key.Item2)
            ' Because the relabelling is a permutation, no two cells get the same (row, column)
            ' key, so Add does not collide.
            dicNewRecordset.Add(kvpNew, kvp.Value)
            intNewRowOrder += 1
        Next

        Application.DoEvents()
        ' This is the last stop check. Leaving here or earlier leaves the list unchanged; once the
        ' loop below starts, every cell is stored.
        If mobjRunSettings.BreakButtonClicked OrElse mobjRunSettings.RunState = genmRunState.genmRSStop Then GoTo Function_Exit
        intNewRowOrder = 0
        For Each kvp As KeyValuePair(Of Tuple(Of Integer, Integer), String) In dicNewRecordset

            ' Every cell, column 1 included, goes to its relabelled row, so a row's cells move together.
            If kvp.Key.Item2 = 1 Then
                intNewRowOrder += 1 'increment the row after a column 1 has been processed
                objLookupList.StoreValue(kvp.Key.Item1, kvp.Key.Item2, kvp.Value, False) 'new order
            Else
                objLookupList.StoreValue(kvp.Key.Item1, kvp.Key.Item2, kvp.Value, False)    'keep order for other columns
            End If
        Next
        Execute_ShuffleList = True

Function_Exit:
        On Error Resume Next

        'STATUS UPDATE
        mobjRunSettings.UpdateExecutionStatus("")

        dicRecordset = Nothing
        dicNewRecordset = Nothing
        aryRows = Nothing
        objLookupList = Nothing
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, genmTraceLineColor.genmTraceLineColorError, -1)
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' Resuming at Function_Exit means the status text is cleared and False is returned after
        ' an error as well.
        Resume Function_Exit
    End Function

End Class
