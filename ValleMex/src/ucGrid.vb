Imports FOXEnum

''' <summary>
''' A drawn grid. Rows and columns are numbered from 1 (ColumnNoByColumnKey, Cell, SetCellText,
''' GetRowTag, SelectedRows), except RowChecked, Columns and SortedColumnIndex, which count from 0.
''' </summary>
Public Class ucGrid
    Inherits UserControl

    ''' <summary>
    ''' Aliases share values: Normal and Standard are 0, and Selection and Selector are 2.
    ''' </summary>
    Public Enum menmGridMode
        Normal = 0
        Standard = 0
        Browse = 1
        Selection = 2
        Selector = 2
        Edit = 3
        Relational = 4
        Synchronized = 5
        HistoryGrid = 6
        Bots = 7
        Blue_Mode_Mini = 8
        gridmDataGrid = 9
    End Enum

    Public Class CGridRow
        ''' <summary>
        ''' Cells run parallel to the columns, so cell i belongs to column i + 1. AddColumn and
        ''' AddRow each add a blank cell to keep the two in step.
        ''' </summary>
        Public Property Cells As New List(Of CGridCell)
        Public Property Tag As Object
        Public Property Notes As String = String.Empty
        Public Property Checked As Boolean
        Public Property Enabled As Boolean = True
        ''' <summary>
        ''' An empty colour means the control's ForeColor is used; an empty Backcolor means no fill.
        ''' </summary>
        Public Property Forecolor As Color = Color.Empty
        Public Property Backcolor As Color = Color.Empty
    End Class

    ''' <summary>
    ''' A value type. A copy taken through GridContents still shares the column and row lists with
    ''' the grid, so editing those lists changes the grid, but changing intSortColumn on the copy
    ''' does not.
    ''' </summary>
    Public Structure structGridContents
        Public lstCols As List(Of CGridCol)
        Public lstRows As List(Of CGridRow)
        Public intSortColumn As Integer
        Public venmSortOrder As genmSortOrder
    End Structure

    Public Event SelectionChanged()
    Public Event SelectionChangedByDoubleClick(intRowNumber As Integer)
    Public Event EditClicked()
    Public Event DeleteClicked()
    Public Event CellControlClicked(objPoint As Point, objSender As Object, e As MouseEventArgs)
    Public Event CellInfoButtonClicked(objSender As Object, e As EventArgs, intRow As Integer, intCol As Integer)

    Private Const mintCHECKBOX_WIDTH As Integer = 22
    Private Const mintICON_WIDTH As Integer = 22

    Private mudtContents As structGridContents
    ''' <summary>
    ''' Row numbers are 1-based and kept in selection order. RemoveRow and RefreshRowSort renumber
    ''' them because they point at positions, not rows.
    ''' </summary>
    Private mlstSelectedRows As New List(Of Integer)
    ''' <summary>
    ''' The 1-based number of the first row drawn below the header, clamped by RefreshView.
    ''' </summary>
    Private mintTopRow As Integer = 1
    Private mblnRedraw As Boolean = True
    Private mblnEditIcon As Boolean
    Private mblnDeleteIcon As Boolean
    Private mstrFontFamily As String = "Segoe UI"
    Private msngFontSize As Single = 9
    Private menmFontStyle As FontStyle = FontStyle.Regular
    Private WithEvents mobjScrollbar As New VScrollBar

    Public Sub New()
        Me.DoubleBuffered = True
        Me.BackColor = Color.White
        mobjScrollbar.Dock = DockStyle.Right
        mobjScrollbar.Visible = False
        Me.Controls.Add(mobjScrollbar)
        ' Reset creates both lists, so every member can rely on them being non-null.
        Call Reset()
    End Sub

#Region " Properties "
    ''' <summary>
    ''' Not clamped. It is set by SetSelectedRow and by Ctrl-clicks, even for numbers that are not
    ''' valid rows.
    ''' </summary>
    Public Property ActiveRow As Integer
    Public Property AllowNaturalSort As Boolean
    Public Property BlackedOut As Boolean
    Public Property BorderThickness As Integer = 1
    Public Property CheckboxesDefaultToFalse As Boolean
    Public Property FontVerticalOffset As Integer
    Public Property GridMode As menmGridMode
    Public Property HeaderHeight As Integer = 29
    Public Property HorizontalLargeChange As Integer = 100
    Public Property VerticalLargeChange As Integer = 100
    Public Property IsComboboxGrid As Boolean
    Public Property LanguageEngine As Object
    Public Property MainImageList As ImageList
    Public Property MaxNoteLines As Integer = 3
    Public Property MultiSelect As Boolean
    Public Property NoRowsToDisplayText As String = String.Empty
    Public Property RowPadding As Integer = 8
    Public Property ShowCheckAllCheckboxes As Boolean
    Public Property ShowCheckboxes As Boolean
    Public Property ShowGridlines As Boolean = True
    Public Property ShowHeaders As Boolean = True
    Public Property ShowNotes As Boolean
    Public Property Theme As Object
    Public Property VerticalScrollbarOrientation As ccScrollbar.menmScrollbarMode

    Public Property FontFamily As String
        Get
            Return mstrFontFamily
        End Get
        Set(value As String)
            mstrFontFamily = value
            ' Each of the three font properties rebuilds the Font from all three stored values.
            Call UpdateFont()
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return msngFontSize
        End Get
        Set(value As Single)
            msngFontSize = value
            Call UpdateFont()
        End Set
    End Property

    Public Property FontStyle As FontStyle
        Get
            Return menmFontStyle
        End Get
        Set(value As FontStyle)
            menmFontStyle = value
            Call UpdateFont()
        End Set
    End Property

    Public Property Redraw As Boolean
        Get
            Return mblnRedraw
        End Get
        Set(value As Boolean)
            mblnRedraw = value
            ' While False, RefreshView does nothing, so bulk changes skip scrollbar updates and
            ' repaints. Setting True applies them once.
            If value Then Call RefreshView()
        End Set
    End Property

    Public Property GridContents As structGridContents
        Get
            Return mudtContents
        End Get
        Set(value As structGridContents)
            ' Null lists are replaced with empty ones, and the selection is cleared because its
            ' row numbers belonged to the old rows. The top row is kept, but RefreshView clamps
            ' it.
            mudtContents = value
            If mudtContents.lstCols Is Nothing Then mudtContents.lstCols = New List(Of CGridCol)
            If mudtContents.lstRows Is Nothing Then mudtContents.lstRows = New List(Of CGridRow)
            mlstSelectedRows.Clear()
            Call RefreshView()
        End Set
    End Property

    Public ReadOnly Property Columns As List(Of CGridCol)
        Get
            Return mudtContents.lstCols
        End Get
    End Property

    Public Property ColumnCount As Integer
        Get
            Return mudtContents.lstCols.Count
        End Get
        Set(value As Integer)
            ' Shrinking drops columns from the end. Growing adds blank columns through AddColumn,
            ' which also gives every row a new cell.
            Do While mudtContents.lstCols.Count > value
                mudtContents.lstCols.RemoveAt(mudtContents.lstCols.Count - 1)
            Loop
            Do While mudtContents.lstCols.Count < value
                Call AddColumn(String.Empty)
            Loop
        End Set
    End Property

    Public Property RowCount As Integer
        Get
            Return mudtContents.lstRows.Count
        End Get
        Set(value As Integer)
            ' Shrinking removes rows from the bottom through RemoveRow, so the selection is
            ' renumbered on the way.
            Do While mudtContents.lstRows.Count > value
                Call RemoveRow(mudtContents.lstRows.Count)
            Loop
            Do While mudtContents.lstRows.Count < value
                Call AddRow()
            Loop
        End Set
    End Property

    Public Property SortedColumnIndex As Integer
        Get
            Return mudtContents.intSortColumn
        End Get
        Set(value As Integer)
            ' Changing the sort column does not reorder rows until RefreshRowSort runs.
            mudtContents.intSortColumn = value
        End Set
    End Property

    Public Property SortOrder As genmSortOrder
        Get
            Return mudtContents.venmSortOrder
        End Get
        Set(value As genmSortOrder)
            mudtContents.venmSortOrder = value
        End Set
    End Property

    ''' <summary>The selected rows (1-based), in the order they were selected.</summary>
    Public ReadOnly Property SelectedRows As List(Of Integer)
        Get
            Return mlstSelectedRows
        End Get
    End Property

    ''' <summary>Takes a 0-based row.</summary>
    Public Property RowChecked(intRowIndex As Integer) As Boolean
        Get
            ' Indexes the row list directly, so an index outside 0..RowCount-1 throws
            ' ArgumentOutOfRangeException.
            Return mudtContents.lstRows(intRowIndex).Checked
        End Get
        Set(value As Boolean)
            mudtContents.lstRows(intRowIndex).Checked = value
            Call RefreshView()
        End Set
    End Property
#End Region

#Region " Columns and rows "
    Public Sub AddColumn(strText As String, Optional intWidth As Integer = 0, Optional intMinWidth As Integer = 0, Optional blnResizeable As Boolean = True, Optional blnSortable As Boolean = False, Optional blnSelectable As Boolean = False, Optional intIconCount As Integer = 0, Optional objTag As Object = Nothing, Optional venmTextAlignment As CGridCol.menmTextAlignment = CGridCol.menmTextAlignment.Left)
        ' The width is never below the minimum. For example, a width of 0 with a minimum of 50
        ' gives 50.
        Dim objCol As New CGridCol With {.Text = strText, .Width = Math.Max(intWidth, intMinWidth), .MinWidth = intMinWidth, .Resizeable = blnResizeable,
                                         .Sortable = blnSortable, .Selectable = blnSelectable, .IconCount = intIconCount, .Tag = objTag, .TextAlignment = venmTextAlignment}
        mudtContents.lstCols.Add(objCol)
        ' Existing rows get a blank cell so that their Cells stay parallel to the columns.
        For Each objRow As CGridRow In mudtContents.lstRows
            objRow.Cells.Add(New CGridCell)
        Next
        Call RefreshView()
    End Sub

    ''' <summary>1-based number of the column whose key (AddColumn's objTag) is given; 0 when none has it.</summary>
    Public Function ColumnNoByColumnKey(objKey As Object) As Integer
        For i As Integer = 0 To mudtContents.lstCols.Count - 1
            ' Object.Equals copes with Nothing and compares boxed values by value, so an Integer
            ' key matches an equal Integer tag. The first match wins.
            If Object.Equals(mudtContents.lstCols(i).Tag, objKey) Then Return i + 1
        Next
        Return 0
    End Function

    ''' <summary>Appends a row and returns its 1-based number.</summary>
    Public Function AddRow(Optional clrBackcolor As Color = Nothing, Optional clrForecolor As Color = Nothing) As Integer
        ' New rows start checked only when checkboxes are shown and CheckboxesDefaultToFalse is
        ' off. Omitted colours arrive as Color.Empty.
        Dim objRow As New CGridRow With {.Backcolor = clrBackcolor, .Forecolor = clrForecolor, .Checked = Not CheckboxesDefaultToFalse AndAlso ShowCheckboxes}
        For i As Integer = 1 To mudtContents.lstCols.Count
            objRow.Cells.Add(New CGridCell)
        Next
        mudtContents.lstRows.Add(objRow)
        Call RefreshView()
        ' The row was appended, so the new count is its 1-based number.
        Return mudtContents.lstRows.Count
    End Function

    Public Sub RemoveRow(intRow As Integer)
        mudtContents.lstRows.RemoveAt(intRow - 1)
        ' The removed row leaves the selection, and higher numbers shift down by one. For example,
        ' with 2 and 5 selected, removing row 3 leaves 2 and 4.
        mlstSelectedRows.Remove(intRow)
        For i As Integer = 0 To mlstSelectedRows.Count - 1
            If mlstSelectedRows(i) > intRow Then mlstSelectedRows(i) -= 1
        Next
        Call RefreshView()
    End Sub

    Public Sub RemoveAllRows()
        mudtContents.lstRows.Clear()
        mlstSelectedRows.Clear()
        mintTopRow = 1
        Call RefreshView()
    End Sub

    ''' <summary>Drops every column and row; sorting goes back to the first column, ascending.</summary>
    Public Sub Reset()
        mudtContents = New structGridContents With {.lstCols = New List(Of CGridCol), .lstRows = New List(Of CGridRow)}
        mlstSelectedRows.Clear()
        mintTopRow = 1
        Call RefreshView()
    End Sub

    Public Function Column(intCol As Integer) As CGridCol
        Return mudtContents.lstCols(intCol - 1)
    End Function

    Public Function Cell(intRow As Integer, intCol As Integer) As CGridCell
        ' Both numbers are 1-based and index straight into the lists, so out-of-range values
        ' throw.
        Return mudtContents.lstRows(intRow - 1).Cells(intCol - 1)
    End Function

    Public Sub SetCellText(intRow As Integer, intCol As Integer, strText As String, Optional blnRedraw As Boolean = True)
        ' Nothing is stored as an empty string. Passing blnRedraw False lets bulk fills skip a
        ' refresh for every cell.
        Cell(intRow, intCol).Text = If(strText, String.Empty)
        If blnRedraw Then Call RefreshView()
    End Sub

    Public Function GetCellText(intRow As Integer, intCol As Integer) As String
        Return Cell(intRow, intCol).Text
    End Function

    Public Sub SetCellMainIcon(intRow As Integer, intCol As Integer, strIconKey As String)
        Cell(intRow, intCol).MainIconKey = strIconKey
        Call RefreshView()
    End Sub

    Public Sub SetCellInfoButton(intRow As Integer, intCol As Integer, venmType As CGridCell.menmInfoButtonType)
        Cell(intRow, intCol).InfoButtonType = venmType
        Call RefreshView()
    End Sub

    Public Sub SetCellProgressBar(intRow As Integer, intCol As Integer, intValue As Integer, Optional venmColorMode As ccProgressBar.genmColorMode = ccProgressBar.genmColorMode.Primary)
        With Cell(intRow, intCol)
            .HasProgressBar = True
            ' Values are held to 0..100; for example, 150 becomes 100.
            .ProgressValue = Math.Max(0, Math.Min(100, intValue))
            .ProgressColorMode = venmColorMode
        End With
        Call RefreshView()
    End Sub

    Public Sub SetRowTag(intRow As Integer, objTag As Object)
        ' No refresh, since the tag is never drawn.
        mudtContents.lstRows(intRow - 1).Tag = objTag
    End Sub

    Public Function GetRowTag(intRow As Integer) As Object
        Return mudtContents.lstRows(intRow - 1).Tag
    End Function

    Public Sub SetRowNotes(intRow As Integer, strNotes As String)
        mudtContents.lstRows(intRow - 1).Notes = If(strNotes, String.Empty)
        Call RefreshView()
    End Sub

    Public Function GetRowNotes(intRow As Integer) As String
        Return mudtContents.lstRows(intRow - 1).Notes
    End Function

    Public Sub SetRowEnabled(intRow As Integer, blnEnabled As Boolean)
        mudtContents.lstRows(intRow - 1).Enabled = blnEnabled
        Call RefreshView()
    End Sub

    Public Sub SetRowForecolor(intRow As Integer, clrForecolor As Color)
        mudtContents.lstRows(intRow - 1).Forecolor = clrForecolor
        Call RefreshView()
    End Sub

    ''' <summary>Shows an edit and/or a delete icon at the end of each row; a click on one raises EditClicked or DeleteClicked.</summary>
    Public Sub EnableIcons(Optional blnEdit As Boolean = True, Optional blnDelete As Boolean = True)
        mblnEditIcon = blnEdit
        mblnDeleteIcon = blnDelete
        Call RefreshView()
    End Sub

    ''' <summary>Widens a column (0-based) to its longest text.</summary>
    Public Sub AutosizeColumn(intColIndex As Integer)
        ' Takes a 0-based index and measures the header and every cell, adding 10 px and never
        ' going below MinWidth. For example, a longest text of 84 px gives 94, or 100 if MinWidth
        ' is 100.
        Dim objCol As CGridCol = mudtContents.lstCols(intColIndex)
        Dim intWidth As Integer = TextRenderer.MeasureText(objCol.Text, Me.Font).Width
        For Each objRow As CGridRow In mudtContents.lstRows
            intWidth = Math.Max(intWidth, TextRenderer.MeasureText(objRow.Cells(intColIndex).Text, Me.Font).Width)
        Next
        objCol.Width = Math.Max(objCol.MinWidth, intWidth + 10)
        Call RefreshView()
    End Sub

    Public Sub AutosizeColumns()
        For i As Integer = 0 To mudtContents.lstCols.Count - 1
            Call AutosizeColumn(i)
        Next
    End Sub

    Public Function GetCellBounds(intRow As Integer, intCol As Integer) As Rectangle
        Dim intX As Integer = FirstColumnX()
        ' Adds up the widths of the columns to the left: 0-based indexes 0 to intCol - 2 are
        ' columns 1 to intCol - 1.
        For i As Integer = 0 To intCol - 2
            intX += mudtContents.lstCols(i).Width
        Next
        ' Y is counted from the top visible row, so rows scrolled off the top get a Y above the
        ' body. For example, header 29, row height 23, top row 3 and row 5 give 29 + 2 * 23 = 75.
        Return New Rectangle(intX, BodyTop() + (intRow - mintTopRow) * RowHeight(), mudtContents.lstCols(intCol - 1).Width, RowHeight())
    End Function
#End Region

#Region " Selection and sorting "
    Public Sub SetSelectedRow(intRow As Integer, Optional blnRaiseEvent As Boolean = False, Optional blnScrollIntoView As Boolean = False)
        ' Replaces the whole selection. A row number outside 1..RowCount leaves it empty, yet
        ' ActiveRow is still set.
        mlstSelectedRows.Clear()
        If intRow >= 1 AndAlso intRow <= RowCount Then mlstSelectedRows.Add(intRow)
        ActiveRow = intRow
        ' Scrolling happens before the refresh so that RefreshView clamps and shows the new top
        ' row.
        If blnScrollIntoView Then Call ScrollRowIntoView(intRow)
        Call RefreshView()
        If blnRaiseEvent Then RaiseEvent SelectionChanged()
    End Sub

    Public Sub AddToSelectedRowList(intRow As Integer, Optional blnRedraw As Boolean = True)
        ' Avoids duplicates and raises no SelectionChanged.
        If Not mlstSelectedRows.Contains(intRow) Then mlstSelectedRows.Add(intRow)
        If blnRedraw Then Call RefreshView()
    End Sub

    Public Sub ClearGridHighlights()
        mlstSelectedRows.Clear()
        Call RefreshView()
    End Sub

    Public Sub ScrollRowIntoView(intRow As Integer)
        ' A row above the view becomes the top row; a row below it becomes the last visible one.
        ' For example, with 10 visible rows and top row 1, row 15 gives top row 6.
        Dim intVisible As Integer = VisibleRowCount()
        If intRow < mintTopRow Then
            mintTopRow = Math.Max(1, intRow)
        ElseIf intRow >= mintTopRow + intVisible Then
            mintTopRow = Math.Max(1, intRow - intVisible + 1)
        End If
        Call RefreshView()
    End Sub

    ''' <summary>Sorts the rows on SortedColumnIndex in SortOrder (numbers and dates by value, the rest by text); selected rows stay selected.</summary>
    Public Sub RefreshRowSort()
        Dim intCol As Integer = mudtContents.intSortColumn
        ' An out-of-range sort column leaves the rows as they are.
        If intCol < 0 OrElse intCol >= ColumnCount Then Exit Sub
        ' The selected rows are captured as objects before reordering, so they can be found again
        ' at their new positions.
        Dim lstSelected As List(Of CGridRow) = mlstSelectedRows.Select(Function(i) mudtContents.lstRows(i - 1)).ToList()
        Dim intSign As Integer = If(mudtContents.venmSortOrder = genmSortOrder.DESC, -1, 1)
        ' OrderBy is a stable sort, so rows whose cells compare equal keep their order.
        ' Multiplying by -1 reverses every comparison for DESC.
        Dim lstSorted As List(Of CGridRow) = mudtContents.lstRows.OrderBy(Function(r) r, Comparer(Of CGridRow).Create(Function(a, b) intSign * CompareCells(a.Cells(intCol).Text, b.Cells(intCol).Text))).ToList()
        mudtContents.lstRows.Clear()
        mudtContents.lstRows.AddRange(lstSorted)
        mlstSelectedRows.Clear()
        For Each objRow As CGridRow In lstSelected
            ' CGridRow does not override Equals, so IndexOf matches by reference and finds each
            ' selected row's new place.
            mlstSelectedRows.Add(mudtContents.lstRows.IndexOf(objRow) + 1)
        Next
        Call RefreshView()
    End Sub

    Private Shared Function CompareCells(strA As String, strB As String) As Integer
        Dim dblA, dblB As Double
        Dim dtA, dtB As Date
        ' Two numbers compare by value, so "9" sorts before "10". Two dates compare as dates. Any
        ' mixed or other pair, such as "5" against "abc", compares as case-insensitive text.
        ' Parsing uses the current culture.
        If Double.TryParse(strA, dblA) AndAlso Double.TryParse(strB, dblB) Then Return dblA.CompareTo(dblB)
        If Date.TryParse(strA, dtA) AndAlso Date.TryParse(strB, dtB) Then Return dtA.CompareTo(dtB)
        Return String.Compare(strA, strB, StringComparison.CurrentCultureIgnoreCase)
    End Function
#End Region

#Region " Layout and drawing "
    Private Sub UpdateFont()
        Try
            Me.Font = New Font(mstrFontFamily, msngFontSize, menmFontStyle)
        Catch ex As ArgumentException
            ' If the Font constructor rejects the combination with an ArgumentException, the
            ' generic sans serif family is tried with the same size and style.
            Me.Font = New Font(Drawing.FontFamily.GenericSansSerif, msngFontSize, menmFontStyle)
        End Try
        Call RefreshView()
    End Sub

    Private Sub RefreshView()
        If Not mblnRedraw Then Exit Sub
        ' intMax is the number of rows that do not fit on one screen, and the scrollbar shows only
        ' when it is above 0. For example, 25 rows with 10 visible give 15.
        Dim intMax As Integer = Math.Max(0, RowCount - VisibleRowCount())
        mobjScrollbar.Visible = intMax > 0
        mobjScrollbar.Minimum = 1
        ' With LargeChange 1 and Maximum intMax + 1, the scrollbar can reach every top row from 1
        ' to intMax + 1. In the example above, top row 16 shows rows 16 to 25.
        mobjScrollbar.LargeChange = 1
        mobjScrollbar.Maximum = intMax + 1
        ' The top row is clamped before it is given to the scrollbar, whose Value throws outside
        ' Minimum..Maximum. This is also where wheel scrolling past either end is corrected.
        mintTopRow = Math.Max(1, Math.Min(mintTopRow, intMax + 1))
        mobjScrollbar.Value = mintTopRow
        Me.Invalidate()
    End Sub

    Private Function RowHeight() As Integer
        ' One text line plus padding, and a second text line when notes are shown. For example,
        ' font height 15 and padding 8 give 23, or 38 with notes.
        Dim intHeight As Integer = Me.Font.Height + RowPadding
        If ShowNotes Then intHeight += Me.Font.Height
        Return intHeight
    End Function

    Private Function BodyTop() As Integer
        Return If(ShowHeaders, HeaderHeight, 0)
    End Function

    Private Function FirstColumnX() As Integer
        Return If(ShowCheckboxes, mintCHECKBOX_WIDTH, 0)
    End Function

    Private Function VisibleRowCount() As Integer
        ' Whole rows only, with at least 1. For example, a client height of 260, header 29 and row
        ' height 23 give 231 \ 23 = 10.
        Return Math.Max(1, (Me.ClientSize.Height - BodyTop()) \ Math.Max(1, RowHeight()))
    End Function

    Private Function RowAt(intY As Integer) As Integer
        ' Returns 0 for the header area and for space below the last row.
        If intY < BodyTop() Then Return 0
        Dim intRow As Integer = mintTopRow + (intY - BodyTop()) \ RowHeight()
        Return If(intRow <= RowCount, intRow, 0)
    End Function

    Private Function ColumnAt(intX As Integer) As Integer
        Dim intLeft As Integer = FirstColumnX()
        For i As Integer = 0 To ColumnCount - 1
            ' Returns a 1-based column, or 0 for the checkbox strip and for space past the last
            ' column.
            If intX >= intLeft AndAlso intX < intLeft + mudtContents.lstCols(i).Width Then Return i + 1
            intLeft += mudtContents.lstCols(i).Width
        Next
        Return 0
    End Function

    Private Function IconsLeft() As Integer
        ' The icons sit at the right edge, to the left of the scrollbar when it is showing.
        Dim intWidth As Integer = Me.ClientSize.Width - If(mobjScrollbar.Visible, mobjScrollbar.Width, 0)
        Return intWidth - If(mblnEditIcon, mintICON_WIDTH, 0) - If(mblnDeleteIcon, mintICON_WIDTH, 0)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim intRowHeight As Integer = RowHeight()
        Dim intX As Integer
        If ShowHeaders Then
            g.FillRectangle(Brushes.Gainsboro, 0, 0, Me.Width, HeaderHeight)
            intX = FirstColumnX()
            For i As Integer = 0 To ColumnCount - 1
                Dim objCol As CGridCol = mudtContents.lstCols(i)
                ' The sort arrow goes only on a sortable column whose 0-based index is
                ' SortedColumnIndex.
                Dim strText As String = objCol.Text & If(i = SortedColumnIndex AndAlso objCol.Sortable, If(SortOrder = genmSortOrder.DESC, " ▼", " ▲"), "")
                DrawText(g, strText, New Rectangle(intX, 0, objCol.Width, HeaderHeight), objCol.TextAlignment, Me.ForeColor)
                intX += objCol.Width
            Next
        End If
        If RowCount = 0 Then
            TextRenderer.DrawText(g, NoRowsToDisplayText, Me.Font, New Rectangle(0, BodyTop(), Me.Width, intRowHeight), Color.Gray)
        End If
        ' Runs one row past the visible count so a partly visible last row is still drawn,
        ' clipped. For example, top row 1 with 10 visible draws rows 1 to 11.
        For intRow As Integer = mintTopRow To Math.Min(RowCount, mintTopRow + VisibleRowCount())
            Dim objRow As CGridRow = mudtContents.lstRows(intRow - 1)
            Dim intY As Integer = BodyTop() + (intRow - mintTopRow) * intRowHeight
            ' Disabled rows are gray whatever their own colour.
            Dim clrFore As Color = If(Not objRow.Enabled, Color.Gray, If(objRow.Forecolor.IsEmpty, Me.ForeColor, objRow.Forecolor))
            ' The selection highlight replaces the row's own back colour.
            If mlstSelectedRows.Contains(intRow) Then
                g.FillRectangle(Brushes.LightSteelBlue, 0, intY, Me.Width, intRowHeight)
            ElseIf Not objRow.Backcolor.IsEmpty Then
                Using objBrush As New SolidBrush(objRow.Backcolor)
                    g.FillRectangle(objBrush, 0, intY, Me.Width, intRowHeight)
                End Using
            End If
            If ShowCheckboxes Then
                ControlPaint.DrawCheckBox(g, 4, intY + (intRowHeight - 14) \ 2, 14, 14, If(objRow.Checked, ButtonState.Checked, ButtonState.Normal))
            End If
            intX = FirstColumnX()
            For i As Integer = 0 To ColumnCount - 1
                Dim objCol As CGridCol = mudtContents.lstCols(i)
                ' Cell rectangles leave out the notes line, which is drawn in the strip below
                ' them.
                Dim rect As New Rectangle(intX, intY, objCol.Width, Me.Font.Height + RowPadding)
                Call DrawCell(g, objRow.Cells(i), objCol, rect, clrFore)
                intX += objCol.Width
            Next
            If ShowNotes AndAlso objRow.Notes <> String.Empty Then
                TextRenderer.DrawText(g, objRow.Notes, Me.Font, New Rectangle(FirstColumnX(), intY + intRowHeight - Me.Font.Height, Me.Width, Me.Font.Height), Color.Gray, TextFormatFlags.Left)
            End If
            ' Both icons are drawn in the row's text colour, so they dim along with disabled rows.
            If mblnEditIcon Then TextRenderer.DrawText(g, "✎", Me.Font, New Rectangle(IconsLeft(), intY, mintICON_WIDTH, intRowHeight), clrFore)
            If mblnDeleteIcon Then TextRenderer.DrawText(g, "✕", Me.Font, New Rectangle(IconsLeft() + If(mblnEditIcon, mintICON_WIDTH, 0), intY, mintICON_WIDTH, intRowHeight), clrFore)
            If ShowGridlines Then g.DrawLine(Pens.LightGray, 0, intY + intRowHeight - 1, Me.Width, intY + intRowHeight - 1)
        Next
        If BorderThickness > 0 Then
            Using objPen As New Pen(Color.Gray, BorderThickness)
                g.DrawRectangle(objPen, 0, 0, Me.Width - 1, Me.Height - 1)
            End Using
        End If
        If BlackedOut Then
            Using objBrush As New SolidBrush(Color.FromArgb(200, Color.Black))
                g.FillRectangle(objBrush, Me.ClientRectangle)
            End Using
        End If
    End Sub

    Private Sub DrawCell(g As Graphics, objCell As CGridCell, objCol As CGridCol, rect As Rectangle, clrFore As Color)
        Dim rectText As Rectangle = rect
        If objCell.MainIconKey <> String.Empty AndAlso MainImageList IsNot Nothing AndAlso MainImageList.Images.ContainsKey(objCell.MainIconKey) Then
            g.DrawImage(MainImageList.Images(objCell.MainIconKey), rect.X + 2, rect.Y + (rect.Height - 16) \ 2, 16, 16)
            rectText = New Rectangle(rect.X + 20, rect.Y, Math.Max(0, rect.Width - 20), rect.Height)
        End If
        If objCell.HasProgressBar Then
            Dim rectBar As New Rectangle(rect.X + 4, rect.Y + rect.Height \ 3, Math.Max(0, rect.Width - 8), Math.Max(4, rect.Height \ 3))
            g.FillRectangle(Brushes.Gainsboro, rectBar)
            Using objBrush As New SolidBrush(ccProgressBar.ModeColor(objCell.ProgressColorMode, Color.SteelBlue))
                g.FillRectangle(objBrush, rectBar.X, rectBar.Y, rectBar.Width * objCell.ProgressValue \ 100, rectBar.Height)
            End Using
        ElseIf objCell.InfoButtonType <> CGridCell.menmInfoButtonType.None Then
            Dim rectButton As Rectangle = Rectangle.Inflate(rectText, -2, -3)
            g.DrawRectangle(Pens.SteelBlue, rectButton)
            DrawText(g, If(objCell.Text <> String.Empty, objCell.Text, objCell.InfoButtonType.ToString()), rectButton, CGridCol.menmTextAlignment.Center, clrFore)
        Else
            DrawText(g, objCell.Text, rectText, objCol.TextAlignment, clrFore)
        End If
    End Sub

    Private Sub DrawText(g As Graphics, strText As String, rect As Rectangle, venmAlign As CGridCol.menmTextAlignment, clrFore As Color)
        Dim enmFlags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine
        Select Case venmAlign
            Case CGridCol.menmTextAlignment.Center : enmFlags = enmFlags Or TextFormatFlags.HorizontalCenter
            Case CGridCol.menmTextAlignment.Right : enmFlags = enmFlags Or TextFormatFlags.Right
        End Select
        ' Rectangle is a structure, so the offset moves only this local copy. All text drawn here
        ' shifts by FontVerticalOffset.
        rect.Offset(0, FontVerticalOffset)
        TextRenderer.DrawText(g, strText, Me.Font, rect, clrFore, enmFlags)
    End Sub
#End Region

#Region " Mouse "
    ''' <summary>The grid acts on the press first (sort, check, select, icons), so MouseDown handlers see the new selection.</summary>
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        ' While blacked out the grid ignores presses, but the MouseDown event is still raised.
        If Not BlackedOut Then Call HandleMouseDown(e)
        MyBase.OnMouseDown(e)
    End Sub

    Private Sub HandleMouseDown(e As MouseEventArgs)
        ' A header press never selects anything. A sortable column that is already sorted flips
        ' its order; any other sortable column becomes the sort column, ascending.
        If ShowHeaders AndAlso e.Y < HeaderHeight Then
            Dim intCol As Integer = ColumnAt(e.X)
            If intCol > 0 AndAlso mudtContents.lstCols(intCol - 1).Sortable Then
                If SortedColumnIndex = intCol - 1 Then
                    SortOrder = If(SortOrder = genmSortOrder.DESC, genmSortOrder.Ascending, genmSortOrder.DESC)
                Else
                    SortedColumnIndex = intCol - 1
                    SortOrder = genmSortOrder.Ascending
                End If
                Call RefreshRowSort()
            End If
            Exit Sub
        End If
        Dim intRow As Integer = RowAt(e.Y)
        If intRow = 0 Then Exit Sub
        ' The checkbox strip toggles the check without touching the selection.
        If ShowCheckboxes AndAlso e.X < mintCHECKBOX_WIDTH Then
            RowChecked(intRow - 1) = Not RowChecked(intRow - 1)
            Exit Sub
        End If
        ' With MultiSelect, Ctrl-clicking adds or removes the row and always raises
        ' SelectionChanged.
        If MultiSelect AndAlso (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            If mlstSelectedRows.Contains(intRow) Then mlstSelectedRows.Remove(intRow) Else mlstSelectedRows.Add(intRow)
            ActiveRow = intRow
            Call RefreshView()
            RaiseEvent SelectionChanged()
        ElseIf Not (mlstSelectedRows.Count = 1 AndAlso mlstSelectedRows(0) = intRow) AndAlso Not (e.Button = MouseButtons.Right AndAlso mlstSelectedRows.Contains(intRow)) Then
            Call SetSelectedRow(intRow, True)
        End If
        ' Checked after selection, so edit and delete handlers find the pressed row selected.
        ' Delete is raised past the edit icon, or anywhere in the strip when there is no edit
        ' icon. For example, at width 400 with no scrollbar, edit covers x 356 to 377.
        If e.X >= IconsLeft() Then
            If mblnEditIcon AndAlso e.X < IconsLeft() + mintICON_WIDTH Then
                RaiseEvent EditClicked()
            ElseIf mblnDeleteIcon Then
                RaiseEvent DeleteClicked()
            End If
            Exit Sub
        End If
        Dim intCellCol As Integer = ColumnAt(e.X)
        If intCellCol > 0 Then
            Dim objCell As CGridCell = Cell(intRow, intCellCol)
            If objCell.InfoButtonType <> CGridCell.menmInfoButtonType.None Then
                ' An info button takes precedence over a progress bar. CellControlClicked is
                ' raised only for progress-bar cells.
                RaiseEvent CellInfoButtonClicked(Me, EventArgs.Empty, intRow, intCellCol)
            ElseIf objCell.HasProgressBar Then
                RaiseEvent CellControlClicked(e.Location, Me, e)
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim intRow As Integer = RowAt(e.Y)
        ' The row number is passed without changing the selection; the preceding press has already
        ' selected it.
        If intRow > 0 AndAlso Not BlackedOut Then RaiseEvent SelectionChangedByDoubleClick(intRow)
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ' Only the sign of Delta counts: each notch moves three rows, upward for a positive delta.
        ' RefreshView clamps the result.
        mintTopRow -= Math.Sign(e.Delta) * 3
        Call RefreshView()
    End Sub

    Private Sub mobjScrollbar_Scroll(sender As Object, e As ScrollEventArgs) Handles mobjScrollbar.Scroll
        ' NewValue is already within the scrollbar's range, so a plain repaint is enough and
        ' RefreshView is not needed.
        mintTopRow = e.NewValue
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' A new height changes the visible row count and with it the scroll range.
        Call RefreshView()
    End Sub
#End Region
End Class
