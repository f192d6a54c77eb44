Imports FOXEnum

''' <summary>
''' The project's lists in the order they were added (1-based), found by name case-blind. Every
''' change sets the Dirty and Publish flags; the events tell the session's views.
''' </summary>
<Serializable>
Public Class CLookupLists
    Implements IEnumerable

    ''' <summary>
    ''' Header text of the numbering column. CreateAndAddLookupList makes it column 1, and
    ''' RowsChanged renumbers a list only when its column 1 has this name, compared case-blind.
    ''' </summary>
    Private Const mstrITEM_NO As String = "Item No"

    ''' <summary>
    ''' Holds the lists in the order they were added; public index n maps to element n - 1.
    ''' </summary>
    Private mlstLists As New List(Of CLookupList)
    ''' <summary>
    ''' These four references are not serialized, so after deserialization they are Nothing until
    ''' the owner sets them again. SetChanged and AddLookupListByObject check for Nothing because of
    ''' this.
    ''' </summary>
    <NonSerialized> Private mobjDirty As CDirty
    <NonSerialized> Private mobjPublish As CPublish
    <NonSerialized> Private mobjDiag As FOXDiag.CDiag
    <NonSerialized> Private mobjLanguage As FOXLanguage.CLanguage

    Public Event LookupListAdded(ByVal strLookupListName As String, ByVal strDescription As String, ByVal intEntries As Integer, ByVal venmListType As genmListType)
    Public Event LookupListDeleted(ByVal strLookupListName As String)
    Public Event ListRowCountChanged(ByVal strLookupListName As String, ByVal intEntries As Integer)

    Public Property Dirty As CDirty
        Get
            Return mobjDirty
        End Get
        Set(ByVal value As CDirty)
            mobjDirty = value
        End Set
    End Property

    Public Property Publish As CPublish
        Get
            Return mobjPublish
        End Get
        Set(ByVal value As CPublish)
            mobjPublish = value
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

    ''' <summary>
    ''' Handed on to every list, and to lists added later.
    ''' </summary>
    Public Property LanguageEngine As FOXLanguage.CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(ByVal value As FOXLanguage.CLanguage)
            mobjLanguage = value
            ' Lists already held take the new engine at once; AddLookupListByObject hands it to
            ' lists added afterwards.
            For Each objList As CLookupList In mlstLists
                objList.LanguageEngine = value
            Next
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return mlstLists.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As CLookupList
        Get
            Return LookupList(intIndex)
        End Get
    End Property

    Public Function LookupList(ByVal intIndex As Integer) As CLookupList
        ' Out-of-range indexes, 0 included, give Nothing rather than throwing. With 3 lists, index
        ' 3 returns element 2 and index 4 returns Nothing.
        If intIndex < 1 OrElse intIndex > mlstLists.Count Then Return Nothing
        Return mlstLists(intIndex - 1)
    End Function

    Public Function LookupList(ByVal strName As String) As CLookupList
        ' Returns the first list whose name matches ignoring case, or Nothing when none does.
        Return mlstLists.Find(Function(objList) String.Equals(objList.Name, strName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function LookupListExists(ByVal strName As String) As Boolean
        Return LookupList(strName) IsNot Nothing
    End Function

    Public Function ItemExists(ByVal strName As String) As Boolean
        Return LookupListExists(strName)
    End Function

    ''' <summary>
    ''' Adds the list; one of the same name is replaced when blnOverwrite is set, else the add fails.
    ''' </summary>
    Public Function AddLookupListByObject(ByVal objList As CLookupList, Optional ByVal blnOverwrite As Boolean = False) As Boolean
        ' A Nothing or unnamed list is refused before anything changes.
        If objList Is Nothing OrElse objList.Name = "" Then Return False
        If LookupListExists(objList.Name) Then
            If Not blnOverwrite Then Return False
            ' The old list is removed and the new one appended, so a replaced list moves to the
            ' end and its index changes. Only LookupListAdded is raised for the replacement.
            mlstLists.Remove(LookupList(objList.Name))
        End If
        ' Skipped when no engine is set, which leaves whatever engine objList already carries.
        If mobjLanguage IsNot Nothing Then objList.LanguageEngine = mobjLanguage
        mlstLists.Add(objList)
        SetChanged()
        RaiseEvent LookupListAdded(objList.Name, objList.Description, objList.RowCount, objList.ListType)
        Return True
    End Function

    ''' <summary>
    ''' Makes a list from a table: an "Item No" column numbering the rows, then one column per
    ''' table column with the rows' values as text (Null as "").
    ''' </summary>
    Public Function CreateAndAddLookupList(ByVal objTable As DataTable, ByVal strName As String, ByVal blnOverwrite As Boolean,
                                           Optional ByVal venmListType As genmListType = genmListType.enmListDefault) As Boolean
        If objTable Is Nothing OrElse strName = "" Then Return False
        ' The name clash is checked here, before the table is read, so the final add can always
        ' pass True.
        If LookupListExists(strName) AndAlso Not blnOverwrite Then Return False
        Dim objList As New CLookupList With {.Name = strName, .ListType = venmListType}
        ' Example: a table with columns Code and Text gives list columns Item No (1), Code (2) and
        ' Text (3). Table column c lands in list column c + 2 because DataColumn indexes start at
        ' 0.
        objList.Columns.AddLookupListColByObject(New CLookupListCol With {.ColumnName = mstrITEM_NO})
        For Each objColumn As DataColumn In objTable.Columns
            objList.Columns.AddLookupListColByObject(New CLookupListCol With {.ColumnName = objColumn.ColumnName})
        Next
        ' Runs after every column exists and before any StoreValue.
        objList.InitializeRecordset()
        For intRow As Integer = 1 To objTable.Rows.Count
            ' List row r is table row r - 1, so two table rows get Item No "1" and "2". A table
            ' with no rows gives a list with columns only.
            objList.StoreValue(intRow, 1, CStr(intRow))
            For intColumn As Integer = 0 To objTable.Columns.Count - 1
                ' DBNull becomes "" and other values go through CStr, so numbers and dates take
                ' the current culture's text form.
                objList.StoreValue(intRow, intColumn + 2, If(IsDBNull(objTable.Rows(intRow - 1)(intColumn)), "", CStr(objTable.Rows(intRow - 1)(intColumn))))
            Next
        Next
        Return AddLookupListByObject(objList, True)
    End Function

    ''' <summary>
    ''' Puts objList in the place of the list named strOldName, under strNewName and strDescription.
    ''' </summary>
    Public Function UpdateLookupList(ByVal strOldName As String, ByVal strNewName As String, ByVal strDescription As String, ByVal objList As CLookupList) As Boolean
        ' Position of the old list, found case-blind. It is -1 when the list is absent, which
        ' makes the call return False.
        Dim intIndex As Integer = mlstLists.FindIndex(Function(objOld) String.Equals(objOld.Name, strOldName, StringComparison.OrdinalIgnoreCase))
        If intIndex < 0 OrElse objList Is Nothing Then Return False
        Dim objNew As New CLookupList
        ' The stored list is a new object filled by CopyFromLookupList, not objList itself, and it
        ' takes over the old list's index.
        objNew.CopyFromLookupList(objList)
        objNew.Name = strNewName
        objNew.Description = strDescription
        mlstLists(intIndex) = objNew
        SetChanged()
        ' LookupListDeleted is raised first only for a real rename. A change of case or
        ' description alone raises just LookupListAdded.
        If Not String.Equals(strOldName, strNewName, StringComparison.OrdinalIgnoreCase) Then RaiseEvent LookupListDeleted(strOldName)
        RaiseEvent LookupListAdded(objNew.Name, objNew.Description, objNew.RowCount, objNew.ListType)
        Return True
    End Function

    Public Function DeleteLookupList(ByVal strName As String, Optional ByVal blnRaiseEvents As Boolean = True) As Boolean
        Dim objList As CLookupList = LookupList(strName)
        If objList Is Nothing Then Return False
        mlstLists.Remove(objList)
        SetChanged()
        ' The event carries the stored name, which may differ in case from strName.
        If blnRaiseEvents Then RaiseEvent LookupListDeleted(objList.Name)
        Return True
    End Function

    Public Sub DeleteAllLookupLists(Optional ByVal blnRaiseEvents As Boolean = True)
        ' Always removes the last list. Each removal goes through DeleteLookupList, so the flags
        ' are set and, when asked, one event is raised per list.
        Do While mlstLists.Count > 0
            DeleteLookupList(mlstLists(mlstLists.Count - 1).Name, blnRaiseEvents)
        Loop
    End Sub

    ''' <summary>
    ''' Empties the collection without events (a project being reloaded).
    ''' </summary>
    Public Sub Clear()
        ' Unlike DeleteAllLookupLists, this neither sets Dirty or Publish nor raises events.
        mlstLists.Clear()
    End Sub

    ''' <summary>
    ''' Inserts an empty row at intPosition (past the end: appended) and renumbers "Item No".
    ''' </summary>
    Public Function AddRow(ByVal strListName As String, ByVal intPosition As Integer, Optional ByVal strValue As String = "") As Boolean
        Dim objList As CLookupList = LookupList(strListName)
        If objList Is Nothing Then Return False
        ' Positions outside 1..RowCount append. Example: with 3 rows, position 2 gives 2, while 0
        ' or 9 gives 4.
        Dim intNew As Integer = If(intPosition < 1 OrElse intPosition > objList.RowCount, objList.RowCount + 1, intPosition)
        ' The count grows before the cells move, so the new row falls inside the range RowsChanged
        ' renumbers.
        objList.RowCount += 1
        ' Rows at or after the new position shift down one. With 3 rows and position 2, rows 2 and
        ' 3 become 3 and 4, which leaves row 2 free.
        MoveRows(objList, Function(intRow) If(intRow >= intNew, intRow + 1, intRow))
        ' The number cell is blanked here; RowsChanged fills it when column 1 is Item No.
        objList.StoreValue(intNew, 1, "")
        For intColumn As Integer = 2 To objList.Columns.Count
            objList.StoreValue(intNew, intColumn, strValue)
        Next
        Return RowsChanged(objList)
    End Function

    ''' <summary>
    ''' Deletes row intRow, or when colRows is given every row it lists, and renumbers "Item No".
    ''' </summary>
    Public Function DeleteRow(ByVal strListName As String, ByVal intRow As Integer, ByVal colRows As List(Of Integer)) As Boolean
        Dim objList As CLookupList = LookupList(strListName)
        If objList Is Nothing Then Return False
        ' When colRows is given it is used and intRow is ignored. The copy leaves the caller's
        ' list untouched.
        Dim lstDelete As New List(Of Integer)(If(colRows, New List(Of Integer) From {intRow}))
        ' Any row outside 1..RowCount refuses the whole delete before a cell moves.
        If lstDelete.Exists(Function(intDelete) intDelete < 1 OrElse intDelete > objList.RowCount) Then Return False
        Dim intOldCount As Integer = objList.RowCount
        ' Deleted rows map to 0 and are dropped; every other row moves up by the number of deleted
        ' rows above it. Example: with 5 rows, deleting {2, 4} keeps row 1, turns 3 into 2 and
        ' turns 5 into 3.
        MoveRows(objList, Function(intOld) If(lstDelete.Contains(intOld), 0, intOld - lstDelete.Where(Function(intDelete) intDelete < intOld).Count()))
        ' In the example above the count drops from 5 to 3.
        objList.RowCount = intOldCount - lstDelete.Distinct().Count()
        Return RowsChanged(objList)
    End Function

    Public Function ClearRow(ByVal strListName As String, ByVal intRow As Integer) As Boolean
        Dim objList As CLookupList = LookupList(strListName)
        ' Column 1, the numbering, stays as it is; only value columns from 2 on are blanked.
        If objList Is Nothing OrElse intRow < 1 OrElse intRow > objList.RowCount Then Return False
        For intColumn As Integer = 2 To objList.Columns.Count
            objList.StoreValue(intRow, intColumn, "")
        Next
        SetChanged()
        Return True
    End Function

    ''' <summary>
    ''' Inserts a column named strColumnName at intPosition (past the end: appended), every row
    ''' holding strValue.
    ''' </summary>
    Public Function AddColumn(ByVal strListName As String, ByVal strColumnName As String, ByVal intPosition As Integer, Optional ByVal strValue As String = "") As Boolean
        Dim objList As CLookupList = LookupList(strListName)
        If objList Is Nothing OrElse strColumnName = "" OrElse objList.Columns.LookupListColExists(strColumnName) Then Return False
        ' Positions below 2 or past the last column append, so nothing is inserted in front of
        ' column 1. Example: with 3 columns, position 2 gives 2, while 1 or 7 gives 4.
        Dim intNew As Integer = If(intPosition < 2 OrElse intPosition > objList.Columns.Count, objList.Columns.Count + 1, intPosition)
        ' Cells are moved first so column intNew is empty. With position 2 of 3, columns 2 and 3
        ' become 3 and 4.
        MoveColumns(objList, Function(intColumn) If(intColumn >= intNew, intColumn + 1, intColumn))
        ' The header goes in at the same index, so headers and cells stay aligned.
        objList.Columns.Insert(intNew, New CLookupListCol With {.ColumnName = strColumnName})
        For intRow As Integer = 1 To objList.RowCount
            objList.StoreValue(intRow, intNew, strValue)
        Next
        SetChanged()
        Return True
    End Function

    Public Function DuplicateColumn(ByVal strListName As String, ByVal strColumnName As String, ByVal strNewColumnName As String, ByVal intPosition As Integer) As Boolean
        Dim objList As CLookupList = LookupList(strListName)
        If objList Is Nothing Then Return False
        ' A result of 0 is treated as no such column, and then no column is added.
        Dim intSource As Integer = objList.Columns.IndexOf(strColumnName)
        ' AddColumn fills the new column with "" and fails the call for an empty or existing name.
        If intSource = 0 OrElse Not AddColumn(strListName, strNewColumnName, intPosition) Then Return False
        Dim intNew As Integer = objList.Columns.IndexOf(strNewColumnName)
        ' Inserting at or before the source pushed it one place right. Example: with source 3 and
        ' the new column at 2, the source is now read from 4.
        If intSource >= intNew Then intSource += 1
        Dim strValue As String = ""
        For intRow As Integer = 1 To objList.RowCount
            objList.GetLookupValueRowColumn(intRow, intSource, strValue)
            objList.StoreValue(intRow, intNew, strValue)
        Next
        Return True
    End Function

    Public Function DeleteColumn(ByVal strListName As String, ByVal colColumns As List(Of String)) As Boolean
        Dim objList As CLookupList = LookupList(strListName)
        If objList Is Nothing OrElse colColumns Is Nothing Then Return False
        For Each strColumn As String In colColumns
            Dim intColumn As Integer = objList.Columns.IndexOf(strColumn)
            ' A missing name or column 1 ends the call with False. Columns named earlier in
            ' colColumns have already been removed by then, and the flags are not set.
            If intColumn < 2 Then Return False
            ' Cells of this column are dropped and later columns move left one. Each name is
            ' looked up afresh because indexes change after every removal.
            MoveColumns(objList, Function(intOld) If(intOld = intColumn, 0, If(intOld > intColumn, intOld - 1, intOld)))
            objList.Columns.Remove(strColumn)
        Next
        SetChanged()
        Return True
    End Function

    Public Function ClearColumn(ByVal strListName As String, ByVal strColumnName As String) As Boolean
        Dim objList As CLookupList = LookupList(strListName)
        If objList Is Nothing Then Return False
        Dim intColumn As Integer = objList.Columns.IndexOf(strColumnName)
        ' Column 1 and unknown names are refused.
        If intColumn < 2 Then Return False
        For intRow As Integer = 1 To objList.RowCount
            objList.StoreValue(intRow, intColumn, "")
        Next
        SetChanged()
        Return True
    End Function

    ''' <summary>
    ''' Takes over the list's column changes (renamed columns) and renumbers "Item No".
    ''' </summary>
    Public Function RebuildLookupList(ByVal strListName As String) As Boolean
        Dim objList As CLookupList = LookupList(strListName)
        If objList Is Nothing Then Return False
        ' Only renumbers, sets the flags and raises ListRowCountChanged; no other cell is touched.
        Return RowsChanged(objList)
    End Function

    ''' <summary>
    ''' Applies a formula to the cells of one column (genstrColumn with strColumn) or of every column
    ''' but "Item No", the header names too when blnIncludeHeaders is set: Append adds strText1,
    ''' Extract keeps the first strText1 characters, Insert puts strText2 before position strText1,
    ''' Replace changes strText1 to strText2, SuppressTrailingDecimals drops a number's trailing
    ''' zeros, ThousandsSeparator and GroupingDelimiter group a number's digits by thousands.
    ''' </summary>
    Public Function FormatColumn(ByVal strListName As String, ByVal venmColumn As genmFormatListColumnColumn, ByVal strColumn As String,
                                 ByVal blnIncludeHeaders As Boolean, ByVal venmFormula As genmFormatListColumnFormulaMethod,
                                 ByVal strText1 As String, ByVal strText2 As String) As Boolean
        Dim objList As CLookupList = LookupList(strListName)
        Dim lstColumns As New List(Of Integer)
        Dim strValue As String = ""
        If objList Is Nothing Then Return False
        If venmColumn = genmFormatListColumnColumn.genstrColumn Then
            ' The single column must exist and may not be column 1.
            If objList.Columns.IndexOf(strColumn) < 2 Then Return False
            lstColumns.Add(objList.Columns.IndexOf(strColumn))
        Else
            ' Gives columns 2 through Count, so 4 columns give 2, 3 and 4. Math.Max keeps the
            ' count at 0 for a list without columns, because Enumerable.Range throws on a negative
            ' count.
            lstColumns.AddRange(Enumerable.Range(2, Math.Max(0, objList.Columns.Count - 1)))
        End If
        For Each intColumn As Integer In lstColumns
            ' Headers are changed by the same formula, before the cells.
            If blnIncludeHeaders Then objList.Columns.Item(intColumn).ColumnName = ApplyFormula(objList.Columns.Item(intColumn).ColumnName, venmFormula, strText1, strText2)
            For intRow As Integer = 1 To objList.RowCount
                objList.GetLookupValueRowColumn(intRow, intColumn, strValue)
                objList.StoreValue(intRow, intColumn, ApplyFormula(strValue, venmFormula, strText1, strText2))
            Next
        Next
        SetChanged()
        Return True
    End Function

    ''' <summary>
    ''' strValue comes back unchanged for non-numeric input to the number formats and for any
    ''' formula not handled below.
    ''' </summary>
    Private Shared Function ApplyFormula(ByVal strValue As String, ByVal venmFormula As genmFormatListColumnFormulaMethod, ByVal strText1 As String, ByVal strText2 As String) As String
        Dim decValue As Decimal
        Select Case venmFormula
            Case genmFormatListColumnFormulaMethod.genAppend
                Return strValue & strText1
            Case genmFormatListColumnFormulaMethod.genExtract
                ' Val reads a leading number from strText1. Text without one gives 0, and so an
                ' empty result.
                Return Left(strValue, CInt(Val(strText1)))
            Case genmFormatListColumnFormulaMethod.genInsert
                ' strText1 is a 1-based position clamped to the string. For "ABCD" with strText2
                ' "x", "3" gives "ABxCD", "0" inserts at the front and "99" at the end.
                Dim intAt As Integer = Math.Max(0, Math.Min(CInt(Val(strText1)) - 1, strValue.Length))
                Return strValue.Insert(intAt, strText2)
            Case genmFormatListColumnFormulaMethod.genReplace
                Return strValue.Replace(strText1, strText2)
            Case genmFormatListColumnFormulaMethod.genSuppressTrailingDecimals
                ' Dividing by 1 written with 28 decimal places rescales the Decimal to the fewest
                ' digits it needs, so "12.500" becomes "12.5" and "3.000" becomes "3".
                If Decimal.TryParse(strValue, decValue) Then Return (decValue / 1.0000000000000000000000000000D).ToString()
            Case genmFormatListColumnFormulaMethod.genThousandsSeparator, genmFormatListColumnFormulaMethod.genGroupingDelimiter
                ' Groups the whole digits by thousands and keeps up to 28 decimals, dropping
                ' trailing zeros. 1234567.50 gives "1,234,567.5" with the current culture's
                ' separators.
                If Decimal.TryParse(strValue, decValue) Then Return decValue.ToString("#,##0.############################")
        End Select
        Return strValue
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstLists.GetEnumerator()
    End Function

    ''' <summary>
    ''' Moves every cell to the row fnNewRow gives (0 drops it).
    ''' </summary>
    Private Shared Sub MoveRows(ByVal objList As CLookupList, ByVal fnNewRow As Func(Of Integer, Integer))
        ' Cells are copied out before the store is cleared, because rewriting keys in place could
        ' overwrite a cell before it moved, such as row 3 while row 2 is being moved to 3.
        Dim dicOld As New Dictionary(Of Tuple(Of Integer, Integer), String)(objList.RowsRecordset)
        objList.RowsRecordset.Clear()
        For Each objCell As KeyValuePair(Of Tuple(Of Integer, Integer), String) In dicOld
            Dim intRow As Integer = fnNewRow(objCell.Key.Item1)
            ' Rows mapped to 0 or below are dropped; each cell keeps its column.
            If intRow > 0 Then objList.RowsRecordset(Tuple.Create(intRow, objCell.Key.Item2)) = objCell.Value
        Next
    End Sub

    Private Shared Sub MoveColumns(ByVal objList As CLookupList, ByVal fnNewColumn As Func(Of Integer, Integer))
        ' Same copy-then-rewrite as MoveRows, applied to the column part of each key.
        Dim dicOld As New Dictionary(Of Tuple(Of Integer, Integer), String)(objList.RowsRecordset)
        objList.RowsRecordset.Clear()
        For Each objCell As KeyValuePair(Of Tuple(Of Integer, Integer), String) In dicOld
            Dim intColumn As Integer = fnNewColumn(objCell.Key.Item2)
            If intColumn > 0 Then objList.RowsRecordset(Tuple.Create(objCell.Key.Item1, intColumn)) = objCell.Value
        Next
    End Sub

    ''' <summary>
    ''' Renumbers "Item No" (when the first column is it), flags the change and reports the count.
    ''' </summary>
    Private Function RowsChanged(ByVal objList As CLookupList) As Boolean
        ' Fills Item No with 1..RowCount, so the numbers have no gaps after inserts and deletes.
        If objList.Columns.Count > 0 AndAlso String.Equals(objList.Columns.Item(1).ColumnName, mstrITEM_NO, StringComparison.OrdinalIgnoreCase) Then
            For intRow As Integer = 1 To objList.RowCount
                objList.StoreValue(intRow, 1, CStr(intRow))
            Next
        End If
        SetChanged()
        ' Raised, and True returned, whether or not renumbering happened.
        RaiseEvent ListRowCountChanged(objList.Name, objList.RowCount)
        Return True
    End Function

    Private Sub SetChanged()
        ' Both are checked for Nothing because they are not serialized and only the owner sets
        ' them.
        If mobjDirty IsNot Nothing Then mobjDirty.Dirty = True
        If mobjPublish IsNot Nothing Then mobjPublish.RequiresPublishing = True
    End Sub
End Class
