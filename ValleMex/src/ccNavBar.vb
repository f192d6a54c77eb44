''' <summary>
''' A vertical list of views under an optional header. A click on one selects it and raises
''' ItemClicked with its key; SelectItem only marks it.
''' </summary>
Public Class ccNavBar
    Inherits Control

    Public Enum genmNavBarItemType
        defNavBarType_Manual = 0
    End Enum

    Public Enum genmNavBarColorStyle
        defNavBarColorStyle_Accent = 0
    End Enum

    Public Event ItemClicked(strKey As String)

    Private Const mintITEM_HEIGHT As Integer = 30
    ''' <summary>
    ''' Each item is a CDropdownItem holding its key in Tag. Items are drawn top to bottom in the
    ''' order they were added.
    ''' </summary>
    Private mlstItems As New List(Of CDropdownItem)
    Private mblnRedraw As Boolean = True

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property ColorStyle As genmNavBarColorStyle
    Public Property HeaderText As String = String.Empty
    Public Property MainImageList As ImageList
    Public Property ShowHeader As Boolean = True
    Public Property ShowIcons As Boolean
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

    Public Sub AddItem(strKey As String, venmType As genmNavBarItemType, strText As String, Optional strIconKey As String = Nothing)
        ' Keys are not checked for duplicates; if two items share a key, SelectItem marks both of
        ' them.
        mlstItems.Add(New CDropdownItem With {.Tag = strKey, .Text = strText, .strIconKey = strIconKey})
        Me.Invalidate()
    End Sub

    Public Sub SelectItem(strKey As String)
        For Each objItem As CDropdownItem In mlstItems
            ' Every other item is unmarked, and an unknown key leaves none selected. No event is
            ' raised.
            objItem.Selected = (CStr(objItem.Tag) = strKey)
        Next
        Me.Invalidate()
    End Sub

    Private Function TopOfItems() As Integer
        ' When the header is shown it takes one item height at the top.
        Return If(ShowHeader, mintITEM_HEIGHT, 0)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not mblnRedraw Then Exit Sub
        If ShowHeader Then TextRenderer.DrawText(e.Graphics, HeaderText, New Font(Me.Font, FontStyle.Bold), New Rectangle(6, 0, Me.Width, mintITEM_HEIGHT), Me.ForeColor, TextFormatFlags.VerticalCenter)
        For i As Integer = 0 To mlstItems.Count - 1
            Dim rect As New Rectangle(0, TopOfItems() + i * mintITEM_HEIGHT, Me.Width, mintITEM_HEIGHT)
            If mlstItems(i).Selected Then e.Graphics.FillRectangle(Brushes.LightSteelBlue, rect)
            Dim intX As Integer = 12
            ' Icons are drawn at 16 x 16, starting at x 12, and push the text 20 px to the right.
            ' A Nothing key is turned into "" so that ContainsKey always gets a string.
            If ShowIcons AndAlso MainImageList IsNot Nothing AndAlso MainImageList.Images.ContainsKey(If(mlstItems(i).strIconKey, "")) Then
                e.Graphics.DrawImage(MainImageList.Images(mlstItems(i).strIconKey), intX, rect.Y + (mintITEM_HEIGHT - 16) \ 2, 16, 16)
                intX += 20
            End If
            TextRenderer.DrawText(e.Graphics, mlstItems(i).Text, Me.Font, New Rectangle(intX, rect.Y, Me.Width - intX, mintITEM_HEIGHT), Me.ForeColor, TextFormatFlags.VerticalCenter)
        Next
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' With the header shown, a press at y 75 gives (75 - 30) \ 30 = 1, which is the second
        ' item.
        Dim intIndex As Integer = (e.Y - TopOfItems()) \ mintITEM_HEIGHT
        ' The y test is needed because VB's \ operator truncates toward zero. A press at y 10 on
        ' the header gives (10 - 30) \ 30 = 0, which would wrongly pick the first item. Presses
        ' below the last item are ignored.
        If e.Y < TopOfItems() OrElse intIndex >= mlstItems.Count Then Exit Sub
        ' The item is marked before the event is raised, so handlers already see it as selected.
        Call SelectItem(CStr(mlstItems(intIndex).Tag))
        RaiseEvent ItemClicked(CStr(mlstItems(intIndex).Tag))
    End Sub
End Class
