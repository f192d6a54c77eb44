Imports System.IO
Imports System.IO.Compression
Imports Excel = Microsoft.Office.Interop.Excel
Imports MibeVik

Public Class CExcelConnectionsTests
    Implements IDisposable

    ''' <summary>
    ''' A unique folder for each test instance keeps workbooks from separate runs apart.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "mibevik_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls Dispose after each test, and the recursive delete removes the workbook that
        ' test wrote.
        Directory.Delete(mstrDir, True)
    End Sub

    Private Shared Function NewConnections() As CExcelConnections
        ' Each call builds new dependencies, so no state is shared between collections.
        Return New CExcelConnections With {.Core = New FOXCore.CCore, .Dirty = New FOXCore.CDirty, .Publish = New FOXCore.CPublish, .ExcelApps = New CExcelApps}
    End Function

    ''' <summary>A small .xlsx: a shared-string header row, a number and a date (style 1 = m/d/yyyy).</summary>
    Private Function WriteWorkbook(ByVal strName As String) As String
        ' The SpreadsheetML namespace is repeated on the root of every part that uses it.
        Const strNS As String = "xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"""
        Dim strFile As String = Path.Combine(mstrDir, strName)
        Using objZip As New ZipArchive(File.Create(strFile), ZipArchiveMode.Create)
            ' Each entry's writer is disposed before the next entry is created, because a
            ' ZipArchive in Create mode allows only one open entry stream at a time.
            Dim Put = Sub(strEntry As String, strXml As String)
                          Using objWriter As New StreamWriter(objZip.CreateEntry(strEntry).Open())
                              objWriter.Write(strXml)
                          End Using
                      End Sub
            Put("xl/workbook.xml", "<workbook " & strNS & " xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""Orders"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>")
            Put("xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Target=""worksheets/sheet1.xml""/></Relationships>")
            ' Cells with t="s" hold indexes into this list: 0 Item, 1 Price, 2 Due, 3 Widget.
            Put("xl/sharedStrings.xml", "<sst " & strNS & "><si><t>Item</t></si><si><t>Price</t></si><si><t>Due</t></si><si><t>Widget</t></si></sst>")
            ' Cells with s="1" take the second xf, which the test expects to show as m/d/yyyy.
            Put("xl/styles.xml", "<styleSheet " & strNS & "><cellXfs><xf numFmtId=""0""/><xf numFmtId=""14""/></cellXfs></styleSheet>")
            ' The data starts at B2, not A1, so UsedRange starts at B2 and is 2 rows by 3 columns.
            ' Cells(1, 2) is then C2 (Price) and Cells(2, 1) is B3 (Widget).
            Put("xl/worksheets/sheet1.xml", "<worksheet " & strNS & "><sheetData>" &
                "<row r=""2""><c r=""B2"" t=""s""><v>0</v></c><c r=""C2"" t=""s""><v>1</v></c><c r=""D2"" t=""s""><v>2</v></c></row>" &
                "<row r=""3""><c r=""B3"" t=""s""><v>3</v></c><c r=""C3""><v>12.5</v></c><c r=""D3"" s=""1""><v>45366</v></c></row>" &
                "</sheetData></worksheet>")
        End Using
        Return strFile
    End Function

    <Fact>
    Public Sub SynchExcelReferences_BindsTheOpenWorkbookWhoseCellsAreRead()
        Dim strFile As String = WriteWorkbook("Orders.xlsx")
        ' This test drives a real Excel instance through COM, so Excel must be installed where it
        ' runs.
        Dim objApp As Excel.Application = CType(CreateObject("Excel.Application"), Excel.Application)
        Try
            objApp.Workbooks.Open(strFile, True)
            Dim objConnections As CExcelConnections = NewConnections()
            ' The letter is given with spaces and in lower case but looked up below as "B", so the
            ' test expects it trimmed and upper-cased.
            Assert.True(objConnections.AddExcelConnection(" b ", strFile, "orders"))

            ' Synching must bind the connection to the workbook already open in Excel, which is
            ' why the workbook is opened first.
            objConnections.SynchExcelReferences()

            Dim objWorkbook As Excel.Workbook = objConnections.GetConnectionFromLetter("B").LiveExcelWorkbook
            Assert.NotNull(objWorkbook)
            Dim objUsed As Excel.Range = CType(objWorkbook.Worksheets("Orders"), Excel.Worksheet).UsedRange
            Assert.Equal(2, objUsed.Rows.Count)
            Assert.Equal(3, objUsed.Columns.Count)
            Assert.Equal("Price", objUsed.Cells(1, 2).Value)
            Assert.Equal("Widget", objUsed.Cells(2, 1).Value)
            Assert.Equal(12.5, objUsed.Cells(2, 2).Value)
            Assert.Equal(New Date(2024, 3, 15), objUsed.Cells(2, 3).Value)
            Assert.Equal("m/d/yyyy", objUsed.Cells(2, 3).NumberFormat)
        Finally
            ' Excel is quit in Finally so its process does not outlive a failed assertion.
            objApp.Quit()
        End Try
    End Sub

    <Fact>
    Public Sub RemoveTempConnections_RemovesAdjacentTempConnections()
        Dim objConnections As CExcelConnections = NewConnections()
        For Each strLetter As String In {"A", "B", "C", "D"}
            ' The files need not exist, and the return values are not checked.
            objConnections.AddExcelConnection(strLetter, strLetter & ".xlsx", "")
        Next
        objConnections("B").TempConnection = True
        objConnections("C").TempConnection = True

        ' B and C are neighbours, the case where removing while stepping forward through the list
        ' would skip the second; A and D must be all that remain.
        objConnections.RemoveTempConnections()

        Assert.Equal({"A", "D"}, objConnections.ToList().Select(Function(c) c.Letter).ToArray())
        Assert.Equal(2, objConnections.GetPermanentConnectionCount())
    End Sub

    <Fact>
    Public Sub UpdateExcelConnection_ToATakenLetterChangesNothing()
        Dim objConnections As CExcelConnections = NewConnections()
        objConnections.AddExcelConnection("A", "a.xlsx", "")
        objConnections.AddExcelConnection("B", "b.xlsx", "")

        ' The target letter is given in lower case, and "B" is taken regardless of case, so
        ' neither connection may change, not even its workbook name.
        objConnections.UpdateExcelConnection("A", "b", "new.xlsx", "")

        Assert.Equal("a.xlsx", objConnections("A").WorkbookName)
        Assert.Equal("b.xlsx", objConnections("B").WorkbookName)
    End Sub

End Class
