''' <summary>
''' A drawn toolbar of buttons, labels, dividers, drop-down menus, textboxes and combos. A click on
''' an item raises ItemClicked with its key; a pick from a menu, or its shortcut through
''' HandleHotkeys, raises MenuItemClicked with the entry's key.
''' </summary>
Public Class ccToolbar
    Inherits Control

    ''' <summary>
    ''' Several names share a value: Button and mtbrTypeButton are 0, and Menu, cctlToolbarItemMenu
    ''' and mtbrTypeDropDownMenu are 2. All comparisons use the value, so any alias behaves the
    ''' same.
    ''' </summary>
    Public Enum genmToolbarItemType
        Button = 0
        mtbrTypeButton = 0
        Divider = 1
        mtbrTypeDivider = 1
        Menu = 2
        cctlToolbarItemMenu = 2
        mtbrTypeDropDownMenu = 2
        cctlToolbarItemMenuRight = 3
        cctlToolbarItemLabel = 4
        Textbox = 5
        Combo = 6
    End Enum

    ''' <summary>
    ''' BuildMenu tests only for the divider value 3. An entry with any other type becomes a
    ''' clickable menu item.
    ''' </summary>
    Public Enum genmMenuItemType
        Item_1 = 1
        cctlMenuItemButton = 1
        mmniTypeMenuItem = 1
        Divider_3 = 3
        cctlMenuItemDivider = 3
        mmniTypeDivider = 3
    End Enum

    Public Enum genmToolbarColorStyle
        enmFOXGreyWhite = 0
        LightBackground_1 = 1
        SideBar = 2
    End Enum

    ''' <summary>
    ''' rectItemLoc is the item's Bounds in toolbar coordinates. It is the same rectangle OnMouseUp
    ''' uses to place the item's drop-down menu.
    ''' </summary>
    Public Event ItemClicked(venmItemType As genmToolbarItemType, strKey As String, rectItemLoc As Rectangle)
    Public Event MenuItemClicked(strKey As String, strDetail As String, ByRef blnKeyHandled As Boolean)
    Public Event TextBoxTextChanged(strKey As String, strText As String)
    Public Event TextboxKeyDown(strKey As String, e As KeyEventArgs)
    Public Event ComboBeforeExpand(strKey As String)
    Public Event ComboSelectChanged(strKey As String, objSelectedTag As Object)

    ''' <summary>
    ''' Used on both sides of an item's content. It is also the whole width of a divider, and it
    ''' adds 8 px to a hosted control's width, which is then placed 4 px in.
    ''' </summary>
    Private Const mintITEM_PADDING As Integer = 8
    ''' <summary>
    ''' List order is layout order. Left-aligned items run left to right in list order.
    ''' Right-aligned items stack inward from the right edge, so the first right-aligned item ends
    ''' up rightmost.
    ''' </summary>
    Private mlstItems As New List(Of CToolbarItem)
    ''' <summary>
    ''' While False, OnPaint draws nothing and AddItem skips its repaint. Setting Redraw back to
    ''' True repaints once.
    ''' </summary>
    Private mblnRedraw As Boolean = True

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        ' Starts at the fixed StandardHeight of 30 px.
        Me.Height = StandardHeight
    End Sub

#Region " Properties "
    Public Property BackcolorExpanded As Color
    Public Property BackcolorHovered As Color
    Public Property BlackedOut As Boolean
    Public Property BlackOutColor As Color
    Public Property ColorStyle As genmToolbarColorStyle
    Public Property ControlCore As Object
    Public Property ForecolorExpanded As Color
    Public Property ForecolorHovered As Color
    Public Property LabelDimmedForecolor As Color = Color.Gray
    Public Property LabelForecolor As Color = Color.Gray
    Public Property LineColor As Color = Color.Gray
    Public Property MainImageList As ImageList
    Public Property MenuBackcolor As Color
    Public Property MenuBackcolorHovered As Color
    Public Property MenuForecolor As Color
    Public Property MenuForecolorHovered As Color
    Public Property MenuLineColor As Color
    Public Property Theme As Object

    Public Property Redraw As Boolean
        Get
            Return mblnRedraw
        End Get
        Set(value As Boolean)
            mblnRedraw = value
            If value Then Me.Invalidate()
        End Set
    End Property

    Public ReadOnly Property StandardHeight As Integer
        Get
            Return 30
        End Get
    End Property

    ''' <summary>The toolbar's own items.</summary>
    Public ReadOnly Property MenuItems As List(Of CToolbarItem)
        Get
            ' Returns the live list. Items added to it directly get no hosted control, but they
            ' are laid out on the next paint because OnPaint calls LayoutItems.
            Return mlstItems
        End Get
    End Property

    ''' <summary>The toolbar item with this key, or Nothing.</summary>
    Public ReadOnly Property Item(strKey As String) As CToolbarItem
        Get
            ' Returns the first match in list order when keys repeat.
            Return mlstItems.FirstOrDefault(Function(o) o.Key = strKey)
        End Get
    End Property

    Public ReadOnly Property ToolbarItem(strKey As String) As CToolbarItem
        Get
            Return Item(strKey)
        End Get
    End Property

    ''' <summary>The menu entry with this key from any item's menu, or Nothing.</summary>
    Public ReadOnly Property MenuItem(strKey As String) As CToolbarItem
        Get
            ' Flattens every item's menu entries, in item order and then entry order, and returns
            ' the first with the key. Each item's Menu must be set for SelectMany to work.
            Return mlstItems.SelectMany(Function(o) o.Menu.Items).FirstOrDefault(Function(o) o.Key = strKey)
        End Get
    End Property
