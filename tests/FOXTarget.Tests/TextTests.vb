Imports FOXEnum

Public Class TextTests
    <Fact>
    Public Sub RegularExpression_ReplaceSavesTheResultToTheVariable()
        Dim objSession As New CSessionLike
        objSession.AddVariable("Input", "a1b22c333")
        objSession.AddVariable("Out")
        Dim objAction = objSession.NewAction("REGULAREXPRESSIONVALUE", "[%Input]",
            "REGULAREXPRESSIONMETHOD", genmRegularExpressionMethod.genmRegularExpressionMethodReplace,
            "REGULAREXPRESSIONEXPRESSION", "\d+", "REGULAREXPRESSIONREPLACEWITH", "#",
            "REGULAREXPRESSIONSAVETO", genmRegularExpressionSaveTo.genmRegularExpressionSaveToVariable,
            "REGULAREXPRESSIONSAVETOSTRING", "Out")

        objSession.Target.Target_None.Execute_RegularExpression(objAction)

        Assert.False(objSession.RunSettings.Error_Action.ErrorOccurred, objSession.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal("a#b#c#", objSession.Value("Out"))
    End Sub

    <Fact>
    Public Sub ConvertVariable_RewritesADateInTheDestinationsCulture()
        Dim objSession As New CSessionLike
        objSession.AddVariable("UsDate", "12/31/2024", genmVariableDataType.genmVariableDataTypeDate, genmLanguage.EnglishUSA)
        objSession.AddVariable("CaDate", "", genmVariableDataType.enmText, genmLanguage.English_Canada)
        Dim objAction = objSession.NewAction("CONVERTVARIABLE_SOURCE", "[%UsDate]", "CONVERTVARIABLE_DESTINATION", "[%CaDate]")
        objAction.ActionType = CType(genmActionDataType.genmActionConvertVariable, genmAction)

        objSession.Target.Target_None.Execute_ConvertVariable(objAction)

        Assert.False(objSession.RunSettings.Error_Action.ErrorOccurred, objSession.RunSettings.Error_Action.ErrorDesc)
        Assert.Equal(#12/31/2024#, Date.Parse(objSession.Value("CaDate"), Globalization.CultureInfo.GetCultureInfo("en-CA")))
        Assert.NotEqual("12/31/2024", objSession.Value("CaDate"))
    End Sub
End Class
