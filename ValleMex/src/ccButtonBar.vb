''' <summary>
''' A bar of ccButtons laid out from the right, such as OK and Cancel. A click on one raises
''' ItemClicked with its key.
''' </summary>
Public Class ccButtonBar
    Inherits Control

    ''' <summary>
    ''' Both names have the value 0. AddItem only passes this type back out through ItemClicked.
    ''' </summary>
    Public Enum genmButtonBarItemType
        TYPICAL_BUTTON = 0
        ccButtonBarTypeclick = 0
    End Enum

    ''' <summary>
    ''' rectItemLoc is the clicked button's Bounds in the bar's client coordinates, read at the
    ''' moment of the click.
    ''' </summary>
    Public Event ItemClicked(venmItemType As genmButtonBarItemType, strKey As String, rectItemLoc As Rectangle)

    Private mlstButtons As New List(Of ccButton)
    Private mblnRedraw As Boolean = True

    Public Sub New()
        Me.Height = StandardHeight
    End Sub

    Public Property BackcolorExpanded As Color
    Public Property BackcolorHovered As Color
    Public Property ForecolorExpanded As Color
    Public Property ForecolorHovered As Color
    Public Property LabelForecolor As Color
    Public Property LineColor As Color
    Public Property MainImageList As ImageList
    Public Property MenuBackcolor As Color
    Public Property MenuBackcolorHovered As Color
    Public Property MenuForecolor As Color
    Public Property MenuForecolorHovered As Color
    Public Property MenuLineColor As Color
    Public Property Theme As Object

    ''' <summary>
    ''' Setting this to True re-runs the layout. Setting it to False does not stop AddItem or a
    ''' resize from laying out the buttons.
    ''' </summary>
    Public Property Redraw As Boolean
        Get
            Return mblnRedraw
        End Get
        Set(value As Boolean)
            mblnRedraw = value
            If value Then Call LayoutButtons()
        End Set
    End Property

    Public ReadOnly Property StandardHeight As Integer
        Get
            Return 40
        End Get
    End Property

    ''' <summary>The button with this key (any case), or Nothing.</summary>
    Public ReadOnly Property Item(strKey As String) As ccButton
        Get
            ' AddItem stores each button's key in its Tag. Matching ignores case, and with
            ' duplicate keys the first button is returned.
            Return mlstButtons.FirstOrDefault(Function(o) String.Equals(CStr(o.Tag), strKey, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    ''' <summary>Adds a button; blnAccept gives it the accept colours.</summary>
    Public Sub AddItem(strKey As String, venmType As genmButtonBarItemType, Optional strIconKey As String = "", Optional strText As String = "", Optional objTag As Object = Nothing,
                       Optional blnAlignRight As Boolean = True, Optional blnEnabled As Boolean = True, Optional blnVisible As Boolean = True, Optional blnAccept As Boolean = False)
        Dim btnItem As New ccButton With {.Tag = strKey, .Text = strText, .IconKey = strIconKey, .MainImageList = MainImageList, .Enabled = blnEnabled, .Visible = blnVisible, .UseAcceptButtonColors = blnAccept}
        ' The handler captures this button together with its key and type, so each click reports
        ' its own values.
        AddHandler btnItem.Click, Sub(s, e) RaiseEvent ItemClicked(venmType, strKey, btnItem.Bounds)
        mlstButtons.Add(btnItem)
        Me.Controls.Add(btnItem)
        Call LayoutButtons()
    End Sub

    Private Sub LayoutButtons()
        ' Buttons are laid out right to left from an 8 px margin, so the last one added sits
        ' rightmost. With Width 300, the last added goes at x 209 and the one before it at x 118;
        ' each is 83 x 30 and centred vertically (y 5 at height 40).
        Dim intRight As Integer = Me.Width - 8
        For Each btnItem As ccButton In Enumerable.Reverse(mlstButtons)
            ' Hidden buttons take no slot. A button made visible later is not placed until the
            ' next layout pass, which happens on AddItem, on a resize, or when Redraw is set to
            ' True.
            If Not btnItem.Visible Then Continue For
            btnItem.SetBounds(intRight - btnItem.StandardWidth, (Me.Height - btnItem.StandardHeight) \ 2, btnItem.StandardWidth, btnItem.StandardHeight)
            intRight -= btnItem.StandardWidth + 8
        Next
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Call LayoutButtons()
    End Sub
End Class
