Imports FOXEnum
Imports FOXTarget

Public Class ReportTests
    Private ReadOnly mobjSession As FOXSession.CSession = NewSession()
    Private ReadOnly mstrFolder As String = NewFolder()

    ''' <summary>
    ''' Builds a report bound to the given project, or to this fixture's session project when none
    ''' is passed; each listed key gets an empty 16x16 bitmap in the image list handed to the
    ''' report.
    ''' </summary>
    Friend Function NewReport(Optional objProject As FOXProject.CProject = Nothing) As CReport
        Dim objImages As New ImageList
        For Each strKey As String In {"REPORTICON_DATE", "REPORTICON_FILE", "START_DARK", "ERRORTASK_DARK", "LOCK", "BOOKMARK", "BREAKPOINT"}
            objImages.Images.Add(strKey, New Bitmap(16, 16))
        Next
        Return New CReport With {.Project = If(objProject, mobjSession.Project), .LanguageEngine = New FOXLanguage.CLanguage, .ImageList = objImages, .Theme = New FOXThemes.CTheme}
    End Function

    ''' <summary>
    ''' Opens the PDF with PdfSharp in import mode only to count its pages.
    ''' </summary>
    Friend Shared Function PageCount(strFile As String) As Integer
        Return PdfSharp.Pdf.IO.PdfReader.Open(strFile, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import).PageCount
    End Function

    <Fact>
    Public Sub VariableReport_IsWrittenAsAPdfFile()
        ' Sixty variables are expected to overflow one page, hence the check for at least two.
        For intCnt As Integer = 1 To 60
            AddVariable(mobjSession, "Var" & intCnt, "value " & intCnt)
        Next
        Dim strFile As String = IO.Path.Combine(mstrFolder, "variables.pdf")

        NewReport().CreateReport(genmReportType.gintREPORTTYPE_VARIABLE, False, strFile)

        Assert.True(PageCount(strFile) >= 2)
    End Sub

    <Fact>
    Public Sub ASecondReportOfTheSameInstanceStartsItsOwnPages()
        AddVariable(mobjSession, "Only", "1")
        Dim objReport As CReport = NewReport()
        Dim strFirst As String = IO.Path.Combine(mstrFolder, "first.pdf")
        Dim strSecond As String = IO.Path.Combine(mstrFolder, "second.pdf")

        ' The same CReport writes twice; one variable fits one page, so a second file of more than
        ' one page would mean page state from the first call carried over.
        objReport.CreateReport(genmReportType.gintREPORTTYPE_VARIABLE, False, strFirst)
        objReport.CreateReport(genmReportType.gintREPORTTYPE_VARIABLE, False, strSecond)

        Assert.Equal(1, PageCount(strSecond))
    End Sub

    <Fact>
    Public Sub AReportThatCannotBeSavedFailsTheAction()
        AddVariable(mobjSession, "Only", "1")

        ' The "missing" folder is never created, so saving fails; the report is expected to record
        ' the error in the run settings rather than throw.
        NewReport().CreateReport(genmReportType.gintREPORTTYPE_VARIABLE, False, IO.Path.Combine(mstrFolder, "missing", "report.pdf"))

        Assert.True(mobjSession.Project.RunSettings.Error_Action.ErrorOccurred)
    End Sub

    <Fact>
    Public Sub VariableReport_NotesWrapTheWordsBeforeAndAfterAWordWiderThanTheLine()
        AddVariable(mobjSession, "Wide", "1")
        ' A 200-character word cannot fit one line, and the notes surround it with short words
        ' that must still be placed on lines of their own.
        mobjSession.Project.Variables.VariableByName("Wide").Notes = "see " & New String("W"c, 200) & " end"
        Dim strFile As String = IO.Path.Combine(mstrFolder, "wide.pdf")

        NewReport().CreateReport(genmReportType.gintREPORTTYPE_VARIABLE, False, strFile)

        ' Pipes are added at both ends so the first and last text pieces match the same pattern as
        ' inner ones; the asserts expect "see" and "end" as separate pieces beside the run of Ws.
        Dim strText As String = "|" & PdfText(strFile) & "|"
        Assert.Contains("|see|WWW", strText)
        Assert.Contains("W|end|", strText)
    End Sub
End Class

Public Class OtherReportTests
    <Fact>
    Public Sub TaskListAndCredentialReports_AreWrittenAsPdfFiles()
        Dim objSession = NewSession()
        Dim strFolder As String = NewFolder()
        Dim objTable As New DataTable
        objTable.Columns.Add("City")
        objTable.Rows.Add("Oslo")
        ' Gives the list and credential reports something to print: one lookup list row and one
        ' credential with a user name.
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "Cities", True)
        Dim objCredential As FOXCore.CCredential = objSession.Project.Credentials.CreateNewCredentialObject("Mail")
        objCredential.Username = "fox"
        objSession.Project.Credentials.AddCredentialByObject(objCredential)
        Dim objTest As New ReportTests

        For Each venmType As genmReportType In {genmReportType.gintREPORTTYPE_TASK, genmReportType.gintREPORTTYPE_LIST, genmReportType.gintREPORTTYPE_CREDENTIAL}
            Dim strFile As String = IO.Path.Combine(strFolder, venmType.ToString & ".pdf")
            ' The report is bound to this test's project, not to the session the ReportTests
            ' instance creates for itself.
            objTest.NewReport(objSession.Project).CreateReport(venmType, False, strFile)
            Assert.Equal(1, ReportTests.PageCount(strFile))
        Next
    End Sub

    <Fact>
    Public Sub ListReport_PrintsEachCellValue()
        Dim objSession = NewSession()
        Dim objTable As New DataTable
        objTable.Columns.Add("City")
        objTable.Rows.Add("Oslo")
        objTable.Rows.Add("Bergen")
        objSession.Project.LookupLists.CreateAndAddLookupList(objTable, "Cities", True)
        Dim strFile As String = IO.Path.Combine(NewFolder(), "list.pdf")

        ' Two rows, Oslo and Bergen; each must appear as its own piece of the PDF text, bounded by
        ' pipes on both sides.
        Call New ReportTests().NewReport(objSession.Project).CreateReport(genmReportType.gintREPORTTYPE_LIST, False, strFile)

        Dim strText As String = "|" & PdfText(strFile) & "|"
        Assert.Contains("|Oslo|", strText)
        Assert.Contains("|Bergen|", strText)
    End Sub
End Class
