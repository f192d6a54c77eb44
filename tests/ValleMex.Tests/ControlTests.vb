Imports FOXEnum
Imports ValleMex

''' <summary>
''' xUnit tests drive the ValleMex controls (grid, toolbar, combo, switch, textbox and button bar)
''' through their public API and through small subclasses that call protected mouse and click
''' handlers, so the tests act as the user without a form. Each test builds a fresh control,
''' attaches counting or capturing handlers, then asserts on state and on which events fired. The
''' grid tests share NewGrid, which fills three rows whose text order and numeric order differ.
''' </summary>
Public Class ControlTests

    ''' <summary>Lets a test act as the user: a click or mouse-up at a point.</summary>
    Private Class UserToolbar
        Inherits ccToolbar
        Public Sub ClickAt(intX As Integer)
            ' Y is fixed at 5, so only intX chooses which toolbar item sits under the pointer.
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, intX, 5, 0))
        End Sub
    End Class

    Private Class UserSwitch
        Inherits ccSwitch
        Public Sub UserClick()
            OnClick(EventArgs.Empty)
        End Sub
    End Class

    Private Class UserGrid
        Inherits ucGrid
        Public Sub ClickRow(intRow As Integer)
            ' X of 30 lies inside the first 100-pixel column; Y steps past the header by one row
            ' height per earlier row and adds 2 to land inside the band, e.g. row 2 gives
            ' HeaderHeight + Font.Height + RowPadding + 2.
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, 30, HeaderHeight + (intRow - 1) * (Font.Height + RowPadding) + 2, 0))
        End Sub
    End Class

    Private Function NewGrid() As UserGrid
        Dim grd As New UserGrid With {.Size = New Size(400, 300)}
        grd.AddColumn("Name", 100, 10, True, True, False, 0, "NAME")
        grd.AddColumn("Runs", 100, 10, True, True, False, 0, "RUNS")
        ' Runs values 10, 9, 100 sort as 9, 10, 100 by number but as 10, 100, 9 by text, which
        ' lets the sort test tell the two apart.
        For Each strRow As String In {"b|10", "a|9", "c|100"}
            Dim intRow As Integer = grd.AddRow()
            grd.SetCellText(intRow, grd.ColumnNoByColumnKey("NAME"), strRow.Split("|"c)(0))
            grd.SetCellText(intRow, grd.ColumnNoByColumnKey("RUNS"), strRow.Split("|"c)(1))
            ' The whole source string is the tag, so tests can still identify a row after sorting
            ' or removal moves it.
            grd.SetRowTag(intRow, strRow)
        Next
        Return grd
    End Function

    <Fact>
    Public Sub Grid_AddFindAndReadRows()
        Dim grd As UserGrid = NewGrid()
        ' Column numbers start at 1, and an unknown key gives 0 rather than an exception.
        Assert.Equal(2, grd.ColumnNoByColumnKey("RUNS"))
        Assert.Equal(0, grd.ColumnNoByColumnKey("MISSING"))
        Assert.Equal(3, grd.RowCount)
        ' Rows keep insertion order and are numbered from 1, so row 2 is "a".
        Assert.Equal("a", grd.GetCellText(2, 1))
        Assert.Equal("a|9", grd.GetRowTag(2))
    End Sub

    <Fact>
    Public Sub Grid_UserSelectsRow_RaisesSelectionChanged()
        Dim grd As UserGrid = NewGrid()
        Dim intRaised As Integer = 0
        Dim intSeenByMouseDown As Integer = 0
        AddHandler grd.SelectionChanged, Sub() intRaised += 1
        ' This handler reads the selection during MouseDown, so the assertion below shows the row
        ' is selected before MouseDown is raised.
        AddHandler grd.MouseDown, Sub(s, e) intSeenByMouseDown = grd.SelectedRows(0)
        grd.ClickRow(2)
        Assert.Equal(1, intRaised)
        Assert.Equal(2, intSeenByMouseDown)
        Assert.Equal({2}, grd.SelectedRows.ToArray())
        ' Selecting in code changes the selection without raising SelectionChanged, so the count
        ' stays at 1.
        grd.SetSelectedRow(3)
        Assert.Equal(1, intRaised)
        Assert.Equal({3}, grd.SelectedRows.ToArray())
    End Sub

    <Fact>
    Public Sub Grid_SortsNumbersByValue_AndKeepsSelection()
        Dim grd As UserGrid = NewGrid()
        grd.SetSelectedRow(1)
        ' The expected result shows that sort index 1 refers to the RUNS column, which GetCellText
        ' addresses as column 2.
        grd.SortedColumnIndex = 1
        grd.SortOrder = genmSortOrder.Ascending
        grd.RefreshRowSort()
        Assert.Equal({"9", "10", "100"}, Enumerable.Range(1, 3).Select(Function(i) grd.GetCellText(i, 2)).ToArray())
        ' The selection follows row "b|10" to its new position instead of staying on row 1.
        Assert.Equal("b|10", grd.GetRowTag(grd.SelectedRows(0)))
        grd.SortOrder = genmSortOrder.DESC
        grd.RefreshRowSort()
        Assert.Equal("c", grd.GetCellText(1, 1))
    End Sub

    <Fact>
    Public Sub Grid_RemoveRow_ShiftsLaterSelection()
        Dim grd As UserGrid = NewGrid()
        grd.SetSelectedRow(3)
        ' Removing a row above the selection moves selected row 3 down to 2.
        grd.RemoveRow(1)
        Assert.Equal({2}, grd.SelectedRows.ToArray())
        Assert.Equal("c|100", grd.GetRowTag(2))
    End Sub

    <Fact>
    Public Sub Toolbar_ItemLookupAndClickRaisesItsKey()
        Dim tbr As New UserToolbar With {.Width = 600}
        tbr.AddItem("HELP", ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, "", "Help")
        ' Omitted optional arguments fall back to their defaults; this item only carries the popup
        ' menu used below.
        tbr.AddItem("POPUP", ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, , , , False, , False)
        tbr.Item("POPUP").Menu.AddMenuItem("POPUP_DELETE", ccToolbar.genmMenuItemType.cctlMenuItemButton, "Delete", , , , New KeyEventArgs(Keys.Delete))
        Assert.Null(tbr.Item("NONE"))
        Assert.Equal("Delete", tbr.MenuItem("POPUP_DELETE").Text)

        Dim strKey As String = Nothing
        AddHandler tbr.ItemClicked, Sub(venmType, strItemKey, rect) strKey = strItemKey
        ' X of 5 is at the left edge, where the first item added, HELP, is laid out.
        tbr.ClickAt(5)
        Assert.Equal("HELP", strKey)
    End Sub

    <Fact>
    Public Sub Toolbar_Hotkey_RaisesMenuItemClicked_OnlyWhileEnabled()
        Dim tbr As New ccToolbar
        tbr.AddItem("POPUP", ccToolbar.genmToolbarItemType.cctlToolbarItemMenu, , , , False, , False)
        tbr.Item("POPUP").Menu.AddMenuItem("POPUP_EDIT", ccToolbar.genmMenuItemType.cctlMenuItemButton, "Edit", , , , New KeyEventArgs(Keys.E Or Keys.Control))
        Dim strKey As String = Nothing
        AddHandler tbr.MenuItemClicked, Sub(strItemKey As String, strDetail As String, ByRef blnHandled As Boolean) strKey = strItemKey
        ' Plain E does not match the Ctrl+E hotkey, so nothing is handled.
        Assert.False(tbr.HandleHotkeys(Keys.E))
        Assert.True(tbr.HandleHotkeys(Keys.E Or Keys.Control))
        Assert.Equal("POPUP_EDIT", strKey)
        tbr.MenuItem("POPUP_EDIT").Enabled = False
        ' A disabled menu item no longer answers its hotkey.
        Assert.False(tbr.HandleHotkeys(Keys.E Or Keys.Control))
    End Sub

    <Fact>
    Public Sub Combo_SelectByTag_RaisesOnlyWhenAsked()
        Dim cbo As New ccCombo
        cbo.AddItem("Seconds", "1")
        cbo.AddItem("Minutes", "2")
        Dim intRaised As Integer = 0
        AddHandler cbo.SelectionChanged, Sub(s, e) intRaised += 1
        ' The integer 2 finds the item whose tag is "2"; without the raise flag no event fires.
        cbo.SelectItemByTag(2)
        Assert.Equal("2", cbo.SelectedItemTag)
        Assert.Equal(0, intRaised)
        cbo.SelectItemByIndex(0, True)
        Assert.Equal("1", cbo.SelectedItemTag)
        Assert.Equal(1, intRaised)
    End Sub

    <Fact>
    Public Sub Switch_ClickTogglesAndRaisesChange()
        Dim swt As New UserSwitch
        Dim lstValues As New List(Of Boolean)
        AddHandler swt.SwitchValueChanged, Sub(blnValue) lstValues.Add(blnValue)
        ' The expected list shows that this assignment adds no entry, so only the two clicks are
        ' recorded.
        swt.Value = False
        swt.UserClick()
        swt.UserClick()
        Assert.Equal({True, False}, lstValues.ToArray())
    End Sub

    <Fact>
    Public Sub Textbox_EditRaisesTextChanged_AndCustomButtonItsKey()
        Dim txt As New ucTextbox
        Dim intChanged As Integer = 0
        AddHandler txt.TextChanged, Sub(s, e) intChanged += 1
        txt.Text = "abc"
        Assert.Equal(1, intChanged)
        Dim strKey As String = Nothing
        txt.AddButton_Custom("OPEN", "Browse")
        AddHandler txt.GenericButtonClicked, Sub(sender As Object, ByRef objButton As CTextboxButton) strKey = objButton.Key
        ' ExecuteClick with the textbox as sender raises GenericButtonClicked for the custom
        ' button added above.
        txt.ExecuteClick(txt, EventArgs.Empty)
        Assert.Equal("OPEN", strKey)
    End Sub

    <Fact>
    Public Sub ButtonBar_ItemIgnoresCase_AndClickRaisesKey()
        Dim bbr As New ccButtonBar With {.Width = 300}
        bbr.AddItem("CANCEL", ccButtonBar.genmButtonBarItemType.TYPICAL_BUTTON, String.Empty, "Cancel")
        Dim strKey As String = Nothing
        AddHandler bbr.ItemClicked, Sub(venmType, strItemKey, rect) strKey = strItemKey
        ' The lookup ignores case, and the event still reports the key as it was registered.
        bbr.Item("Cancel").PerformClick()
        Assert.Equal("CANCEL", strKey)
    End Sub

End Class
