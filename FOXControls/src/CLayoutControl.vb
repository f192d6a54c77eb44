Imports ValleMex

''' <summary>The widths a layout cell gives its controls.</summary>
Public Class CLayoutControl
    ''' <summary>
    ''' Width codes for textboxes, read by CLayoutControl.WidthOf: 0 fills what is left of the row,
    ''' 3 is at most 260 pixels, and 101, 102 and 103 are fixed at 80, 120 and 60 pixels.
    ''' </summary>
    Public Enum genmLayoutWidth_Textbox
        Full = 0
        ''' <summary>
        ''' Shares the value 0 with Full, so both names give the same width.
        ''' </summary>
        menmLayoutWidth_Textbox_Full = 0
        Medium = 3
        ''' <summary>
        ''' Shares the value 3 with Medium, so both give a width of at most 260 pixels.
        ''' </summary>
        TextboxStandard = 3
        Numeric = 101
        DateTime = 102
        GridSizeQuad = 103
    End Enum

    ''' <summary>
    ''' Combo codes use the same numbers as the textbox codes, so _101 and _102 give the same 80 and
    ''' 120 pixels as Numeric and DateTime.
    ''' </summary>
    Public Enum genmLayoutWidth_Combo
        Full = 0
        menmLayoutWidth_Combo_Full = 0
        Medium = 3
        _101 = 101
        _102 = 102
        GridSizeQuad = 103
    End Enum

    Public Enum genmLayoutWidth_Label
        Normal = 0
    End Enum

    Public Enum genmLayoutWidth_Grid
        Full = 0
    End Enum

    ''' <summary>
    ''' The value 2 has no case of its own in WidthOf and falls to its Case Else, at most 160
    ''' pixels.
    ''' </summary>
    Public Enum genmLayoutWidth_Button
        _2 = 2
    End Enum

    ''' <summary>Pixels for a width value; 0 (Full) takes what is left of the row.</summary>
    Friend Shared Function WidthOf(intWidth As Integer, intLeft As Integer) As Integer
        ' intLeft is the room from the control's left edge to the column's right edge, as
        ' CLayoutCell.Arrange works it out.
        Select Case intWidth
            ' With 264 pixels left the control gets 264; with less than 60 left, or a negative
            ' amount, it still gets 60 and so reaches past the column's right edge.
            Case 0 : Return Math.Max(60, intLeft)
            ' 400 pixels left gives 260, and 200 left gives 200.
            Case 3 : Return Math.Min(intLeft, 260)
            Case 101 : Return 80
            Case 102 : Return 120
            Case 103 : Return 60
            ' Any other code, such as the button code 2, gets the room left but no more than 160
            ' pixels.
            Case Else : Return Math.Min(intLeft, 160)
        End Select
    End Function
End Class

