''' <summary>
''' A drawn scrollbar: a track and a thumb whose length is ViewPercent of the track.
''' </summary>
Public Class ccScrollbar
    Inherits Control

    ''' <summary>
    ''' Several names share one value (Auto and Automatic are both 7), so converting a value back to
    ''' text may give either name.
    ''' </summary>
    Public Enum menmScrollbarMode
        Vertical = 0
        VErtical_Thin = 1
        Right = 2
        Left = 3
        Top = 4
        Float = 5
        Large = 6
        Auto = 7
        Automatic = 7
        Auto_2 = 8
        Auto_Collapse_Mode = 9
        Auto_Expand_Mode = 10
        SliderLowerRightRoundedRect = 11
        gripper = 12
        genmScrollbarModeNone = 13
    End Enum

    Private mintValue As Integer

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property BlackedOut As Boolean
    Public Property FullSpeedLock As Boolean
    Public Property LargeChange As Integer = 5
    Public Property SmallChange As Integer = 1
    Public Property MaxValue As Integer = 10
    Public Property MinValue As Integer
    Public Property Orientation As menmScrollbarMode
    Public Property ViewPercent As Integer = 25

    Public Property Value As Integer
        Get
            Return mintValue
        End Get
        Set(value As Integer)
            ' Clamps the value into MinValue..MaxValue. Because Max is applied last, MinValue wins
            ' if it is set above MaxValue. The control repaints because the thumb position depends
            ' on the value.
            mintValue = Math.Max(MinValue, Math.Min(MaxValue, value))
            Me.Invalidate()
        End Set
    End Property

    Private Function ThumbRect() As Rectangle
        ' The thumb length is ViewPercent of the height, with the percent held to 1..100 and the
        ' result to at least 10 px. For example, a height of 200 with ViewPercent 25 gives a 50 px
        ' thumb.
        Dim intThumb As Integer = Math.Max(10, Me.Height * Math.Max(1, Math.Min(100, ViewPercent)) \ 100)
        ' Max(1, …) keeps the divisor non-zero when MaxValue equals MinValue.
        Dim intRange As Integer = Math.Max(1, MaxValue - MinValue)
        ' The thumb travels over Height minus its length, in proportion to the value's place in
        ' the range. With height 200, thumb 50, range 0..10 and value 5: 150 * 5 \ 10 = 75.
        Return New Rectangle(0, (Me.Height - intThumb) * (mintValue - MinValue) \ intRange, Me.Width, intThumb)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.FillRectangle(Brushes.Gainsboro, Me.ClientRectangle)
        e.Graphics.FillRectangle(If(BlackedOut, Brushes.DarkGray, Brushes.Gray), ThumbRect())
    End Sub
End Class
