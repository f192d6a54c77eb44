''' <summary>
''' Exercises Target_None's list actions and calculations by building lookup lists from DataTables,
''' running one action each, and reading cells back with GetLookupValueRowColumn. Most tests call an
''' Execute_ method directly on a session from NewSession, then check both the list contents and
''' Error_Action, whose description doubles as the assertion message. The shuffle and row-creation
''' tests instead add their action to a Main task and call RunScriptProject; the second shuffle test
''' sets RunState to Running itself. Property values such as [%A] are resolved from project
''' variables made by AddVariable.
''' </summary>
Public Class ListTests
    <Fact>
    Public Sub Calculate_EvaluatesTheTranslatedEquationIntoTheVariable()
        Dim objSession = NewSession()
        ' A is 20, so the translated equation is 20 * 2 + 1.5 = 41.5.
        AddVariable(objSession, "A", "20")
        AddVariable(objSession, "Result")
        Dim objAction = NewAction("CALCULATEDESTINATION", "[%Result]", "CALCULATEEQUATION", "[%A] * 2 + 1.5")

        Assert.True(objSession.Target.Target_None.Execute_Calculate(objAction))
        Assert.Equal("41.5", Value(objSession, "Result"))
    End Sub

    <Fact>
    Public Sub ShuffleList_KeepsEachRowsCellsTogether()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        ' Every cell in a row holds the row number, so a shuffle that split a row would leave that
        ' row's cells differing.
        For Each strColumn As String In {"A", "B", "C"}
            objTable.Columns.Add(strColumn)
        Next
        For intRow As Integer = 1 To 30
            objTable.Rows.Add(CStr(intRow), CStr(intRow), CStr(intRow))
        Next
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "Numbers", True)

        ' A shuffle stops unless a run is going, so it runs as a project's action.
        Dim objAction = NewAction("SHUFFLELIST", "Numbers")
        objAction.ActionType = FOXEnum.genmAction.ShuffleList
        objSession.Project.AddTask("Main", FOXEnum.genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        objSession.Project.CurrentTask.AddAction(objAction, 1, False)
        ' Running the project gives the shuffle the running state it needs.
        objSession.Run.RunScriptProject()

        Dim objList = objSession.Project.LookupLists.LookupList("Numbers")
        Dim lstFirstColumn As New List(Of String)
        For intRow As Integer = 1 To 30
            Dim strA As String = "", strB As String = "", strC As String = ""
            objList.GetLookupValueRowColumn(intRow, 1, strA)
            objList.GetLookupValueRowColumn(intRow, 2, strB)
            objList.GetLookupValueRowColumn(intRow, 3, strC)
            Assert.Equal(strA, strB)
            Assert.Equal(strA, strC)
            lstFirstColumn.Add(strA)
        Next
        ' A 30-row shuffle keeps the original order with a chance of 1 in 30!, so this check
        ' almost never fails by chance.
        Assert.NotEqual(Enumerable.Range(1, 30).Select(Function(i) CStr(i)), lstFirstColumn)
        ' Sorted numerically, the first column is again 1 to 30, so no row was lost or repeated.
        Assert.Equal(Enumerable.Range(1, 30).Select(Function(i) CStr(i)), lstFirstColumn.OrderBy(Function(s) CInt(s)))
    End Sub

    <Fact>
    Public Sub ShuffleList_ReportsASuccessfulShuffle()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        objTable.Columns.Add("A")
        objTable.Rows.Add("1")
        objTable.Rows.Add("2")
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "Numbers", True)
        ' The run state is set by hand so the direct call goes ahead without a project run.
        objSession.Run.RunSettings.RunState = FOXEnum.genmRunState.Running

        Assert.True(objSession.Target.Target_None.Execute_ShuffleList(NewAction("SHUFFLELIST", "Numbers")))
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
    End Sub

    <Fact>
    Public Sub SetListValue_WritesTheTranslatedValueIntoTheNamedColumnsRow()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        objTable.Columns.Add("Name")
        objTable.Columns.Add("City")
        objTable.Rows.Add("Ann", "Oslo")
        objTable.Rows.Add("Bob", "Rome")
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "People", True)
        ' Row and value come from variables, so [%Row] becomes 2 and [%Town] becomes Lima, and the
        ' second row's City changes from Rome to Lima.
        AddVariable(objSession, "Row", "2")
        AddVariable(objSession, "Town", "Lima")

        objSession.Target.Target_None.Execute_SetListValue(NewAction("SETLISTVALUELIST", "People", "SETLISTVALUECOLUMN", "City",
            "SETLISTVALUEROW", "[%Row]", "SETLISTVALUEVALUE", "[%Town]"))

        Dim objList = objSession.Project.LookupLists.LookupList("People")
        Dim strValue As String = ""
        ' The City column's position comes from its ColumnOrder rather than a fixed number.
        objList.GetLookupValueRowColumn(2, objList.Columns.GetColumnByName("City").ColumnOrder, strValue)
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal("Lima", strValue)
    End Sub
    <Fact>
    Public Sub SortList_SortsTheRowsBelowTheHeaderOnTheColumnByValue()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        objTable.Columns.Add("Name")
        objTable.Columns.Add("Amount")
        ' The first row holds the header texts, and HasHeaderRow keeps it on top. Sorting Amount
        ' descending as numbers gives 100, 10, 9, that is Cid, Ann, Bob. A descending text sort
        ' would instead give 9, 100, 10.
        For Each arrRow As String() In {({"Name", "Amount"}), ({"Ann", "10"}), ({"Bob", "9"}), ({"Cid", "100"})}
            objTable.Rows.Add(arrRow(0), arrRow(1))
        Next
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "Sales", True)

        objSession.Target.Target_None.Execute_SortList(NewAction("genmSortListListName", "Sales", "genmSortListColumn", "Amount",
            "genmSortListOrder", FOXEnum.genmSortListSortMode.Descending, "genmSortListDataType", FOXEnum.genmSortListComparisonType.NumericDate,
            "genmSortListHasHeaderRow", True))

        Dim objList = objSession.Project.LookupLists.LookupList("Sales")
        Dim lstNames As New List(Of String)
        For intRow As Integer = 1 To 4
            Dim strName As String = ""
            objList.GetLookupValueRowColumn(intRow, objList.Columns.GetColumnByName("Name").ColumnOrder, strName)
            lstNames.Add(strName)
        Next
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal({"Name", "Cid", "Ann", "Bob"}, lstNames)
    End Sub

    <Fact>
    Public Sub SortList_AColumnTheListLacksFailsTheAction()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        objTable.Columns.Add("Name")
        objTable.Rows.Add("Ann")
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "People", True)

        ' City is not a column of the list, so the sort flags an error.
        objSession.Target.Target_None.Execute_SortList(NewAction("genmSortListListName", "People", "genmSortListColumn", "City",
            "genmSortListOrder", FOXEnum.genmSortListSortMode.Ascending, "genmSortListDataType", FOXEnum.genmSortListComparisonType.Text,
            "genmSortListHasHeaderRow", False))

        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
    End Sub

    <Fact>
    Public Sub Calculate_WithAPowerEvaluatesThroughTheScriptEngine()
        Dim objSession = NewSession()
        AddVariable(objSession, "N", "3")
        AddVariable(objSession, "Result")

        ' With N at 3, the equation is 2 ^ 3 * 5 - 1 = 8 * 5 - 1 = 39.
        Assert.True(objSession.Target.Target_None.Execute_Calculate(NewAction("CALCULATEDESTINATION", "[%Result]", "CALCULATEEQUATION", "2 ^ [%N] * 5 - 1")))
        Assert.Equal("39", Value(objSession, "Result"))
    End Sub

    <Fact>
    Public Sub FormatListColumn_ThousandsSeparatorNeedsNoTextboxValue()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        objTable.Columns.Add("Amount")
        objTable.Rows.Add("1234567")
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "Sales", True)

        ' Only the list, column, formula type and method are given; no further format value is
        ' set.
        objSession.Target.Target_None.Execute_FormatListColumn(NewAction("FORMATLISTCOLUMN_LIST", "Sales", "FORMATLISTCOLUMN_COLUMNSTRING", "Amount",
            "FORMATLISTCOLUMN_FORMULATYPE", FOXEnum.genmFormatListColumnFormulaType.genNumber,
            "FORMATLISTCOLUMN_FORMULAMETHOD", FOXEnum.genmFormatListColumnFormulaMethod.genThousandsSeparator))

        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Dim strValue As String = ""
        ' The expected text uses the current culture's grouping, for example 1,234,567 under
        ' en-US, so the test holds in any culture. It is read from row 1, column 2.
        objSession.Project.LookupLists.LookupList("Sales").GetLookupValueRowColumn(1, 2, strValue)
        Assert.Equal((1234567D).ToString("#,##0"), strValue)
    End Sub

    <Fact>
    Public Sub CreateListRow_AddsEveryAskedRowInARun()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        objTable.Columns.Add("Name")
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "People", True)

        ' The row amount is the text "3". The list starts with no rows, so three rows afterwards
        ' means every asked row was added.
        Dim objAction = NewAction("CREATELISTROWLIST", "People", "CREATELISTROWROWAMOUNT", "3")
        objAction.ActionType = FOXEnum.genmAction.CreateListRow
        ' Like the shuffle, this action runs inside a project run.
        objSession.Project.AddTask("Main", FOXEnum.genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        objSession.Project.CurrentTask.AddAction(objAction, 1, False)
        objSession.Run.RunScriptProject()

        Assert.Equal(3, objSession.Project.LookupLists.LookupList("People").RowCount)
    End Sub

    <Fact>
    Public Sub DeleteListColumn_EmptyColumnsLeaveTheTwoColumnMinimum()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        objTable.Columns.Add("A")
        objTable.Columns.Add("B")
        objTable.Rows.Add("", "")
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "Blank", True)

        ' Both columns hold only empty text, so AllEmpty targets both. The list still has two
        ' columns afterwards.
        objSession.Target.Target_None.Execute_DeleteListColumn(NewAction("DELETELISTCOLUMNLIST", "Blank",
            "DELETELISTCOLUMNPOSITION", FOXEnum.genmDeleteListColumnPosition.AllEmpty))

        Assert.Equal(2, objSession.Project.LookupLists.LookupList("Blank").Columns.Count)
    End Sub

    <Fact>
    Public Sub ClearListColumn_ClearsTheOnlyDataColumn()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        objTable.Columns.Add("Name")
        objTable.Rows.Add("Ann")
        objTable.Rows.Add("Bob")
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "People", True)

        ' A message box the action shows is closed, so the test fails instead of waiting.
        Using tmrClose As New System.Windows.Forms.Timer With {.Interval = 200}
            ' A Windows Forms timer ticks on the UI thread, and a modal dialog pumps messages
            ' while it is open, so the tick can close the dialog and let the action return.
            AddHandler tmrClose.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(frm) frm.Modal).ToList().ForEach(Sub(frm) frm.Close())
            tmrClose.Start()
            objSession.Target.Target_None.Execute_ClearListColumn(NewAction("CLEARLISTCOLUMNLIST", "People", "CLEARLISTCOLUMNCOLUMN", "Name"))
        End Using

        ' "x" is the starting value, so a read that left it unchanged would fail the empty check.
        Dim strValue As String = "x"
        ' Column 2 is read here, as in the format test, for the list's only data column.
        objSession.Project.LookupLists.LookupList("People").GetLookupValueRowColumn(2, 2, strValue)
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal("", strValue)
    End Sub
End Class