#End Region

    Public Sub AddItem(strKey As String, Optional venmType As genmToolbarItemType = genmToolbarItemType.Button, Optional strIconKey As String = "", Optional strText As String = "",
                       Optional objTag As Object = Nothing, Optional blnAlignRight As Boolean = False, Optional blnEnabled As Boolean = True, Optional blnVisible As Boolean = True,
                       Optional clrBackcolor As Color = Nothing, Optional clrForecolor As Color = Nothing, Optional intWidthOffset As Integer = 0, Optional intControlWidth As Integer = 0,
                       Optional intMaxLength As Integer = 0, Optional venmTextboxButtonType As ucTextbox.genmTextboxButtonTypes = ucTextbox.genmTextboxButtonTypes.None,
                       Optional blnPassword As Boolean = False, Optional lstDropdownItems As List(Of CDropdownItem) = Nothing)
        ' A Nothing icon key or text becomes "", so ItemWidth and OnPaint can measure it and
        ' compare it with "". The cctlToolbarItemMenuRight type always lays out right-aligned,
        ' whatever blnAlignRight says.
        Dim objItem As New CToolbarItem With {.Key = strKey, .ItemType = venmType, .IconKey = If(strIconKey, ""), .Text = If(strText, ""), .Tag = objTag,
                                              .AlignRight = blnAlignRight OrElse venmType = genmToolbarItemType.cctlToolbarItemMenuRight, .Enabled = blnEnabled, .Visible = blnVisible,
                                              .Backcolor = clrBackcolor, .Forecolor = clrForecolor}
        Select Case venmType
            Case genmToolbarItemType.Textbox
                ' A width of 0 or less falls back to 150 px.
                Dim txtItem As New TextBox With {.Width = If(intControlWidth > 0, intControlWidth, 150), .UseSystemPasswordChar = blnPassword}
                ' MaxLength is changed only for a positive value; otherwise the TextBox keeps its
                ' own default.
                If intMaxLength > 0 Then txtItem.MaxLength = intMaxLength
                ' The lambdas capture strKey, so handlers get the item's key instead of the
                ' TextBox as sender.
                AddHandler txtItem.TextChanged, Sub(s, e) RaiseEvent TextBoxTextChanged(strKey, txtItem.Text)
                AddHandler txtItem.KeyDown, Sub(s, e) RaiseEvent TextboxKeyDown(strKey, e)
                objItem.HostedControl = txtItem
            Case genmToolbarItemType.Combo
                ' DropDownList lets the user pick only listed entries. The entries are added in
                ' lstDropdownItems order, so SelectedIndex is also an index into that list.
                Dim cboItem As New ComboBox With {.Width = If(intControlWidth > 0, intControlWidth, 150), .DropDownStyle = ComboBoxStyle.DropDownList}
                If lstDropdownItems IsNot Nothing Then cboItem.Items.AddRange(lstDropdownItems.Select(Function(o) o.Text).ToArray())
                AddHandler cboItem.DropDown, Sub(s, e) RaiseEvent ComboBeforeExpand(strKey)
                ' SelectionChangeCommitted fires for user picks, not for SelectedIndex changes
                ' made in code. The tag is looked up by index and is Nothing when there is no list
                ' or nothing is selected.
                AddHandler cboItem.SelectionChangeCommitted, Sub(s, e) RaiseEvent ComboSelectChanged(strKey, If(lstDropdownItems Is Nothing OrElse cboItem.SelectedIndex < 0, Nothing, lstDropdownItems(cboItem.SelectedIndex).Tag))
                objItem.HostedControl = cboItem
        End Select
        ' Hosted controls become children and draw themselves, which is why OnPaint skips items
        ' that have one.
        If objItem.HostedControl IsNot Nothing Then Me.Controls.Add(objItem.HostedControl)
        mlstItems.Add(objItem)
        ' Layout runs before the repaint so that both the new item's bounds and its hosted
        ' control's position are current.
        Call LayoutItems()
        If mblnRedraw Then Me.Invalidate()
    End Sub

    ''' <summary>Raises MenuItemClicked for the visible, enabled menu entry whose shortcut is keyData; True when one was found.</summary>
    Public Function HandleHotkeys(keyData As Keys) As Boolean
        Dim blnHandled As Boolean = False
        ' Scans every item's menu entries in order, and the first enabled, visible entry with the
        ' matching key wins. The owning toolbar item's own Enabled and Visible are not looked at.
        For Each objEntry As CToolbarItem In mlstItems.SelectMany(Function(o) o.Menu.Items)
            If objEntry.Shortcut IsNot Nothing AndAlso objEntry.Shortcut.KeyData = keyData AndAlso objEntry.Enabled AndAlso objEntry.Visible Then
                RaiseEvent MenuItemClicked(objEntry.Key, objEntry.Detail, blnHandled)
                ' Returns True as soon as a match is raised, whatever the handlers set in
                ' blnHandled.
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>Shows the menu of the item strKey at a screen point.</summary>
    Public Sub ShowContextMenu(strKey As String, objPoint As Point)
        Dim objItem As CToolbarItem = Item(strKey)
        ' An unknown key does nothing. Each call builds a new menu, so changes to the entries show
        ' up the next time it opens.
        If objItem IsNot Nothing Then BuildMenu(objItem).Show(objPoint)
    End Sub

    ''' <summary>
    ''' Builds a new ContextMenuStrip from the item's entries on every call. Hidden entries are left
    ''' out, dividers become separators, and each click raises MenuItemClicked with that entry's key
    ''' and detail.
    ''' </summary>
    Private Function BuildMenu(objItem As CToolbarItem) As ContextMenuStrip
        Dim objMenu As New ContextMenuStrip
        ' The item's custom colours are applied only when set; an empty Color leaves the menu's
        ' default.
        If Not objItem.CustomBackcolor.IsEmpty Then objMenu.BackColor = objItem.CustomBackcolor
        If Not objItem.CustomForecolor.IsEmpty Then objMenu.ForeColor = objItem.CustomForecolor
        For Each objEntry As CToolbarItem In objItem.Menu.Items
            If Not objEntry.Visible Then Continue For
            If objEntry.MenuItemType = genmMenuItemType.cctlMenuItemDivider Then
                objMenu.Items.Add(New ToolStripSeparator)
                Continue For
            End If
            Dim objMenuItem As New ToolStripMenuItem(objEntry.Text) With {.Enabled = objEntry.Enabled, .Checked = objEntry.Checked, .Tag = objEntry}
            ' An icon is shown only when an image list is set, the key is non-empty and the list
            ' contains that key.
            If MainImageList IsNot Nothing AndAlso objEntry.IconKey <> "" AndAlso MainImageList.Images.ContainsKey(objEntry.IconKey) Then objMenuItem.Image = MainImageList.Images(objEntry.IconKey)
            ' Only the shortcut text is shown, because ShortcutKeys is not set. The key itself is
            ' handled through HandleHotkeys.
            If objEntry.Shortcut IsNot Nothing Then objMenuItem.ShortcutKeyDisplayString = New KeysConverter().ConvertToString(objEntry.Shortcut.KeyData)
            AddHandler objMenuItem.Click, Sub(s, e)
                                              Dim blnHandled As Boolean = False
                                              RaiseEvent MenuItemClicked(objEntry.Key, objEntry.Detail, blnHandled)
                                          End Sub
            objMenu.Items.Add(objMenuItem)
        Next
        ' Clears the Expanded flag that OnMouseUp set before showing the menu, so the placeholder
        ' goes back to its normal colours.
        AddHandler objMenu.Closed, Sub(s, e)
                                       objItem.Expanded = False
                                       Me.Invalidate()
                                   End Sub
        Return objMenu
    End Function

    ''' <summary>
    ''' Width comes from content: hosted control width + 8, or 8 for a divider; otherwise the
    ''' measured text, + 20 for an icon, + 12 for a menu arrow, + 16 padding. For example, 40 px of
    ''' text with an icon on a menu item gives 40 + 20 + 12 + 16 = 88.
    ''' </summary>
    Private Function ItemWidth(objItem As CToolbarItem) As Integer
        If objItem.HostedControl IsNot Nothing Then Return objItem.HostedControl.Width + mintITEM_PADDING
        If objItem.ItemType = genmToolbarItemType.Divider Then Return mintITEM_PADDING
        Dim intWidth As Integer = TextRenderer.MeasureText(objItem.Text, Me.Font).Width
        If objItem.IconKey <> "" Then intWidth += 20
        If objItem.ItemType = genmToolbarItemType.Menu OrElse objItem.ItemType = genmToolbarItemType.cctlToolbarItemMenuRight Then intWidth += 12
        Return intWidth + 2 * mintITEM_PADDING
    End Function

    Private Sub LayoutItems()
        Dim intLeft As Integer = 0
        Dim intRight As Integer = Me.Width
        For Each objItem As CToolbarItem In mlstItems
            ' Hidden items get an empty rectangle, so ItemAt can never hit them.
            If Not objItem.Visible Then
                objItem.Bounds = Rectangle.Empty
            ElseIf objItem.AlignRight Then
                ' The right edge moves inward first, so the item fills the span between the new
                ' and the old edge.
                intRight -= ItemWidth(objItem)
                objItem.Bounds = New Rectangle(intRight, 0, ItemWidth(objItem), Me.Height)
            Else
                objItem.Bounds = New Rectangle(intLeft, 0, ItemWidth(objItem), Me.Height)
                intLeft += ItemWidth(objItem)
            End If
            If objItem.HostedControl IsNot Nothing Then
                objItem.HostedControl.Visible = objItem.Visible
                ' The hosted control sits 4 px inside its slot and is centred vertically. For
                ' example, a 23 px TextBox in a 30 px bar goes to y 3.
                objItem.HostedControl.Location = New Point(objItem.Bounds.X + mintITEM_PADDING \ 2, (Me.Height - objItem.HostedControl.Height) \ 2)
            End If
        Next
    End Sub

    Private Function ItemAt(objPoint As Point) As CToolbarItem
        ' Returns the first visible item under the point, or Nothing over empty space.
        Return mlstItems.FirstOrDefault(Function(o) o.Visible AndAlso o.Bounds.Contains(objPoint))
    End Function

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Call LayoutItems()
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not mblnRedraw Then Exit Sub
        ' Layout is redone on every paint, so changes made straight on items (text, visibility,
        ' alignment) appear without calling AddItem.
        Call LayoutItems()
        Dim g As Graphics = e.Graphics
        For Each objItem As CToolbarItem In mlstItems
            If Not objItem.Visible OrElse objItem.HostedControl IsNot Nothing Then Continue For
            Dim rect As Rectangle = objItem.Bounds
            Dim clrFore As Color = If(objItem.Forecolor.IsEmpty, Me.ForeColor, objItem.Forecolor)
            Dim clrBack As Color = objItem.Backcolor
            ' Colour priority is: expanded, then hovered (only when BackcolorHovered is set), then
            ' the item's not-expanded placeholder colour, then the item's own Backcolor.
            If objItem.Expanded Then
                ' When expanded, the item's own expanded colours come first, then the toolbar's,
                ' and the foreground falls back to the normal one if neither is set.
                clrBack = If(objItem.MenuPlaceholderBackcolorExpanded.IsEmpty, BackcolorExpanded, objItem.MenuPlaceholderBackcolorExpanded)
                clrFore = If(objItem.MenuPlaceholderForecolorExpanded.IsEmpty, If(ForecolorExpanded.IsEmpty, clrFore, ForecolorExpanded), objItem.MenuPlaceholderForecolorExpanded)
            ElseIf objItem.Hovered AndAlso Not BackcolorHovered.IsEmpty Then
                clrBack = BackcolorHovered
                If Not ForecolorHovered.IsEmpty Then clrFore = ForecolorHovered
            ElseIf Not objItem.MenuPlaceholderBackcolorNotExpanded.IsEmpty Then
                clrBack = objItem.MenuPlaceholderBackcolorNotExpanded
            End If
            ' An empty back colour draws no fill, so the control's background shows through.
            If Not clrBack.IsEmpty Then
                Using objBrush As New SolidBrush(clrBack)
                    g.FillRectangle(objBrush, rect)
                End Using
            End If
            Select Case objItem.ItemType
                Case genmToolbarItemType.Divider
                    Using objPen As New Pen(LineColor)
                        ' Dividers are a vertical line through the middle of their 8 px slot,
                        ' inset 4 px at the top and bottom.
                        g.DrawLine(objPen, rect.X + rect.Width \ 2, 4, rect.X + rect.Width \ 2, Me.Height - 4)
                    End Using
                Case Else
                    ' Labels take LabelForecolor. Any disabled item then takes
                    ' LabelDimmedForecolor, which overrides hover and expanded colours.
                    If objItem.ItemType = genmToolbarItemType.cctlToolbarItemLabel Then clrFore = If(objItem.Enabled, LabelForecolor, LabelDimmedForecolor)
                    If Not objItem.Enabled Then clrFore = LabelDimmedForecolor
                    Dim intX As Integer = rect.X + mintITEM_PADDING
                    If objItem.IconKey <> "" AndAlso MainImageList IsNot Nothing AndAlso MainImageList.Images.ContainsKey(objItem.IconKey) Then
                        ' The 16 px icon plus a 4 px gap makes the 20 px that ItemWidth reserves
                        ' for it.
                        g.DrawImage(MainImageList.Images(objItem.IconKey), intX, (Me.Height - 16) \ 2, 16, 16)
                        intX += 20
                    End If
                    ' The arrow appended to menu items is what the extra 12 px in ItemWidth is
                    ' for.
                    Dim strText As String = objItem.Text & If(objItem.ItemType = genmToolbarItemType.Menu OrElse objItem.ItemType = genmToolbarItemType.cctlToolbarItemMenuRight, " ▾", "")
                    TextRenderer.DrawText(g, strText, Me.Font, New Rectangle(intX, 0, rect.Right - intX, Me.Height), clrFore, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            End Select
        Next
        If BlackedOut Then
            ' With no BlackOutColor set, a black overlay with alpha 200 covers the whole bar.
            Using objBrush As New SolidBrush(If(BlackOutColor.IsEmpty, Color.FromArgb(200, Color.Black), BlackOutColor))
                g.FillRectangle(objBrush, Me.ClientRectangle)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim objHovered As CToolbarItem = ItemAt(e.Location)
        For Each objItem As CToolbarItem In mlstItems
            ' At most one item is hovered at a time. The bar repaints on every move so the
            ' highlight follows the pointer.
            objItem.Hovered = objItem Is objHovered
        Next
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        For Each objItem As CToolbarItem In mlstItems
            objItem.Hovered = False
        Next
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Only left-button releases count, and none while blacked out.
        If BlackedOut OrElse e.Button <> MouseButtons.Left Then Exit Sub
        Dim objItem As CToolbarItem = ItemAt(e.Location)
        ' Empty space, disabled or locked items and dividers raise nothing.
        If objItem Is Nothing OrElse Not objItem.Enabled OrElse objItem.Locked OrElse objItem.ItemType = genmToolbarItemType.Divider Then Exit Sub
        ' ItemClicked is raised for every clickable item, menu items included, before any menu
        ' opens.
        RaiseEvent ItemClicked(objItem.ItemType, objItem.Key, objItem.Bounds)
        If objItem.Menu.Items.Count > 0 Then
            ' Expanded is set before Show, so the placeholder is painted in expanded colours while
            ' its menu is open.
            objItem.Expanded = True
            Me.Invalidate()
            ' The menu opens just under the item, lined up with its left edge.
            BuildMenu(objItem).Show(Me, New Point(objItem.Bounds.Left, objItem.Bounds.Bottom))
        End If
    End Sub
End Class
