''' <summary>
''' An item of a ccToolbar, or an entry of a toolbar item's drop-down Menu.
''' </summary>
Public Class CToolbarItem
    ''' <summary>
    ''' Key is how CToolbarMenu.Item finds a menu entry. Nothing here stops two entries from sharing
    ''' a key, and a lookup then returns the one added first.
    ''' </summary>
    Public Property Key As String = String.Empty
    Public Property ItemType As ccToolbar.genmToolbarItemType
    Public Property MenuItemType As ccToolbar.genmMenuItemType
    Public Property IconKey As String = String.Empty
    Public Property Text As String = String.Empty
    Public Property Tag As Object
    Public Property Detail As String = String.Empty
    Public Property AlignRight As Boolean
    ''' <summary>
    ''' Enabled and Visible start as True, unlike the other flags, so a new item or menu entry shows
    ''' and works until a caller changes it.
    ''' </summary>
    Public Property Enabled As Boolean = True
    Public Property Visible As Boolean = True
    Public Property Backcolor As Color
    Public Property Forecolor As Color
    Public Property Expanded As Boolean
    Public Property Hovered As Boolean
    Public Property Locked As Boolean
    Public Property Checked As Boolean
    Public Property CustomBackcolor As Color
    Public Property CustomBackcolorHovered As Color
    Public Property CustomForecolor As Color
    Public Property CustomForecolorHovered As Color
    Public Property MenuPlaceholderBackcolorExpanded As Color
    Public Property MenuPlaceholderBackcolorNotExpanded As Color
    Public Property MenuPlaceholderForecolorExpanded As Color
    Public Property Shortcut As KeyEventArgs
    ''' <summary>
    ''' Each item creates its own empty CToolbarMenu. The property is read-only, so callers fill its
    ''' Items list rather than swap in another menu.
    ''' </summary>
    Public ReadOnly Property Menu As New CToolbarMenu
    Friend Property Bounds As Rectangle
    Friend Property HostedControl As Control
End Class

''' <summary>The entries of a toolbar item's drop-down menu.</summary>
Public Class CToolbarMenu
    ''' <summary>
    ''' Entries stay in insertion order. AddMenuItem appends to this list, and callers may also add
    ''' or remove entries on it directly.
    ''' </summary>
    Public ReadOnly Property Items As New List(Of CToolbarItem)

    ''' <summary>The entry with this key, or Nothing.</summary>
    Public ReadOnly Property Item(strKey As String) As CToolbarItem
        Get
            ' Keys are compared with the VB = operator. With duplicate keys the first entry wins,
            ' and a key that is not found gives Nothing.
            Return Items.FirstOrDefault(Function(o) o.Key = strKey)
        End Get
    End Property

    Public Function AddMenuItem(strKey As String, Optional venmType As ccToolbar.genmMenuItemType = ccToolbar.genmMenuItemType.cctlMenuItemButton, Optional strText As String = "", Optional strIconKey As String = "",
                                Optional blnEnabled As Boolean = True, Optional blnVisible As Boolean = True, Optional objShortcut As KeyEventArgs = Nothing,
                                Optional objTag As Object = Nothing, Optional objUnused1 As Object = Nothing, Optional objUnused2 As Object = Nothing, Optional objUnused3 As Object = Nothing, Optional strDetail As String = "") As CToolbarItem
        ' Only the fields passed in are set; ItemType and the colour and state properties keep
        ' their defaults. The new entry is also returned so the caller can set more on it.
        Dim objItem As New CToolbarItem With {.Key = strKey, .MenuItemType = venmType, .Text = strText, .IconKey = strIconKey, .Enabled = blnEnabled,
                                              .Visible = blnVisible, .Shortcut = objShortcut, .Tag = objTag, .Detail = strDetail}
        Items.Add(objItem)
        Return objItem
    End Function
End Class
