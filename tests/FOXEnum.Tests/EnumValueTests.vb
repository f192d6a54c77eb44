Imports FOXEnum
Imports FOXConstants

Public Class EnumValueTests

    ''' <summary>
    ''' Callers set a value under one spelling and test it under another, or cast a stored number.
    ''' </summary>
    <Fact>
    Public Sub SpellingsOfOneMeaningShareTheNumberTheCodeUses()
        ' CSQLConnection connects to SQL Server with enmODBCDataSource; Create_ConnectionString
        ' tests gintDataSourceType_SQLServer; Open List casts 205 for a server source.
        Assert.Equal(205, CInt(genmDataSourceType.enmODBCDataSource))
        Assert.Equal(genmDataSourceType.gintDataSourceType_SQLServer, genmDataSourceType.enmODBCDataSource)
        Assert.Equal(genmDataSourceType.gintDataSourceType_MySQL, genmDataSourceType.enmMySQLDataSource)
        Assert.Equal(12, CInt(genmBotRunState_Detail.Err_NoDBRecord))
        Assert.Equal(2029, CInt(genmHistoryEventID.HistoryEventID_2029_ForceUnConnectionOfWebsite))
        Assert.Equal(1532, CInt(genmFTO.genmFTO_1532_TestLanguageEngine))
        ' The data engine answers DAO field type numbers.
        Assert.Equal(10, CInt(genmFieldTypeDAO.emDT_DAO_Text))
        Assert.Equal(genmTraceLineColor.Red, genmTraceLineColor.gintTraceLineColor_Red)
        Assert.Equal(genmTraceLineColor.Red, genmTraceLineColor.TraceErrSQLErr)
        Assert.Equal(genmTraceLineColor.None, genmTraceLineColor.enmColorDefault)
        Assert.NotEqual(genmTraceLineColor.Red, genmTraceLineColor.Black)
        Assert.Equal(genmMgrQueueItemRunState.Completed, genmMgrQueueItemRunState.mgrQueueItemRunState_Completed)
        Assert.NotEqual(CInt(genmAction.actIf), CInt(CommandType.cmdEndTask))
    End Sub

    <Fact>
    Public Sub GetConstAnswersPropertyNamesAndTokenPrefixes()
        Dim objConst As New CConstants()
        Assert.Equal("DATABASETYPE", objConst.GetConst(CType(70214, CConstants.genm)))
        Assert.Equal("SOURCEPATH", objConst.GetConst(CType(70213, CConstants.genm)))
        Assert.Equal("CLEARFIELD_CLEARTYPE", objConst.GetConst(CConstants.genm.CLEARFIELD_CLEARTYPE))
        Assert.Equal("[%", objConst.GetConst(genmTokenFunctionConst.VariablePrefix))
        Assert.Equal("[%", objConst.GetConst(CConstants.genm.constTokenPrefix_Variable))
        Assert.Equal("[!", objConst.GetConst(CConstants.genmConst.c_FieldName))
        Assert.Equal(";", objConst.GetConst(genmTokenFunctionConst.Semicolon))
    End Sub

End Class
