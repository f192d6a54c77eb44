Imports FOXEnum
Imports FOXConstants

Public Class EnumValueTests

    <Fact>
    Public Sub GetConstAnswersPropertyNamesAndTokenPrefixes()
        Dim objConst As New CConstants()
        ' GetConst is checked with raw integers cast to CConstants.genm and with named members of
        ' three different enums. The "[%" prefix is reachable through two of them.
        Assert.Equal("DATABASETYPE", objConst.GetConst(CType(70214, CConstants.genm)))
        Assert.Equal("SOURCEPATH", objConst.GetConst(CType(70213, CConstants.genm)))
        Assert.Equal("CLEARFIELD_CLEARTYPE", objConst.GetConst(CConstants.genm.CLEARFIELD_CLEARTYPE))
        Assert.Equal("[%", objConst.GetConst(genmTokenFunctionConst.VariablePrefix))
        Assert.Equal("[%", objConst.GetConst(CConstants.genm.constTokenPrefix_Variable))
        Assert.Equal("[!", objConst.GetConst(CConstants.genmConst.c_FieldName))
        Assert.Equal(";", objConst.GetConst(genmTokenFunctionConst.Semicolon))
    End Sub

End Class
