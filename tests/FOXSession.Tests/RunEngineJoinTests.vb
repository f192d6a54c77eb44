Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel
Imports FOXEnum
Imports FOXProject
Imports FOXSession

''' <summary>
''' The run engine joined to its targets, through a session made as Foxtrot's frmMain.CreateSession
''' makes it, with actions run through CSession.Run.
''' </summary>
Public Class RunEngineJoinTests
    Implements IDisposable

    ''' <summary>
    ''' A unique folder per test, since xUnit makes a new instance for each test and Dispose deletes
    ''' the folder afterwards.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "foxjoin-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly mobjSession As CSession
    Private ReadOnly mobjStarter As CSessionStarter
    Private ReadOnly mlstTrace As New List(Of String)
    ''' <summary>
    ''' The listener adds every trace message to mlstTrace, which the tests then search.
    ''' </summary>
    Private ReadOnly mobjListener As New TraceLines(mlstTrace)

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
        Dim objStarter As CSessionStarter = Nothing
        ' The starter comes back through the ByRef parameter and is kept so that Dispose can close
        ' it.
        mobjSession = NewSession(objStarter:=objStarter)
        mobjStarter = objStarter
        mobjSession.Project.AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        ' The listener is added last, so it records only trace output written after setup.
        Trace.Listeners.Add(mobjListener)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The listener is removed first, so nothing written while the starter closes ends up in
        ' the list.
        Trace.Listeners.Remove(mobjListener)
        mobjStarter.Dispose()
        ' Deletes the folder and everything in it, including the PDFs and workbooks written by the
        ' tests.
        Directory.Delete(mstrDir, True)
    End Sub

    Private Class TraceLines
        Inherits TraceListener
        Private ReadOnly mlstLines As List(Of String)
        Public Sub New(ByVal lstLines As List(Of String))
            mlstLines = lstLines
        End Sub
        Public Overrides Sub Write(ByVal strMessage As String)
            ' Write can be called from more than one thread, so adding to the shared list is
            ' locked.
            SyncLock mlstLines
                mlstLines.Add(strMessage)
            End SyncLock
        End Sub
        Public Overrides Sub WriteLine(ByVal strMessage As String)
            ' A line goes in as the same single entry as a Write; no line break is added.
            Write(strMessage)
        End Sub
    End Class

    <Fact>
    Public Sub DetectingRunningAppsBindsExcelConnectionsAndListsOpenPdfDocuments()
        ' The header row holds Order and A2 holds SO-1001.
        Dim strBook As String = WriteWorkbook(Path.Combine(mstrDir, "Orders.xlsx"), {"Order"}, {"SO-1001"})
        Dim strPdf As String = Path.Combine(mstrDir, "invoice.pdf")
        File.WriteAllText(strPdf, "%PDF-1.4")
        With mobjSession.Project
            .Variables.AddVariableByName("Book", genmVariableDataType.gintVTypeText, genmLanguage.English, strBook, "", False)
            ' The connection path is the variable reference [%Book], so binding needs the Book
            ' variable set above.
            Assert.True(.ExcelConnections.AddExcelConnection("A", "[%Book]", ""))
            ' P points to the PDF just written, and Q to a file that is never created.
            .PdfConnections.AddPdfConnectionByObject(New FOXTechPDF.CPdfConnection With {.Letter = "P", .PdfName = strPdf})
            .PdfConnections.AddPdfConnectionByObject(New FOXTechPDF.CPdfConnection With {.Letter = "Q", .PdfName = Path.Combine(mstrDir, "none.pdf")})
        End With
        ' Starts a real Excel through COM; Quit in Finally closes it even if an assertion fails.
        Dim objExcel As Excel.Application = CType(CreateObject("Excel.Application"), Excel.Application)
        Try
            objExcel.Workbooks.Open(strBook)
            ' Detection runs while the workbook is open in that Excel, so connection A can be
            ' bound to the live workbook.
            mobjSession.DetectRunningAppsForSupportedTechnologies()
            Dim objOrders As Excel.Worksheet = CType(mobjSession.Project.ExcelConnections("A").LiveExcelWorkbook.Worksheets("Orders"), Excel.Worksheet)
            ' Cells(2, 1) is A2, the data row written above.
            Assert.Equal("SO-1001", objOrders.Cells(2, 1).Value)
            Dim objDocs As FOXTechPDF.CPdfDocs = mobjSession.Target.Target_PDF.PdfDocs
            ' Only P is listed: Q's file does not exist, so it is not added.
            Assert.Equal(1, objDocs.Count)
            ' The document is listed under P, the letter of its connection.
            Assert.Equal(strPdf, objDocs.ItemByKey("P"))
        Finally
            objExcel.Quit()
        End Try
    End Sub

    <Fact>
    Public Sub SaveReportActionWritesTheTaskReport()
        mobjSession.Project.AddTask("Billing", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        mobjSession.Project.Variables.AddVariableByName("Out", genmVariableDataType.gintVTypeText, genmLanguage.English, mstrDir, "", False)
        ' The save path comes from [%Out], which holds the test folder, so the report is written
        ' to tasks.pdf there.
        AddAction(mobjSession, "Main", genmAction.SaveReport, "REPORTTOSAVE", genmReportType.gintREPORTTYPE_TASK, "SAVEREPORTSAVETO", "[%Out]/tasks.pdf")
        ' Billing's action only has to appear in the task report that Main saves.
        AddAction(mobjSession, "Billing", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "Paid")

        mobjSession.Run.RunScriptProject()

        Assert.False(mobjSession.Run.RunSettings.Error_Action.ErrorOccurred, mobjSession.Run.RunSettings.Error_Action.ErrorDesc)
        Dim strText As String = PdfText(Path.Combine(mstrDir, "tasks.pdf"))
        Assert.Contains("|Main|", strText)
        Assert.Contains("|Billing|", strText)
        ' Thanks to the "|" separators, each check matches the whole drawn string, not a part of a
        ' longer one.
        Assert.Contains("|Paid|", strText)
    End Sub

    <Fact>
    Public Sub TaskReportShowsEachActionsTargetText()
        Dim strFile As String = Path.Combine(mstrDir, "targets.pdf")
        mobjSession.Project.AddTask("Targets", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        AddAction(mobjSession, "Main", genmAction.SaveReport, "REPORTTOSAVE", genmReportType.gintREPORTTYPE_TASK, "SAVEREPORTSAVETO", strFile)
        AddAction(mobjSession, "Targets", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "Paid")
        ' An Excel cell target with the address b2; the report shows it as "b2" and as "Cell B2".
        AddAction(mobjSession, "Targets", genmAction.TOGGLEVARIABLE, "EXCELTARGETTYPE", genmControlType.ExcelCell, "EXCELADDRESS_TYPE", genmExcelAddressType.ceExcelAddressCell,
                  "EXCELADDRESS_ADDRESS_WHOLEADDRESS", "b2").TargetTechnology = genmTechnology.genm_Excel
        ' An emulator target at row 5, column 10; the report shows it as "Row 5, Column 10".
        AddAction(mobjSession, "Targets", genmAction.TOGGLEVARIABLE, "HLLAPI_ADDRESS_TYPE", genmEmulatorAddressType.ceEmulatorAddressRowCol,
                  "HLLAPI_ROW", "5", "HLLAPI_COL", "10").TargetTechnology = genmTechnology.genm_Emulator

        mobjSession.Run.RunScriptProject()

        Dim strText As String = PdfText(strFile)
        Assert.Contains("|b2|Cell B2|", strText)
        Assert.Contains("|Row 5, Column 10|", strText)
        ' No trace message mentions GetTargetInfoText or DrawTasksReportGridRow, the names checked
        ' for here.
        Assert.DoesNotContain(mlstTrace, Function(s) s.Contains("GetTargetInfoText") OrElse s.Contains("DrawTasksReportGridRow"))
    End Sub
End Class
