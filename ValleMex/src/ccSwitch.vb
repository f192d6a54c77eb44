''' <summary>
''' An on/off switch showing TextOn or TextOff. A click toggles Value and raises SwitchValueChanged.
''' </summary>
Public Class ccSwitch
    Inherits Control

    ''' <summary>
    ''' Raised only when Value really changes, whether it was set from code or by a click, and it
    ''' carries the new value.
    ''' </summary>
    Public Event SwitchValueChanged(blnValue As Boolean)

    Private mblnValue As Boolean

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property BackcolorOff As Color = Color.Gray
    Public Property BackcolorOn As Color = Color.Green
    Public Property BlackedOut As Boolean
    Public Property BlackoutColor As Color
    Public Property TextOff As String = "Off"
    Public Property TextOn As String = "On"

    Public Property Value As Boolean
        Get
            Return mblnValue
        End Get
        Set(value As Boolean)
            ' Setting the current value again neither repaints nor raises the event.
            If value = mblnValue Then Exit Property
            mblnValue = value
            Me.Invalidate()
            ' Raised after the field is stored, so handlers that read Value see the new state.
            RaiseEvent SwitchValueChanged(mblnValue)
        End Set
    End Property

    Protected Overrides Sub OnClick(e As EventArgs)
        MyBase.OnClick(e)
        ' Clicks are ignored while the switch is blacked out or disabled. Toggling goes through
        ' the property, so the event fires.
        If Not BlackedOut AndAlso Me.Enabled Then Value = Not Value
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' The track is twice the height but never wider than the control. For example, a 100x20
        ' control gets a 40 px track, and the text starts at x 44.
        Dim intSwitchWidth As Integer = Math.Min(Me.Width, Me.Height * 2)
        Dim rectSwitch As New Rectangle(0, 0, intSwitchWidth - 1, Me.Height - 1)
        Using objBrush As New SolidBrush(If(mblnValue, BackcolorOn, BackcolorOff))
            e.Graphics.FillRectangle(objBrush, rectSwitch)
        End Using
        Dim intKnob As Integer = Me.Height - 4
        ' The knob is a square of Height - 4 px, 2 px from the left when off and 3 px from the
        ' track's right edge when on. With height 20 and track 40, the knob is 16 px and sits at x
        ' 21 when on.
        e.Graphics.FillRectangle(Brushes.White, If(mblnValue, intSwitchWidth - intKnob - 3, 2), 2, intKnob, intKnob)
        TextRenderer.DrawText(e.Graphics, If(mblnValue, TextOn, TextOff), Me.Font, New Rectangle(intSwitchWidth + 4, 0, Math.Max(0, Me.Width - intSwitchWidth - 4), Me.Height), Me.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
        If BlackedOut Then
            ' A half-transparent white veil is drawn last, so it covers the track, the knob and
            ' the text.
            Using objBrush As New SolidBrush(Color.FromArgb(120, Color.White))
                e.Graphics.FillRectangle(objBrush, Me.ClientRectangle)
            End Using
        End If
    End Sub
End Class
