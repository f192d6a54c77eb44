' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel): the members the
' files call. Workbooks.Open reads an .xlsx (Office Open XML) or .csv file into memory; values
' and number formats come from the file, nothing is written back. Each Application that is not
' Quit and still referenced counts as a running Excel (an automation Excel ends when its last
' reference goes); GetRunningApplications lists them as Windows' running object table would.
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Imitates a read-only slice of Excel automation. Workbooks.Open loads a .csv or .xlsx file
    ''' into Worksheet objects that keep their cells in a dictionary keyed row * 100000 + column.
    ''' Range objects are views that look cells up in that dictionary. A shared weak-reference list
    ''' tracks each Application until it is Quit or collected.
    ''' </summary>
    <ProgId("Excel.Application")>
    Public Class Application
        Private Shared ReadOnly mlstRunning As New List(Of WeakReference(Of Application))

        Public Sub New()
            Workbooks = New Workbooks(Me)
            SyncLock mlstRunning
                mlstRunning.Add(New WeakReference(Of Application)(Me))
            End SyncLock
        End Sub

        Public ReadOnly Property Workbooks As Workbooks
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayStatusBar As Boolean = True
        Public Property EnableEvents As Boolean = True
        Public Property Visible As Boolean

        Public Sub Quit()
            Workbooks.Close()
            SyncLock mlstRunning
                mlstRunning.RemoveAll(AddressOf IsMe)
            End SyncLock
        End Sub

        Private Function IsMe(ByVal objRef As WeakReference(Of Application)) As Boolean
            Dim objApp As Application = Nothing
            Return objRef.TryGetTarget(objApp) AndAlso objApp Is Me
        End Function

        ''' <summary>The Excel instances running now (created, still referenced and not yet Quit).</summary>
        Public Shared Function GetRunningApplications() As Application()
            Dim lstApps As New List(Of Application)
            SyncLock mlstRunning
                mlstRunning.RemoveAll(Function(w)
                                          Dim objApp As Application = Nothing
                                          If Not w.TryGetTarget(objApp) Then Return True
                                          lstApps.Add(objApp)
                                          Return False
                                      End Function)
            End SyncLock
            Return lstApps.ToArray()
        End Function
    End Class

    Public Class Workbooks
        Implements IEnumerable

        Private ReadOnly mlstBooks As New List(Of Workbook)

        Friend Sub New(ByVal objApplication As Application)
            Application = objApplication
        End Sub

        Public ReadOnly Property Application As Application

        Public ReadOnly Property Count As Integer
            Get
                Return mlstBooks.Count
            End Get
        End Property

        ''' <summary>By position (1 to Count) or by workbook name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    Dim objBook As Workbook = mlstBooks.Find(Function(b) String.Equals(b.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If objBook Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
                    Return objBook
                End If
                ' A position outside 1 to Count raises the List's ArgumentOutOfRangeException
                ' here, where Excel raises a COMException for a bad index.
                Return mlstBooks(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>Opens the file, or returns the workbook already open from it.</summary>
        Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing) As Workbook
            ' UpdateLinks and ReadOnly are ignored here, whereas Excel opens the workbook
            ' read-only when ReadOnly is True.
            Dim strFull As String = System.IO.Path.GetFullPath(Filename.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
            Dim objBook As Workbook = mlstBooks.Find(Function(b) b.FullName = strFull)
            If objBook Is Nothing Then
                If Not File.Exists(strFull) Then Throw New COMException("'" & Filename & "' could not be found.", &H800A03EC)
                objBook = New Workbook(Me, strFull)
                mlstBooks.Add(objBook)
            End If
            Return objBook
        End Function

        Public Sub Close()
            For Each objBook As Workbook In mlstBooks.ToArray()
                objBook.Close()
            Next
        End Sub

        Friend Sub Remove(ByVal objBook As Workbook)
            mlstBooks.Remove(objBook)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mlstBooks.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly mobjBooks As Workbooks

        Friend Sub New(ByVal objBooks As Workbooks, ByVal strFullName As String)
            mobjBooks = objBooks
            FullName = strFullName
            Worksheets = New Sheets(Me)
            If strFullName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                WorkbookReader.ReadCsv(Me, strFullName)
            Else
                WorkbookReader.ReadXlsx(Me, strFullName)
            End If
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return mobjBooks.Application
            End Get
        End Property

        Public ReadOnly Property FullName As String
        Public ReadOnly Property Worksheets As Sheets

        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return System.IO.Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return System.IO.Path.GetDirectoryName(FullName)
            End Get
        End Property

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal Filename As Object = Nothing)
            ' SaveChanges and Filename are ignored and nothing is written, whereas Excel saves the
            ' workbook when SaveChanges is True.
            mobjBooks.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly mlstSheets As New List(Of Worksheet)

        Friend Sub New(ByVal objParent As Workbook)
            Parent = objParent
        End Sub

        Public ReadOnly Property Parent As Workbook

        Public ReadOnly Property Count As Integer
            Get
                Return mlstSheets.Count
            End Get
        End Property

        ''' <summary>By position (1 to Count) or by sheet name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Dim objSheet As Worksheet = mlstSheets.Find(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If objSheet Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
                    Return objSheet
                End If
                ' A position outside 1 to Count raises the List's ArgumentOutOfRangeException
                ' here, where Excel raises a COMException for a bad index.
                Return mlstSheets(CInt(Index) - 1)
            End Get
        End Property

        Friend Function Add(ByVal strName As String) As Worksheet
            Dim objSheet As New Worksheet(Parent, strName)
            mlstSheets.Add(objSheet)
            Return objSheet
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mlstSheets.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Cells_ As New Dictionary(Of Long, CellData)

        Friend Sub New(ByVal objParent As Workbook, ByVal strName As String)
            Parent = objParent
            Name = strName
        End Sub

        Public ReadOnly Property Parent As Workbook
        ''' <summary>
        ''' The setter has no check here; Excel raises an error when a sheet is given another
        ''' sheet's name or a name it does not allow.
        ''' </summary>
        Public Property Name As String

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, 1048576, 16384)
            End Get
        End Property

        ''' <summary>From the first to the last row and column holding a value; A1 when empty.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                ' Only cells holding a value count here; Excel's used range also takes in cells
                ' that carry only formatting.
                If Cells_.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Dim intTop As Integer = Integer.MaxValue, intLeft As Integer = Integer.MaxValue, intBottom As Integer = 0, intRight As Integer = 0
                For Each lngKey As Long In Cells_.Keys
                    Dim intRow As Integer = CInt(lngKey \ 100000), intCol As Integer = CInt(lngKey Mod 100000)
                    intTop = Math.Min(intTop, intRow) : intBottom = Math.Max(intBottom, intRow)
                    intLeft = Math.Min(intLeft, intCol) : intRight = Math.Max(intRight, intCol)
                Next
                Return New Range(Me, intTop, intLeft, intBottom - intTop + 1, intRight - intLeft + 1)
            End Get
        End Property

        Friend Sub SetCell(ByVal intRow As Integer, ByVal intCol As Integer, ByVal objValue As Object, ByVal strFormat As String)
            If objValue Is Nothing Then Exit Sub
            Cells_(CLng(intRow) * 100000 + intCol) = New CellData With {.Value = objValue, .NumberFormat = strFormat}
        End Sub
    End Class

    Friend Class CellData
        Public Value As Object
        Public NumberFormat As String
    End Class

    ''' <summary>
    ''' A block of cells. Rows and Columns give the same block counted by rows or by columns.
    ''' </summary>
    Public Class Range
        Implements IEnumerable

        Private Enum CountBy
            Cells
            Rows
            Columns
        End Enum

        Private ReadOnly mobjSheet As Worksheet
        Private ReadOnly mintRowCount As Integer
        Private ReadOnly mintColCount As Integer
        Private ReadOnly menmCountBy As CountBy

        Friend Sub New(ByVal objSheet As Worksheet, ByVal intRow As Integer, ByVal intColumn As Integer, ByVal intRows As Integer, ByVal intColumns As Integer, Optional ByVal enmCountBy As Integer = 0)
            mobjSheet = objSheet
            Row = intRow
            Column = intColumn
            mintRowCount = intRows
            mintColCount = intColumns
            menmCountBy = CType(enmCountBy, CountBy)
        End Sub

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return mobjSheet
            End Get
        End Property

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        Public ReadOnly Property Count As Integer
            Get
                Select Case menmCountBy
                    Case CountBy.Rows : Return mintRowCount
                    Case CountBy.Columns : Return mintColCount
                    Case Else : Return mintRowCount * mintColCount
                End Select
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(mobjSheet, Row, Column, mintRowCount, mintColCount, CountBy.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(mobjSheet, Row, Column, mintRowCount, mintColCount, CountBy.Columns)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(mobjSheet, Row, Column, mintRowCount, mintColCount)
            End Get
        End Property

        ''' <summary>The cell at RowIndex, ColumnIndex counted from this block's top left (1, 1).</summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
            Get
                Return New Range(mobjSheet, Row + RowIndex - 1, Column + ColumnIndex - 1, 1, 1)
            End Get
        End Property

        ''' <summary>The top left cell's value: String, Double, Boolean, Date, or Nothing when empty.</summary>
        Public ReadOnly Property Value As Object
            Get
                Dim objCell As CellData = Nothing
                ' Only the top-left cell is read, even for a block of many cells; Excel returns a
                ' two-dimensional array for a range of more than one cell.
                If mobjSheet.Cells_.TryGetValue(CLng(Row) * 100000 + Column, objCell) Then Return objCell.Value
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Value2 As Object
            Get
                Dim objValue As Object = Value
                If TypeOf objValue Is Date Then Return CDate(objValue).ToOADate()
                Return objValue
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                ' Value.ToString() ignores NumberFormat, whereas Excel's Text gives the value as
                ' displayed, with its number format applied.
                Return If(Value Is Nothing, "", Value.ToString())
            End Get
        End Property

        Public ReadOnly Property NumberFormat As Object
            Get
                Dim objCell As CellData = Nothing
                ' Only the top-left cell's format is given; for several cells with differing
                ' formats, Excel returns Null instead.
                If mobjSheet.Cells_.TryGetValue(CLng(Row) * 100000 + Column, objCell) Then Return objCell.NumberFormat
                Return "General"
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' This yields single cells even for a Rows or Columns view, whereas enumerating
            ' Excel's Rows or Columns gives one Range per whole row or column.
            Dim lstCells As New List(Of Range)
            For intRow As Integer = 1 To mintRowCount
                For intCol As Integer = 1 To mintColCount
                    lstCells.Add(Item(intRow, intCol))
                Next
            Next
            Return lstCells.GetEnumerator()
        End Function
    End Class

    ''' <summary>Loads a workbook's sheets and cells from its file.</summary>
    Friend Module WorkbookReader
        Private ReadOnly mnsMain As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Private ReadOnly mnsRel As XNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Private ReadOnly mnsPkg As XNamespace = "http://schemas.openxmlformats.org/package/2006/relationships"

        Friend Sub ReadCsv(ByVal objBook As Workbook, ByVal strFile As String)
            Dim objSheet As Worksheet = objBook.Worksheets.Add(Path.GetFileNameWithoutExtension(strFile))
            Using objParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(strFile)
                objParser.SetDelimiters(",")
                objParser.HasFieldsEnclosedInQuotes = True
                Dim intRow As Integer = 0
                While Not objParser.EndOfData
                    intRow += 1
                    Dim aryFields As String() = objParser.ReadFields()
                    For intCol As Integer = 0 To aryFields.Length - 1
                        Dim dblValue As Double
                        If aryFields(intCol) = "" Then Continue For
                        If Double.TryParse(aryFields(intCol), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dblValue) Then
                            objSheet.SetCell(intRow, intCol + 1, dblValue, "General")
                        Else
                            objSheet.SetCell(intRow, intCol + 1, aryFields(intCol), "General")
                        End If
                    Next
                End While
            End Using
        End Sub

        Friend Sub ReadXlsx(ByVal objBook As Workbook, ByVal strFile As String)
            Using objZip As ZipArchive = ZipFile.OpenRead(strFile)
                Dim lstShared As New List(Of String)
                Dim xdoc As XDocument = Load(objZip, "xl/sharedStrings.xml")
                If xdoc IsNot Nothing Then
                    For Each xSi As XElement In xdoc.Root.Elements(mnsMain + "si")
                        lstShared.Add(String.Concat(xSi.Descendants(mnsMain + "t").Select(Function(t) t.Value)))
                    Next
                End If

                Dim lstStyleFormats As List(Of String) = ReadStyleFormats(Load(objZip, "xl/styles.xml"))

                Dim dicTargets As New Dictionary(Of String, String)
                For Each xRel As XElement In Load(objZip, "xl/_rels/workbook.xml.rels").Root.Elements(mnsPkg + "Relationship")
                    Dim strTarget As String = xRel.Attribute("Target").Value
                    dicTargets(xRel.Attribute("Id").Value) = If(strTarget.StartsWith("/"), strTarget.Substring(1), "xl/" & strTarget)
                Next

                For Each xSheet As XElement In Load(objZip, "xl/workbook.xml").Root.Element(mnsMain + "sheets").Elements(mnsMain + "sheet")
                    Dim objSheet As Worksheet = objBook.Worksheets.Add(xSheet.Attribute("name").Value)
                    Dim xData As XDocument = Load(objZip, dicTargets(xSheet.Attribute(mnsRel + "id").Value))
                    For Each xCell As XElement In xData.Descendants(mnsMain + "c")
                        Dim intRow, intCol As Integer
                        SplitReference(xCell.Attribute("r").Value, intRow, intCol)
                        Dim strFormat As String = "General"
                        Dim intStyle As Integer
                        If Integer.TryParse(CStr(xCell.Attribute("s")), intStyle) AndAlso intStyle < lstStyleFormats.Count Then strFormat = lstStyleFormats(intStyle)
                        objSheet.SetCell(intRow, intCol, CellValue(xCell, lstShared, strFormat), strFormat)
                    Next
                Next
            End Using
        End Sub

        Private Function Load(ByVal objZip As ZipArchive, ByVal strEntry As String) As XDocument
            Dim objEntry As ZipArchiveEntry = objZip.GetEntry(strEntry)
            If objEntry Is Nothing Then Return Nothing
            Using objStream As Stream = objEntry.Open()
                Return XDocument.Load(objStream)
            End Using
        End Function

        ''' <summary>The number format of each cell style (cellXfs), built-in formats by their Excel text.</summary>
        Private Function ReadStyleFormats(ByVal xStyles As XDocument) As List(Of String)
            Dim lstFormats As New List(Of String)
            If xStyles Is Nothing Then Return lstFormats
            Dim dicFormats As New Dictionary(Of Integer, String) From {
                {0, "General"}, {1, "0"}, {2, "0.00"}, {3, "#,##0"}, {4, "#,##0.00"}, {9, "0%"}, {10, "0.00%"}, {11, "0.00E+00"},
                {14, "m/d/yyyy"}, {15, "d-mmm-yy"}, {16, "d-mmm"}, {17, "mmm-yy"}, {18, "h:mm AM/PM"}, {19, "h:mm:ss AM/PM"},
                {20, "h:mm"}, {21, "h:mm:ss"}, {22, "m/d/yyyy h:mm"}, {45, "mm:ss"}, {46, "[h]:mm:ss"}, {47, "mm:ss.0"}, {49, "@"}}
            Dim xNumFmts As XElement = xStyles.Root.Element(mnsMain + "numFmts")
            If xNumFmts IsNot Nothing Then
                For Each xFmt As XElement In xNumFmts.Elements(mnsMain + "numFmt")
                    dicFormats(CInt(xFmt.Attribute("numFmtId").Value)) = xFmt.Attribute("formatCode").Value
                Next
            End If
            Dim xXfs As XElement = xStyles.Root.Element(mnsMain + "cellXfs")
            If xXfs IsNot Nothing Then
                For Each xXf As XElement In xXfs.Elements(mnsMain + "xf")
                    Dim strFormat As String = Nothing
                    If Not dicFormats.TryGetValue(CInt(If(CStr(xXf.Attribute("numFmtId")), "0")), strFormat) Then strFormat = "General"
                    lstFormats.Add(strFormat)
                Next
            End If
            Return lstFormats
        End Function

        Private Function CellValue(ByVal xCell As XElement, ByVal lstShared As List(Of String), ByVal strFormat As String) As Object
            Dim strType As String = If(CStr(xCell.Attribute("t")), "n")
            Dim xV As XElement = xCell.Element(mnsMain + "v")
            Select Case strType
                Case "inlineStr"
                    Return String.Concat(xCell.Descendants(mnsMain + "t").Select(Function(t) t.Value))
                Case "s"
                    Return If(xV Is Nothing, Nothing, lstShared(CInt(xV.Value)))
                Case "str", "e"
                    Return If(xV Is Nothing, Nothing, xV.Value)
                Case "b"
                    Return If(xV Is Nothing, Nothing, CObj(xV.Value = "1"))
                Case Else
                    If xV Is Nothing OrElse xV.Value = "" Then Return Nothing
                    Dim dblValue As Double = Double.Parse(xV.Value, Globalization.CultureInfo.InvariantCulture)
                    If IsDateFormat(strFormat) Then Return Date.FromOADate(dblValue)
                    Return dblValue
            End Select
        End Function

        Private Function IsDateFormat(ByVal strFormat As String) As Boolean
            Dim strPlain As String = Text.RegularExpressions.Regex.Replace(strFormat, "\[[^\]]*\]|""[^""]*""", "").ToLowerInvariant()
            Return strPlain.IndexOfAny({"d"c, "m"c, "y"c, "h"c, "s"c}) >= 0 AndAlso strPlain <> "general"
        End Function

        Private Sub SplitReference(ByVal strRef As String, ByRef intRow As Integer, ByRef intCol As Integer)
            intCol = 0
            Dim intPos As Integer = 0
            While intPos < strRef.Length AndAlso Char.IsLetter(strRef(intPos))
                intCol = intCol * 26 + (AscW(Char.ToUpperInvariant(strRef(intPos))) - 64)
                intPos += 1
            End While
            intRow = Integer.Parse(strRef.Substring(intPos))
        End Sub
    End Module

End Namespace
