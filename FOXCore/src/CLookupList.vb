Imports System.IO
Imports FOXEnum

''' <summary>
''' A project list: named columns and rows of text cells. Rows and columns are 1-based; the cells
''' are kept by (row, column) in RowsRecordset, and a cell never stored reads as "".
''' </summary>
<Serializable>
Public Class CLookupList
    Private mstrName As String = ""
    ''' <summary>
    ''' A new GUID is made for each instance and upper-cased; CopyFromLookupList replaces it with
    ''' the source's, so a copy shares its source's GUID.
    ''' </summary>
    Private mstrGUID As String = System.Guid.NewGuid.ToString.ToUpper
    Private mstrDescription As String = ""
    Private menmListType As genmListType
    Private mblnLinkedToProject As Boolean
    Private mstrLinkedProject As String = ""
    Private mobjColumns As New CLookupListCols
    ''' <summary>
    ''' Cells are sparse: only stored cells have a (row, column) key, and any position without a key
    ''' reads as "".
    ''' </summary>
    Private mdicRows As New Dictionary(Of Tuple(Of Integer, Integer), String)
    ''' <summary>
    ''' The row count is kept apart from the cells: StoreValue raises it, the RowCount setter lowers
    ''' it, and the rows between may hold no cells at all.
    ''' </summary>
    Private mintRowCount As Integer
    ''' <summary>
    ''' Diag and LanguageEngine are not serialized, so after deserializing they are Nothing until
    ''' set again; CopyFromLookupList does not copy them either.
    ''' </summary>
    <NonSerialized> Private mobjDiag As FOXDiag.CDiag
    <NonSerialized> Private mobjLanguage As FOXLanguage.CLanguage

    Public Property Name As String
        Get
            Return mstrName
        End Get
        Set(ByVal value As String)
            mstrName = value
        End Set
    End Property

    Public Property GUID As String
        Get
            Return mstrGUID
        End Get
        Set(ByVal value As String)
            mstrGUID = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal value As String)
            mstrDescription = value
        End Set
    End Property

    Public Property ListType As genmListType
        Get
            Return menmListType
        End Get
        Set(ByVal value As genmListType)
            menmListType = value
        End Set
    End Property

    Public Property LinkedToProject As Boolean
        Get
            Return mblnLinkedToProject
        End Get
        Set(ByVal value As Boolean)
            mblnLinkedToProject = value
        End Set
    End Property

    Public Property LinkedProject As String
        Get
            Return mstrLinkedProject
        End Get
        Set(ByVal value As String)
            mstrLinkedProject = value
        End Set
    End Property

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    Public Property LanguageEngine As FOXLanguage.CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(ByVal value As FOXLanguage.CLanguage)
            mobjLanguage = value
        End Set
    End Property

    Public ReadOnly Property Columns As CLookupListCols
        Get
            Return mobjColumns
        End Get
    End Property

    Public ReadOnly Property RowsRecordset As Dictionary(Of Tuple(Of Integer, Integer), String)
        Get
            Return mdicRows
        End Get
    End Property

    Public Property RowCount As Integer
        Get
            Return mintRowCount
        End Get
        Set(ByVal value As Integer)
            ' Negative counts are taken as 0. Raising the count adds no cells, so the new rows
            ' read "".
            mintRowCount = Math.Max(0, value)
            ' Cells in rows past the new count are dropped; for example, going from 5 rows to 3
            ' removes rows 4 and 5. The keys are copied with ToList first because removing from
            ' the dictionary while enumerating its Keys would throw.
            For Each objKey As Tuple(Of Integer, Integer) In mdicRows.Keys.Where(Function(objCell) objCell.Item1 > mintRowCount).ToList()
                mdicRows.Remove(objKey)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Starts the rows over, empty; the columns stay.
    ''' </summary>
    Public Sub InitializeRecordset()
        ' A new dictionary is made rather than clearing the old one, so a dictionary taken earlier
        ' from RowsRecordset keeps its cells and is no longer the list's.
        mdicRows = New Dictionary(Of Tuple(Of Integer, Integer), String)
        mintRowCount = 0
    End Sub

    ''' <summary>
    ''' Empties the rows; with blnKeepColumns False the columns go too.
    ''' </summary>
    Public Sub ClearRecordset(ByVal blnKeepColumns As Boolean)
        InitializeRecordset()
        ' The columns object is replaced, not emptied, so earlier references to Columns keep the
        ' old columns.
        If Not blnKeepColumns Then mobjColumns = New CLookupListCols
    End Sub

    ''' <summary>
    ''' Sorts the rows (after row 1 when blnHasHeaderRow) on the column named strColumn, or at
    ''' that position; NumericDate puts numbers, then dates, in value order before the other texts.
    ''' The sort is stable. False when the column is not in the list.
    ''' </summary>
    Public Function SortRecordSet(ByVal strColumn As String, ByVal venmSortMode As genmSortListSortMode, ByVal venmComparison As genmSortListComparisonType,
                                  ByVal blnHasHeaderRow As Boolean) As Boolean
        ' A column name wins over a position: strColumn "2" means a column named "2" if there is
        ' one. Otherwise IndexOf gives 0 and the numeric text is used as the 1-based position.
        Dim intColumn As Integer = mobjColumns.IndexOf(strColumn)
        If intColumn = 0 AndAlso IsNumeric(strColumn) Then intColumn = CInt(strColumn)
        If intColumn < 1 OrElse intColumn > mobjColumns.Count Then Return False
        ' A header row keeps its place at row 1; only rows from intFirst up to the row count take
        ' part.
        Dim intFirst As Integer = If(blnHasHeaderRow, 2, 1)
        Dim lstRows As New List(Of Integer)
        For intRow As Integer = intFirst To mintRowCount
            lstRows.Add(intRow)
        Next
        ' A row with no cell in the sort column sorts as "".
        Dim fnKey = Function(intRow As Integer) As String
                        Dim strValue As String = ""
                        mdicRows.TryGetValue(Tuple.Create(intRow, intColumn), strValue)
                        Return If(strValue, "")
                    End Function
        Dim fnCompare As Comparison(Of String) =
            Function(strA As String, strB As String) As Integer
                If venmComparison = genmSortListComparisonType.NumericDate Then
                    ' The ranks are number 0, date 1, other text 2. "" is neither numeric nor a
                    ' date, so empty cells rank with the texts.
                    Dim intRankA As Integer = If(IsNumeric(strA), 0, If(IsDate(strA), 1, 2))
                    Dim intRankB As Integer = If(IsNumeric(strB), 0, If(IsDate(strB), 1, 2))
                    If intRankA <> intRankB Then Return intRankA.CompareTo(intRankB)
                    ' Both values have the same rank here. Numbers compare by value, so "9" comes
                    ' before "10", where text order would put "10" first.
                    If intRankA = 0 Then Return CDbl(strA).CompareTo(CDbl(strB))
                    If intRankA = 1 Then Return CDate(strA).CompareTo(CDate(strB))
                End If
                ' This is used for Text comparison and for two rank-2 values. It ignores case and
                ' follows the current culture.
                Return String.Compare(strA, strB, StringComparison.CurrentCultureIgnoreCase)
            End Function
        ' The sign is applied to the whole comparison, rank included, so a descending NumericDate
        ' sort puts texts first, then dates, then numbers.
        Dim intSign As Integer = If(venmSortMode = genmSortListSortMode.Descending, -1, 1)
        ' Descending order is made by negating the comparer rather than with OrderByDescending, so
        ' OrderBy's stability keeps rows with equal keys in their old order in both directions.
        Dim lstSorted As List(Of Integer) = lstRows.OrderBy(Function(intRow) fnKey(intRow), Comparer(Of String).Create(Function(strA, strB) intSign * fnCompare(strA, strB))).ToList()
        Dim dicRows As New Dictionary(Of Tuple(Of Integer, Integer), String)
        For Each objCell As KeyValuePair(Of Tuple(Of Integer, Integer), String) In mdicRows
            ' lstSorted(i) holds the old row number that moves to row i + intFirst. For example,
            ' with a header and old rows sorted as [4, 2, 3], the cells of row 4 go to row 2 and
            ' those of row 2 go to row 3. Rows before intFirst keep their number.
            Dim intNewRow As Integer = If(objCell.Key.Item1 < intFirst, objCell.Key.Item1, lstSorted.IndexOf(objCell.Key.Item1) + intFirst)
            dicRows(Tuple.Create(intNewRow, objCell.Key.Item2)) = objCell.Value
        Next
        ' The dictionary is swapped, not updated in place, so a dictionary taken earlier from
        ' RowsRecordset keeps the unsorted cells.
        mdicRows = dicRows
        Return True
    End Function

    ''' <summary>
    ''' Stores a cell; a row past the last one extends the list. blnCheckColumn refuses a column
    ''' the list does not have.
    ''' </summary>
    Public Function StoreValue(ByVal intRow As Integer, ByVal intColumn As Integer, ByVal strValue As String, Optional ByVal blnCheckColumn As Boolean = False) As Boolean
        ' Positions are 1-based; 0 or negative is refused and nothing is stored.
        If intRow < 1 OrElse intColumn < 1 Then Return False
        ' Without the check, a cell can be stored past the last column. GetLookupValueRowColumn
        ' will not return it and the file writers skip it.
        If blnCheckColumn AndAlso intColumn > mobjColumns.Count Then Return False
        ' Nothing is stored as "".
        mdicRows(Tuple.Create(intRow, intColumn)) = If(strValue, "")
        ' Storing past the end raises the count. For example, with 3 rows, storing into row 7
        ' makes the count 7, and rows 4 to 6 read "".
        If intRow > mintRowCount Then mintRowCount = intRow
        Return True
    End Function

    ''' <summary>
    ''' The cell's text in strValue; False (and "") when the row or column is outside the list.
    ''' </summary>
    Public Function GetLookupValueRowColumn(ByVal intRow As Integer, ByVal intColumn As Integer, ByRef strValue As String) As Boolean
        ' The value is cleared first, so a False result always leaves "".
        strValue = ""
        If intRow < 1 OrElse intRow > mintRowCount OrElse intColumn < 1 OrElse intColumn > mobjColumns.Count Then Return False
        ' Inside the bounds, a cell that was never stored still returns True. TryGetValue leaves
        ' Nothing when the key is absent, and the next line turns that into "".
        mdicRows.TryGetValue(Tuple.Create(intRow, intColumn), strValue)
        If strValue Is Nothing Then strValue = ""
        Return True
    End Function

    ''' <summary>
    ''' Makes this list a copy of objSource (name, GUID, texts, columns and cells).
    ''' </summary>
    Public Sub CopyFromLookupList(ByVal objSource As CLookupList)
        ' Copying from itself is skipped. Otherwise the new empty columns object would be both
        ' target and source, and the columns would be lost.
        If objSource Is Nothing OrElse objSource Is Me Then Exit Sub
        mstrName = objSource.Name
        mstrGUID = objSource.GUID
        mstrDescription = objSource.Description
        menmListType = objSource.ListType
        mblnLinkedToProject = objSource.LinkedToProject
        mstrLinkedProject = objSource.LinkedProject
        mobjColumns = New CLookupListCols
        ' The columns are cloned one by one, so changing a column of the copy does not change the
        ' source.
        mobjColumns.CopyFromLookupListCols(objSource.Columns)
        ' The copy gets its own dictionary with the same entries. Its cells can change without
        ' touching the source's.
        mdicRows = New Dictionary(Of Tuple(Of Integer, Integer), String)(objSource.RowsRecordset)
        mintRowCount = objSource.RowCount
    End Sub

    ''' <summary>
    ''' Writes the list with a header row of column names: CSV or text with the chosen delimiter,
    ''' or an Access table named strSheetName (else the file's name). False when the file exists
    ''' and blnOverwrite is not set, or the kind cannot be written.
    ''' </summary>
    Public Function WriteListToFile(ByVal venmWriteType As genmListWriteType, ByVal strFile As String, ByVal blnOverwrite As Boolean,
                                    Optional ByVal venmDelimiter As genmCsvDelimiter = genmCsvDelimiter.Comma, Optional ByVal strCustomDelimiter As String = "",
                                    Optional ByVal strSheetName As String = "") As Boolean
        ' Backslashes become the platform's separator, so Windows-style paths also work where the
        ' separator is "/".
        Dim strPath As String = strFile.Replace("\"c, Path.DirectorySeparatorChar)
        Try
            ' An existing file is kept and False is returned unless blnOverwrite is set; with it,
            ' the file is deleted before writing.
            If File.Exists(strPath) Then
                If Not blnOverwrite Then Return False
                File.Delete(strPath)
            End If
            Select Case venmWriteType
                Case genmListWriteType.CSV, genmListWriteType.emLWT_ToTXT
                    ' CommaSurrounded gets "," from DelimiterText and quotes every cell.
                    WriteText(strPath, DelimiterText(venmDelimiter, strCustomDelimiter), venmDelimiter = genmCsvDelimiter.emCD_CommaSurrounded)
                Case genmListWriteType.ACCDB
                    ' With no sheet name, the table is named after the file; for example,
                    ' "Parts.accdb" gives the table "Parts".
                    WriteAccess(strPath, If(strSheetName <> "", strSheetName, Path.GetFileNameWithoutExtension(strPath)))
                Case Else
                    Return False
            End Select
            Return True
        Catch ex As Exception
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every value not listed, Comma and CommaSurrounded among them, gives ",". Other with an empty
    ''' custom text gives "", and the cells are then joined with nothing between them.
    ''' </summary>
    Private Shared Function DelimiterText(ByVal venmDelimiter As genmCsvDelimiter, ByVal strCustomDelimiter As String) As String
        Select Case venmDelimiter
            Case genmCsvDelimiter.Pipe : Return "|"
            Case genmCsvDelimiter.Semicolon : Return ";"
            Case genmCsvDelimiter.Space : Return " "
            Case genmCsvDelimiter.Tab : Return vbTab
            Case genmCsvDelimiter.Other : Return strCustomDelimiter
            Case Else : Return ","
        End Select
    End Function

    Private Sub WriteText(ByVal strPath As String, ByVal strDelimiter As String, ByVal blnQuoteAll As Boolean)
        ' All the lines are built in memory and written in one call at the end.
        Dim objLines As New List(Of String)
        Dim lstCells As New List(Of String)
        Dim strValue As String = ""
        For intColumn As Integer = 1 To mobjColumns.Count
            lstCells.Add(QuoteCell(mobjColumns.Item(intColumn).ColumnName, strDelimiter, blnQuoteAll))
        Next
        objLines.Add(String.Join(strDelimiter, lstCells))
        ' Every row up to the row count is written, including rows with no cells, which come out
        ' as delimiters only.
        For intRow As Integer = 1 To mintRowCount
            lstCells.Clear()
            For intColumn As Integer = 1 To mobjColumns.Count
                ' Reading through the bounded getter limits each line to columns 1..Count. The
                ' result is not checked because the loop stays inside those bounds.
                GetLookupValueRowColumn(intRow, intColumn, strValue)
                lstCells.Add(QuoteCell(strValue, strDelimiter, blnQuoteAll))
            Next
            objLines.Add(String.Join(strDelimiter, lstCells))
        Next
        ' File.WriteAllLines writes UTF-8 without a byte order mark and ends each line with the
        ' platform newline.
        File.WriteAllLines(strPath, objLines)
    End Sub

    Private Shared Function QuoteCell(ByVal strValue As String, ByVal strDelimiter As String, ByVal blnQuoteAll As Boolean) As String
        ' The empty-delimiter check is needed because every string contains "", which would
        ' otherwise quote every cell. Quotes inside a value are doubled; for example, He said "hi"
        ' becomes "He said ""hi""".
        If blnQuoteAll OrElse (strDelimiter <> "" AndAlso strValue.Contains(strDelimiter)) OrElse strValue.Contains("""") Then
            Return """" & strValue.Replace("""", """""") & """"
        End If
        Return strValue
    End Function

    Private Sub WriteAccess(ByVal strPath As String, ByVal strTable As String)
        Dim strValue As String = ""
        ' The database file is made first and then opened through DAO. The table must not already
        ' exist in it.
        CCorePrep.CreateEmptyDatabase(strPath)
        Dim objDB As DAO.Database = New DAO.DBEngine().OpenDatabase(strPath)
        Try
            Dim objTableDef As DAO.TableDef = objDB.CreateTableDef(strTable)
            For intColumn As Integer = 1 To mobjColumns.Count
                ' Every column becomes a memo field named after the column, in column order.
                objTableDef.Fields.Append(objTableDef.CreateField(mobjColumns.Item(intColumn).ColumnName, DAO.DataTypeEnum.dbMemo))
            Next
            ' The table must be appended to TableDefs before a recordset can be opened on it.
            objDB.TableDefs.Append(objTableDef)
            Dim rst As DAO.Recordset = objDB.OpenRecordset(strTable, DAO.RecordsetTypeEnum.dbOpenTable)
            For intRow As Integer = 1 To mintRowCount
                rst.AddNew()
                For intColumn As Integer = 1 To mobjColumns.Count
                    GetLookupValueRowColumn(intRow, intColumn, strValue)
                    ' Fields are set by their 0-based position, so field intColumn - 1 is list
                    ' column intColumn.
                    rst.Fields(intColumn - 1).Value = strValue
                Next
                ' Each row is saved with its own Update. Rows already added stay in the table if a
                ' later row fails.
                rst.Update()
            Next
            rst.Close()
        Finally
            objDB.Close()
        End Try
    End Sub
End Class

''' <summary>
''' One column of a list.
''' </summary>
<Serializable>
Public Class CLookupListCol
    Private mstrColumnName As String = ""
    Private mintColumnOrder As Integer
    Private mintColumnWidthInTwips As Integer
    Private mstrExceptionValue As String = ""

    Public Property ColumnName As String
        Get
            Return mstrColumnName
        End Get
        Set(ByVal value As String)
            mstrColumnName = value
        End Set
    End Property

    Public Property ColumnOrder As Integer
        Get
            Return mintColumnOrder
        End Get
        Set(ByVal value As Integer)
            mintColumnOrder = value
        End Set
    End Property

    Public Property ColumnWidthInTwips As Integer
        Get
            Return mintColumnWidthInTwips
        End Get
        Set(ByVal value As Integer)
            mintColumnWidthInTwips = value
        End Set
    End Property

    ''' <summary>
    ''' The text a lookup answers when the column holds no match.
    ''' </summary>
    Public Property ExceptionValue As String
        Get
            Return mstrExceptionValue
        End Get
        Set(ByVal value As String)
            mstrExceptionValue = value
        End Set
    End Property

    Public Function Copy() As CLookupListCol
        ' MemberwiseClone is enough here because every field is a String or an Integer, so the
        ' clone is independent of its source.
        Return CType(MemberwiseClone(), CLookupListCol)
    End Function
End Class

''' <summary>
''' The columns of a list in their order (Item is 1-based); names compare case-blind.
''' </summary>
<Serializable>
Public Class CLookupListCols
    Implements IEnumerable

    Private mlstColumns As New List(Of CLookupListCol)

    Public ReadOnly Property Count As Integer
        Get
            Return mlstColumns.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As CLookupListCol
        Get
            ' An index outside 1..Count gives Nothing instead of throwing.
            If intIndex < 1 OrElse intIndex > mlstColumns.Count Then Return Nothing
            Return mlstColumns(intIndex - 1)
        End Get
    End Property

    Public Function LookupListColExists(ByVal strColumnName As String) As Boolean
        Return GetColumnByName(strColumnName) IsNot Nothing
    End Function

    Public Function GetColumnByName(ByVal strColumnName As String) As CLookupListCol
        ' Names match with ordinal, case-blind comparison ("Part" equals "PART"). Adding does not
        ' refuse duplicate names, so the first match in order is returned.
        Return mlstColumns.Find(Function(objCol) String.Equals(objCol.ColumnName, strColumnName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function LookupListCol(ByVal strColumnName As String) As CLookupListCol
        Return GetColumnByName(strColumnName)
    End Function

    ''' <summary>
    ''' The 1-based position of the column, or 0.
    ''' </summary>
    Public Function IndexOf(ByVal strColumnName As String) As Integer
        ' FindIndex gives -1 when no name matches, and adding 1 turns that into 0.
        Return mlstColumns.FindIndex(Function(objCol) String.Equals(objCol.ColumnName, strColumnName, StringComparison.OrdinalIgnoreCase)) + 1
    End Function

    Public Sub Add(ByVal objColumn As CLookupListCol)
        AddLookupListColByObject(objColumn)
    End Sub

    ''' <summary>
    ''' Adds the column in its ColumnOrder place (at the end when the order is 0 or past it).
    ''' </summary>
    Public Sub AddLookupListColByObject(ByVal objColumn As CLookupListCol)
        If objColumn Is Nothing Then Exit Sub
        ' An order in 1..Count inserts the column there and shifts the rest down. For example,
        ' with 3 columns an order of 2 puts it second and moves the old 2 and 3 to 3 and 4. An
        ' order of 0 or 4 appends it.
        If objColumn.ColumnOrder < 1 OrElse objColumn.ColumnOrder > mlstColumns.Count Then
            mlstColumns.Add(objColumn)
        Else
            mlstColumns.Insert(objColumn.ColumnOrder - 1, objColumn)
        End If
        ' Renumbering makes each ColumnOrder equal its position again, including that of the
        ' column just added, which is kept by reference.
        Renumber()
    End Sub

    Public Sub Remove(ByVal strColumnName As String)
        Dim objColumn As CLookupListCol = GetColumnByName(strColumnName)
        ' Only the first column with that name is removed. The owning list keeps its cells keyed
        ' by column number, and they are not shifted here.
        If objColumn IsNot Nothing Then mlstColumns.Remove(objColumn)
        Renumber()
    End Sub

    Public Sub CopyFromLookupListCols(ByVal objSource As CLookupListCols)
        ' The columns are cleared before the source is checked, so a Nothing source leaves no
        ' columns.
        mlstColumns.Clear()
        If objSource Is Nothing Then Exit Sub
        For Each objColumn As CLookupListCol In objSource
            mlstColumns.Add(objColumn.Copy())
        Next
    End Sub

    Friend Sub Insert(ByVal intPosition As Integer, ByVal objColumn As CLookupListCol)
        ' The position is clamped: 0 or less inserts at the front, and a position past the end
        ' appends. For example, with 3 columns, position 10 appends.
        mlstColumns.Insert(Math.Max(0, Math.Min(intPosition - 1, mlstColumns.Count)), objColumn)
        Renumber()
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' The enumerator is untyped, so For Each loops convert each item from Object, as
        ' CopyFromLookupListCols does.
        Return mlstColumns.GetEnumerator()
    End Function

    Private Sub Renumber()
        ' Afterwards ColumnOrder runs 1..Count in list order, which AddLookupListColByObject
        ' relies on when it reads an order as a position.
        For intIndex As Integer = 0 To mlstColumns.Count - 1
            mlstColumns(intIndex).ColumnOrder = intIndex + 1
        Next
    End Sub
End Class
