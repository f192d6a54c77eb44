''' <summary>
''' A strip of run statistics (runs completed/remaining, speed, times). A click folds it open or
''' shut and raises ExpandedStateChanged.
''' </summary>
Public Class ccInfoPanel
    Inherits Control

    ''' <summary>
    ''' Carries the new state, which is True when the full set of figures is shown.
    ''' </summary>
    Public Event ExpandedStateChanged(blnExpanded As Boolean)

    Private mblnExpanded As Boolean = True
    Private mblnRedraw As Boolean = True

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    ''' <summary>
    ''' These strings are drawn exactly as given. Setting them does not repaint, so the caller must
    ''' invalidate the control or set Redraw to True afterwards.
    ''' </summary>
    Public Property AverageSpeed As String = "-"
    Public Property BlackedOut As Boolean
    Public Property CompletionTime As String = String.Empty
    Public Property PerMinute As String = "-"
    Public Property RunsCompleted As String = "-"
    Public Property RunsRemaining As String = "-"
    Public Property TimeElapsed As String = "-"
    Public Property TimeRemaining As String = "-"

    Public Property Redraw As Boolean
        Get
            Return mblnRedraw
        End Get
        Set(value As Boolean)
            mblnRedraw = value
            If value Then Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnClick(e As EventArgs)
        ' The Click event fires even when the panel is blacked out; only the toggle and
        ' ExpandedStateChanged are skipped.
        MyBase.OnClick(e)
        If BlackedOut Then Exit Sub
        mblnExpanded = Not mblnExpanded
        Me.Invalidate()
        RaiseEvent ExpandedStateChanged(mblnExpanded)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' With Redraw set to False the text is not drawn at all, which lets callers set several
        ' figures without flicker.
        If Not mblnRedraw Then Exit Sub
        ' The expanded panel shows every figure, while the collapsed one shows only completed and
        ' remaining runs. Text that does not fit ends in an ellipsis.
        Dim strText As String = If(mblnExpanded,
            String.Format("Completed {0}   Remaining {1}   Speed {2}   Per minute {3}   Elapsed {4}   Remaining {5}   Done at {6}", RunsCompleted, RunsRemaining, AverageSpeed, PerMinute, TimeElapsed, TimeRemaining, CompletionTime),
            String.Format("Completed {0}   Remaining {1}", RunsCompleted, RunsRemaining))
        TextRenderer.DrawText(e.Graphics, strText, Me.Font, Me.ClientRectangle, Me.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
    End Sub
End Class
