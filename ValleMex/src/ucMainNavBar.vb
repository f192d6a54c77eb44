Imports FOXEnum

''' <summary>
''' The hub's column of view buttons, one group at the top and one at the bottom. A click on a
''' button raises ButtonClicked_EnumKey with its view; the caller then sets CurrentMgrView.
''' </summary>
Public Class ucMainNavBar
    Inherits UserControl

    ''' <summary>
    ''' Holds one button's settings. Bounds is rewritten by LayoutButtons on every paint, and a
    ''' hidden button gets Rectangle.Empty, so painting and the mouse hit test both skip it.
    ''' </summary>
    Private Class CNavButton
        Public Key As String
        Public View As genmMgrView
        Public Text As String
        Public IconKey As String
        Public Enabled As Boolean
        Public FutureFeature As Boolean
        Public AtBottom As Boolean
        Public Bounds As Rectangle
    End Class

    ''' <summary>
    ''' Clicking a button does not move the highlight. The highlight follows CurrentMgrView alone,
    ''' so it stays on the old button until the handler assigns the new view.
    ''' </summary>
    Public Event ButtonClicked_EnumKey(venmKey As genmMgrView)

    ''' <summary>
    ''' Each button gets a slot as wide as the control and 64 pixels tall. At the default width of
    ''' 80 that is 80x64, with a 24-pixel icon near the top and text below it.
    ''' </summary>
    Private Const mintBUTTON_HEIGHT As Integer = 64
    Private mlstButtons As New List(Of CNavButton)
    ''' <summary>
    ''' OnPaint highlights every visible button whose View equals this value, so two buttons that
    ''' share a view are both highlighted.
    ''' </summary>
    Private menmCurrentMgrView As genmMgrView
    Private mblnShowFutureFeatures As Boolean

    Public Sub New()
        Me.DoubleBuffered = True
        Me.ResizeRedraw = True
        Me.Width = 80
    End Sub

    Public Property BlackedOut As Boolean
    Public Property Diag As Object
    Public Property DrawHeader As Boolean
    Public Property ExperienceLevel As genmExperienceLevel
    Public Property MainImageList As ImageList
    Public Property ManagerView As Boolean
    Public Property Session As Object
    Public Property Theme As Object

    Public Property CurrentMgrView As genmMgrView
        Get
            Return menmCurrentMgrView
        End Get
        Set(value As genmMgrView)
            menmCurrentMgrView = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>Buttons added as future features show only while this is True.</summary>
    Public Property ShowFutureFeatures As Boolean
        Get
            Return mblnShowFutureFeatures
        End Get
        Set(value As Boolean)
            mblnShowFutureFeatures = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Stores only the key, view, text, enabled flag, icon key and future-feature flag; the
    ''' experience level, the unused flag and the language key are dropped. Top buttons are laid out
    ''' from y = 0 in the order they are added.
    ''' </summary>
    Public Sub AddTopButton(strKey As String, venmView As genmMgrView, strText As String, blnEnabled As Boolean, strIconKey As String, blnFutureFeature As Boolean,
                            venmExperienceLevel As genmExperienceLevel, blnUnused As Boolean, strLanguageKey As String)
        mlstButtons.Add(New CNavButton With {.Key = strKey, .View = venmView, .Text = strText, .Enabled = blnEnabled, .IconKey = strIconKey, .FutureFeature = blnFutureFeature})
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Bottom buttons stack upward from the bottom edge, and the last one added sits lowest. Adding
    ''' A and then B puts B at Height - 64 and A at Height - 128.
    ''' </summary>
    Public Sub AddBottomButton(strKey As String, venmView As genmMgrView, strText As String, blnEnabled As Boolean, strIconKey As String, blnFutureFeature As Boolean,
                               venmExperienceLevel As genmExperienceLevel, blnUnused As Boolean, strLanguageKey As String)
        mlstButtons.Add(New CNavButton With {.Key = strKey, .View = venmView, .Text = strText, .Enabled = blnEnabled, .IconKey = strIconKey, .FutureFeature = blnFutureFeature, .AtBottom = True})
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The level is stored and the control repaints, but layout and painting here never read
    ''' ExperienceLevel.
    ''' </summary>
    Public Sub ExperienceLevelChanged(venmExperienceLevel As genmExperienceLevel)
        ExperienceLevel = venmExperienceLevel
        Me.Invalidate()
    End Sub

    Public Sub ApplyTheme()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Recomputes every button's Bounds from the current Width, Height and ShowFutureFeatures. If
    ''' the control is shorter than both groups together, the two groups overlap.
    ''' </summary>
    Private Sub LayoutButtons()
        ' A future-feature button is kept only while ShowFutureFeatures is True; every other
        ' button is always kept.
        Dim lstShown As List(Of CNavButton) = mlstButtons.Where(Function(o) mblnShowFutureFeatures OrElse Not o.FutureFeature).ToList()
        Dim intTop As Integer = 0
        For Each objButton As CNavButton In lstShown.Where(Function(o) Not o.AtBottom)
            objButton.Bounds = New Rectangle(0, intTop, Me.Width, mintBUTTON_HEIGHT)
            intTop += mintBUTTON_HEIGHT
        Next
        Dim intBottom As Integer = Me.Height
        ' Reversing lets the walk go from the bottom edge upward while the first-added bottom
        ' button still ends up highest in its group.
        For Each objButton As CNavButton In Enumerable.Reverse(lstShown.Where(Function(o) o.AtBottom).ToList())
            intBottom -= mintBUTTON_HEIGHT
            objButton.Bounds = New Rectangle(0, intBottom, Me.Width, mintBUTTON_HEIGHT)
        Next
        ' Except compares CNavButton references. It clears the bounds that a button kept from an
        ' earlier layout, so a button hidden after ShowFutureFeatures turns False can no longer be
        ' clicked.
        For Each objButton As CNavButton In mlstButtons.Except(lstShown)
            objButton.Bounds = Rectangle.Empty
        Next
    End Sub

    ''' <summary>
    ''' Layout runs inside every paint. Because ResizeRedraw is set, a resize repaints the control
    ''' and re-anchors the bottom group to the new Height.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Call LayoutButtons()
        For Each objButton As CNavButton In mlstButtons.Where(Function(o) Not o.Bounds.IsEmpty)
            If objButton.View = menmCurrentMgrView Then e.Graphics.FillRectangle(Brushes.LightSteelBlue, objButton.Bounds)
            Dim rectText As Rectangle = objButton.Bounds
            ' Falling back to an empty string keeps a Nothing IconKey from reaching ContainsKey.
            ' Without a matching icon, the text is centred in the whole 64-pixel slot.
            If MainImageList IsNot Nothing AndAlso MainImageList.Images.ContainsKey(If(objButton.IconKey, "")) Then
                e.Graphics.DrawImage(MainImageList.Images(objButton.IconKey), rectText.X + (rectText.Width - 24) \ 2, rectText.Y + 8, 24, 24)
                ' The text area starts 34 pixels down: an 8-pixel margin, the 24-pixel icon and a
                ' 2-pixel gap. That leaves 30 pixels of a 64-pixel button for the text.
                rectText = New Rectangle(rectText.X, rectText.Y + 34, rectText.Width, rectText.Height - 34)
            End If
            TextRenderer.DrawText(e.Graphics, objButton.Text, Me.Font, rectText, If(objButton.Enabled, Me.ForeColor, Color.Gray), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
        Next
        ' The overlay is drawn after the buttons, so alpha 200 dims every one of them. OnMouseUp
        ' also ignores clicks while it is shown.
        If BlackedOut Then
            Using objBrush As New SolidBrush(Color.FromArgb(200, Color.Black))
                e.Graphics.FillRectangle(objBrush, Me.ClientRectangle)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If BlackedOut Then Exit Sub
        ' Uses the bounds from the last paint. An empty rectangle contains no point, and if bounds
        ' overlap, the earliest-added button wins.
        Dim objButton As CNavButton = mlstButtons.FirstOrDefault(Function(o) o.Bounds.Contains(e.Location))
        If objButton IsNot Nothing AndAlso objButton.Enabled Then RaiseEvent ButtonClicked_EnumKey(objButton.View)
    End Sub
End Class
