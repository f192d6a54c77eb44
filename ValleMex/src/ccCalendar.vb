''' <summary>
''' A month calendar drawn as a 7 x 6 day grid under a header with previous/next arrows. Days a
''' schedule runs on are marked. A click on a day raises DateClicked; an arrow raises MonthChanged.
''' </summary>
Public Class ccCalendar
    Inherits Control

    ''' <summary>
    ''' DateClicked carries the clicked day at midnight; MonthChanged carries the month and year now
    ''' shown.
    ''' </summary>
    Public Event DateClicked(dtDate As DateTime)
    Public Event MonthChanged(intMonth As Integer, intYear As Integer)

    ''' <summary>
    ''' One height serves both the title row and the day-name row below it. The day cells start at
    ''' twice this value, and the arrows are squares of this size.
    ''' </summary>
    Private Const mintHEADER_HEIGHT As Integer = 24
    Private mdtSelectedDate As Date = Date.Today
    ''' <summary>
    ''' This is always the first day of the shown month; FirstShownDay and the greying of other
    ''' months' days rely on that.
    ''' </summary>
    Private mdtMonth As New Date(Date.Today.Year, Date.Today.Month, 1)
    ''' <summary>
    ''' Holds whole dates and is not cleared when the month changes, so marks from several months
    ''' build up until ClearMarkedDates is called.
    ''' </summary>
    Private mlstMarkedDates As New List(Of Date)
    Private mblnRedraw As Boolean = True

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property Culture As Object
    Public Property Diag As Object
    Public Property MainImageList As ImageList
    Public Property Theme As Object
    Public Property Today As String = "Today"

    Public Property Redraw As Boolean
        Get
            Return mblnRedraw
        End Get
        Set(value As Boolean)
            mblnRedraw = value
            If value Then Me.Invalidate()
        End Set
    End Property

    Public ReadOnly Property SelectedDate As Date
        Get
            Return mdtSelectedDate
        End Get
    End Property

    ''' <summary>Selects a day and shows its month.</summary>
    Public Sub SelectDate(dtDate As Date)
        ' Only the date part is stored, so it compares equal to the grid's midnight dates.
        mdtSelectedDate = dtDate.Date
        mdtMonth = New Date(dtDate.Year, dtDate.Month, 1)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Marks the days of the shown month on which the schedule item runs, as its
    ''' GetListOfRecurringDatesForDay gives them. False when the item could not be read.
    ''' </summary>
    Public Function AddDatesbyScheduleObject(objScheduleItem As Object) As Boolean
        Try
            ' Only the days of the shown month are checked; call this again after MonthChanged to
            ' mark a new month.
            For intDay As Integer = 0 To Date.DaysInMonth(mdtMonth.Year, mdtMonth.Month) - 1
                ' This is a late-bound call on whatever object is passed, which must expose
                ' GetListOfRecurringDatesForDay taking a date.
                Dim lstDates As List(Of DateTime) = objScheduleItem.GetListOfRecurringDatesForDay(mdtMonth.AddDays(intDay))
                If lstDates IsNot Nothing AndAlso lstDates.Count > 0 Then mlstMarkedDates.Add(mdtMonth.AddDays(intDay))
            Next
            Me.Invalidate()
            Return True
        Catch ex As Exception
            ' Any exception, including a missing method, ends the loop early, but days already
            ' marked before it stay marked.
            Return False
        End Try
    End Function

    Public Sub ClearMarkedDates()
        mlstMarkedDates.Clear()
        Me.Invalidate()
    End Sub

    Private Function CellSize() As Size
        ' The width is split into 7 columns and the height left under the two header rows into 6.
        ' The minimum of 1 keeps the mouse code from dividing by zero on a very small control.
        Return New Size(Math.Max(1, Me.Width \ 7), Math.Max(1, (Me.Height - 2 * mintHEADER_HEIGHT) \ 6))
    End Function

    Private Function FirstShownDay() As Date
        ' Steps back to the Sunday on or before the 1st, since DayOfWeek counts Sunday as 0. For
        ' example, a month that starts on a Wednesday begins its grid three days earlier.
        Return mdtMonth.AddDays(-CInt(mdtMonth.DayOfWeek))
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not mblnRedraw Then Exit Sub
        Dim g As Graphics = e.Graphics
        Dim objCell As Size = CellSize()
        TextRenderer.DrawText(g, "◀", Me.Font, New Rectangle(0, 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT), Me.ForeColor)
        TextRenderer.DrawText(g, mdtMonth.ToString("MMMM yyyy"), Me.Font, New Rectangle(0, 0, Me.Width, mintHEADER_HEIGHT), Me.ForeColor)
        TextRenderer.DrawText(g, "▶", Me.Font, New Rectangle(Me.Width - mintHEADER_HEIGHT, 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT), Me.ForeColor)
        For intDay As Integer = 0 To 6
            ' AbbreviatedDayNames also starts at Sunday, so the names line up with the columns
            ' that FirstShownDay produces.
            TextRenderer.DrawText(g, Globalization.CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedDayNames(intDay), Me.Font, New Rectangle(intDay * objCell.Width, mintHEADER_HEIGHT, objCell.Width, mintHEADER_HEIGHT), Color.Gray)
        Next
        ' 42 cells are enough for any month, since at most 6 leading days plus 31 days fit in six
        ' weeks.
        For i As Integer = 0 To 41
            Dim dtDay As Date = FirstShownDay().AddDays(i)
            Dim rect As New Rectangle((i Mod 7) * objCell.Width, 2 * mintHEADER_HEIGHT + (i \ 7) * objCell.Height, objCell.Width, objCell.Height)
            If dtDay = mdtSelectedDate.Date Then g.FillRectangle(Brushes.LightSteelBlue, rect)
            If mlstMarkedDates.Contains(dtDay) Then g.FillEllipse(Brushes.SteelBlue, rect.X + rect.Width \ 2 - 2, rect.Bottom - 6, 4, 4)
            If dtDay = Date.Today Then g.DrawRectangle(Pens.SteelBlue, rect.X, rect.Y, rect.Width - 1, rect.Height - 1)
            ' Days from the months before and after are drawn in grey but can still be clicked.
            TextRenderer.DrawText(g, dtDay.Day.ToString(), Me.Font, rect, If(dtDay.Month = mdtMonth.Month, Me.ForeColor, Color.Gray))
        Next
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' In the title row only the two arrow squares react. Clicks between them, and clicks in
        ' the day-name row, do nothing.
        If e.Y < mintHEADER_HEIGHT Then
            If e.X < mintHEADER_HEIGHT Then
                mdtMonth = mdtMonth.AddMonths(-1)
            ElseIf e.X > Me.Width - mintHEADER_HEIGHT Then
                mdtMonth = mdtMonth.AddMonths(1)
            Else
                Exit Sub
            End If
            Me.Invalidate()
            RaiseEvent MonthChanged(mdtMonth.Month, mdtMonth.Year)
        ElseIf e.Y >= 2 * mintHEADER_HEIGHT Then
            Dim objCell As Size = CellSize()
            ' Clamping to column 6 and to cell 41 keeps a click past the last column or row inside
            ' the grid.
            Dim intIndex As Integer = Math.Min(41, (e.Y - 2 * mintHEADER_HEIGHT) \ objCell.Height * 7 + Math.Min(6, e.X \ objCell.Width))
            ' Clicking a day from an adjoining month selects it without switching the shown month.
            mdtSelectedDate = FirstShownDay().AddDays(intIndex)
            Me.Invalidate()
            RaiseEvent DateClicked(mdtSelectedDate)
        End If
    End Sub
End Class