''' <summary>A section of a layout: its columns sit side by side on RealSectionPanel.</summary>
Public Class CLayoutSection
    Public ReadOnly Property Key As String
    ''' <summary>
    ''' One panel holds the controls of every column of the section; the columns are kept apart only
    ''' by the left offsets that Arrange hands them.
    ''' </summary>
    Public ReadOnly Property RealSectionPanel As New Panel
    Private mlstColumns As New List(Of CLayoutColumn)

    ''' <summary>
    ''' intColumns must be at least 1, because Column indexes the list and Arrange divides by its
    ''' count.
    ''' </summary>
    Friend Sub New(objEngine As CFormLayoutEngine, strKey As String, intColumns As Integer)
        Key = strKey
        For intCol As Integer = 1 To intColumns
            mlstColumns.Add(New CLayoutColumn(objEngine, Me))
        Next
    End Sub

    ''' <summary>Column intColumn (from 1).</summary>
    Public ReadOnly Property Column(intColumn As Integer) As CLayoutColumn
        Get
            ' Columns count from 1, so Column(1) is the first; 0 or a number above the count
            ' throws from the list.
            Return mlstColumns(intColumn - 1)
        End Get
    End Property

    ''' <summary>
    ''' Splits intWidth evenly by integer division and lays each column out from its own left edge,
    ''' returning the tallest column's height. Example: 700 pixels and 3 columns give 233-pixel
    ''' columns at 0, 233 and 466, with 1 pixel left over at the right.
    ''' </summary>
    Friend Function Arrange(intWidth As Integer) As Integer
        Dim intColWidth As Integer = intWidth \ mlstColumns.Count
        Dim intHeight As Integer = 0
        For intCol As Integer = 0 To mlstColumns.Count - 1
            intHeight = Math.Max(intHeight, mlstColumns(intCol).Arrange(intCol * intColWidth, intColWidth))
        Next
        Return intHeight
    End Function
End Class

''' <summary>A column of cells, one under the other; each Add* adds one cell and returns its main control.</summary>
Public Class CLayoutColumn
    ''' <summary>
    ''' The leading label or checkbox of a multi-control cell is this wide; it is passed negated so
    ''' the cell takes it as exact pixels.
    ''' </summary>
    Private Const mintLABEL_WIDTH As Integer = 130
    ''' <summary>
    ''' The smallest height of any cell, and the unit of height for AddSpace.
    ''' </summary>
    Private Const mintROW_HEIGHT As Integer = 26

    Private mobjEngine As CFormLayoutEngine
    Private mobjSection As CLayoutSection
    ''' <summary>
    ''' Cells in the order they were added, which is also their top-to-bottom order when the column
    ''' is arranged.
    ''' </summary>
    Public ReadOnly Property CellList As New List(Of CLayoutCell)

    Friend Sub New(objEngine As CFormLayoutEngine, objSection As CLayoutSection)
        mobjEngine = objEngine
        mobjSection = objSection
    End Sub

    ''' <summary>
    ''' The height is raised to at least mintROW_HEIGHT, so a request of 0 or 10 still gives a
    ''' 26-pixel cell.
    ''' </summary>
    Private Function NewCell(Optional intHeight As Integer = mintROW_HEIGHT) As CLayoutCell
        Dim objCell As New CLayoutCell(Me) With {.Height = Math.Max(mintROW_HEIGHT, intHeight)}
        CellList.Add(objCell)
        Return objCell
    End Function

    ''' <summary>
    ''' The order of Place calls on a cell is the left-to-right order of its controls. The control
    ''' goes onto the section's shared panel, and the engine is given its key, the control and the
    ''' cell.
    ''' </summary>
    Private Function Place(objCell As CLayoutCell, strKey As String, ctl As Control, intWidth As Integer) As Control
        objCell.Add(ctl, intWidth)
        mobjSection.RealSectionPanel.Controls.Add(ctl)
        mobjEngine.Register(strKey, ctl, objCell)
        Return ctl
    End Function

    Private Function NewLabel(strText As String) As Label
        Return New Label With {.Text = strText, .AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft}
    End Function

    Public Function AddHeader(strKey As String, strText As String, Optional strIconKey As String = "", Optional intUnused1 As Integer = 0, Optional intUnused2 As Integer = 0, Optional blnUnused As Boolean = False) As Label
        Dim lbl As Label = NewLabel(strText)
        ' A bold 10-point font in the label's own font family; the header then fills a 30-pixel
        ' cell across the whole row.
        lbl.Font = New Font(lbl.Font.FontFamily, 10, FontStyle.Bold)
        Return DirectCast(Place(NewCell(30), strKey, lbl, 0), Label)
    End Function

    ''' <summary>An empty cell of intRows rows.</summary>
    Public Sub AddSpace(Optional intRows As Integer = 1)
        ' intRows 3 gives a 78-pixel gap; 0 or less still gives one 26-pixel row through NewCell.
        NewCell(mintROW_HEIGHT * intRows)
    End Sub

    Public Function AddLabel(strKey As String, strText As String, Optional venmWidth As CLayoutControl.genmLayoutWidth_Label = CLayoutControl.genmLayoutWidth_Label.Normal,
                             Optional intUnused1 As Integer = 0, Optional intUnused2 As Integer = 1, Optional intUnused3 As Integer = 1, Optional intUnused4 As Integer = 0) As Label
        ' Width code 0 lets the label fill the row.
        Return DirectCast(Place(NewCell(), strKey, NewLabel(strText), 0), Label)
    End Function

    Public Function AddLabelTextbox(strLabelKey As String, strLabelText As String, strTextboxKey As String, Optional strText As String = "", Optional blnMultiline As Boolean = False,
                                    Optional blnPassword As Boolean = False, Optional venmWidth As CLayoutControl.genmLayoutWidth_Textbox = CLayoutControl.genmLayoutWidth_Textbox.Full,
                                    Optional intHeight As Integer = 0, Optional intUnused1 As Integer = 1, Optional intUnused2 As Integer = 1, Optional blnLocked As Boolean = False,
                                    Optional intUnused3 As Integer = 10, Optional blnEnabled As Boolean = True, Optional blnUnused As Boolean = False) As ucTextbox
        ' intHeight 0 keeps the standard 26 pixels; a larger height, say 80 for a multiline box,
        ' becomes the textbox's height when arranged, while the label stays 24 tall.
        Dim objCell As CLayoutCell = NewCell(intHeight)
        Dim txt As New ucTextbox With {.Text = strText, .Multiline = blnMultiline, .UseSystemPasswordChar = blnPassword, .Locked = blnLocked, .Enabled = blnEnabled}
        ' The label is placed first so it sits at the left at exactly 130 pixels; the textbox
        ' starts 6 pixels after it.
        Place(objCell, strLabelKey, NewLabel(strLabelText), -mintLABEL_WIDTH)
        Return DirectCast(Place(objCell, strTextboxKey, txt, venmWidth), ucTextbox)
    End Function

    Public Function AddLabelCombo(strLabelKey As String, strLabelText As String, strComboKey As String, Optional blnLocked As Boolean = False,
                                  Optional venmWidth As CLayoutControl.genmLayoutWidth_Combo = CLayoutControl.genmLayoutWidth_Combo.Full, Optional intUnused1 As Integer = 0,
                                  Optional intUnused2 As Integer = 1, Optional intUnused3 As Integer = 1, Optional blnUnused1 As Boolean = False, Optional blnUnused2 As Boolean = False) As ccCombo
        Dim objCell As CLayoutCell = NewCell()
        ' The label goes in at a fixed 130 pixels, then the combo after it with its width code.
        Place(objCell, strLabelKey, NewLabel(strLabelText), -mintLABEL_WIDTH)
        Return DirectCast(Place(objCell, strComboKey, New ccCombo With {.Locked = blnLocked}, venmWidth), ccCombo)
    End Function

    Public Function AddCheckbox(strKey As String, strText As String, Optional blnChecked As Boolean = False, Optional objUnused1 As Object = Nothing, Optional objUnused2 As Object = Nothing,
                                Optional objUnused3 As Object = Nothing, Optional objUnused4 As Object = Nothing, Optional blnUnused As Boolean = False) As ccCheckbox
        Return DirectCast(Place(NewCell(), strKey, New ccCheckbox With {.Text = strText, .Checked = blnChecked}, 0), ccCheckbox)
    End Function

    Public Function AddCheckboxCombo(strCheckKey As String, strCheckText As String, Optional blnChecked As Boolean = False, Optional strComboKey As String = "", Optional blnLocked As Boolean = False,
                                     Optional venmWidth As CLayoutControl.genmLayoutWidth_Combo = CLayoutControl.genmLayoutWidth_Combo.Full, Optional intUnused1 As Integer = 0,
                                     Optional intUnused2 As Integer = 1, Optional intUnused3 As Integer = 1, Optional blnUnused1 As Boolean = False, Optional blnUnused2 As Boolean = False,
                                     Optional blnUnused3 As Boolean = False) As ccCombo
        Dim objCell As CLayoutCell = NewCell()
        ' The checkbox takes the leading label's place and width, with the combo to its right.
        Place(objCell, strCheckKey, New ccCheckbox With {.Text = strCheckText, .Checked = blnChecked}, -mintLABEL_WIDTH)
        Return DirectCast(Place(objCell, strComboKey, New ccCombo With {.Locked = blnLocked}, venmWidth), ccCombo)
    End Function

    Public Function AddCheckTextboxCombo(strCheckKey As String, strCheckText As String, strTextboxKey As String, Optional venmTextboxWidth As CLayoutControl.genmLayoutWidth_Textbox = CLayoutControl.genmLayoutWidth_Textbox.Numeric,
                                         Optional intUnused As Integer = 0, Optional strComboKey As String = "", Optional venmComboWidth As CLayoutControl.genmLayoutWidth_Combo = CLayoutControl.genmLayoutWidth_Combo._102,
                                         Optional intCheckWidth As Integer = mintLABEL_WIDTH) As ccCombo
        ' With the defaults in a 400-pixel column, the checkbox takes 130 pixels, the Numeric
        ' textbox 80 at 136 and the _102 combo 120 at 222, ending at 342.
        Dim objCell As CLayoutCell = NewCell()
        Place(objCell, strCheckKey, New ccCheckbox With {.Text = strCheckText}, -intCheckWidth)
        Place(objCell, strTextboxKey, New ucTextbox, venmTextboxWidth)
        Return DirectCast(Place(objCell, strComboKey, New ccCombo, venmComboWidth), ccCombo)
    End Function

    Public Function AddLabelTextboxCombo(strLabelKey As String, strLabelText As String, strTextboxKey As String, Optional venmTextboxWidth As CLayoutControl.genmLayoutWidth_Textbox = CLayoutControl.genmLayoutWidth_Textbox.Numeric,
                                         Optional intUnused As Integer = 0, Optional strComboKey As String = "", Optional venmComboWidth As CLayoutControl.genmLayoutWidth_Combo = CLayoutControl.genmLayoutWidth_Combo._102,
                                         Optional intLabelWidth As Integer = mintLABEL_WIDTH) As ccCombo
        Dim objCell As CLayoutCell = NewCell()
        ' intLabelWidth, 130 by default, sets the label's exact width; the textbox and combo
        ' follow with their own codes.
        Place(objCell, strLabelKey, NewLabel(strLabelText), -intLabelWidth)
        Place(objCell, strTextboxKey, New ucTextbox, venmTextboxWidth)
        Return DirectCast(Place(objCell, strComboKey, New ccCombo, venmComboWidth), ccCombo)
    End Function

    Public Function AddLabelTextboxLabel(strLabelKey As String, strLabelText As String, strTextboxKey As String, Optional venmTextboxWidth As CLayoutControl.genmLayoutWidth_Textbox = CLayoutControl.genmLayoutWidth_Textbox.Numeric,
                                         Optional intUnused As Integer = 0, Optional strLabel2Key As String = "", Optional strLabel2Text As String = "") As ucTextbox
        ' The textbox is returned rather than the last control placed; the trailing label is a
        ' fixed 120 pixels.
        Dim objCell As CLayoutCell = NewCell()
        Dim txt As New ucTextbox
        Place(objCell, strLabelKey, NewLabel(strLabelText), -mintLABEL_WIDTH)
        Place(objCell, strTextboxKey, txt, venmTextboxWidth)
        Place(objCell, strLabel2Key, NewLabel(strLabel2Text), -120)
        Return txt
    End Function

    Public Function AddLabelTextboxTextbox(strLabelKey As String, strLabelText As String, strTextbox1Key As String, Optional venmTextbox1Width As CLayoutControl.genmLayoutWidth_Textbox = CLayoutControl.genmLayoutWidth_Textbox.DateTime,
                                           Optional intUnused1 As Integer = 0, Optional strTextbox2Key As String = "", Optional venmTextbox2Width As CLayoutControl.genmLayoutWidth_Textbox = CLayoutControl.genmLayoutWidth_Textbox.DateTime,
                                           Optional intUnused2 As Integer = 0, Optional intUnused3 As Integer = 1, Optional intUnused4 As Integer = 1, Optional blnUnused1 As Boolean = False, Optional blnUnused2 As Boolean = False) As ucTextbox
        Dim objCell As CLayoutCell = NewCell()
        ' The first textbox is returned; with both at the default DateTime width the row needs 130
        ' + 6 + 120 + 6 + 120 = 382 pixels.
        Dim txt As New ucTextbox
        Place(objCell, strLabelKey, NewLabel(strLabelText), -mintLABEL_WIDTH)
        Place(objCell, strTextbox1Key, txt, venmTextbox1Width)
        Place(objCell, strTextbox2Key, New ucTextbox, venmTextbox2Width)
        Return txt
    End Function

    Public Function AddButton(strKey As String, strText As String, Optional venmWidth As CLayoutControl.genmLayoutWidth_Button = CLayoutControl.genmLayoutWidth_Button._2,
                              Optional intWidth As Integer = 100, Optional intHeight As Integer = 24) As ccButton
        ' The Height set here is replaced when the cell is arranged, since controls other than
        ' labels and checkboxes take the cell's height: intHeight 24 makes a 26-pixel cell and so
        ' a 26-pixel button.
        Dim btn As New ccButton With {.Text = strText, .Height = intHeight}
        ' The negated intWidth makes the button exactly intWidth pixels wide, 100 by default.
        Return DirectCast(Place(NewCell(intHeight), strKey, btn, -intWidth), ccButton)
    End Function

    Public Function AddPowerGrid(strKey As String, Optional venmWidth As CLayoutControl.genmLayoutWidth_Grid = CLayoutControl.genmLayoutWidth_Grid.Full, Optional intUnused1 As Integer = 1,
                                 Optional intUnused2 As Integer = 1, Optional intRows As Integer = 60) As ucPowerGrid
        ' The cell is 3 pixels per requested row, so the default 60 gives 180 pixels, and width
        ' code 0 lets the grid fill the row.
        Return DirectCast(Place(NewCell(intRows * 3), strKey, New ucPowerGrid, 0), ucPowerGrid)
    End Function

    Public Function AddGrid(strKey As String, Optional venmWidth As CLayoutControl.genmLayoutWidth_Grid = CLayoutControl.genmLayoutWidth_Grid.Full, Optional intUnused1 As Integer = 1,
                            Optional intUnused2 As Integer = 1, Optional intRows As Integer = 60) As ucGrid
        Return DirectCast(Place(NewCell(intRows * 3), strKey, New ucGrid, 0), ucGrid)
    End Function

    ''' <summary>
    ''' Stacks visible cells from the top with a 6-pixel gap and returns the height used, the gap
    ''' after the last cell included: two 26-pixel cells give 64. Hidden cells take no room.
    ''' </summary>
    Friend Function Arrange(intLeft As Integer, intWidth As Integer) As Integer
        Dim intTop As Integer = 0
        For Each objCell As CLayoutCell In CellList
            If Not objCell.Visible Then Continue For
            objCell.Arrange(intLeft, intTop, intWidth)
            intTop += objCell.Height + 6
        Next
        Return intTop
    End Function

    Friend Sub Relayout()
        ' A change of visibility is passed to the engine's RefreshDisplay to lay the form out
        ' again.
        mobjEngine.RefreshDisplay()
    End Sub
End Class

''' <summary>One row of a column: a label and its controls, left to right.</summary>
Public Class CLayoutCell
    Private mobjColumn As CLayoutColumn
    ''' <summary>
    ''' Each control with its width code, in placement order; a negative code is an exact pixel
    ''' width.
    ''' </summary>
    Private mlstControls As New List(Of KeyValuePair(Of Control, Integer))
    Public Property Height As Integer
    ''' <summary>
    ''' Changed only through SetVisiblity, which writes the property's backing field.
    ''' </summary>
    Public ReadOnly Property Visible As Boolean = True

    Friend Sub New(objColumn As CLayoutColumn)
        mobjColumn = objColumn
    End Sub

    Friend Sub Add(ctl As Control, intWidth As Integer)
        mlstControls.Add(New KeyValuePair(Of Control, Integer)(ctl, intWidth))
    End Sub

    ''' <summary>Shows or hides every control of the cell; a hidden cell takes no room.</summary>
    Public Sub SetVisiblity(blnVisible As Boolean)
        ' Column Arrange skips a hidden cell; its controls are hidden too, so nothing stays drawn
        ' where the cell was.
        _Visible = blnVisible
        For Each objPair In mlstControls
            objPair.Key.Visible = blnVisible
        Next
        ' Every call asks for a new layout, even when the visibility did not change.
        mobjColumn.Relayout()
    End Sub

    ''' <summary>A negative width is exact pixels, any other a CLayoutControl width.</summary>
    Friend Sub Arrange(intLeft As Integer, intTop As Integer, intWidth As Integer)
        Dim intX As Integer = intLeft
        ' intRight stays at the column's right edge, so each width code is sized against the room
        ' from the current x to that edge.
        Dim intRight As Integer = intLeft + intWidth
        For Each objPair In mlstControls
            Dim intW As Integer
            If objPair.Value < 0 Then
                intW = -objPair.Value
            Else
                ' In a 400-pixel column at 0, a 130-pixel label moves x to 136, and a Full textbox
                ' then gets Max(60, 400 - 136) = 264.
                intW = CLayoutControl.WidthOf(objPair.Value, intRight - intX)
            End If
            ' Labels and checkboxes are 24 pixels tall; all other controls take the cell's height,
            ' so multiline boxes and grids fill their cell.
            objPair.Key.SetBounds(intX, intTop, intW, If(TypeOf objPair.Key Is Label OrElse TypeOf objPair.Key Is ccCheckbox, 24, Height))
            ' Each control is followed by a 6-pixel gap.
            intX += intW + 6
        Next
    End Sub
End Class
