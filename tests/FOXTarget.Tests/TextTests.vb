Imports FOXEnum

Public Class TextTests
    <Fact>
    Public Sub RegularExpression_ReplaceSavesTheResultToTheVariable()
        Dim objSession = NewSession()
        AddVariable(objSession, "Input", "a1b22c333")
        AddVariable(objSession, "Out")
        ' The Input token becomes a1b22c333; \d+ matches the runs 1, 22 and 333, and each is
        ' replaced by #, giving a#b#c#.
        Dim objAction = NewAction("REGULAREXPRESSIONVALUE", "[%Input]",
            "REGULAREXPRESSIONMETHOD", genmRegularExpressionMethod.genmRegularExpressionMethodReplace,
            "REGULAREXPRESSIONEXPRESSION", "\d+", "REGULAREXPRESSIONREPLACEWITH", "#",
            "REGULAREXPRESSIONSAVETO", genmRegularExpressionSaveTo.genmRegularExpressionSaveToVariable,
            "REGULAREXPRESSIONSAVETOSTRING", "Out")

        objSession.Target.Target_None.Execute_RegularExpression(objAction)

        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal("a#b#c#", Value(objSession, "Out"))
    End Sub

    <Fact>
    Public Sub RegularExpression_ListAllWithNoMatchSavesAnEmptyList()
        Dim objSession = NewSession()
        ' The text has no digits, so (\d)(\d) finds nothing; the list Pairs must still be created,
        ' with no rows but with its columns.
        Dim objAction = NewAction("REGULAREXPRESSIONVALUE", "no digits here",
            "REGULAREXPRESSIONMETHOD", genmRegularExpressionMethod.genmRegularExpressionMethodMatch,
            "REGULAREXPRESSIONMETHODSUB", genmRegularExpressionMethodSub.genmRegularExpressionMethodSubListAll,
            "REGULAREXPRESSIONEXPRESSION", "(\d)(\d)",
            "REGULAREXPRESSIONSAVETO", genmRegularExpressionSaveTo.genmRegularExpressionSaveToList,
            "REGULAREXPRESSIONSAVETOSTRING", "Pairs")

        objSession.Target.Target_None.Execute_RegularExpression(objAction)

        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        Assert.True(objSession.Project.LookupLists.LookupListExists("Pairs"))
        Assert.Equal(0, objSession.Project.LookupLists.LookupList("Pairs").RowCount)
        ' Item No, the value, start, length and end columns, and one column per group.
        Assert.Equal(7, objSession.Project.LookupLists.LookupList("Pairs").Columns.Count)
    End Sub

    <Fact>
    Public Sub ConvertVariable_RewritesADateInTheDestinationsCulture()
        Dim objSession = NewSession()
        ' The source holds a date read as US month/day/year, while the destination is text in
        ' Canadian English.
        AddVariable(objSession, "UsDate", "12/31/2024", genmVariableDataType.genmVariableDataTypeDate, genmLanguage.EnglishUSA)
        AddVariable(objSession, "CaDate", "", genmVariableDataType.enmText, genmLanguage.English_Canada)
        Dim objAction = NewAction("CONVERTVARIABLE_SOURCE", "[%UsDate]", "CONVERTVARIABLE_DESTINATION", "[%CaDate]")
        objAction.ActionType = CType(genmActionDataType.genmActionConvertVariable, genmAction)

        objSession.Target.Target_None.Execute_ConvertVariable(objAction)

        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        ' Parsing the result with en-CA must give the same day, and the text must differ from the
        ' source, so the date was rewritten in the destination's culture rather than copied.
        Assert.Equal(#12/31/2024#, Date.Parse(Value(objSession, "CaDate"), Globalization.CultureInfo.GetCultureInfo("en-CA")))
        Assert.NotEqual("12/31/2024", Value(objSession, "CaDate"))
    End Sub

    <Fact>
    Public Sub ConvertVariable_TextThatIsNoNumberSetsAnErrorAndLeavesTheDestination()
        Dim objSession = NewSession()
        AddVariable(objSession, "Amount", "abc")
        ' A project file keeps the type it was saved with beside the text.
        objSession.Project.Variables.VariableByName("Amount").DataType = genmVariableDataType.genmVariableDataTypeDouble
        AddVariable(objSession, "Out", "not yet")
        Dim objAction = NewAction("CONVERTVARIABLE_SOURCE", "[%Amount]", "CONVERTVARIABLE_DESTINATION", "[%Out]")
        objAction.ActionType = CType(genmActionDataType.genmActionConvertVariable, genmAction)

        objSession.Target.Target_None.Execute_ConvertVariable(objAction)

        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
        ' The failed conversion must leave the destination's earlier value untouched.
        Assert.Equal("not yet", Value(objSession, "Out"))
    End Sub

    <Fact>
    Public Sub ConvertField_ANumberTooBigToConvertSetsAnErrorAndLeavesTheVariable()
        Dim objSession = NewSession()
        Dim strFile As String = IO.Path.Combine(NewFolder(), "orders.mdb")
        FOXCore.CCorePrep.CreateEmptyDatabase(strFile)
        Dim objDB = New Microsoft.Office.Interop.Access.Dao.DBEngine().OpenDatabase(strFile)
        ' BIGINT holds 3000000000, which is beyond the 32-bit integer range whose maximum is
        ' 2147483647.
        objDB.Execute("CREATE TABLE Orders (Customer VARCHAR(20), Total BIGINT)")
        objDB.Execute("INSERT INTO Orders (Customer, Total) VALUES ('Ann', 3000000000)")
        objDB.Close()
        AddVariable(objSession, "Total", "not yet")
        ' OpenData makes Orders the current data, so the [!Total] field token reads Ann's total.
        Assert.True(objSession.Target.Target_None.Execute_OpenData(NewAction("DIModeProp", genmDataSourceType.genmDataSourceQuery, "SOURCEFILEPROP", strFile, "TABLENAME", "Orders")))
        Dim objAction = NewAction("CONVERTFIELD_SOURCE", "[!Total]", "CONVERTFIELD_DESTINATION", "[%Total]")
        objAction.ActionType = CType(genmActionDataType.genmActionConvertField, genmAction)

        objSession.Target.Target_None.Execute_ConvertField(objAction)
        objSession.DataEng.CloseDatabase()

        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
        ' The variable keeps "not yet" because the oversized value was never written to it.
        Assert.Equal("not yet", Value(objSession, "Total"))
    End Sub
End Class
