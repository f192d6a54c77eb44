Public Class ListTests
    <Fact>
    Public Sub Calculate_EvaluatesTheTranslatedEquationIntoTheVariable()
        Dim objSession As New CSessionLike
        objSession.AddVariable("A", "20")
        objSession.AddVariable("Result")
        Dim objAction = objSession.NewAction("CALCULATEDESTINATION", "[%Result]", "CALCULATEEQUATION", "[%A] * 2 + 1.5")

        Assert.True(objSession.Target.Target_None.Execute_Calculate(objAction))
        Assert.Equal("41.5", objSession.Value("Result"))
    End Sub

    <Fact>
    Public Sub ShuffleList_KeepsEachRowsCellsTogether()
        Dim objSession As New CSessionLike
        Dim objTable As New DataTable
        For Each strColumn As String In {"A", "B", "C"}
            objTable.Columns.Add(strColumn)
        Next
        For intRow As Integer = 1 To 30
            objTable.Rows.Add(CStr(intRow), CStr(intRow), CStr(intRow))
        Next
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "Numbers", True)

        objSession.Target.Target_None.Execute_ShuffleList(objSession.NewAction("SHUFFLELIST", "Numbers"))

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
        Assert.NotEqual(Enumerable.Range(1, 30).Select(Function(i) CStr(i)), lstFirstColumn)
        Assert.Equal(Enumerable.Range(1, 30).Select(Function(i) CStr(i)), lstFirstColumn.OrderBy(Function(s) CInt(s)))
    End Sub

    <Fact>
    Public Sub SetListValue_WritesTheTranslatedValueIntoTheNamedColumnsRow()
        Dim objSession As New CSessionLike
        Dim objTable As New DataTable
        objTable.Columns.Add("Name")
        objTable.Columns.Add("City")
        objTable.Rows.Add("Ann", "Oslo")
        objTable.Rows.Add("Bob", "Rome")
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "People", True)
        objSession.AddVariable("Row", "2")
        objSession.AddVariable("Town", "Lima")

        objSession.Target.Target_None.Execute_SetListValue(objSession.NewAction("SETLISTVALUELIST", "People", "SETLISTVALUECOLUMN", "City",
            "SETLISTVALUEROW", "[%Row]", "SETLISTVALUEVALUE", "[%Town]"))

        Dim objList = objSession.Project.LookupLists.LookupList("People")
        Dim strValue As String = ""
        objList.GetLookupValueRowColumn(2, objList.Columns.GetColumnByName("City").ColumnOrder, strValue)
        Assert.False(objSession.RunSettings.Error_Action.ErrorOccurred, objSession.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal("Lima", strValue)
    End Sub
End Class
